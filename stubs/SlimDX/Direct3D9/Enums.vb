' Stand-in for the SlimDX.Direct3D9 enumerations (the SlimDX library is not to be had here).
' Only the values that are passed around are held; the stand-in device draws nothing, so the
' values carry no meaning beyond telling one option from another.

Namespace Direct3D9

    Public Enum PrimitiveType
        PointList = 1
        LineList = 2
        TriangleList = 4
    End Enum

    Public Enum RenderState
        ZEnable
        CullMode
        PointSize
    End Enum

    Public Enum Cull
        None = 1
        Clockwise = 2
    End Enum

    Public Enum TransformState
        View
        Projection
        World
    End Enum

    Public Enum Format
        A8R8G8B8
    End Enum

    Public Enum Pool
        [Default]
        Managed
    End Enum

    <Flags>
    Public Enum Usage
        None = 0
        [WriteOnly] = 8
    End Enum

    <Flags>
    Public Enum LockFlags
        None = 0
    End Enum

    ''' <summary>
    ''' The parts of each vertex in a vertex buffer.
    ''' </summary>
    <Flags>
    Public Enum VertexFormat
        None = 0
        Position = 2
        Normal = 16
        Diffuse = 64
        Texture1 = 256
    End Enum

    Public Enum DeviceType
        Hardware = 1
        Reference = 2
    End Enum

    <Flags>
    Public Enum CreateFlags
        None = 0
        SoftwareVertexProcessing = 32
        HardwareVertexProcessing = 64
    End Enum

    <Flags>
    Public Enum ClearFlags
        None = 0
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum LightType
        Point = 1
        Directional = 3
    End Enum

End Namespace
