' Places one image file as a rectangle on a plane through the origin that is normal to the X, Y or
' Z axis, and draws it as a textured quad behind the model. The pixel size of the image, the scale
' mode and length, and two in-plane offsets set where the rectangle's four world corners lie.
' These corners feed both bounding-point queries and the vertex buffer. Pixels are cached as raw
' 32-bit ARGB bytes. Changing the plane or accepting the edit dialog clears that cache, and
' RenderGraphics reloads the file on demand. A per-picture flag tells the owning collection that
' its tree node is out of date until ManagerTreeNode rebuilds it. Settings round-trip through an
' "image" XML element.
Imports System.Xml

Class BackgroundPicture
  Private AbsolutePathFileName As String
  Private PlaneNormal As AxisType
  ''' <summary>
  ''' With Width or Height, ScaleLength is the world length of that image side; with Pixel it is the
  ''' world length of one pixel.
  ''' </summary>
  Private ScaleReference As SizeRefType
  Private ScaleLength As New ValueWithUnit(QuantityType.First)
  Private OffsetHorizontal As New ValueWithUnit(QuantityType.First)
  Private OffsetVertical As New ValueWithUnit(QuantityType.First)
  Private _Visible As Boolean = True

  ''' <summary>
  ''' Nothing means the pixels must be read again from the file before the next draw.
  ''' </summary>
  Private TexByteArray As Byte() = Nothing
  Private FileAccessError As Boolean

  Private ViewChanges As ViewInvalidation
  Private WidthPixels As Integer
  Private HeightPixels As Integer

  ''' <summary>
  ''' The file is not read here, so the pixel sizes stay 0 and FindCorners yields no corners until
  ''' the first render loads it.
  ''' </summary>
  Public Sub New(ByVal fileName As String)
    AbsolutePathFileName = fileName
    PlaneNormal = AxisType.Z
    ScaleReference = SizeRefType.Pixel
    ScaleLength.NativeValue = 1
  End Sub

  Public Sub New(ByVal xpiter As XPath.XPathNodeIterator, ByVal referencePath As String)
    ' The stored file name is taken relative to referencePath; WriteLimlFile relativizes it again
    ' on save.
    AbsolutePathFileName = IO.Path.Combine(referencePath, xpiter.Current.GetAttribute("filename", ""))
    If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("plane", "")) Then
      PlaneNormal = CType(CommonUtilities.ValInt(xpiter.Current.GetAttribute("plane", "")), AxisType)
    Else
      PlaneNormal = AxisType.Z
    End If
    If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("sizedimension", "")) Then
      ScaleReference = CType(CommonUtilities.ValInt(xpiter.Current.GetAttribute("sizedimension", "")), SizeRefType)
    Else
      ScaleReference = SizeRefType.Pixel
    End If
    If Not String.IsNullOrEmpty(xpiter.Current.GetAttribute("size", "")) Then
      ScaleLength.FromLimlFileString(xpiter.Current.GetAttribute("size", ""))
    Else
      ScaleLength.NativeValue = 1
    End If

    OffsetHorizontal.FromLimlFileString(xpiter.Current.GetAttribute("offseth", ""))
    OffsetVertical.FromLimlFileString(xpiter.Current.GetAttribute("offsetv", ""))

    ' Loading at once makes the pixel dimensions, and so the bounding points, available straight
    ' after a file is opened.
    LoadImage()

  End Sub

  Public Property Visible As Boolean
    Get
      Return _Visible
    End Get
    Set(value As Boolean)
      _Visible = value
    End Set
  End Property

  Private Sub New()
    'this is for deep-copy
  End Sub

  Public Function DeepCopy() As BackgroundPicture
    Dim otherBp As New BackgroundPicture()
    otherBp.AbsolutePathFileName = AbsolutePathFileName
    otherBp.FileAccessError = FileAccessError

    ' The null-conditional keeps an unloaded cache as Nothing, and Clone gives the copy its own
    ' byte array.
    otherBp.TexByteArray = CType(Me.TexByteArray?.Clone, Byte())
    otherBp.WidthPixels = WidthPixels
    otherBp.HeightPixels = HeightPixels

    otherBp.PlaneNormal = PlaneNormal
    otherBp.ScaleReference = ScaleReference
    otherBp.ScaleLength = ScaleLength.DeepCopy()
    otherBp.OffsetHorizontal = OffsetHorizontal.DeepCopy
    otherBp.OffsetVertical = OffsetVertical.DeepCopy

    otherBp._Visible = _Visible

    Return otherBp
  End Function

  Public Function ManagerTreeNode(ByVal container As BackgroundPictureCollection) As TreeNode
    Dim entry As String = System.IO.Path.GetFileName(AbsolutePathFileName) + " <" + CommonCode.AxisName(PlaneNormal) + ">"
    Dim TreeNode As New ManagerCustomTreeNode(entry, New BackgroundPictureOperations(container, Me), 18, "")
    If FileAccessError = True Then
      TreeNode.ReportError("File not found: " + AbsolutePathFileName, ErrorSeverity.Fatal)
    End If
    ' Clearing the flag here is how the collection learns that this picture's node has been
    ' rebuilt.
    ViewChanges.Manager = False
    Return TreeNode
  End Function

  Public Function DoesItNeedToRefreshManager() As Boolean
    Return ViewChanges.Manager
  End Function

  Private Property Plane As AxisType
    Get
      Return PlaneNormal
    End Get
    Set(value As AxisType)
      ' The cache is dropped and the tree is flagged only when the plane really changes.
      If PlaneNormal <> value Then
        TexByteArray = Nothing
        ViewChanges.Manager = True
      End If
      PlaneNormal = value
    End Set
  End Property

  ''' <summary>
  ''' Corners start in pixel units on the chosen plane, then get scaled, then shifted. Example on Z:
  ''' a 200x100 image with Width reference and length 10 scales by 10/200 = 0.05, giving (0,0,0),
  ''' (10,0,0), (10,5,0), (0,5,0); a horizontal offset of 2 moves every X by 2.
  ''' </summary>
  Private Function FindCorners() As VectorDouble()
    If WidthPixels = 0 Or HeightPixels = 0 Then Return {}
    Dim BBoxCorners(-1 + 4) As VectorDouble

    ' On the X plane the image width runs along Z and its height along Y; on the Y plane the width
    ' runs along X and the height along Z.
    Select Case PlaneNormal
      Case AxisType.X
        BBoxCorners(0).X = 0
        BBoxCorners(0).Y = 0
        BBoxCorners(0).Z = WidthPixels
        BBoxCorners(1).X = 0
        BBoxCorners(1).Y = 0
        BBoxCorners(1).Z = 0
        BBoxCorners(2).X = 0
        BBoxCorners(2).Y = HeightPixels
        BBoxCorners(2).Z = 0
        BBoxCorners(3).X = 0
        BBoxCorners(3).Y = HeightPixels
        BBoxCorners(3).Z = WidthPixels
      Case AxisType.Y
        BBoxCorners(0).X = 0
        BBoxCorners(0).Y = 0
        BBoxCorners(0).Z = HeightPixels
        BBoxCorners(1).X = WidthPixels
        BBoxCorners(1).Y = 0
        BBoxCorners(1).Z = HeightPixels
        BBoxCorners(2).X = WidthPixels
        BBoxCorners(2).Y = 0
        BBoxCorners(2).Z = 0
        BBoxCorners(3).X = 0
        BBoxCorners(3).Y = 0
        BBoxCorners(3).Z = 0
      Case AxisType.Z
        BBoxCorners(0).X = 0
        BBoxCorners(0).Y = 0
        BBoxCorners(0).Z = 0
        BBoxCorners(1).X = WidthPixels
        BBoxCorners(1).Y = 0
        BBoxCorners(1).Z = 0
        BBoxCorners(2).X = WidthPixels
        BBoxCorners(2).Y = HeightPixels
        BBoxCorners(2).Z = 0
        BBoxCorners(3).X = 0
        BBoxCorners(3).Y = HeightPixels
        BBoxCorners(3).Z = 0
    End Select

    For index As Integer = 0 To 3
      ' One factor multiplies all three coordinates, so the coordinate normal to the plane stays
      ' 0.
      Select Case ScaleReference
        Case SizeRefType.Width
          BBoxCorners(index).X *= ScaleLength.NativeValue / WidthPixels
          BBoxCorners(index).Y *= ScaleLength.NativeValue / WidthPixels
          BBoxCorners(index).Z *= ScaleLength.NativeValue / WidthPixels
        Case SizeRefType.Height
          BBoxCorners(index).X *= ScaleLength.NativeValue / HeightPixels
          BBoxCorners(index).Y *= ScaleLength.NativeValue / HeightPixels
          BBoxCorners(index).Z *= ScaleLength.NativeValue / HeightPixels
        Case SizeRefType.Pixel
          BBoxCorners(index).X *= ScaleLength.NativeValue
          BBoxCorners(index).Y *= ScaleLength.NativeValue
          BBoxCorners(index).Z *= ScaleLength.NativeValue
      End Select
    Next

    ' The offsets act along the same in-plane axes as width and height, with the sign shown per
    ' plane.
    For index As Integer = 0 To 3
      Select Case PlaneNormal
        Case AxisType.X
          BBoxCorners(index).Z -= OffsetHorizontal.NativeValue
          BBoxCorners(index).Y += OffsetVertical.NativeValue
        Case AxisType.Y
          BBoxCorners(index).X += OffsetHorizontal.NativeValue
          BBoxCorners(index).Z -= OffsetVertical.NativeValue
        Case AxisType.Z
          BBoxCorners(index).X += OffsetHorizontal.NativeValue
          BBoxCorners(index).Y += OffsetVertical.NativeValue
      End Select
    Next

    Return BBoxCorners
  End Function
  ''' <summary>
  ''' Corners 0,1,3 and 1,2,3 form the two triangles of the quad. Four corners are needed, and
  ''' RenderGraphics only calls this after LoadImage has set the pixel sizes.
  ''' </summary>
  Private Function MakeVertexBuffer(ByVal slimDXDevice As SlimDX.Direct3D9.Device) As VertexBufferWrapper
    Dim vertexbuffer(5) As SlimDXCommon.VertexPositionNormalColorTexture2
    Dim vs As VectorDouble() = FindCorners()

    vertexbuffer(0).position = vs(0).ToVector3
    vertexbuffer(1).position = vs(1).ToVector3
    vertexbuffer(2).position = vs(3).ToVector3
    vertexbuffer(3).position = vs(1).ToVector3
    vertexbuffer(4).position = vs(2).ToVector3
    vertexbuffer(5).position = vs(3).ToVector3

    ' All six normals point toward the negative end of the plane's axis.
    Select Case PlaneNormal
      Case AxisType.X
        For index As Integer = 0 To 5
          vertexbuffer(index).normal.X = -1
          vertexbuffer(index).normal.Y = 0
          vertexbuffer(index).normal.Z = 0
        Next
      Case AxisType.Y
        For index As Integer = 0 To 5
          vertexbuffer(index).normal.X = 0
          vertexbuffer(index).normal.Y = -1
          vertexbuffer(index).normal.Z = 0
        Next
      Case AxisType.Z
        For index As Integer = 0 To 5
          vertexbuffer(index).normal.X = 0
          vertexbuffer(index).normal.Y = 0
          vertexbuffer(index).normal.Z = -1
        Next
    End Select

    ' Texture v=0 is the first bitmap row, so on the Z plane the image's top row lands on the
    ' high-Y edge (corners 2 and 3).
    vertexbuffer(0).tu = 0
    vertexbuffer(0).tv = 1
    vertexbuffer(1).tu = 1
    vertexbuffer(1).tv = 1
    vertexbuffer(2).tu = 0
    vertexbuffer(2).tv = 0
    vertexbuffer(3).tu = 1
    vertexbuffer(3).tv = 1
    vertexbuffer(4).tu = 1
    vertexbuffer(4).tv = 0
    vertexbuffer(5).tu = 0
    vertexbuffer(5).tv = 0

    Return New VertexBufferWrapper(slimDXDevice, SlimDX.Direct3D9.PrimitiveType.TriangleList, vertexbuffer, True)

  End Function

  ''' <summary>
  ''' The first copy yields a plain bitmap that does not depend on the file. Cloning to 32bpp ARGB
  ''' gives 4 bytes per pixel with no row padding, so width*height*4 bytes cover the whole image. In
  ''' memory that layout matches Direct3D's A8R8G8B8.
  ''' </summary>
  Private Sub LoadImage()
    Try
      FileAccessError = False
      TexByteArray = Nothing
      Using src As New System.Drawing.Bitmap(AbsolutePathFileName)
        Using srcNoAlpha As New System.Drawing.Bitmap(src)
          WidthPixels = srcNoAlpha.Width
          HeightPixels = srcNoAlpha.Height
          Using srcWith32bitAlpha = srcNoAlpha.Clone(New Drawing.Rectangle(0, 0, WidthPixels, HeightPixels), Drawing.Imaging.PixelFormat.Format32bppArgb)
            Dim rect = New System.Drawing.Rectangle(0, 0, WidthPixels, HeightPixels)
            Dim bits = srcWith32bitAlpha.LockBits(rect, System.Drawing.Imaging.ImageLockMode.[ReadOnly], System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Dim size As Integer = WidthPixels * HeightPixels * 4
            ReDim TexByteArray(size - 1)

            Runtime.InteropServices.Marshal.Copy(bits.Scan0, TexByteArray, 0, size)

          End Using
        End Using
      End Using
    Catch ioException As IO.FileNotFoundException
      ' On either failure the cache stays Nothing and the flag makes the tree node report the file
      ' as missing.
      FileAccessError = True
    Catch argException As ArgumentException
      FileAccessError = True
    End Try
  End Sub

  ''' <summary>
  ''' Yields no points while the image has not been loaded, or when it is hidden and
  ''' includeInvisible is False.
  ''' </summary>
  Public Function BoundingPoints(ByVal includeInvisible As Boolean) As System.Collections.Generic.IEnumerable(Of VectorDouble)
    Dim Points As New Generic.List(Of VectorDouble)
    If includeInvisible Or Visible Then
      For Each corner As VectorDouble In FindCorners()
        Points.Add(corner)
      Next
    End If
    Return Points
  End Function
  Public Sub RenderGraphics(ByVal slimDXDevice As SlimDX.Direct3D9.Device)
    If Not Visible Then Return
    ' While the file cannot be read, this retries the load on every render.
    If TexByteArray Is Nothing Then LoadImage()
    If TexByteArray Is Nothing Then Exit Sub ' Image is missing

    ' A one-level managed texture is built from the cached bytes on each call and disposed with
    ' the Using block.
    Using TextureInternal As New SlimDX.Direct3D9.Texture(slimDXDevice, WidthPixels, HeightPixels, 1, 0, SlimDX.Direct3D9.Format.A8R8G8B8, SlimDX.Direct3D9.Pool.Managed)
      Dim TextureBounds As SlimDX.DataStream = TextureInternal.LockRectangle(0, SlimDX.Direct3D9.LockFlags.None).Data
      TextureBounds.Write(TexByteArray, 0, TexByteArray.Length)
      TextureInternal.UnlockRectangle(0)

      Dim vertexBuff = MakeVertexBuffer(slimDXDevice)
      vertexBuff.RenderWithTexture(TextureInternal, True)
    End Using

  End Sub

  ''' <summary>
  ''' Attribute names match the XML constructor; plane and sizedimension are written as the integer
  ''' enum values it reads back.
  ''' </summary>
  Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal referencePath As String)
    Writer.WriteStartElement("image")
    Writer.WriteAttributeString("filename", CommonUtilities.RelativizePath(AbsolutePathFileName, referencePath))
    Writer.WriteAttributeString("plane", CStr(CInt(PlaneNormal)))
    Writer.WriteAttributeString("sizedimension", CStr(CInt(ScaleReference)))
    Writer.WriteAttributeString("size", ScaleLength.ToString)
    Writer.WriteAttributeString("offseth", OffsetHorizontal.ToString)
    Writer.WriteAttributeString("offsetv", OffsetVertical.ToString)
    Writer.WriteEndElement()
  End Sub

  ''' <summary>
  ''' Returns True only when the dialog is accepted. The cache is dropped then even if nothing
  ''' changed, so the image is reread on the next render.
  ''' </summary>
  Public Function EditUI() As Boolean
    Dim ui As New frmBackgroundPicture
    Select Case Plane
      Case AxisType.Z
        ui.optZ.Checked = True
      Case AxisType.X
        ui.optX.Checked = True
      Case AxisType.Y
        ui.optY.Checked = True
    End Select

    Select Case ScaleReference
      Case SizeRefType.Width
        ui.optWidth.Checked = True
      Case SizeRefType.Height
        ui.optHeight.Checked = True
      Case SizeRefType.Pixel
        ui.optPixel.Checked = True
    End Select

    Dim scaleEdit As ValueEditor = ScaleLength.GetEditControl(True)
    Dim offsetHEdit As ValueEditor = OffsetHorizontal.GetEditControl(True)
    Dim offsetVEdit As ValueEditor = OffsetVertical.GetEditControl(True)

    ui.grpSize.Controls.Add(scaleEdit)
    ui.grpPosition.Controls.Add(offsetHEdit)
    ui.grpPosition.Controls.Add(offsetVEdit)

    scaleEdit.Location = ui.txtSize.Location
    offsetHEdit.Location = ui.txtHOffset.Location
    offsetVEdit.Location = ui.txtVOffset.Location

    Dim uistate = CommonCode.UIState
    If uistate.ShowForm(ui, True) = DialogResult.OK Then
      ' Plane goes through the property so a real change also drops the texture and flags the
      ' tree.
      If ui.optZ.Checked Then Plane = AxisType.Z
      If ui.optX.Checked Then Plane = AxisType.X
      If ui.optY.Checked Then Plane = AxisType.Y

      If ui.optWidth.Checked Then ScaleReference = SizeRefType.Width
      If ui.optHeight.Checked Then ScaleReference = SizeRefType.Height
      If ui.optPixel.Checked Then ScaleReference = SizeRefType.Pixel

      ScaleLength.UpdateFromControl(scaleEdit, False)
      OffsetHorizontal.UpdateFromControl(offsetHEdit, False)
      OffsetVertical.UpdateFromControl(offsetVEdit, False)
      TexByteArray = Nothing
      Return True
    Else
      Return False
    End If


  End Function

  Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    ScaleLength.ChangeUnits(newSystem, convertValues)
    OffsetHorizontal.ChangeUnits(newSystem, convertValues)
    OffsetVertical.ChangeUnits(newSystem, convertValues)
  End Sub

  Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
    ScaleLength.UpdateUnitSystem(system)
    OffsetHorizontal.UpdateUnitSystem(system)
    OffsetVertical.UpdateUnitSystem(system)
  End Sub

  ''' <summary>
  ''' These numbers are stored in files as sizedimension, so changing them changes how saved
  ''' pictures are read.
  ''' </summary>
  Private Enum SizeRefType As Integer
    Width = 1
    Height = 2
    Pixel = 3
  End Enum
End Class
