' Describes a spherical zone of finer meshing by a center, a radius and a maximum element size,
' each held as a ValueWithUnit so it follows unit-system changes. Instances come from the default
' constructor, from a refinesphere XML element, from an SI-valued location, or by deep copy;
' WriteLimlFile writes the same attribute names the XML constructor reads. PointsForMesher turns
' the zone into a lattice of RefinePoint values, and Render draws an outline circle plus a center
' symbol. The ViewChanges flags are raised by loading, editing, unit conversion and suppress
' toggles, reported through the two DoesItNeed methods, and cleared by ManagerTreeNode and Render.
Imports Bridador.CommonCode
Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Xml
Imports System.Xml.XPath

''' <summary>
''' Defines a spherical region to be refined, as meshing zone around a point
''' </summary>
Friend Class RefinementSphere
    Implements IRefinement

    'All the things to be refined .e.g by pts (x,y,z) radius, maxsize
    Public Shared ReadOnly DisplayName As String = "point refinement"

    ''' <summary>
    ''' The five values are ReadOnly, so they can be replaced only inside constructors; elsewhere
    ''' they change in place through their own methods.
    ''' </summary>
    Public ReadOnly X As ValueWithUnit
    Public ReadOnly Y As ValueWithUnit
    Public ReadOnly Z As ValueWithUnit
    Public ReadOnly Radius As ValueWithUnit
    Public ReadOnly MaxSize As ValueWithUnit

    Public Sub New()
        X = New ValueWithUnit(QuantityType.First)
        Y = New ValueWithUnit(QuantityType.First)
        Z = New ValueWithUnit(QuantityType.First)
        Radius = New ValueWithUnit(QuantityType.First)
        MaxSize = New ValueWithUnit(QuantityType.First)
    End Sub

    ''' <summary>
    ''' Each value is deep copied, so editing the copy never touches the source; ViewChanges is not
    ''' copied.
    ''' </summary>
    Private Sub New(source As RefinementSphere)
        X = source.X.DeepCopy
        Y = source.Y.DeepCopy
        Z = source.Z.DeepCopy
        Radius = source.Radius.DeepCopy
        MaxSize = source.MaxSize.DeepCopy
        _Suppressed = source._Suppressed
    End Sub

    ''' <summary>
    ''' Reads from the element the iterator is currently on; attributes are looked up by name, so
    ''' their order in the file does not matter, and the graphics flag is raised so the loaded zone
    ''' gets drawn.
    ''' </summary>
    Public Sub New(xpiter As XPathNodeIterator)
        Me.New()
        MaxSize.FromLimlFileString(xpiter.Current.GetAttribute("maxsize", ""))
        X.FromLimlFileString(xpiter.Current.GetAttribute("x", ""))
        Y.FromLimlFileString(xpiter.Current.GetAttribute("y", ""))
        Z.FromLimlFileString(xpiter.Current.GetAttribute("z", ""))
        Radius.FromLimlFileString(xpiter.Current.GetAttribute("radius", ""))
        _Suppressed = WordToBool(xpiter.Current.GetAttribute("suppressed", ""))
        ViewChanges.LightGraphics = True
    End Sub

    Public Sub New(location As VectorDouble, radius As Double, maxSize As Double)
        ' VB names are case-insensitive, so radius and maxSize here are the parameters and Me. is
        ' needed to reach the fields; all five values made by Me.New() are replaced with SI-unit
        ' values.
        Me.New()
        X = New ValueWithUnit(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True)(QuantityType.First), location.X)
        Y = New ValueWithUnit(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True)(QuantityType.First), location.Y)
        Z = New ValueWithUnit(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True)(QuantityType.First), location.Z)
        Me.Radius = New ValueWithUnit(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True)(QuantityType.First), radius)
        Me.MaxSize = New ValueWithUnit(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True)(QuantityType.First), maxSize)
    End Sub

    Public Function DeepCopy() As IRefinement Implements IRefinement.DeepCopy
        Return New RefinementSphere(Me)
    End Function

    Public Function ManagerTreeNode(geometry As GeometryCad, meshParameters As MesherParameters, afterChange As DelegateParameterlessSub) As TreeNode Implements IRefinement.ManagerTreeNode

        Dim node As New ManagerCustomTreeNode(DisplayName, New MeshRefinementOperations(Me, geometry, meshParameters, afterChange), "")
        SelectionPropertyHelper.ShowSuppressState(node, _Suppressed)
        ' The tree node has just been rebuilt, so the manager is current.
        ViewChanges.Manager = False
        Return node
    End Function

    Public Function EditUI() As Boolean Implements IRefinement.EditUI

        ' Each value hands out its edit control, the input box edits those controls, and only on
        ' confirmation are the values read back from them, so a cancelled box changes nothing.
        Dim xLoadComponent = X.GetEditControlFormula
        Dim yLoadComponent = Y.GetEditControlFormula
        Dim zLoadComponent = Z.GetEditControlFormula
        Dim radiusLoadComponent = Radius.GetEditControlFormula
        Dim maxSizeLoadComponent = MaxSize.GetEditControlFormula

        Dim inputValue = CustomInputBox(DisplayName, Nothing,
                                        "X", xLoadComponent, Nothing,
                                        "Y", yLoadComponent, Nothing,
                                        "Z", zLoadComponent, Nothing,
                                        "Radius", radiusLoadComponent, Nothing,
                                        "Maximum element size", maxSizeLoadComponent, Nothing)

        If inputValue IsNot Nothing Then
            X.UpdateFromControl(xLoadComponent, False)
            Y.UpdateFromControl(yLoadComponent, False)
            Z.UpdateFromControl(zLoadComponent, False)
            Radius.UpdateFromControl(radiusLoadComponent, False)
            MaxSize.UpdateFromControl(maxSizeLoadComponent, False)
            ViewChanges.LightGraphics = True
            Return True
        End If
        Return False
    End Function

    Public Sub WriteLimlFile(ByRef Writer As XmlWriter) Implements IRefinement.WriteLimlFile
        Writer.WriteStartElement("refinesphere")
        ' The suppressed attribute is written only when true, so unsuppressed zones carry no such
        ' attribute.
        If _Suppressed Then
            Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
        End If
        Writer.WriteAttributeString("maxsize", "", MaxSize.ToString)
        Writer.WriteAttributeString("x", "", X.ToString)
        Writer.WriteAttributeString("y", "", Y.ToString)
        Writer.WriteAttributeString("z", "", Z.ToString)
        Writer.WriteAttributeString("radius", "", Radius.ToString)
        Writer.WriteEndElement()
    End Sub

    Public Function RequiresTriangulation() As Boolean Implements IRefinement.RequiresTriangulation
        Return False
    End Function

    Public Property CenterNative As VectorDouble
        Get
            Return New VectorDouble(X.NativeValue, Y.NativeValue, Z.NativeValue)
        End Get
        Set(value As VectorDouble)
            X.NativeValue = value.X
            Y.NativeValue = value.Y
            Z.NativeValue = value.Z
        End Set
    End Property

    ''' <summary>
    ''' Builds refinement points 
    ''' </summary>
    ''' <param name="triangulation"></param>
    ''' <returns></returns>
    Public Function PointsForMesher(triangulation As GeometryTriangulation) As List(Of RefinePoint) Implements IRefinement.PointsForMesher
        Dim results As New List(Of RefinePoint)
        If Not Suppressed Then
            Dim radiusValue As Double = Me.Radius.NativeValue
            Dim maxSizeValue As Double = Me.MaxSize.NativeValue
            Dim offset As VectorDouble = CenterNative
            ' Rejects non-positive sizes and a radius of 80 or more element sizes; the cap bounds
            ' the triple loop, since at a ratio of 79 each axis takes about 253 steps. AndAlso
            ' means the division runs only when both sizes are positive.
            If radiusValue > 0.0 And maxSizeValue > 0.0 AndAlso radiusValue / maxSizeValue < 80 Then
                'An odd number of points and spacing
                Dim step1 = maxSizeValue / 1.6 '1.6^3=4.1
                For px = -radiusValue To radiusValue Step step1
                    For py = -radiusValue To radiusValue Step step1
                        For pz = -radiusValue To radiusValue Step step1
                            Dim ptz = New VectorDouble(px, py, pz)
                            ' Comparing squared lengths avoids a square root; points exactly on
                            ' the surface are kept.
                            If ptz.MagnitudeSquared <= radiusValue ^ 2.0 Then
                                ' Lattice points are built around the origin and shifted to the
                                ' center, each carrying the same maximum size.
                                results.Add(New RefinePoint(ptz.Plus(offset), maxSizeValue))
                            End If
                        Next
                    Next
                Next
            Else
                ' After the message the method still returns the empty list.
                MsgBox("Error in " & DisplayName & ". The ratio of radius to maximum element size must be between 0 and 80.")
            End If
        End If
        Return results
    End Function


    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements IRefinement.ChangeUnits
        X.ChangeUnits(newSystem, convertValues)
        Y.ChangeUnits(newSystem, convertValues)
        Z.ChangeUnits(newSystem, convertValues)
        Radius.ChangeUnits(newSystem, convertValues)
        MaxSize.ChangeUnits(newSystem, convertValues)
        ' Converted values change what is drawn, so graphics are flagged; UpdateUnitSystem below
        ' does not raise the flag.
        ViewChanges.LightGraphics = True
    End Sub

    Public Sub UpdateUnitSystem(system As UnitSystem) Implements IRefinement.UpdateUnitSystem
        X.UpdateUnitSystem(system)
        Y.UpdateUnitSystem(system)
        Z.UpdateUnitSystem(system)
        Radius.UpdateUnitSystem(system)
        MaxSize.UpdateUnitSystem(system)
    End Sub

    Public Property Suppressed As Boolean Implements IRefinement.Suppressed
        Get
            Return _Suppressed
        End Get
        Set(value As Boolean)
            ' Flags are raised only on an actual change, so setting the same value again triggers
            ' no redraw or manager refresh.
            If value <> _Suppressed Then
                ViewChanges.Manager = True
                ViewChanges.LightGraphics = True
            End If

            _Suppressed = value
        End Set
    End Property
    Private _Suppressed As Boolean

    Private ViewChanges As ViewInvalidation

    Public Function DoesItNeedToRefreshManager() As Boolean Implements IRefinement.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements IRefinement.DoesItNeedToRenderGraphics
        Return ViewChanges.LightGraphics
    End Function

    ''' <summary>
    ''' Renders a highly flattened spheroid
    ''' </summary>
    ''' <param name="Display">SliDXWindow display parameters and functions (e.g. perspective flag and functions)</param>
    ''' <remarks></remarks>
    Public Sub Render(geometry As GeometryCad, ByRef Display As ViewSettings, slimDXDevice As Device, offset As VectorDouble) Implements IRefinement.Render
        ' A zero zoom factor would collapse the outline radius to zero, so drawing is skipped.
        If Not Suppressed And Not Display.ZoomFactor = 0 Then
            Dim centerPoint As VectorDouble = New VectorDouble(X.NativeValue, Y.NativeValue, Z.NativeValue)
            centerPoint = centerPoint.Plus(offset)
            Dim center As Vector3 = centerPoint.ToVector3  'Looks fine bu may need coordinate systems!

            'render flattened spheroid around mesh region
            Dim centerProject As Vector3 = Display.ProjectPoint(center)

            'show the outline in the XY plane
            Dim outlineVertexArray(79) As SlimDXCommon.VertexPositionColor2
            ' The 80-slot array holds 40 segments as vertex pairs for the LineList; the circle is
            ' built in projected coordinates around the projected center, with the radius scaled
            ' by zoom and common scale factor.
            Dim outlineSize As Integer = 0
            SlimDXCommon.MakeBigCircle(outlineVertexArray,
                                       outlineSize,
                                       centerProject.X,
                                       centerProject.Y,
                                       centerProject.Z,
                                       Radius.NativeValue * Display.ZoomFactor * Display.CommonScaleFactor,
                                       40)
            Dim outlinevertexes As New List(Of SlimDXCommon.VertexPositionColor2)
            ' vertex is a copy of each array element, so the edits below go into the list, not the
            ' array; setting Z to the center's projected depth before unprojecting puts the whole
            ' outline at that depth.
            For Each vertex In outlineVertexArray
                vertex.Position.Z = centerProject.Z
                vertex.Position = Display.UnProjectPoint(vertex.Position)

                vertex.Color = &HFF000088
                outlinevertexes.Add(vertex)
            Next

            Dim vertexBuffer As New VertexBufferWrapper(slimDXDevice, PrimitiveType.LineList, outlinevertexes.ToArray, False)
            vertexBuffer.Render(True, False)

            'draw a symbol at the center of refinement
            Dim sphereArray(95) As SlimDXCommon.VertexPositionNormalColor2
            ' The 96 vertices form 32 triangles for the TriangleList; unlike the outline, each is
            ' offset by the world-space center after the display scales it.
            Dim sphereSize As Integer = 0
            SlimDXCommon.MakeSphere(sphereArray, sphereSize)
            For i As Integer = 0 To 95
                Display.ScaleSymbolToScreen(sphereArray(i).position, 3)
                sphereArray(i).position += center
                sphereArray(i).color = &HFF000088
            Next
            vertexBuffer = New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, sphereArray, False)
            vertexBuffer.Render(True, False)
        End If
        ' Cleared on every call, including when suppression or zero zoom skipped drawing.
        ViewChanges.LightGraphics = False 'and graphics are current
    End Sub

    Public Sub Activate(geometry As GeometryCad) Implements IRefinement.Activate
        'do nothing
    End Sub
End Class

''' <summary>
''' Defined position for mesher to refine
''' </summary>
Friend Structure RefinePoint
    ''' <summary>
    ''' Position is absolute, since PointsForMesher adds the zone center, and maxSize is the element
    ''' size requested there.
    ''' </summary>
    Public Position As VectorDouble
    Public maxSize As Double

    Public Sub New(position As VectorDouble, maxSize As Double)
        Me.Position = position
        Me.maxSize = maxSize
    End Sub
End Structure
