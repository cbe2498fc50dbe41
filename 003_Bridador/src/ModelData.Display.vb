''' <summary>
''' What the model shows: which tree branch is active, and the default deformed view of results.
''' </summary>
Partial Friend Class ModelData

    Private _FieldVariablesActive As Boolean

    ''' <summary>
    ''' True while a result (field variable) node of the tree is active, so results are drawn as
    ''' contours rather than plain element surfaces.
    ''' </summary>
    Public ReadOnly Property FieldVariablesActive As Boolean
        Get
            Return _FieldVariablesActive
        End Get
    End Property

    Public Sub ActivateFieldVariables()
        If Not _FieldVariablesActive Then ViewChanges.HeavyGraphics = True
        _FieldVariablesActive = True
        LoadsActive = False
        _InitialConditionsActive = False
        ViewChanges.LightGraphics = True
    End Sub

    ''' <summary>
    ''' The components (mesh) node is active: no results, loads or initial conditions are
    ''' highlighted.
    ''' </summary>
    Public Sub ActivateComponentsNode()
        DeActivateAllNodes()
    End Sub

    Public Sub DeActivateAllNodes()
        If _FieldVariablesActive Then ViewChanges.HeavyGraphics = True
        _FieldVariablesActive = False
        LoadsActive = False
        _InitialConditionsActive = False
        ViewChanges.LightGraphics = True
    End Sub

    ''' <summary>
    ''' Face bounding spheres are built from node positions and offsets; callers that move or
    ''' offset elements drop them so they are rebuilt when next needed.
    ''' </summary>
    Public Sub InvalidateFaceSpheres()
        FaceSpheres = Nothing
    End Sub

    ''' <summary>
    ''' Whether elements carry electric potential dofs depends on their materials, which undo and
    ''' file reading replace; the element-level answer is computed from the material each time,
    ''' so only the cached poses and the drawing need refreshing.
    ''' </summary>
    Public Sub InvalidateHasElectrostaticBCs()
        DisplayInvalidator.InvalidatePoses()
        ViewChanges.HeavyGraphics = True
    End Sub

#Region "Default deformed view"
    ''' <summary>
    ''' The displacement results to deform the view by: displacement X, Y, Z where the results
    ''' have them (None otherwise), and their imaginary parts for complex results.
    ''' </summary>
    Public Sub DefaultDeformVariables(ByRef x As FieldVariableType, ByRef y As FieldVariableType, ByRef z As FieldVariableType,
                                      ByRef xImaginary As FieldVariableType, ByRef yImaginary As FieldVariableType, ByRef zImaginary As FieldVariableType)
        Dim group = FieldVariableGroup
        x = If(group.HasVariable(FieldVariableType.DisplacementX), FieldVariableType.DisplacementX, FieldVariableType.None)
        y = If(group.HasVariable(FieldVariableType.DisplacementY), FieldVariableType.DisplacementY, FieldVariableType.None)
        z = If(group.HasVariable(FieldVariableType.DisplacementZ), FieldVariableType.DisplacementZ, FieldVariableType.None)
        xImaginary = If(group.HasVariable(FieldVariableType.DisplacementXImaginary), FieldVariableType.DisplacementXImaginary, FieldVariableType.None)
        yImaginary = If(group.HasVariable(FieldVariableType.DisplacementYImaginary), FieldVariableType.DisplacementYImaginary, FieldVariableType.None)
        zImaginary = If(group.HasVariable(FieldVariableType.DisplacementZImaginary), FieldVariableType.DisplacementZImaginary, FieldVariableType.None)
    End Sub

    Public Sub SetDefaultDeformVariables()
        Dim x, y, z, xi, yi, zi As FieldVariableType
        DefaultDeformVariables(x, y, z, xi, yi, zi)
        DeformXFieldVariable = x
        DeformYFieldVariable = y
        DeformZFieldVariable = z
        DeformXImaginaryFieldVariable = xi
        DeformYImaginaryFieldVariable = yi
        DeformZImaginaryFieldVariable = zi
    End Sub

    ''' <summary>
    ''' The deformation scale at which the largest displacement is drawn as a tenth of the model's
    ''' size, e.g. 0.01 mm of displacement on a 100 mm part gives 1000. 0 without displacements.
    ''' </summary>
    Public Function DefaultDeformAmplitude() As Double
        If NumNodes = 0 Then Return 0
        Dim maxDisplacement = FieldVariableGroup.MaximumDisplacement(DeformXFieldVariable, DeformYFieldVariable, DeformZFieldVariable,
                                                                     DeformXImaginaryFieldVariable, DeformYImaginaryFieldVariable, DeformZImaginaryFieldVariable)
        If maxDisplacement <= 0 OrElse Double.IsNaN(maxDisplacement) OrElse Double.IsInfinity(maxDisplacement) Then Return 0
        Dim minCorner = Mesh.Coordinates(1)
        Dim maxCorner = minCorner
        For nodeId = 2 To NumNodes
            Dim c = Mesh.Coordinates(nodeId)
            minCorner = New VectorDouble(Math.Min(minCorner.X, c.X), Math.Min(minCorner.Y, c.Y), Math.Min(minCorner.Z, c.Z))
            maxCorner = New VectorDouble(Math.Max(maxCorner.X, c.X), Math.Max(maxCorner.Y, c.Y), Math.Max(maxCorner.Z, c.Z))
        Next
        Return 0.1 * minCorner.DistanceFrom(maxCorner) / maxDisplacement
    End Function

    ''' <summary>
    ''' Works out DeformAmplitude for the current results. With applyToDeformedView, a view that is
    ''' shown deformed (factor not 0) is rescaled to it; an undeformed view stays undeformed.
    ''' </summary>
    Public Sub SetDefaultDeformAmplitude(Optional applyToDeformedView As Boolean = True)
        DeformAmplitude = DefaultDeformAmplitude()
        If applyToDeformedView AndAlso DeformFactor <> 0 Then DeformFactor = DeformAmplitude
    End Sub
#End Region

End Class
