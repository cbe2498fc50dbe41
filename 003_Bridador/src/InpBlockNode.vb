''' <summary>
''' Reads node ids with coordinates, either from the block's own data lines or from a separate file
''' named by INPUT. It converts cylindrical or spherical input to Cartesian, and later writes the
''' nodes into the model and an optional node set. All parsing happens in the constructor:
''' AddToInpModel only copies the stored list, and FillRawBlock writes it back out as text. The
''' parameterless constructor together with AddNode builds the same list from code instead of from
''' parsed text, leaving no node set name.
''' </summary>
Friend Class InpBlockNode
    Implements IInpBlock
    Private Structure OneNode
        Public NodeId As Integer
        Public Coordinates As VectorDouble
        Public Sub New(ByVal theNodeId As Integer, ByVal theCoordinates As VectorDouble)
            Me.NodeId = theNodeId
            Me.Coordinates = theCoordinates
        End Sub
    End Structure
    Private nodes As List(Of OneNode)
    Private nodeSetName As String
    Private _ErrorMessages As New List(Of String)
    Private ParamINPUT As String = "INPUT"
    Private ParamNSET As String = "NSET"
    Private ParamSYSTEM As String = "SYSTEM"
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber() As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property
    Public Sub New(ByVal rawBlock As InpRawBlock, ByVal filePath As String)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamINPUT, ParamNSET, ParamSYSTEM})
        nodeSetName = rawBlock(ParamNSET)
        Dim coordSystem As String = rawBlock(ParamSYSTEM)

        nodes = New List(Of OneNode)
        Dim coordsData As New List(Of String())
        ' Without INPUT the inline data lines are used. With INPUT, a relative path is resolved
        ' against the filePath argument, and an absolute one is used as given.
        If String.IsNullOrEmpty(rawBlock(ParamINPUT)) Then
            coordsData.AddRange(rawBlock.Data)
        Else
            Dim file As String = rawBlock(ParamINPUT)
            Dim filepath1 As String
            If System.IO.Path.IsPathRooted(file) Then
                filepath1 = file
            Else
                filepath1 = System.IO.Path.Combine(filePath, file)
            End If
            Try
                Dim newCoordsFile As IEnumerable(Of LineAndNumber) = InpFile.ReadFileLines(filepath1)
                Dim lineNo As Integer = 0
                For Each fileLine As LineAndNumber In newCoordsFile
                    ' Lines starting with an asterisk are skipped; every other line is split on
                    ' commas into an id followed by coordinate fields.
                    If (fileLine.Text.StartsWith("*")) Then
                        Continue For
                    End If
                    Dim st2() As String = fileLine.Text.Split(","c)
                    coordsData.Add(st2)
                    lineNo += 1
                Next
            Catch
                _ErrorMessages.Add("Error reading node file " & filepath1)
            End Try
        End If

        Dim readNode As OneNode
        Dim coordCartesian As VectorDouble
        Dim coordCustom As VectorDouble
        For Each line In coordsData
            ' Coordinate fields that are missing default to 0, so a line holding only an id gives
            ' (0, 0, 0) before conversion.
            If line.Length >= 2 Then
                coordCustom.X = ValDbl(line(1))
            Else
                coordCustom.X = 0
            End If
            If line.Length >= 3 Then
                coordCustom.Y = ValDbl(line(2))
            Else
                coordCustom.Y = 0
            End If
            If line.Length >= 4 Then
                coordCustom.Z = ValDbl(line(3))
            Else
                coordCustom.Z = 0
            End If
            ' SYSTEM=C reads radius, angle in degrees and height. SYSTEM=S reads radius, an
            ' azimuth in degrees, and the Z field as an elevation in degrees from the XY plane.
            ' For example, C with 2, 90, 5 gives about (0, 2, 5). Any other value keeps the
            ' numbers as Cartesian.
            Select Case coordSystem
                Case "C"
                    coordCartesian.X = coordCustom.X * Math.Cos(coordCustom.Y * Math.PI / 180)
                    coordCartesian.Y = coordCustom.X * Math.Sin(coordCustom.Y * Math.PI / 180)
                    coordCartesian.Z = coordCustom.Z
                Case "S"
                    coordCartesian.X = coordCustom.X * Math.Cos(coordCustom.Z * Math.PI / 180) * Math.Cos(coordCustom.Y * Math.PI / 180)
                    coordCartesian.Y = coordCustom.X * Math.Cos(coordCustom.Z * Math.PI / 180) * Math.Sin(coordCustom.Y * Math.PI / 180)
                    coordCartesian.Z = coordCustom.X * Math.Sin(coordCustom.Z * Math.PI / 180)
                Case Else
                    coordCartesian = coordCustom
            End Select
            readNode.NodeId = ValInt(line(0))
            readNode.Coordinates = coordCartesian
            nodes.Add(readNode)
        Next line
    End Sub
    Public Sub New()
        nodes = New List(Of OneNode)
    End Sub
    Public Sub AddNode(ByVal nodeId As Integer, ByVal coordinates As VectorDouble)
        nodes.Add(New OneNode(nodeId, coordinates))
    End Sub
    Public Shared Function KeyWord() As String
        Return "NODE"
    End Function
    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    ''' <summary>
    ''' Each node's coordinates are stored in the model under its id, and the id is added to the
    ''' block's node set.
    ''' </summary>
    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        For Each theNode As OneNode In nodes
            model(theNode.NodeId) = theNode.Coordinates
            model.AddToNodeSet(nodeSetName, theNode.NodeId)
        Next theNode
    End Sub
    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function
    ''' <summary>
    ''' Writes every node back as id, x, y, z in Cartesian form, whatever system it was read in.
    ''' Only data lines are added here, no parameters.
    ''' </summary>
    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock

        For Each theNode In nodes
            rawBlock.AddDataLine({InpFile.NumStr(theNode.NodeId, False), InpFile.NumStr(theNode.Coordinates.X, False), InpFile.NumStr(theNode.Coordinates.Y, False), InpFile.NumStr(theNode.Coordinates.Z, False)})
        Next
    End Sub
End Class
