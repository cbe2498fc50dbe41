''' <summary>
''' Turns a fluid density and a free-surface point into a hydrostatic pressure on the surface faces
''' of a named selection, and reads and writes both settings as LIML XML. ApplyLoads first looks up
''' the model's gravity property and caches its vector in GravityVector. It then calls
''' ApplyLoadsToFaces, which walks each face and hands PressureAtPoint to
''' ElementMatrices.SurfaceLoad as a callback, so the pressure is evaluated at whatever points that
''' routine chooses. The resulting nodal forces are added node by node to the equations under the
''' given load case. The callback reads GravityVector, so ApplyLoads must run before faces are
''' loaded; calling ApplyLoadsToFaces directly reuses the gravity cached by the last ApplyLoads
''' call, or Nothing.
''' </summary>
Friend Class spHydrostaticPressure
    Inherits SelectionPropertyBase

    Private FluidDensity As LoadScalar
    Private FreeSurfacePoint As LoadVector
    Private ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' Set on every ApplyLoads call and read only by PressureAtPoint. It is Nothing when the model
    ''' has no gravity property, which makes every pressure zero.
    ''' </summary>
    Private GravityVector() As Double

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        FluidDensity = New LoadScalar(QuantityType.Density)
        FreeSurfacePoint = New LoadVector(QuantityType.First, 0, 0, 0, False)
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        FluidDensity = New LoadScalar(QuantityType.Density, xpiter, "fluiddensity")
        ' MoveToChild moves the navigator into the freesurface element when one exists, and
        ' MoveToParent then returns it to the property element. Without that child, the free
        ' surface defaults to the origin.
        If xpiter.Current.MoveToChild("freesurface", "") Then
            FreeSurfacePoint = New LoadVector(QuantityType.First, xpiter, False)
            xpiter.Current.MoveToParent()
        Else
            FreeSurfacePoint = New LoadVector(QuantityType.First, 0, 0, 0, False)
        End If
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' The copy starts from a default with no selection. GravityVector is not carried over
        ' because ApplyLoads sets it again before any loading.
        Dim newB As New spHydrostaticPressure(Nothing)
        newB.ViewChanges = ViewChanges

        newB.FluidDensity = FluidDensity.DeepCopy
        newB.FreeSurfacePoint = FreeSurfacePoint.DeepCopy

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
            Return "hydrostatic pressure"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "hydrostaticpressure"
        End Get
    End Property

    ''' <summary>
    ''' Pressure is density times the dot product of gravity with the offset from the free-surface
    ''' point, clamped at zero. Example: with density 1000, gravity (0, 0, -9.81) and the surface at
    ''' z = 0, a point at z = -2 gives 1000 × 19.62 = 19620. A point at z = 1 gives -9810, which is
    ''' clamped to 0, so the far side of the surface carries no load.
    ''' </summary>
    Private Function PressureAtPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double
        If Not GravityVector Is Nothing Then
            ' Gravity components are read from indexes 1 to 3 of the array.
            Dim p As Double = FluidDensity.NativeValueTimeless * (GravityVector(1) * (x - FreeSurfacePoint.nativeXtimeless) + GravityVector(2) * (y - FreeSurfacePoint.nativeYtimeless) + GravityVector(3) * (z - FreeSurfacePoint.nativeZtimeless))
            p = Math.Max(p, 0)
            Return p
        Else
            Return 0
        End If
    End Function

    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        ' Gravity is fetched again on each call, so a changed or removed gravity property takes
        ' effect the next time loads are applied.
        Dim gr As spGravity = model.SelectionProperties.FindByType(GetType(spGravity))
        If Not gr Is Nothing Then
            GravityVector = gr.GetVectorTimeless
        Else
            GravityVector = Nothing
        End If

        ApplyLoadsToFaces(model, equations, loadCaseId)
    End Sub

    Public Sub ApplyLoadsToFaces(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer)
        For Each f As AFace In model.NamedSelections.FacesInSelection(NamedSelection)
            Dim elem As ElementWrapper = model.Element(f.ElemID)
            ' Point faces and two- or three-node line faces are skipped, so only surface faces
            ' receive pressure.
            If elem.FaceShape(f.FaceID) = FaceShapeType.Point Or _
                elem.FaceShape(f.FaceID) = FaceShapeType.Line2 Or _
                elem.FaceShape(f.FaceID) = FaceShapeType.Line3 Then
                Continue For
            End If

            Dim temps(elem.EType) As Double
            ' Slots 1 to 3*EType hold the x, y, z force for each element node in order. Slot 0 is
            ' not read.
            Dim forces(3 * elem.EType) As Double
            Dim area As Double
            ElementMatrices.SurfaceLoad(elem, f.FaceID, forces, 0, -1, model.Is2D, area, True, AddressOf PressureAtPoint, Nothing, Nothing, Nothing)

            For i As Integer = 1 To elem.EType
                equations.ApplyLoad(elem.Node(i), PointLoad.PointLoadType.ForceX, forces((i - 1) * 3 + 1), loadCaseId)
                equations.ApplyLoad(elem.Node(i), PointLoad.PointLoadType.ForceY, forces((i - 1) * 3 + 2), loadCaseId)
                equations.ApplyLoad(elem.Node(i), PointLoad.PointLoadType.ForceZ, forces((i - 1) * 3 + 3), loadCaseId)
            Next
        Next
    End Sub

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Output exists only for the v8 format; any other version writes nothing.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            FluidDensity.WriteLimlFile(Writer, "fluiddensity")
            Writer.WriteStartElement("freesurface")
            FreeSurfacePoint.WriteLimlFile(Writer)
            Writer.WriteEndElement()
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        FluidDensity = New LoadScalar(FluidDensity, newSystem, convertValues)
        FreeSurfacePoint = New LoadVector(FreeSurfacePoint, newSystem, convertValues)

        ' Unit conversion replaces both values with newly built ones and then raises the manager
        ' flag in ViewChanges.
        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        FluidDensity.UpdateUnitSystem(system)
        FreeSurfacePoint.UpdateUnitSystem(system)
    End Sub

End Class
