' Stand-in for SlimDX.Direct3D9.Texture (the SlimDX library is not to be had here). Nothing is
' drawn with it, but its pixels are real: each level keeps Height rows of Pitch = Width·4 bytes
' (A8R8G8B8), and LockRectangle gives a stream over them, so what is written stays.

Namespace Direct3D9

    ''' <summary>
    ''' A 2D texture held in memory, level 0 the full size and each further level half as big.
    ''' </summary>
    Public Class Texture
        Inherits ComObject

        Private _Levels As Byte()()
        Private ReadOnly _Pitches As Integer()

        ''' <summary>
        ''' levelCount 0 makes the full chain of levels down to 1 by 1.
        ''' </summary>
        Public Sub New(device As Device, width As Integer, height As Integer, levelCount As Integer, usage As Usage, format As Format, pool As Pool)
            If levelCount = 0 Then
                levelCount = 1
                Do While (width >> levelCount) > 0 OrElse (height >> levelCount) > 0
                    levelCount += 1
                Loop
            End If
            ReDim _Levels(levelCount - 1)
            ReDim _Pitches(levelCount - 1)
            For level As Integer = 0 To levelCount - 1
                Dim w = Math.Max(1, width >> level), h = Math.Max(1, height >> level)
                _Pitches(level) = w * 4
                _Levels(level) = New Byte(_Pitches(level) * h - 1) {}
            Next
        End Sub

        ''' <summary>
        ''' The pixels of one level, row after row, each row Pitch bytes.
        ''' </summary>
        Public Function LockRectangle(level As Integer, flags As LockFlags) As DataRectangle
            Dim data = _Levels(level)
            Return New DataRectangle(_Pitches(level), New DataStream(data, 0, data.Length))
        End Function

        Public Function UnlockRectangle(level As Integer) As Result
            Return New Result()
        End Function

        Public Overrides Sub Dispose()
            _Levels = Nothing
        End Sub
    End Class

End Namespace
