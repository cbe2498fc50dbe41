Imports System.IO
Imports System.Globalization
Imports System.Xml

''' <summary>
''' Exports the active solution for ParaView: a .pvd collection naming one VTK unstructured grid
''' (.vtu, ASCII) per time step or mode, or a single one for a plain solution. Every node result
''' becomes point data, and the displacement components also form one "Displacement" vector.
''' </summary>
Friend Class ParaviewFile

    ''' <summary>
    ''' The .vtu files go in the same folder as fileName and are named from its base name plus an
    ''' index. For example, "run.pvd" with three time steps gives run_0.vtu, run_1.vtu and
    ''' run_2.vtu.
    ''' </summary>
    Public Shared Sub WritePvdPlusVtu(project As ProjectClass, fileName As String)
        Dim model As ModelData = project.ActiveSolutionModel
        Dim directory As String = Path.GetDirectoryName(Path.GetFullPath(fileName))
        Dim baseName As String = Path.GetFileNameWithoutExtension(fileName)

        ' Each data set: its time (or mode number) and its results.
        Dim dataSets As New List(Of Tuple(Of Double, SolutionVariableCollection))
        ' Time steps win over modes: if both exist, only the time steps are written. With neither,
        ' the model's own results form one data set at time 0.
        If model.TimeSteps.Count > 0 Then
            For Each id In model.TimeSteps.TimeStepIds()
                dataSets.Add(Tuple.Create(model.TimeSteps.NativeTimeValue(id), model.TimeSteps.FieldVariables(id)))
            Next
        ElseIf model.Modes.Count > 0 Then
            For Each modeNo In model.Modes.ModesNumbers
                ' The mode number is used as the timestep value, so ParaView steps through the
                ' modes as if they were times.
                dataSets.Add(Tuple.Create(CDbl(modeNo), model.Modes.FieldVariables(modeNo)))
            Next
        Else
            dataSets.Add(Tuple.Create(0.0, model.FieldVariables))
        End If

        Dim settings As New XmlWriterSettings With {.Indent = True}
        Using pvd As XmlWriter = XmlWriter.Create(fileName, settings)
            pvd.WriteStartElement("VTKFile")
            pvd.WriteAttributeString("type", "Collection")
            pvd.WriteAttributeString("version", "0.1")
            pvd.WriteStartElement("Collection")
            ' Each .vtu is written before its DataSet entry. The file attribute holds only the
            ' bare name, which resolves against the .pvd's own folder, where the file was just
            ' written.
            For i = 0 To dataSets.Count - 1
                Dim vtuName As String = baseName & "_" & i.ToString(CultureInfo.InvariantCulture) & ".vtu"
                WriteVtu(model, dataSets(i).Item2, Path.Combine(directory, vtuName))
                pvd.WriteStartElement("DataSet")
                ' The "R" format lets the value read back exactly, and the invariant culture
                ' always writes a dot as the decimal separator.
                pvd.WriteAttributeString("timestep", dataSets(i).Item1.ToString("R", CultureInfo.InvariantCulture))
                pvd.WriteAttributeString("group", "")
                pvd.WriteAttributeString("part", "0")
                pvd.WriteAttributeString("file", vtuName)
                pvd.WriteEndElement()
            Next
            pvd.WriteEndElement()
            pvd.WriteEndElement()
        End Using
    End Sub

    ''' <summary>
    ''' VTK cell type and the order of the element's local nodes (1-based) in VTK's node order.
    ''' </summary>
    Private Shared Function VtkCell(shape As ShapeType, ByRef localNodes As Integer()) As Integer
        ' An unlisted shape returns 0 with no nodes, and WriteVtu then skips that element.
        ' Position i of localNodes gives the local node for VTK point i. For TRI6, VTK point 2 is
        ' local node 3 and point 4 is local node 2.
        Select Case shape
            Case ShapeType.LINE2 : localNodes = {1, 2} : Return 3
            Case ShapeType.LINE3 : localNodes = {1, 3, 2} : Return 21
            Case ShapeType.TRI3 : localNodes = {1, 2, 3} : Return 5
            Case ShapeType.TRI6 : localNodes = {1, 3, 5, 2, 4, 6} : Return 22
            Case ShapeType.QUAD4 : localNodes = {1, 2, 3, 4} : Return 9
            Case ShapeType.QUAD8 : localNodes = {1, 3, 5, 7, 2, 4, 6, 8} : Return 23
            Case ShapeType.TET4 : localNodes = {1, 2, 3, 4} : Return 10
            Case ShapeType.TET10 : localNodes = Enumerable.Range(1, 10).ToArray : Return 24
            Case ShapeType.PYR5 : localNodes = {1, 2, 3, 4, 5} : Return 14
            Case ShapeType.PYR13 : localNodes = Enumerable.Range(1, 13).ToArray : Return 27
            Case ShapeType.WEDGE6 : localNodes = {1, 2, 3, 4, 5, 6} : Return 13
            Case ShapeType.WEDGE15 : localNodes = {1, 2, 3, 4, 5, 6, 7, 8, 9, 13, 14, 15, 10, 11, 12} : Return 26
            Case ShapeType.HEX8 : localNodes = {1, 2, 3, 4, 5, 6, 7, 8} : Return 12
            ' Here local nodes 17 to 20 come before 13 to 16. The other positions keep their
            ' order.
            Case ShapeType.MaxShape : localNodes = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 17, 18, 19, 20, 13, 14, 15, 16} : Return 25
            Case Else : localNodes = Nothing : Return 0
        End Select
    End Function

    Private Shared Sub WriteVtu(model As ModelData, results As SolutionVariableCollection, fileName As String)
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        ' Points are numbered from 0 in the file, so node n is point n - 1.
        Dim connectivity As New List(Of Integer)
        Dim offsets As New List(Of Integer)
        Dim types As New List(Of Integer)
        ' Offsets record where each cell ends in connectivity. A TRI3 followed by a QUAD4 gives
        ' seven connectivity entries and offsets of 3 and 7.
        For e = 1 To model.NumElements
            Dim element As ElementImplementation = model.Mesh.Element(e)
            Dim localNodes As Integer() = Nothing
            Dim cellType As Integer = VtkCell(element.Shape, localNodes)
            ' Skipped elements add no cell. NumberOfCells is therefore taken from types, not from
            ' NumElements.
            If cellType = 0 Then Continue For
            For Each k In localNodes
                connectivity.Add(element(k) - 1)
            Next
            offsets.Add(connectivity.Count)
            types.Add(cellType)
        Next

        Dim settings As New XmlWriterSettings With {.Indent = True}
        Using vtu As XmlWriter = XmlWriter.Create(fileName, settings)
            vtu.WriteStartElement("VTKFile")
            vtu.WriteAttributeString("type", "UnstructuredGrid")
            vtu.WriteAttributeString("version", "0.1")
            vtu.WriteStartElement("UnstructuredGrid")
            vtu.WriteStartElement("Piece")
            ' Every node becomes a point, including nodes used by no written cell.
            vtu.WriteAttributeString("NumberOfPoints", model.NumNodes.ToString(inv))
            vtu.WriteAttributeString("NumberOfCells", types.Count.ToString(inv))

            vtu.WriteStartElement("PointData")
            Dim nodeVariables = results.NodesWithValues()
            ' The vector is written only when X values exist. Y and Z are then read through
            ' NodeValueOrZero, so a missing component becomes 0. The query runs node by node with
            ' x, y, z inside, giving three values per node.
            If nodeVariables.ContainsKey(FieldVariableType.DisplacementX) Then
                Dim components As FieldVariableType() = {FieldVariableType.DisplacementX, FieldVariableType.DisplacementY, FieldVariableType.DisplacementZ}
                WriteDataArray(vtu, "Displacement", 3,
                               From n In Enumerable.Range(1, model.NumNodes), c In components
                               Select NodeValueOrZero(results, c, n))
            End If
            ' Every node variable is also written as its own scalar array, named by its ToString,
            ' including the displacement components already in the vector.
            For Each variable In nodeVariables.Keys
                WriteDataArray(vtu, variable.ToString, 1,
                               From n In Enumerable.Range(1, model.NumNodes) Select NodeValueOrZero(results, variable, n))
            Next
            vtu.WriteEndElement()

            vtu.WriteStartElement("Points")
            ' The Points array needs no name. Coordinates are written as stored, with no unit
            ' conversion, as x, y, z for each node in node order.
            WriteDataArray(vtu, Nothing, 3,
                           From n In Enumerable.Range(1, model.NumNodes), axis In {0, 1, 2}
                           Let p = model.Mesh.Coordinates(n)
                           Select If(axis = 0, p.X, If(axis = 1, p.Y, p.Z)))
            vtu.WriteEndElement()

            vtu.WriteStartElement("Cells")
            WriteIntegerArray(vtu, "connectivity", connectivity)
            WriteIntegerArray(vtu, "offsets", offsets)
            WriteIntegerArray(vtu, "types", types)
            vtu.WriteEndElement()

            ' These close Piece, UnstructuredGrid and VTKFile, in that order.
            vtu.WriteEndElement()
            vtu.WriteEndElement()
            vtu.WriteEndElement()
        End Using
    End Sub

    ''' <summary>
    ''' Nodes without a value get 0, since VTK point data needs one value per point.
    ''' </summary>
    Private Shared Function NodeValueOrZero(results As SolutionVariableCollection, variable As FieldVariableType, nodeId As Integer) As Double
        ' NodeValueNullable yields a value with no HasValue when a node lacks a result. That is
        ' mapped to 0.
        Dim value As Double? = results.NodeValueNullable(variable, nodeId)
        Return If(value.HasValue, value.Value, 0.0)
    End Function

    ''' <summary>
    ''' The whole array becomes one space-separated text node. Values use "R" so doubles round-trip
    ''' exactly.
    ''' </summary>
    Private Shared Sub WriteDataArray(writer As XmlWriter, name As String, components As Integer, values As IEnumerable(Of Double))
        writer.WriteStartElement("DataArray")
        writer.WriteAttributeString("type", "Float64")
        If name IsNot Nothing Then writer.WriteAttributeString("Name", name)
        writer.WriteAttributeString("NumberOfComponents", components.ToString(CultureInfo.InvariantCulture))
        writer.WriteAttributeString("format", "ascii")
        writer.WriteString(String.Join(" ", From v In values Select v.ToString("R", CultureInfo.InvariantCulture)))
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Connectivity, offsets and types share this form. Each holds integers in the invariant
    ''' culture.
    ''' </summary>
    Private Shared Sub WriteIntegerArray(writer As XmlWriter, name As String, values As IEnumerable(Of Integer))
        writer.WriteStartElement("DataArray")
        writer.WriteAttributeString("type", "Int32")
        writer.WriteAttributeString("Name", name)
        writer.WriteAttributeString("format", "ascii")
        writer.WriteString(String.Join(" ", From v In values Select v.ToString(CultureInfo.InvariantCulture)))
        writer.WriteEndElement()
    End Sub

End Class
