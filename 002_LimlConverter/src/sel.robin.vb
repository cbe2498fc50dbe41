Imports System.Xml

''' <summary>
''' General Robin condition on a face selection. Both coefficients are passed unchanged to
''' ElementMatrices.ApplyRobinBoundary, with the field chosen by the analysis type.
''' </summary>
Friend Class spRobin : Inherits SelectionPropertyBase
#Region " Fields "

    ''' <summary>
    ''' Coefficients handed to ApplyRobinBoundary as timeless native values; they are read and
    ''' written as "c0" and "c1".
    ''' </summary>
    Dim c0 As LoadScalar
    Dim c1 As LoadScalar
    ''' <summary>
    ''' Carried over to copies by DeepCopyDerived.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean

#End Region

#Region " Constructors "

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        ' The units of c0 and c1 depend on the analysis the condition is applied in, hence
        ' Multiple.
        Me.c0 = New LoadScalar(QuantityType.Multiple)
        Me.c1 = New LoadScalar(QuantityType.Multiple)
        Me.NamedSelection = namedSelection
    End Sub
    ''' <summary>
    ''' Reads the layout that WriteLimlFile produces for v8. The "selection" attribute is resolved
    ''' by name against namedSelections, and each coefficient is read by LoadScalar under its own
    ''' name.
    ''' </summary>
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()

        Dim sel As String
        sel = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(sel)

        Me.c0 = New LoadScalar(QuantityType.Multiple, xpiter, "c0")
        Me.c1 = New LoadScalar(QuantityType.Multiple, xpiter, "c1")
    End Sub
    ''' <summary>
    ''' Wraps plain numbers as Multiple-typed scalars, like the other constructors.
    ''' </summary>
    Public Sub New(ByVal c0 As Double, ByVal c1 As Double, ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.NamedSelection = namedSelection
        Me.c0 = New LoadScalar(QuantityType.Multiple, c0)
        Me.c1 = New LoadScalar(QuantityType.Multiple, c1)
    End Sub

#End Region

#Region " Methods "

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' The copy starts with no named selection. Only the fields declared in this class are
        ' copied, and ViewChanges is assigned rather than rebuilt.
        Dim newItem As New spRobin(CType(Nothing, INamedSelection))
        ' Assigned, not rebuilt, so the copy and the original share one ViewChanges object.
        newItem.ViewChanges = Me.ViewChanges

        newItem.c0 = Me.c0.DeepCopy
        newItem.c1 = Me.c1.DeepCopy
        newItem.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return newItem
    End Function
    ''' <summary>
    ''' The output depends on the format version. Versions other than v7 and v8 write nothing.
    ''' </summary>
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            ' v8 writes one element named by TypeName for the whole selection, so it stays linked
            ' to the named selection by name.
            Writer.WriteStartElement(TypeName)
            ' The suppressed attribute is written only when true, so an unsuppressed condition has
            ' no attribute at all.
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Writer.WriteAttributeString("selection", "", NsName)
            Me.c0.WriteLimlFile(Writer, "c0")
            Me.c1.WriteLimlFile(Writer, "c1")
            Writer.WriteEndElement() 'robinBC
        ElseIf fileFormatVersion = LimlFormatVersion.v7 AndAlso Me.NamedSelection IsNot Nothing Then
            For Each face As AFace In Me.NamedSelection.Faces
                Writer.WriteStartElement("robin")
                Writer.WriteAttributeString("eid", "", face.ElemID)
                Writer.WriteAttributeString("faceid", "", face.FaceID)
                ' Only the timeless native value is stored, so in v7 the coefficients carry no
                ' time dependence.
                Writer.WriteAttributeString("c0", "", Me.c0.NativeValueTimeless)
                Writer.WriteAttributeString("c1", "", Me.c1.NativeValueTimeless)
                Writer.WriteEndElement() 'robin
            Next
        End If
    End Sub
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        Dim robinPLT As PointLoad.PointLoadType
        ' The point-load type tells ApplyRobinBoundary which field the coefficients act on.
        ' Analysis types not listed here get Invalid.
        Select Case model.AnalysisType
            Case AnalysisTypeType.DCCurrent3D : robinPLT = PointLoad.PointLoadType.Current
            Case AnalysisTypeType.ElectroStatic2D, AnalysisTypeType.ElectroStatic3D : robinPLT = PointLoad.PointLoadType.PointCharge
            Case AnalysisTypeType.MagnetoStatic2D : robinPLT = PointLoad.PointLoadType.Current
            Case Else : robinPLT = PointLoad.PointLoadType.Invalid
        End Select

        Dim elem As ElementWrapper
        ' The faces come from model.NamedSelections for this selection rather than from
        ' NamedSelection.Faces directly.
        For Each face As AFace In model.NamedSelections.FacesInSelection(Me.NamedSelection)
            ' Each face names its owning element by ElemID. That element's material and the face's
            ' FaceID go to ApplyRobinBoundary with the coefficients.
            elem = model.element(face.ElemID)
            ' Timeless values are used, so c0 and c1 stay constant over time.
            ElementMatrices.ApplyRobinBoundary(model, equations, robinPLT, elem, elem.Material, Me.c0.NativeValueTimeless, Me.c1.NativeValueTimeless, face.FaceID)
        Next
    End Sub
    ''' <summary>
    ''' Each coefficient is replaced by a new scalar built from the old one in the new system.
    ''' convertValues is passed through to that constructor.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Convert the load
        Me.c0 = New LoadScalar(Me.c0, newSystem, convertValues)
        Me.c1 = New LoadScalar(Me.c1, newSystem, convertValues)
        ' Flags the manager view as changed.
        Me.ViewChanges.Manager = True
    End Sub
    ''' <summary>
    ''' Unlike ChangeUnits, this updates the existing scalars in place and sets no view flag.
    ''' </summary>
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.c0.UpdateUnitSystem(system)
        Me.c1.UpdateUnitSystem(system)
    End Sub

#End Region

#Region " Properties "

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    ''' <summary>
    ''' Shared, so the name is available without an instance. DefaultName returns the same text.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "robin boundary condition"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "robinbc"
        End Get
    End Property
    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            ' Returns False whatever the condition's state.
            Return False
        End Get
    End Property

#End Region

End Class
