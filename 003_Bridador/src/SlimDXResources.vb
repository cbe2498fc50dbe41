' Holds the program's shared Direct3D resources: the Direct3D object, seven vertex buffer
' wrappers, the contour plot texture arrays, and fixed textures for fonts, markers and the title
' block. Callers reach one shared instance through GetInstance and read or assign its fields and
' properties. Each buffer property disposes the wrapper it holds before storing a new one. The
' font properties choose black or white glyph textures from the brightness of BackgroundColor.
' Dispose releases every non-null resource and clears the shared instance, so the next GetInstance
' call builds a new, empty object.
Imports SlimDX
Imports SlimDX.Direct3D9
Imports System.Runtime.InteropServices

Friend Class SlimDXResources
    Implements IDisposable

#Region " Singleton stuff "
    ''' <summary>
    ''' Shared slot for the single instance; Dispose sets it back to Nothing.
    ''' </summary>
    Private Shared Instance As SlimDXResources
    Public Shared Function GetInstance() As SlimDXResources
        ' The first call, or the first call after Dispose, creates the instance. Later calls
        ' return that same object.
        If Instance Is Nothing Then Instance = New SlimDXResources()
        Return Instance
    End Function
#End Region

    Public Direct3DObject As Direct3D
    '2 arrays for textures
    Public FirstVertexInTexture() As Integer
    ''' <summary>
    ''' Dispose releases each non-null texture in this array. The integer array beside it holds no
    ''' resource and is left as it is.
    ''' </summary>
    Public ContourPlotTextures() As Texture

    'arrays for beam textures.
    Public FirstVertexInTextureBeams() As Integer
    ''' <summary>
    ''' Dispose handles this array in the same way as ContourPlotTextures.
    ''' </summary>
    Public ContourPlotTexturesBeams() As Texture


    ''' <summary>
    ''' These backing fields are set through the properties below, which dispose the old wrapper
    ''' first. Writing a field directly skips that step.
    ''' </summary>
    Private _VB_Mesh As VertexBufferWrapper
    Private _VB_UndeformedMesh As VertexBufferWrapper
    Private _VB_Surfaces As VertexBufferWrapper
    Private _VB_SurfacesBeams As VertexBufferWrapper
    Private _VB_NodeDots As VertexBufferWrapper
    Private _VB_NodeDotsUnused As VertexBufferWrapper
    Public NodeDotsMaxModelArea As Double
    Private _VB_Selected2DSurfaces As VertexBufferWrapper
    Public Tex_FontBlack As Texture 'The texture with all the characters in it
    Public Tex_FontBoldBlack As Texture
    Public Tex_FontWhite As Texture 'The texture with all the characters in it White
    Public Tex_FontBoldWhite As Texture 'The texture with all the characters in it White
    Public Tex_SelectedNode As Texture
    Public Tex_NodeHighlight As Texture
    Public Tex_CenterOfRotationDot As Texture
    Public Tex_NodeDotGraph As Texture
    Public Tex_ElementError As Texture
    Public Tex_PointDot As Texture
    Public Tex_LineDot As Texture
    Public Tex_Contact_Master As Texture
    Public Tex_Contact_Slave As Texture
    Public Tex_TitleBlock As Texture
    Public TitleBlockKey As String
    Public TitleBlockSize As Size
    Public BackgroundColor As Color4

    ''' <summary>
    ''' Takes a weighted sum of the channels, with green counting most, and compares it with half
    ''' brightness. For example, (0.2, 0.3, 0.4) gives (59.8 + 176.1 + 45.6) / 1000 = 0.2815, which
    ''' is below 0.5, so the background counts as dark.
    ''' </summary>
    Private Function BackgroundIsDark() As Boolean
        Return (BackgroundColor.Red * 299 + BackgroundColor.Green * 587 + BackgroundColor.Blue * 114) / 1000 < 0.5
    End Function
    ''' <summary>
    ''' Returns the white font texture on a dark background and the black one otherwise, so text
    ''' stays readable. The result is worked out again on each read, so a change to BackgroundColor
    ''' takes effect at once.
    ''' </summary>
    Public ReadOnly Property Texture_Font As Texture
        Get
            If BackgroundIsDark() Then Texture_Font = Tex_FontWhite Else Texture_Font = Tex_FontBlack
        End Get
    End Property
    ''' <summary>
    ''' Makes the same light-or-dark choice as Texture_Font, but between the bold font textures.
    ''' </summary>
    Public ReadOnly Property Texture_FontBold As Texture
        Get
            If BackgroundIsDark() Then Texture_FontBold = Tex_FontBoldWhite Else Texture_FontBold = Tex_FontBoldBlack
        End Get
    End Property

    ''' <summary>
    ''' The setter disposes the wrapper held so far before storing the new value. Assigning Nothing
    ''' releases the buffer and leaves the property empty. The other buffer properties follow this
    ''' same pattern.
    ''' </summary>
    Public Property VB_Mesh As VertexBufferWrapper
        Get
            Return _VB_Mesh
        End Get
        Set(value As VertexBufferWrapper)
            If Not _VB_Mesh Is Nothing Then
                _VB_Mesh.Dispose()
            End If
            _VB_Mesh = value
        End Set
    End Property

    Public Property VB_UndeformedMesh As VertexBufferWrapper
        Get
            Return _VB_UndeformedMesh
        End Get
        Set(value As VertexBufferWrapper)
            If Not _VB_UndeformedMesh Is Nothing Then
                _VB_UndeformedMesh.Dispose()
            End If
            _VB_UndeformedMesh = value
        End Set
    End Property

    Public Property VB_Surfaces As VertexBufferWrapper
        Get
            Return _VB_Surfaces
        End Get
        Set(value As VertexBufferWrapper)
            If Not _VB_Surfaces Is Nothing Then
                _VB_Surfaces.Dispose()
            End If
            _VB_Surfaces = value
        End Set
    End Property

    Public Property VB_SurfacesBeams As VertexBufferWrapper
        Get
            Return _VB_SurfacesBeams
        End Get
        Set(value As VertexBufferWrapper)
            If Not _VB_SurfacesBeams Is Nothing Then
                _VB_SurfacesBeams.Dispose()
            End If
            _VB_SurfacesBeams = value
        End Set
    End Property


    Public Property VB_NodeDots As VertexBufferWrapper
        Get
            Return _VB_NodeDots
        End Get
        Set(value As VertexBufferWrapper)
            If Not _VB_NodeDots Is Nothing Then
                _VB_NodeDots.Dispose()
            End If
            _VB_NodeDots = value
        End Set
    End Property

    Public Property VB_NodeDotsUnused As VertexBufferWrapper
        Get
            Return _VB_NodeDotsUnused
        End Get
        Set(value As VertexBufferWrapper)
            If Not _VB_NodeDotsUnused Is Nothing Then
                _VB_NodeDotsUnused.Dispose()
            End If
            _VB_NodeDotsUnused = value
        End Set
    End Property
    Public Property VB_Selected2DSurfaces As VertexBufferWrapper
        Get
            Return _VB_Selected2DSurfaces
        End Get
        Set(value As VertexBufferWrapper)
            If Not _VB_Selected2DSurfaces Is Nothing Then
                _VB_Selected2DSurfaces.Dispose()
            End If
            _VB_Selected2DSurfaces = value
        End Set
    End Property

    ''' <summary>
    ''' Releases the buffer wrappers first, then the contour and fixed textures, and the Direct3D
    ''' object last. Every field is checked for Nothing first, so resources that were never created
    ''' are skipped.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _VB_Mesh Is Nothing Then _VB_Mesh.Dispose()
        If Not _VB_UndeformedMesh Is Nothing Then _VB_UndeformedMesh.Dispose()
        If Not _VB_Surfaces Is Nothing Then _VB_Surfaces.Dispose()
        If Not _VB_SurfacesBeams Is Nothing Then _VB_SurfacesBeams.Dispose()
        If Not _VB_NodeDots Is Nothing Then _VB_NodeDots.Dispose()
        If Not _VB_NodeDotsUnused Is Nothing Then _VB_NodeDotsUnused.Dispose()
        If Not _VB_Selected2DSurfaces Is Nothing Then _VB_Selected2DSurfaces.Dispose()

        ' The array itself, or any slot in it, may be Nothing, and both cases are skipped.
        If Not ContourPlotTextures Is Nothing Then
            For Each tex As Texture In ContourPlotTextures
                If Not tex Is Nothing Then tex.Dispose()
            Next
        End If
        If Not ContourPlotTexturesBeams Is Nothing Then
            For Each tex As Texture In ContourPlotTexturesBeams
                If Not tex Is Nothing Then tex.Dispose()
            Next
        End If
        ' The fields are disposed but not cleared. The object therefore must not be used again
        ' after this call, as the closing comment also notes.
        If Not Tex_FontBlack Is Nothing Then Tex_FontBlack.Dispose()
        If Not Tex_FontBoldBlack Is Nothing Then Tex_FontBoldBlack.Dispose()
        If Not Tex_FontWhite Is Nothing Then Tex_FontWhite.Dispose()
        If Not Tex_FontBoldWhite Is Nothing Then Tex_FontBoldWhite.Dispose()
        If Not Tex_SelectedNode Is Nothing Then Tex_SelectedNode.Dispose()
        If Not Tex_NodeHighlight Is Nothing Then Tex_NodeHighlight.Dispose()
        If Not Tex_CenterOfRotationDot Is Nothing Then Tex_CenterOfRotationDot.Dispose()
        If Not Tex_NodeDotGraph Is Nothing Then Tex_NodeDotGraph.Dispose()
        If Not Tex_ElementError Is Nothing Then Tex_ElementError.Dispose()
        If Not Tex_PointDot Is Nothing Then Tex_PointDot.Dispose()
        If Not Tex_LineDot Is Nothing Then Tex_LineDot.Dispose()
        If Not Tex_Contact_Master Is Nothing Then Tex_Contact_Master.Dispose()
        If Not Tex_Contact_Slave Is Nothing Then Tex_Contact_Slave.Dispose()
        If Not Tex_TitleBlock Is Nothing Then Tex_TitleBlock.Dispose()
        ' The Direct3D object is released only after all buffers and textures have been disposed.
        If Not Direct3DObject Is Nothing Then Direct3DObject.Dispose()

        'Can't use this object again. Create a new one instead.
        Instance = Nothing
    End Sub


End Class
