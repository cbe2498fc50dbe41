''' <summary>
''' Fixes a magnetic potential value at every node of a named selection, acting as a constraint
''' rather than a load. The value sits in one scalar that is read from and written to the z
''' attribute of the LIML element, so a file goes out and back in through the same name. Unit
''' changes either rebuild that scalar with conversion or update its unit system in place.
''' </summary>
Friend Class spMagneticVectorPotential
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        ScalarValue = New LoadScalar(QuantityType.MagneticPotential)
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        ' The potential is stored under the z attribute, which matches what WriteLimlFile writes.
        ScalarValue = New LoadScalar(QuantityType.MagneticPotential, xpiter, "z")
    End Sub

    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        ScalarValue = New LoadScalar(QuantityType.MagneticPotential, value)
    End Sub

    ''' <summary>
    ''' Every selected node gets the same timeless potential as a constraint. A selection that
    ''' resolves to no nodes constrains nothing.
    ''' </summary>
    Public Overrides Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ILoadable)
        For Each nid As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
            equations.ApplyConstraint(nid, PointLoad.PointLoadType.MagneticPotential, ScalarValue.NativeValueTimeless)
        Next
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' The copy starts from a default with no selection, then takes a deep copy of the value
        ' and the expansion flag.
        Dim newB As New spMagneticVectorPotential(Nothing)
        newB.ViewChanges = ViewChanges

        newB.ScalarValue = ScalarValue.DeepCopy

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
            Return "magnetic vector potential"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "magneticvectorpotential"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Output exists only for v8; other format versions write nothing.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            ScalarValue.WriteLimlFile(Writer, "z")
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)

        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub


End Class
