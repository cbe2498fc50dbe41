Imports System.IO

''' <summary>
''' Netgen mesh file (.vol, ASCII). Reads the points, the surface elements and the volume elements;
''' other sections are passed over. Points and elements are numbered from 1, and element links are
''' 0-based arrays of point numbers.
''' </summary>
Friend Class NetgenVolFile

    Private ReadOnly Points As New List(Of VectorDouble)
    Private ReadOnly SurfaceElements As New List(Of SurfaceElement)
    Private ReadOnly VolumeElements As New List(Of Integer())

    Private Class SurfaceElement
        Public SurfaceNumber As Integer
        Public BoundaryCondition As Integer
        Public Links As Integer()
    End Class

    ''' <summary>
    ''' A section is its keyword on a line of its own, then the number of entries, then one entry
    ''' per line.
    ''' </summary>
    Public Sub New(fileName As String)
        Dim lines As String() = File.ReadAllLines(fileName)
        Dim i As Integer = 0
        While i < lines.Length
            Dim keyword As String = lines(i).Trim
            i += 1
            Select Case keyword
                Case "surfaceelements", "surfaceelementsgi", "surfaceelementsuv"
                    Dim count As Integer = CInt(NextFields(lines, i)(0))
                    For n = 1 To count
                        ' surfnr bcnr domin domout np p1 ... pnp, then any geometry information.
                        Dim f As String() = NextFields(lines, i)
                        Dim numLinks As Integer = CInt(f(4))
                        Dim element As New SurfaceElement With {.SurfaceNumber = CInt(f(0)), .BoundaryCondition = CInt(f(1))}
                        element.Links = (From k In Enumerable.Range(5, numLinks) Select CInt(f(k))).ToArray
                        SurfaceElements.Add(element)
                    Next
                Case "volumeelements"
                    Dim count As Integer = CInt(NextFields(lines, i)(0))
                    For n = 1 To count
                        ' matnr np p1 ... pnp
                        Dim f As String() = NextFields(lines, i)
                        Dim numLinks As Integer = CInt(f(1))
                        VolumeElements.Add((From k In Enumerable.Range(2, numLinks) Select CInt(f(k))).ToArray)
                    Next
                Case "points"
                    Dim count As Integer = CInt(NextFields(lines, i)(0))
                    For n = 1 To count
                        Dim f As String() = NextFields(lines, i)
                        Points.Add(New VectorDouble(Val(f(0)), Val(f(1)), Val(f(2))))
                    Next
                Case "endmesh"
                    Exit While
            End Select
        End While
    End Sub

    ''' <summary>
    ''' The fields of the next line that is not empty, moving lineIndex past it.
    ''' </summary>
    Private Shared Function NextFields(lines As String(), ByRef lineIndex As Integer) As String()
        While lines(lineIndex).Trim = ""
            lineIndex += 1
        End While
        Dim fields As String() = lines(lineIndex).Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        lineIndex += 1
        Return fields
    End Function

    Default Public ReadOnly Property Point(pointNumber As Integer) As VectorDouble
        Get
            Return Points(pointNumber - 1)
        End Get
    End Property

    Public ReadOnly Property NumberOfPoints As Integer
        Get
            Return Points.Count
        End Get
    End Property

    Public ReadOnly Property NumberOfSurfaceElements As Integer
        Get
            Return SurfaceElements.Count
        End Get
    End Property

    Public ReadOnly Property NumberOfVolumeElements As Integer
        Get
            Return VolumeElements.Count
        End Get
    End Property

    Public Function SurfaceElementNumLinks(elementNumber As Integer) As Integer
        Return SurfaceElements(elementNumber - 1).Links.Length
    End Function

    Public Function SurfaceElementLinks(elementNumber As Integer) As Integer()
        Return SurfaceElements(elementNumber - 1).Links
    End Function

    ''' <summary>
    ''' The number of the geometry surface the element lies on.
    ''' </summary>
    Public Function SurfaceNumber(elementNumber As Integer) As Integer
        Return SurfaceElements(elementNumber - 1).SurfaceNumber
    End Function

    Public Function BoundaryCondition(elementNumber As Integer) As Integer
        Return SurfaceElements(elementNumber - 1).BoundaryCondition
    End Function

    Public Function VolumeElementNumLinks(elementNumber As Integer) As Integer
        Return VolumeElements(elementNumber - 1).Length
    End Function

    Public Function VolumeElementLinks(elementNumber As Integer) As Integer()
        Return VolumeElements(elementNumber - 1)
    End Function

End Class
