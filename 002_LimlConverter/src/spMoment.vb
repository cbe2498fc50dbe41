''' <summary>
''' Applies a concentrated moment, held as a three-component vector, to the single node of a named
''' selection. ApplyLoads passes the timeless components to ApplyToSelection, which counts the
''' selection's nodes and loads only when there is exactly one. The vector can be built empty, from
''' three numbers, from LIML XML, or from per-step component tables. In v8 files it is written back
''' as a moment element.
''' </summary>
Friend Class spMoment
    Inherits SelectionPropertyBase

    Private Moment As LoadVector
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        Moment = New LoadVector(QuantityType.Moment, False)
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal momentX As Double, ByVal momentY As Double, ByVal momentZ As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Moment = New LoadVector(QuantityType.Moment, momentX, momentY, momentZ, False)
    End Sub

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        Moment = New LoadVector(QuantityType.Moment, xpiter, False)

    End Sub

    ''' <summary>
    ''' Builds the vector from per-step values for each axis, keyed by step number, with the given
    ''' step size.
    ''' </summary>
    Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), ByVal timeStepListY As Dictionary(Of Integer, Double), ByVal timeStepListZ As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Moment = New LoadVector(QuantityType.Moment, timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, False)
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' The copy starts with no selection and a zero moment, which the deep-copied vector then
        ' replaces.
        Dim newB As New spMoment(Nothing)
        newB.ViewChanges = Me.ViewChanges

        newB.Moment = Moment.DeepCopy

        newB.ManagerNodeExpanded = ManagerNodeExpanded

        Return newB
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "moment"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "moment"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Only v8 writes anything, and the vector writes its own components inside the moment
        ' element.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            Moment.WriteLimlFile(Writer)
            Writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' The loop counts the selected nodes and keeps the last one. The moment is applied only when
    ''' exactly one node is selected: a selection of three nodes leaves n = 3 and adds no moment
    ''' anywhere, and an empty selection leaves n = 0 with the same result.
    ''' </summary>
    Private Sub ApplyToSelection(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal momentX As Double, ByVal momentY As Double, ByVal momentZ As Double)
        Dim n As Integer
        Dim nid As Integer
        For Each nodeIndex As Integer In model.NamedSelections.NodesInSelection(model, False, False, Me.NamedSelection)
            n += 1
            nid = nodeIndex
        Next
        If n = 1 Then
            ' The three components go to the moment degrees of freedom of that one node under the
            ' given load case.
            equations.ApplyLoad(nid, PointLoad.PointLoadType.MomX, momentX, loadCaseId)
            equations.ApplyLoad(nid, PointLoad.PointLoadType.MomY, momentY, loadCaseId)
            equations.ApplyLoad(nid, PointLoad.PointLoadType.MomZ, momentZ, loadCaseId)
        End If
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        ApplyToSelection(model, equations, loadCaseId, Moment.nativeXtimeless, Moment.nativeYtimeless, Moment.nativeZtimeless)
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' A newly built, converted vector replaces the old one, after which the manager flag in
        ' ViewChanges is raised.
        Moment = New LoadVector(Moment, newSystem, convertValues)

        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Moment.UpdateUnitSystem(system)
    End Sub

End Class
