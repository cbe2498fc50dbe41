' Draws a one-box text label in the top-right corner of the graphics view and saves its text and
' per-configuration suppression state. In the text, the placeholders <f>, <c>, <a> and <s> are
' replaced at render time by the project file name, active configuration, analysis type and solver
' name. The text is drawn with System.Drawing into a bitmap, copied into a Direct3D9 texture, and
' drawn on a screen-aligned quad. The texture is cached in the shared SlimDX resources and rebuilt
' only when the scale or expanded text changes. ViewChanges.Manager is set when the object is
' created or its suppression changes, cleared when the tree node is built, and reported by
' DoesItNeedToRefreshManager.
Imports SlimDX.Direct3D9

Friend Class TitleBlock
    Implements ISolutionObjectGlobal

    Private SuppressedStates As ConfigurationSuppressStates
    Private ViewChanges As ViewNotificationType
    Private Const FONT_NAME As String = "Arial"
    ''' <summary>
    ''' Font and layout sizes are in pixels at scale 1 and are multiplied by the view's scale
    ''' factor.
    ''' </summary>
    Private Const FONT_SIZE_PIXELS As Single = 13.0F
    Private Const PADDING_PIXELS As Integer = 5
    Private Const MARGIN_PIXELS As Integer = 10
    Public Shared ReadOnly Property DisplayNameStatic As String = "Title block"
    Public Shared ReadOnly Property TypeNameShared As String = "titleblock"

    Public Property Text As String = ""

    Public Sub New(configurations As IConfigurationCollection)
        SuppressedStates = New ConfigurationSuppressStates(configurations)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Used only by DeepCopy, which fills every field itself.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reading is allowed only for the current configuration; asking about all configurations
    ''' throws.
    ''' </summary>
    Public Property Suppressed(Optional allConfigurations As Boolean = False) As Boolean Implements ISolutionObject.Suppressed
        Get
            If allConfigurations Then Throw New Exception("E559679")
            Return SuppressedStates.Suppressed
        End Get
        Set(value As Boolean)
            ' The manager is flagged for refresh only when the current configuration's state
            ' really changes.
            If SuppressedStates.Suppressed <> value Then
                ViewChanges.Manager = True
            End If
            If allConfigurations Then
                SuppressedStates.SuppressedInAll = value
            Else
                SuppressedStates.Suppressed = value
            End If
        End Set
    End Property

    Public ReadOnly Property Suppressable() As Boolean Implements ISolutionObject.Suppressable
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanBeActive() As Boolean Implements ISolutionObject.CanBeActive
        Get
            Return False
        End Get
    End Property

    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter) Implements ISolutionObjectGlobal.WriteLimlFile
        Writer.WriteStartElement(TypeNameShared)
        SuppressedStates.WriteLimlFile(Writer)
        ' Empty text writes no text element, so reading such a file leaves Text at its initial
        ' empty string.
        If Not String.IsNullOrEmpty(Text) Then
            Writer.WriteStartElement("text")
            Writer.WriteString(Text)
            Writer.WriteEndElement()
        End If
        Writer.WriteEndElement()
    End Sub

    Public Sub ReadLimlFile(xpiter As System.Xml.XPath.XPathNodeIterator) _
       Implements ISolutionObjectGlobal.ReadLimlFile
        SuppressedStates.ReadLimlFile(xpiter)
        If xpiter.Current.MoveToChild("text", "") Then
            ' Line endings are made uniform as CRLF. Turning CRLF into LF first stops existing
            ' pairs from being doubled: both "a\nb" and "a\r\nb" become "a\r\nb".
            Text = xpiter.Current.Value.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            xpiter.Current.MoveToParent()
        End If
    End Sub

    Public Sub SaveOnSolve(
            userPathify As DelegateStringToString, model As ModelData,
            fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), reportError As DelegateStringSub,
            configurationName As String) Implements ISolutionObjectGlobal.SaveOnSolve

    End Sub

    Public Sub RenderGraphics(model As ModelData, displayInfo As ViewSettings, slimDXDevice As Device, activeFieldVariables As SolutionVariableCollection, maxAndMin As MaxAndMinClass, isActive As Boolean, phase As Double) Implements ISolutionObjectGlobal.RenderGraphics
        RenderTitleBlock(displayInfo, slimDXDevice, ExpandedText(model))
    End Sub

    Public Function ExpandedText(model As ModelData) As String
        Dim expanded As String = Text
        ' Substitution is skipped when there is no "<", so plain text costs only one scan.
        If expanded.Contains("<") Then
            ' An unsaved project has no file name, and the empty string then yields an empty <f>.
            ' Example: a file saved as beam.ext gives "beam".
            expanded = expanded.Replace("<f>", System.IO.Path.GetFileNameWithoutExtension(If(CommonCode.Project.FileNameForSaving, "")))
            expanded = expanded.Replace("<c>", CommonCode.Project.Configurations.ActiveConfiguration.Name)
            expanded = expanded.Replace("<a>", ModelData.AnalysisTypeName(model.AnalysisType))
            expanded = expanded.Replace("<s>", ModelData.SolverName(model.Solver))
        End If
        Return expanded
    End Function

    Private Sub RenderTitleBlock(displayInfo As ViewSettings, slimDXDevice As Device, expanded As String)
        ' The scale is at least 1, so the block never drops below its base pixel size.
        Dim scale As Single = Math.Max(1.0F, displayInfo.CommonScaleFactor)
        Dim resources As SlimDXResources = SlimDXResources.GetInstance()
        ' The key joins the invariant-culture scale and the expanded text with a null character,
        ' so a change in either forces a new texture.
        Dim key As String = scale.ToString(System.Globalization.CultureInfo.InvariantCulture) & vbNullChar & expanded
        Dim textureSize As System.Drawing.Size

        ' The old texture is disposed and the cache cleared before rebuilding. If MakeTexture
        ' throws, the cache stays empty and the next render tries again.
        If resources.Tex_TitleBlock Is Nothing OrElse resources.TitleBlockKey <> key Then
            resources.Tex_TitleBlock?.Dispose()
            resources.Tex_TitleBlock = Nothing
            resources.TitleBlockKey = Nothing
            resources.Tex_TitleBlock = MakeTexture(slimDXDevice, scale, expanded, textureSize)
            resources.TitleBlockSize = textureSize
            resources.TitleBlockKey = key
        End If

        Dim blockWidth As Integer = resources.TitleBlockSize.Width
        Dim blockHeight As Integer = resources.TitleBlockSize.Height
        Dim margin As Integer = CInt(MARGIN_PIXELS * scale)
        ' The block is right-aligned and placed one scaled margin from the top and right edges.
        Dim leftPixel As Integer = CommonCode.GraphicsWidth - margin - blockWidth
        Dim topPixel As Integer = margin
        ' Pixel positions are moved to coordinates centred on the view with y pointing up, shifted
        ' by half a pixel so texels land on whole pixels in Direct3D9. Example: width 800, height
        ' 600, scale 1 and a 200 by 30 block give xLeft 189.5, xRight 389.5, yTop 290.5 and
        ' yBottom 260.5.
        Dim xLeft As Single = CSng(leftPixel - 0.5 - CommonCode.GraphicsWidth / 2)
        Dim xRight As Single = xLeft + blockWidth
        Dim yTop As Single = CSng(CommonCode.GraphicsHeight / 2 - (topPixel - 0.5))
        Dim yBottom As Single = yTop - blockHeight

        ' Six vertices form two triangles, (0,1,2) and (3,4,5), covering the quad with texture
        ' corners 0 to 1.
        Dim vertices(5) As SlimDXCommon.VertexPositionNormalColorTexture2
        vertices(0).position = New SlimDX.Vector3(xLeft, yTop, -0.1F)
        vertices(0).tu = 0.0F
        vertices(0).tv = 0.0F
        vertices(1).position = New SlimDX.Vector3(xRight, yTop, -0.1F)
        vertices(1).tu = 1.0F
        vertices(1).tv = 0.0F
        vertices(2).position = New SlimDX.Vector3(xLeft, yBottom, -0.1F)
        vertices(2).tu = 0.0F
        vertices(2).tv = 1.0F
        vertices(3).position = New SlimDX.Vector3(xRight, yTop, -0.1F)
        vertices(3).tu = 1.0F
        vertices(3).tv = 0.0F
        vertices(4).position = New SlimDX.Vector3(xRight, yBottom, -0.1F)
        vertices(4).tu = 1.0F
        vertices(4).tv = 1.0F
        vertices(5).position = New SlimDX.Vector3(xLeft, yBottom, -0.1F)
        vertices(5).tu = 0.0F
        vertices(5).tv = 1.0F
        For i As Integer = 0 To 5
            ' Every normal points along -z, toward the viewer, matching the quad's z of -0.1.
            vertices(i).normal = New SlimDX.Vector3(0.0F, 0.0F, -1.0F)
        Next

        Dim buffer As New VertexBufferWrapper(slimDXDevice, PrimitiveType.TriangleList, vertices, True)
        buffer.RenderHudDeferred(resources.Tex_TitleBlock, True)
    End Sub

    Private Function MakeTexture(slimDXDevice As Device, scale As Single, displayText As String, ByRef size As System.Drawing.Size) As Texture
        ' Padding and font size use the same scale as the margin, so the whole block grows evenly.
        Dim padding As Integer = CInt(PADDING_PIXELS * scale)
        Using textFont As New System.Drawing.Font(FONT_NAME, FONT_SIZE_PIXELS * scale, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Dim textSize As System.Drawing.SizeF
            Using measureBitmap As New System.Drawing.Bitmap(1, 1)
                Using measureGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(measureBitmap)
                    measureGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
                    ' A 1x1 bitmap is enough to measure the text. Empty text is measured as a
                    ' single space, so an empty block still has one line's height.
                    textSize = measureGraphics.MeasureString(If(displayText = "", " ", displayText), textFont)
                End Using
            End Using

            ' Example at scale 1: measured text 120.3 by 15.2 becomes 121 by 16, plus 5 padding on
            ' each side, giving 131 by 26.
            size = New System.Drawing.Size(CInt(Math.Ceiling(textSize.Width)) + 2 * padding, CInt(Math.Ceiling(textSize.Height)) + 2 * padding)

            Using textBitmap As New System.Drawing.Bitmap(size.Width, size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Using drawGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(textBitmap)
                    drawGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
                    drawGraphics.Clear(System.Drawing.Color.White)
                    drawGraphics.DrawString(displayText, textFont, System.Drawing.Brushes.Black, CSng(padding), CSng(padding))
                    ' The border is at least one pixel wide. Inset alignment and the
                    ' size-minus-one rectangle keep it inside the bitmap.
                    Using borderPen As New System.Drawing.Pen(System.Drawing.Color.Black, CSng(Math.Max(1, CInt(scale))))
                        borderPen.Alignment = System.Drawing.Drawing2D.PenAlignment.Inset
                        drawGraphics.DrawRectangle(borderPen, 0, 0, size.Width - 1, size.Height - 1)
                    End Using
                End Using

                ' The managed pool keeps a system-memory copy, so the texture survives device
                ' resets.
                Dim titleTexture As New Texture(slimDXDevice, size.Width, size.Height, 1,
                    SlimDX.Direct3D9.Usage.None, SlimDX.Direct3D9.Format.A8R8G8B8, SlimDX.Direct3D9.Pool.Managed)
                Dim bitmapData As System.Drawing.Imaging.BitmapData = textBitmap.LockBits(
                    New System.Drawing.Rectangle(0, 0, size.Width, size.Height),
                    System.Drawing.Imaging.ImageLockMode.ReadOnly,
                    System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Try
                    Dim textureData As SlimDX.DataRectangle = titleTexture.LockRectangle(0, SlimDX.Direct3D9.LockFlags.None)
                    Try
                        ' Rows are copied one at a time through a reused buffer, because the
                        ' bitmap stride and the texture pitch may differ.
                        Dim row(size.Width * 4 - 1) As Byte
                        For y As Integer = 0 To size.Height - 1
                            System.Runtime.InteropServices.Marshal.Copy(bitmapData.Scan0 + y * bitmapData.Stride, row, 0, row.Length)
                            ' Format32bppArgb and A8R8G8B8 share the same in-memory byte order, so
                            ' byte 3 of each pixel is alpha. It is forced to 255 to make the block
                            ' fully opaque.
                            For alphaIndex As Integer = 3 To row.Length - 1 Step 4
                                row(alphaIndex) = 255
                            Next
                            textureData.Data.Position = CLng(y * textureData.Pitch)
                            textureData.Data.Write(row, 0, row.Length)
                        Next
                    Finally
                        titleTexture.UnlockRectangle(0)
                    End Try
                Finally
                    textBitmap.UnlockBits(bitmapData)
                End Try
                Return titleTexture
            End Using
        End Using
    End Function

    Public Sub UpdateUnitSystem(system As UnitSystem) Implements ISolutionObjectGlobal.UpdateUnitSystem

    End Sub

    Public Function ManagerTreeNode(solutionModel As ModelData) As TreeNode Implements ISolutionObjectGlobal.ManagerTreeNode
        Dim ReturnMe = New ManagerCustomTreeNode(DisplayNameStatic, New SolutionObjectOperations(CommonCode.Project, Me), "")
        ' Suppressed is read for the current configuration only, which is the only case its getter
        ' allows.
        SelectionPropertyHelper.ShowSuppressState(ReturnMe, Suppressed)
        ViewChanges.Manager = False
        Return ReturnMe
    End Function

    Public Function DeepCopy() As ISolutionObject Implements ISolutionObject.DeepCopy
        ' Suppression states are copied through DeepCopyOnce and the refresh flag is carried over;
        ' Text is a string and is shared.
        Return New TitleBlock With {
            .Text = Text,
            .SuppressedStates = SuppressedStates.DeepCopyOnce(),
            .ViewChanges = ViewChanges}
    End Function

    Public Function BoundingPoints() As System.Collections.Generic.IEnumerable(Of VectorDouble) _
        Implements ISolutionObject.BoundingPoints
        Return New List(Of VectorDouble)
    End Function

    Public Function EditUI(configurations As ConfigurationCollection) As Boolean Implements ISolutionObject.EditUI
        Dim titleForm As New frmTitleBlock()
        titleForm.TitleBlockText = Text
        ' Text is updated only when the dialog ends with OK. It is passed through XmlSafeText
        ' before it is stored and later written to the file. True signals that something changed.
        If UIState.ShowForm(titleForm, True, Nothing) = DialogResult.OK Then
            Text = CommonUtilities.XmlSafeText(titleForm.TitleBlockText)
            Return True
        Else
            Return False
        End If
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISolutionObject.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

End Class
