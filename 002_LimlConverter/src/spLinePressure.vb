''' <summary>
''' Applies a force per unit length to the line faces of a named selection. The vector is given
''' either in global x, y, z components or in element-local u, v, w components. The outer class
''' holds one ILinePressure and forwards loading, copying, serialization and unit changes to it, so
''' the component frame is fixed at construction by choosing LinePressureXYZ or LinePressureUVW. The
''' XYZ form turns the vector into nodal forces on two- and three-node line faces and, for flat
''' elements in 3D models, also into nodal moments. The UVW form loads only the first face of
''' two-node line elements. Both push their results into the equations node by node.
''' </summary>
Friend Class spLinePressure
    Inherits SelectionPropertyBase

    ''' <summary>
    ''' Holds either the global-component or the local-component implementation, and each override
    ''' below forwards to it.
    ''' </summary>
    Private LinePressure As ILinePressure
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        LinePressure = New LinePressureXYZ()
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        ' The name of the first matching child picks the frame: a u child means local components,
        ' an x child means global ones. MoveToChild moves the navigator, so MoveToParent follows
        ' it at once, leaving the implementation to read from the property element itself.
        If xpiter.Current.MoveToChild("u", "") Then
            xpiter.Current.MoveToParent()
            LinePressure = New LinePressureUVW(xpiter)
        ElseIf xpiter.Current.MoveToChild("x", "") Then
            xpiter.Current.MoveToParent()
            LinePressure = New LinePressureXYZ(xpiter)
        End If
    End Sub

    ''' <summary>
    ''' Builds a global-component load from per-step values for each axis, keyed by step number,
    ''' with the given step size.
    ''' </summary>
    Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), ByVal timeStepListY As Dictionary(Of Integer, Double), ByVal timeStepListZ As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        LinePressure = New LinePressureXYZ(timeStepListX, timeStepListY, timeStepListZ, timeStepSize)
    End Sub

    ''' <summary>
    ''' Components are global unless uvw is True, in which case the same three numbers are taken as
    ''' local u, v and w.
    ''' </summary>
    Public Sub New(ByVal linePressureX As Double, ByVal linePressureY As Double, ByVal linePressureZ As Double, ByVal namedSelection As INamedSelection, Optional ByVal uvw As Boolean = False)
        Me.NamedSelection = namedSelection
        If uvw Then
            LinePressure = New LinePressureUVW(linePressureX, linePressureY, linePressureZ)
        Else
            LinePressure = New LinePressureXYZ(linePressureX, linePressureY, linePressureZ)
        End If
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' The copy starts with a global-component default, which the deep-copied implementation
        ' then replaces, so a UVW load stays UVW.
        Dim newB As New spLinePressure(Nothing)
        newB.ViewChanges = ViewChanges

        newB.LinePressure = LinePressure.DeepCopy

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
            Return "line pressure"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "linepressure"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            ' The component children come from the held implementation, so the written frame
            ' follows whichever implementation was read or built.
            LinePressure.WriteLimlFile(Writer)
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        ' The selection is passed down because the implementations do not store it.
        LinePressure.ApplyLoads(model, equations, loadCaseId, nodalTemperatures, NamedSelection)
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        LinePressure.ChangeUnits(newSystem, convertValues)

        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        LinePressure.UpdateUnitSystem(system)
    End Sub

    ''' <summary>
    ''' The contract for one frame of line-pressure components. Each member mirrors an outer-class
    ''' operation, and ApplyLoadsAtTime adds time-dependent loading with optional displacements.
    ''' </summary>
    Private Interface ILinePressure
        Function DeepCopy() As ILinePressure
        Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
        Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, ByVal namedSelection As INamedSelection)
        Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal namedSelection As INamedSelection, ByVal displacements As IGlobalVector)
        Sub ShowGraph(ByVal label As String)
        Function SummaryForManager() As String
        Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Sub UpdateUnitSystem(ByVal system As UnitSystem)
    End Interface

    Private Class LinePressureXYZ
        Implements ILinePressure

        ''' <summary>
        ''' Global x, y, z components. The False flag given to LoadVector separates this form from
        ''' the UVW form, which passes True.
        ''' </summary>
        Private VectorValue As LoadVector

        Public Sub New()
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, False)
        End Sub

        Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), ByVal timeStepListY As Dictionary(Of Integer, Double), ByVal timeStepListZ As Dictionary(Of Integer, Double), ByVal timeStepSize As Double)
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, timeStepListX, timeStepListY, timeStepListZ, timeStepSize, False, False)
        End Sub

        Public Sub New(ByVal linePressureX As Double, ByVal linePressureY As Double, ByVal linePressureZ As Double)
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, linePressureX, linePressureY, linePressureZ, False)
        End Sub

        Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, xpiter, False)
        End Sub

        Public Function DeepCopy() As ILinePressure Implements spLinePressure.ILinePressure.DeepCopy
            Dim newB As New LinePressureXYZ()
            newB.VectorValue = Me.VectorValue.DeepCopy

            Return newB
        End Function

        Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter) Implements spLinePressure.ILinePressure.WriteLimlFile
            Me.VectorValue.WriteLimlFile(Writer)
        End Sub

        Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, ByVal namedselection As INamedSelection) Implements spLinePressure.ILinePressure.ApplyLoads
            ' Static loading uses the timeless components and leaves displacements at Nothing.
            ApplyToFaces(model, equations, loadCaseId, VectorValue.nativeXtimeless, VectorValue.nativeYtimeless, VectorValue.nativeZtimeless, namedselection)
        End Sub

        Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal namedSelection As INamedSelection, ByVal displacements As IGlobalVector) Implements spLinePressure.ILinePressure.ApplyLoadsAtTime
            ' Time loading samples each component at the given time and always writes to load case
            ' 1.
            ApplyToFaces(model, equations, 1, VectorValue.nativeXatTime(time), VectorValue.nativeYatTime(time), VectorValue.nativeZatTime(time), namedSelection, displacements)
        End Sub

        Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double, ByVal namedSelection As INamedSelection, Optional ByVal displacements As IGlobalVector = Nothing)
            ' One 61-slot scratch array is reused for the moments of every face and is cleared
            ' before each face.
            Dim forces(60) As Double
            For Each f As AFace In model.NamedSelections.FacesInSelection(namedSelection)
                Dim e As ElementWrapper = model.Element(f.ElemID)
                ' Only two- and three-node line faces are loaded; faces of any other shape in the
                ' selection are skipped.
                If e.FaceShape(f.FaceID) = FaceShapeType.Line2 Or e.FaceShape(f.FaceID) = FaceShapeType.Line3 Then
                    Dim px() As Double
                    Dim py() As Double
                    Dim pz() As Double
                    ' px, py and pz are filled by the element from the displacements argument and
                    ' are then given to the face load routine along with the face and the
                    ' components.
                    e.DeformedCoordiantes(displacements, px, py, pz)
                    Dim face() As Double = ElementMatrices.LoadVectorForcePerLength(e, f.FaceID, pressureX, pressureY, pressureZ, model.Is2D(), px, py, pz)

                    ' Add moments to forces in the case of beam or shell elements
                    Array.Clear(forces, 0, forces.Length)
                    ' Moments are derived from the face forces only for flat elements in 3D
                    ' models. In every other case the cleared array makes the moment loads below
                    ' zero.
                    If model.Is3D And e.IsFlat Then
                        ElementMatrices.MomentsFromShellForces(e, face, forces, 0)
                    End If

                    ' face holds the x, y, z force for each element node at slots (i-1)*3+1 to
                    ' (i-1)*3+3, so node 2 uses slots 4, 5 and 6.
                    For i As Integer = 1 To e.EType
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.ForceX, face((i - 1) * 3 + 1), loadCaseId)
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.ForceY, face((i - 1) * 3 + 2), loadCaseId)
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.ForceZ, face((i - 1) * 3 + 3), loadCaseId)
                    Next
                    'add moments if present
                    For i As Integer = 1 To e.EType
                        ' Moment components use the same per-node slot layout as the forces.
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.MomX, forces((i - 1) * 3 + 1), loadCaseId)
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.MomY, forces((i - 1) * 3 + 2), loadCaseId)
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.MomZ, forces((i - 1) * 3 + 3), loadCaseId)
                    Next
                End If
            Next
        End Sub

        Public Sub ShowGraph(ByVal label As String) Implements spLinePressure.ILinePressure.ShowGraph

        End Sub

        Public Function SummaryForManager() As String Implements spLinePressure.ILinePressure.SummaryForManager
            Return VectorValue.SummaryForManager()
        End Function

        Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean) Implements spLinePressure.ILinePressure.ChangeUnits
            ' ChangeUnits swaps in a newly built, converted vector, while UpdateUnitSystem below
            ' changes the existing vector in place.
            VectorValue = New LoadVector(VectorValue, newSystem, convertValues)
        End Sub

        Public Sub UpdateUnitSystem(ByVal system As UnitSystem) Implements spLinePressure.ILinePressure.UpdateUnitSystem
            VectorValue.UpdateUnitSystem(system)
        End Sub

    End Class

    Private Class LinePressureUVW
        Implements ILinePressure

        ''' <summary>
        ''' Local u, v, w components, flagged to LoadVector with True.
        ''' </summary>
        Private VectorValue As LoadVector

        Public Sub New()
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, True)
        End Sub

        Public Sub New(ByVal linePressureU As Double, ByVal linePressureV As Double, ByVal linePressureW As Double)
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, linePressureU, linePressureV, linePressureW, True)
        End Sub

        Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
            VectorValue = New LoadVector(QuantityType.ForcePerUnitLength, xpiter, True)
        End Sub

        Public Function DeepCopy() As ILinePressure Implements spLinePressure.ILinePressure.DeepCopy
            Dim newB As New LinePressureUVW()
            newB.VectorValue = Me.VectorValue.DeepCopy

            Return newB
        End Function

        Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter) Implements spLinePressure.ILinePressure.WriteLimlFile
            Me.VectorValue.WriteLimlFile(Writer)
        End Sub

        Public Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, ByVal namedselection As INamedSelection) Implements spLinePressure.ILinePressure.ApplyLoads
            ApplyToFaces(model, equations, loadCaseId, VectorValue.nativeXtimeless, VectorValue.nativeYtimeless, VectorValue.nativeZtimeless, namedselection)
        End Sub

        Public Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ILoadable, ByVal time As Double, ByVal namedselection As INamedSelection, ByVal displacements As IGlobalVector) Implements spLinePressure.ILinePressure.ApplyLoadsAtTime
            ' Time loading samples each component at the given time and writes to load case 1.
            ApplyToFaces(model, equations, 1, VectorValue.nativeXatTime(time), VectorValue.nativeYatTime(time), VectorValue.nativeZatTime(time), namedselection)
        End Sub

        Private Sub ApplyToFaces(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal pressureX As Double, ByVal pressureY As Double, ByVal pressureZ As Double, ByVal namedSelection As INamedSelection)
            For Each f As AFace In model.NamedSelections.FacesInSelection(namedSelection)
                Dim e As ElementWrapper = model.Element(f.ElemID)
                ' Only face 1 of two-node line elements is loaded. The local routine receives the
                ' model and element id rather than the face, and it returns x, y, z per node in
                ' the same slot layout as the global form.
                If e.Shape = ShapeType.LINE2 And f.FaceID = 1 Then
                    Dim face() As Double = ElementMatrices.LoadVectorForcePerLengthLocal(model, f.ElemID, pressureX, pressureY, pressureZ)
                    For i As Integer = 1 To e.EType
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.ForceX, face((i - 1) * 3 + 1), loadCaseId)
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.ForceY, face((i - 1) * 3 + 2), loadCaseId)
                        equations.ApplyLoad(e.Node(i), PointLoad.PointLoadType.ForceZ, face((i - 1) * 3 + 3), loadCaseId)
                    Next
                End If
            Next
        End Sub

        Public Sub ShowGraph(ByVal label As String) Implements spLinePressure.ILinePressure.ShowGraph

        End Sub

        Public Function SummaryForManager() As String Implements spLinePressure.ILinePressure.SummaryForManager
            Return VectorValue.SummaryForManager()
        End Function

        Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean) Implements spLinePressure.ILinePressure.ChangeUnits
            VectorValue = New LoadVector(VectorValue, newSystem, convertValues)
        End Sub

        Public Sub UpdateUnitSystem(ByVal system As UnitSystem) Implements spLinePressure.ILinePressure.UpdateUnitSystem
            VectorValue.UpdateUnitSystem(system)
        End Sub

    End Class

End Class
