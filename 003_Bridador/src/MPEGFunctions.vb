Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Writes MPEG-1 video made only of intra-coded (I) pictures, at 30 pictures per second. Frames
''' are encoded one by one into an internal stream (MpegMakeFrame); the caller then writes the
''' sequence header, the frames (getMS) and the end code. Frame sizes are cut down to whole 16x16
''' macroblocks. AC coefficients are all written with the escape code, which every decoder reads.
''' </summary>
Friend Class MPEGFunctions

    Private ReadOnly Frames As New MemoryStream
    Private BitBuffer As Integer
    Private BitCount As Integer
    Private Target As Stream

    Private Const QuantizerScale As Integer = 4
    Private Const PictureRateCode As Integer = 5 ' 30 pictures per second

    Private Shared ReadOnly ZigZag As Integer() = {
        0, 1, 8, 16, 9, 2, 3, 10, 17, 24, 32, 25, 18, 11, 4, 5, 12, 19, 26, 33, 40, 48, 41, 34, 27, 20, 13, 6, 7, 14, 21, 28,
        35, 42, 49, 56, 57, 50, 43, 36, 29, 22, 15, 23, 30, 37, 44, 51, 58, 59, 52, 45, 38, 31, 39, 46, 53, 60, 61, 54, 47, 55, 62, 63}

    ' The standard's default intra quantizer matrix, in row order.
    Private Shared ReadOnly IntraMatrix As Integer() = {
        8, 16, 19, 22, 26, 27, 29, 34, 16, 16, 22, 24, 27, 29, 34, 37,
        19, 22, 26, 27, 29, 34, 34, 38, 22, 22, 26, 27, 29, 34, 37, 40,
        22, 26, 27, 29, 32, 35, 40, 48, 26, 27, 29, 32, 35, 40, 48, 58,
        26, 27, 29, 34, 38, 46, 56, 69, 27, 29, 35, 38, 46, 56, 69, 83}

    ' DC size codes (value, length) for sizes 0 to 8.
    Private Shared ReadOnly LuminanceDcCodes As Integer(,) = {{4, 3}, {0, 2}, {1, 2}, {5, 3}, {6, 3}, {14, 4}, {30, 5}, {62, 6}, {126, 7}}
    Private Shared ReadOnly ChrominanceDcCodes As Integer(,) = {{0, 2}, {1, 2}, {2, 2}, {6, 3}, {14, 4}, {30, 5}, {62, 6}, {126, 7}, {254, 8}}

    Private Shared ReadOnly CosineTable As Double(,) = MakeCosineTable()

    Private Shared Function MakeCosineTable() As Double(,)
        Dim table(7, 7) As Double
        For u = 0 To 7
            For x = 0 To 7
                table(u, x) = Math.Cos((2 * x + 1) * u * Math.PI / 16) * If(u = 0, Math.Sqrt(0.5), 1.0) / 2
            Next
        Next
        Return table
    End Function

    ''' <summary>
    ''' The encoded pictures so far.
    ''' </summary>
    Public Function getMS() As MemoryStream
        Return Frames
    End Function

    ''' <summary>
    ''' Encodes one picture, with its own group of pictures, from the bitmap.
    ''' </summary>
    Public Sub MpegMakeFrame(bmp As Bitmap, index As Integer)
        Dim width As Integer = (bmp.Width \ 16) * 16
        Dim height As Integer = (bmp.Height \ 16) * 16
        If width = 0 Or height = 0 Then Return
        Dim pixels(bmp.Width * bmp.Height - 1) As Integer
        Dim locked As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Try
            For row = 0 To bmp.Height - 1
                Marshal.Copy(locked.Scan0 + row * locked.Stride, pixels, row * bmp.Width, bmp.Width)
            Next
        Finally
            bmp.UnlockBits(locked)
        End Try

        Target = Frames
        ' Group of pictures: time code from the frame index, closed group.
        Dim seconds As Integer = index \ 30
        WriteStartCode(&HB8)
        WriteBits(0, 1)
        WriteBits((seconds \ 3600) Mod 24, 5)
        WriteBits((seconds \ 60) Mod 60, 6)
        WriteBits(1, 1)
        WriteBits(seconds Mod 60, 6)
        WriteBits(index Mod 30, 6)
        WriteBits(1, 1)
        WriteBits(0, 1)
        AlignToByte()
        ' Picture: first of its group, intra coded, no buffer delay given.
        WriteStartCode(&H0)
        WriteBits(0, 10)
        WriteBits(1, 3)
        WriteBits(&HFFFF, 16)
        WriteBits(0, 1)
        AlignToByte()

        Dim luminance(63) As Double, cb(63) As Double, cr(63) As Double
        For mbRow = 0 To height \ 16 - 1
            ' One slice per macroblock row; the DC predictors start again in each slice.
            WriteStartCode(mbRow + 1)
            WriteBits(QuantizerScale, 5)
            WriteBits(0, 1)
            Dim dcPredictors As Integer() = {128, 128, 128}
            For mbColumn = 0 To width \ 16 - 1
                WriteBits(1, 1) ' address increment 1
                WriteBits(1, 1) ' intra, same quantizer
                For block = 0 To 3
                    For y = 0 To 7
                        For x = 0 To 7
                            Dim px As Integer = mbColumn * 16 + (block Mod 2) * 8 + x
                            Dim py As Integer = mbRow * 16 + (block \ 2) * 8 + y
                            Dim c As Integer = pixels(py * bmp.Width + px)
                            luminance(y * 8 + x) = 0.299 * ((c >> 16) And 255) + 0.587 * ((c >> 8) And 255) + 0.114 * (c And 255)
                        Next
                    Next
                    EncodeBlock(luminance, dcPredictors, 0, LuminanceDcCodes)
                Next
                ' Colour is sampled once per 2x2 pixels.
                For y = 0 To 7
                    For x = 0 To 7
                        Dim r As Double = 0, g As Double = 0, b As Double = 0
                        For k = 0 To 3
                            Dim c As Integer = pixels((mbRow * 16 + 2 * y + k \ 2) * bmp.Width + mbColumn * 16 + 2 * x + k Mod 2)
                            r += ((c >> 16) And 255) / 4.0
                            g += ((c >> 8) And 255) / 4.0
                            b += (c And 255) / 4.0
                        Next
                        cb(y * 8 + x) = 128 - 0.168736 * r - 0.331264 * g + 0.5 * b
                        cr(y * 8 + x) = 128 + 0.5 * r - 0.418688 * g - 0.081312 * b
                    Next
                Next
                EncodeBlock(cb, dcPredictors, 1, ChrominanceDcCodes)
                EncodeBlock(cr, dcPredictors, 2, ChrominanceDcCodes)
            Next
            AlignToByte()
        Next
    End Sub

    ''' <summary>
    ''' Transforms, quantizes and writes one 8x8 block: the DC difference from the predictor of its
    ''' component, then every nonzero AC level with its run of zeros, then end of block.
    ''' </summary>
    Private Sub EncodeBlock(samples As Double(), dcPredictors As Integer(), component As Integer, dcCodes As Integer(,))
        Dim coefficients(63) As Double
        For v = 0 To 7
            For u = 0 To 7
                Dim sum As Double = 0
                For y = 0 To 7
                    For x = 0 To 7
                        sum += samples(y * 8 + x) * CosineTable(u, x) * CosineTable(v, y)
                    Next
                Next
                coefficients(v * 8 + u) = sum
            Next
        Next
        ' The DC level is the coefficient over 8, i.e. the block mean.
        Dim dc As Integer = Math.Max(0, Math.Min(255, CInt(Math.Round(coefficients(0) / 8))))
        Dim difference As Integer = dc - dcPredictors(component)
        dcPredictors(component) = dc
        Dim size As Integer = 0
        While (1 << size) <= Math.Abs(difference)
            size += 1
        End While
        WriteBits(dcCodes(size, 0), dcCodes(size, 1))
        If size > 0 Then WriteBits(If(difference < 0, difference + (1 << size) - 1, difference), size)

        Dim run As Integer = 0
        For i = 1 To 63
            Dim position As Integer = ZigZag(i)
            Dim level As Integer = CInt(Math.Round(8 * coefficients(position) / (QuantizerScale * IntraMatrix(position))))
            level = Math.Max(-255, Math.Min(255, level))
            If level = 0 Then
                run += 1
                Continue For
            End If
            ' Escape, run, then the level in 8 bits, or in 16 bits beyond +-127.
            WriteBits(1, 6)
            WriteBits(run, 6)
            If level >= -127 And level <= 127 Then
                WriteBits(level And 255, 8)
            ElseIf level > 0 Then
                WriteBits(0, 8)
                WriteBits(level, 8)
            Else
                WriteBits(128, 8)
                WriteBits(level + 256, 8)
            End If
            run = 0
        Next
        WriteBits(2, 2) ' end of block
    End Sub

    ''' <summary>
    ''' Writes the sequence header. bytesPerFrame sets the bit rate given in it.
    ''' </summary>
    Public Sub MpegWriteHeader(bytesPerFrame As Integer, writer As BinaryWriter, width As Integer, height As Integer)
        Dim header As New MemoryStream
        Target = header
        WriteStartCode(&HB3)
        WriteBits(width, 12)
        WriteBits(height, 12)
        WriteBits(1, 4) ' square pixels
        WriteBits(PictureRateCode, 4)
        WriteBits(CInt(Math.Min(&H3FFFE, CLng(bytesPerFrame) * 8 * 30 \ 400 + 1)), 18)
        WriteBits(1, 1)
        WriteBits(CInt(Math.Min(1023, CLng(bytesPerFrame) * 8 \ 16384 + 1)), 10)
        WriteBits(0, 1)
        WriteBits(0, 1)
        WriteBits(0, 1)
        AlignToByte()
        writer.Write(header.ToArray)
    End Sub

    Public Sub MpegWriteEnd(writer As BinaryWriter)
        writer.Write(New Byte() {0, 0, 1, &HB7})
        writer.Close()
    End Sub

    Private Sub WriteStartCode(code As Integer)
        AlignToByte()
        Target.Write(New Byte() {0, 0, 1, CByte(code)}, 0, 4)
    End Sub

    Private Sub WriteBits(value As Integer, count As Integer)
        For i = count - 1 To 0 Step -1
            BitBuffer = (BitBuffer << 1) Or ((value >> i) And 1)
            BitCount += 1
            If BitCount = 8 Then
                Target.WriteByte(CByte(BitBuffer And 255))
                BitBuffer = 0
                BitCount = 0
            End If
        Next
    End Sub

    Private Sub AlignToByte()
        If BitCount > 0 Then WriteBits(0, 8 - BitCount)
    End Sub

End Class
