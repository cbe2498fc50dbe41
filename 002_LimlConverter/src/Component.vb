''' <summary>
''' Holds one model component's name, display colour, material, visibility and linked geometry id.
''' Setting the colour or material flags both the heavy graphics and the manager view for refresh
''' through the ViewChanges field, while changing the linked geometry id flags only the manager. The
''' constructor can give a new component a random opaque colour, inverting it when it falls too
''' close to black.
''' </summary>
Friend Class Component

    Private ViewChanges As ViewInvalidation
    Private ManagerNodeExpanded As Boolean = True

    ''' <summary>
    ''' Use this constructor when you have no information about the color
    ''' </summary>
    ''' <param name="assignColor">True = assign a random color; False = leave it alone</param>
    Public Sub New(ByVal assignColor As Boolean)
        ' When assignColor is False nothing is set, so Color keeps its default value and no view
        ' flags are raised.
        If assignColor = True Then
            'Randomize the color.
            Dim r As Integer = CInt(Rnd() * 255.0!)
            Dim g As Integer = CInt(Rnd() * 255.0!)
            Dim b As Integer = CInt(Rnd() * 255.0!)
            'Prevent colors too close to black.
            Dim black_r As Integer = 0
            Dim black_g As Integer = 0
            Dim black_b As Integer = 0
            Dim distanceTooCloseToBlack As Double
            distanceTooCloseToBlack = Math.Sqrt(Math.Pow(r - black_r, 2) + Math.Pow(g - black_g, 2) + Math.Pow(b - black_b, 2))
            ' Colours within distance 100 of the reference (0,0,0) have each channel inverted.
            ' For example (10,20,30) lies about 37 away and becomes (245,235,225).
            If distanceTooCloseToBlack < 100 Then
                r = 255 - r
                g = 255 - g
                b = 255 - b
            End If
            Me.Color = Drawing.Color.FromArgb(r, g, b)
        End If
    End Sub

    Private _Name As String
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(value As String)
            Me._Name = value
        End Set
    End Property

    Private _Color As Drawing.Color
    Public Property Color() As Drawing.Color
        Get
            Return Me._Color
        End Get
        Set(ByVal value As Drawing.Color)
            ViewChanges.HeavyGraphics = True
            ViewChanges.Manager = True
            ' Alpha is always forced to 255, so a colour built from a bare RGB integer such as
            ' FromArgb(&H999999), whose alpha byte is 0, is stored fully opaque as (153,153,153).
            Me._Color = Drawing.Color.FromArgb(255, CInt(value.R), CInt(value.G), CInt(value.B))

            Dim aSpecularColor As Drawing.Color = Drawing.Color.FromArgb(255, 160, 160, 160)
            Dim aDiffuseColor As Drawing.Color = Drawing.Color.FromArgb(255, 204, 204, 204)

            Dim mainMaterialColor As Drawing.Color = Drawing.Color.FromArgb(255, _
                Math.Min(CInt(Me._Color.R) * aSpecularColor.R \ 256 + CInt(Me._Color.R) * aDiffuseColor.R \ 256, 255), _
                Math.Min(CInt(Me._Color.G) * aSpecularColor.G \ 256 + CInt(Me._Color.G) * aDiffuseColor.G \ 256, 255), _
                Math.Min(CInt(Me._Color.B) * aSpecularColor.B \ 256 + CInt(Me._Color.B) * aDiffuseColor.B \ 256, 255))
            If mainMaterialColor.ToArgb = Drawing.Color.Fuchsia.ToArgb Then
                mainMaterialColor = Drawing.Color.FromArgb(255, 255, 0, 254)
            End If
        End Set
    End Property

    Private _Material As MaterialProperties
    Public Property Material() As MaterialProperties
        Get
            Return Me._Material
        End Get
        Set(ByVal value As MaterialProperties)
            ViewChanges.HeavyGraphics = True
            ViewChanges.Manager = True
            Me._Material = value
        End Set
    End Property

    Private _Visible As Boolean = True
    Public ReadOnly Property Visible() As Boolean
        Get
            Return Me._Visible
        End Get
    End Property

    Private _LinkedGeomId As Integer
    Public Property LinkedGeomId() As Integer
        Get
            Return Me._LinkedGeomId
        End Get
        Set(value As Integer)
            ' Unlike the colour and material setters, this flags only the manager view and does
            ' not request a heavy graphics refresh.
            ViewChanges.Manager = True
            Me._LinkedGeomId = value
        End Set
    End Property

End Class
