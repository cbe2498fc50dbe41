''' <summary>
''' Reads a big-endian binary time-history file and keeps only the global variables: their id list
''' and, for each time step, the time and one value per variable. The header and the description
''' blocks for element types, components and nodes are read only to move past them, and their counts
''' size what each step later skips. Read loops over steps until reading past the end throws
''' EndOfStreamException, which ends the read normally with the steps gathered so far.
''' </summary>
Class ThReader
    ''' <summary>
    ''' GlobalVariableTimes and GlobalVariableValues grow together, one entry per complete time
    ''' step, and each values array has the length of GlobalVariableIds.
    ''' </summary>
    Public GlobalVariableIds As Integer(), GlobalVariableTimes As New List(Of Double), GlobalVariableValues As New List(Of Double())
    Public Const GlobalIE As Integer = 1, GlobalKE As Integer = 2, GlobalXMOM As Integer = 3, GlobalYMOM As Integer = 4, GlobalZMOM As Integer = 5, GlobalMASS As Integer = 6, GlobalDT As Integer = 7

    ''' <summary>
    ''' Returns Nothing with ErrorMessage set on an unexpected failure. A missing file, or a file
    ''' that ends before the first step is complete, returns Nothing with ErrorMessage left Nothing.
    ''' </summary>
    Public Shared Function Read(ByVal fileName As String, ByRef ErrorMessage As String) As ThReader
        ErrorMessage = Nothing
        Dim result As ThReader = Nothing
        Try
            ' FileShare.ReadWrite lets the file be opened while another process still has it open
            ' for writing.
            Using fs As New System.IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Using br As New BinaryReaderBigEndian(fs)
                    ' The integers around each block are framing values; they are read only to
                    ' advance the position and are never checked.
                    Dim B As Integer = br.ReadInt32 'nBytesTransf
                    Dim B0 As Integer = br.ReadInt32 'nBytesTransf
                    Dim Title As Byte() = br.ReadBytes(80)
                    Dim Ndim1 As Integer = br.ReadInt32 'nDim
                    Dim Ndim2 As Integer = br.ReadInt32 'nDim
                    Dim Titlem As Byte() = br.ReadBytes(80)
                    Dim nvar1 As Integer = br.ReadInt32
                    Dim nvar2 As Integer = br.ReadInt32
                    Dim nel1 As Integer = br.ReadInt32
                    Dim nel2 As Integer = br.ReadInt32
                    Dim elemType As Integer = br.ReadInt32
                    ' len is the byte length of every name field read in the blocks below.
                    Dim len As Integer = br.ReadInt32
                    Dim nd1 As Integer = br.ReadInt32
                    Dim nd2 As Integer = br.ReadInt32
                    Dim ab As Single = br.ReadSingle
                    Dim timeg As Single = br.ReadSingle
                    Dim ts As Single = br.ReadSingle
                    Dim nvarm As Integer = br.ReadInt32
                    Dim nvart As Integer = br.ReadInt32
                    Dim nvarn As Integer = br.ReadInt32
                    Dim nvare1 As Integer = br.ReadInt32
                    Dim nvare2 As Integer = br.ReadInt32
                    Dim nvarc As Integer = br.ReadInt32
                    Dim nvarx As Integer = br.ReadInt32
                    Dim ng As Integer = br.ReadInt32
                    Dim nvarz As Integer = br.ReadInt32
                    ' With ng = 0 this declares gvN(-1), an empty array, and no id block is read.
                    Dim gvN(ng - 1) As Integer
                    If ng > 0 Then
                        Dim T As Integer = br.ReadInt32
                        For i As Integer = 0 To ng - 1
                            gvN(i) = br.ReadInt32 'gvN is an array containing the indices of the global variables
                        Next
                        Dim T0 As Integer = br.ReadInt32
                    End If
                    ' Example: nvarn = 2 with nvare = {3, 0} gives ncomp = 3, so each step later
                    ' skips one block of 3 singles. Each entry's element list here is read and
                    ' discarded.
                    Dim nvare(nvarn - 1) As Integer
                    Dim ncomp As Integer = 0
                    For i As Integer = 0 To nvarn - 1
                        B = br.ReadInt32
                        B0 = br.ReadInt32
                        Title = br.ReadBytes(len)
                        B = br.ReadInt32
                        B0 = br.ReadInt32
                        B = br.ReadInt32
                        nvare(i) = br.ReadInt32
                        ncomp = ncomp + nvare(i)
                        Dim nv As Integer = br.ReadInt32
                        If nvare(i) > 0 Then
                            Dim tt As Integer = br.ReadInt32
                            For ie As Integer = 0 To nvare(i) - 1
                                Dim nel As Integer = br.ReadInt32
                            Next
                            Dim tt0 As Integer = br.ReadInt32
                        End If
                    Next
                    ' This loop and the next skip one name record per element type and per
                    ' component.
                    For i As Integer = 0 To nvare1 - 1 'for all the element types appearing in the connectivity table
                        B = br.ReadInt32
                        B0 = br.ReadInt32
                        Title = br.ReadBytes(len)
                        B = br.ReadInt32
                    Next
                    For i As Integer = 0 To nvare2 - 1 'for all the components	
                        B = br.ReadInt32
                        B0 = br.ReadInt32
                        Title = br.ReadBytes(len)
                        B = br.ReadInt32
                    Next
                    ' nextra sums nc3 over all nvarc records: nc3 values of 2 and 4 give 6 extra
                    ' singles to skip in every step.
                    Dim nextra As Integer = 0
                    For i As Integer = 0 To nvarc - 1
                        B = br.ReadInt32
                        B0 = br.ReadInt32
                        B = br.ReadInt32
                        Dim nc1 As Integer = br.ReadInt32
                        Dim nc2 As Integer = br.ReadInt32
                        Dim nc3 As Integer = br.ReadInt32
                        Title = br.ReadBytes(len)
                        B0 = br.ReadInt32
                        If nc1 > 0 Then
                            B = br.ReadInt32
                            For ik As Integer = 0 To nc1 - 1
                                Dim n As Integer = br.ReadInt32
                            Next
                            B0 = br.ReadInt32
                        End If
                        If nc2 > 0 Then
                            B = br.ReadInt32
                            For ik As Integer = 0 To nc2 - 1
                                Dim n As Integer = br.ReadInt32
                            Next
                            B0 = br.ReadInt32
                        End If
                        If nc3 > 0 Then
                            B = br.ReadInt32
                            For ik As Integer = 0 To nc3 - 1
                                Dim n As Integer = br.ReadInt32
                                nextra = nextra + 1
                            Next
                            B0 = br.ReadInt32
                        End If
                    Next
                    ' nmax1 and nmax2 size each nodal block per step: nmax1 = 10 and nmax2 = 3
                    ' means 30 singles between two framing integers.
                    Dim nmax1(nvarx - 1) As Integer
                    Dim nmax2(nvarx - 1) As Integer
                    For i As Integer = 0 To nvarx - 1 'for all the components	
                        B = br.ReadInt32
                        B0 = br.ReadInt32
                        B = br.ReadInt32
                        B0 = br.ReadInt32
                        nmax1(i) = br.ReadInt32 'nmax1 is the "global index" of the last nodes/elements for the different types
                        nmax2(i) = br.ReadInt32
                        Title = br.ReadBytes(len)
                        B = br.ReadInt32
                        For j As Integer = 0 To nmax1(i) - 1
                            B = br.ReadInt32
                            B0 = br.ReadInt32
                            Title = br.ReadBytes(len)
                            B = br.ReadInt32
                        Next
                        If nmax2(i) > 0 Then
                            B = br.ReadInt32
                            For ik As Integer = 0 To nmax2(i) - 1
                                Dim n As Integer = br.ReadInt32
                            Next
                            B0 = br.ReadInt32
                        End If
                    Next
                    ' Each pass reads one time step. There is no exit test, so the loop ends only
                    ' by an exception, normally EndOfStreamException at the end of the file.
                    Do
                        Dim nt As Integer = br.ReadInt32
                        ' Time and values are stored in the file as singles and widened to Double.
                        Dim cTime As Double = br.ReadSingle
                        Dim ncode As Integer = br.ReadInt32
                        ' A new array is made for each step, so each list entry keeps its own
                        ' values.
                        Dim globalVarValues(ng - 1) As Double
                        If ng > 0 Then
                            Dim lrecl As Integer = br.ReadInt32
                            For i As Integer = 0 To ng - 1
                                globalVarValues(i) = br.ReadSingle
                            Next
                            Dim lrec As Integer = br.ReadInt32
                        End If
                        ' The component, extra and nodal blocks are read only to reach the next
                        ' step; their values are discarded.
                        If ncomp > 0 Then
                            B = br.ReadInt32
                            For j As Integer = 0 To nvarn - 1
                                For k As Integer = 0 To nvare(j) - 1
                                    Dim val As Single = br.ReadSingle
                                Next
                            Next
                            B0 = br.ReadInt32
                        End If
                        If nextra > 0 Then
                            B = br.ReadInt32
                            For k As Integer = 0 To nextra - 1
                                Dim val As Single = br.ReadSingle
                            Next
                            B0 = br.ReadInt32
                        End If
                        'nodal variables
                        For i As Integer = 0 To nvarx - 1
                            Dim ignore As Integer = br.ReadInt32
                            For j As Integer = 0 To nmax1(i) - 1
                                For k As Integer = 0 To nmax2(i) - 1
                                    Dim val As Single = br.ReadSingle
                                Next
                            Next
                            Dim ignore0 As Integer = br.ReadInt32
                        Next
                        ' The result is created only after a step has been read completely, so a
                        ' step cut off by the end of the file is never added.
                        If result Is Nothing Then
                            result = New ThReader
                            result.GlobalVariableIds = gvN
                        End If
                        result.GlobalVariableTimes.Add(cTime)
                        result.GlobalVariableValues.Add(globalVarValues)
                    Loop
                End Using
            End Using
        Catch ex As IO.EndOfStreamException

        Catch ex As IO.FileNotFoundException

        Catch ex As Exception
            ' Any other exception discards the steps read so far and reports its message.
            ErrorMessage = ex.Message
            Return Nothing
        End Try
        ' Reached after EndOfStreamException or FileNotFoundException, both caught without setting
        ' ErrorMessage. result holds the complete steps read, or Nothing if there were none.
        Return result
    End Function
End Class
