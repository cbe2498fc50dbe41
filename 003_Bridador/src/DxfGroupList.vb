' Loads an ASCII DXF file as lines and lets entity readers walk it one group (a code line and then
' a value line) at a time, through a shared cursor. Readers call MoveToNext before reading
' GroupCode and Value. They call NextIsZero to find where their entity ends. Binary files are
' recognized, but GroupCode throws for them.
Imports System.IO

'A group is two consecutive lines in the DXF
'The code is on the first line, and the value is on the second line


Friend Class DxfGroupList
    Dim Lines As String()
    Dim Cursor As Integer 'This is an index into Lines
    Dim Binary As Boolean

    Dim BinaryData As Byte()

    ''' <summary>
    ''' Stays False when reading fails; errors show a message box and are not rethrown.
    ''' </summary>
    Public ReadOnly Valid As Boolean

    Friend Sub New(ByVal fileName As String)
        Try
            Binary = False
            Lines = File.ReadAllLines(fileName)
            If Lines(0).Contains("AutoCAD Binary DXF") Then
                Binary = True
                BinaryData = System.IO.File.ReadAllBytes(fileName)
                Cursor = 22
            End If
            Valid = True
        Catch iox As IOException
            MsgBox(iox.Message)
        Catch ex As Exception
            MsgBox("Error opening DXF file " & fileName)
        End Try
    End Sub

    Friend Sub MoveToNext()
        ' Each group spans two lines, so the cursor moves by 2; in binary mode it never moves.
        If Not Binary Then Cursor += 2
    End Sub

    Friend Function GroupCode() As Integer
        If Binary Then
            Throw New Exception("Cannot open binary DXF files. Use the ASCII DXF format instead.")
        Else
            GroupCode = CommonUtilities.ValInt(Lines(Cursor))
        End If
    End Function

    Friend Function Value() As String
        If Binary Then
            Return ""
        Else
            Return Lines(Cursor + 1)
        End If
    End Function

    Friend Function ValueDouble() As Double
        Return CommonUtilities.ValDbl(Value)
    End Function

    Friend Function NextIsZero() As Boolean
        If Binary Then
            Return False
        Else
            ' Peeks at the following group's code without moving the cursor.
            Return CommonUtilities.ValInt(Lines(Cursor + 2)) = 0
        End If
    End Function

End Class
