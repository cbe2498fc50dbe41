Imports System.IO
Imports System.Text

''' <summary>
''' Writes the model as an ANSYS command file (APDL) for the preprocessor: element types,
''' isotropic materials, shell and link sections, nodes and elements, all in the m, kg, s, K
''' system. Anything the file can't hold is listed as an error at the top of the file, and
''' Write then returns False.
''' </summary>
Class AnsysFileWriter
    Private ReadOnly Model As ModelData
    Private ReadOnly Body As New StringBuilder
    Public ReadOnly ErrorMessages As New List(Of String)

    ''' <summary>ANSYS element type names by number, in order of first use.</summary>
    Private ReadOnly ElementTypes As New List(Of String)
    Private ReadOnly MaterialIds As New Dictionary(Of MaterialProperties, Integer)
    ''' <summary>Shell and link sections by material: a material gives one section of each kind.</summary>
    Private ReadOnly SectionIds As New Dictionary(Of String, Integer)

    Sub New(model As ModelData)
        Me.Model = model
    End Sub

    ''' <summary>Builds and writes the file. False when errors were found; they are in the file.</summary>
    Public Function Write(fileName As String) As Boolean
        Dim elementText = Elements()
        Using file As New StreamWriter(fileName, False, Encoding.ASCII)
            file.WriteLine("! " & CommonUtilities.GeneratedBy() & " for ANSYS")
            file.WriteLine("! Units: m, kg, s, K")
            For Each message In ErrorMessages
                file.WriteLine("! ERROR: " & message)
            Next
            file.WriteLine("/PREP7")
            For i = 0 To ElementTypes.Count - 1
                file.WriteLine("ET," & (i + 1) & "," & ElementTypes(i))
            Next
            file.Write(Body.ToString)
            Nodes(file)
            file.Write(elementText)
            file.WriteLine("FINISH")
        End Using
        Return ErrorMessages.Count = 0
    End Function

    Private Shared Function Num(value As Double) As String
        Return value.ToString("R", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub Nodes(file As StreamWriter)
        For n = 1 To Model.NumNodes
            Dim p = Model.Mesh.Coordinates(n)
            file.WriteLine("N," & n & "," & Num(p.X) & "," & Num(p.Y) & "," & Num(p.Z))
        Next
    End Sub

    Private Function ElementTypeId(name As String) As Integer
        If Not ElementTypes.Contains(name) Then ElementTypes.Add(name)
        Return ElementTypes.IndexOf(name) + 1
    End Function

    ''' <summary>The material's number, writing its properties the first time. 0 if it can't be written.</summary>
    Private Function MaterialId(mat As MaterialProperties) As Integer
        Dim id As Integer
        If MaterialIds.TryGetValue(mat, id) Then Return id
        If mat.MechanicalType <> MaterialTypeType.Isotropic Then
            ErrorMessages.Add("Only isotropic materials are written; material " & mat.Name & " is not.")
            MaterialIds(mat) = 0
            Return 0
        End If
        id = MaterialIds.Values.Where(Function(v) v > 0).DefaultIfEmpty(0).Max() + 1
        MaterialIds(mat) = id
        Body.AppendLine("! Material " & mat.Name)
        Body.AppendLine("MP,EX," & id & "," & Num(mat.Prop(MaterialProp.YoungsModulus)))
        Body.AppendLine("MP,PRXY," & id & "," & Num(mat.Prop(MaterialProp.PoissonRatio)))
        If mat.DensityType <> MaterialTypeType.NoDensityType Then
            Body.AppendLine("MP,DENS," & id & "," & Num(mat.Prop(MaterialProp.Density)))
        End If
        If NonZero(mat.Prop(MaterialProp.ThermalExpansionCoeff)) Then
            Body.AppendLine("MP,ALPX," & id & "," & Num(mat.Prop(MaterialProp.ThermalExpansionCoeff)))
        End If
        Return id
    End Function

    ''' <summary>A SHELL or LINK section for the material, writing it the first time.</summary>
    Private Function SectionId(mat As MaterialProperties, kind As String) As Integer
        Dim key = kind & ":" & mat.Name
        Dim id As Integer
        If SectionIds.TryGetValue(key, id) Then Return id
        id = SectionIds.Count + 1
        SectionIds(key) = id
        Body.AppendLine("SECTYPE," & id & "," & kind)
        If kind = "SHELL" Then
            Body.AppendLine("SECDATA," & Num(mat.Prop(MaterialProp.Thickness)))
        Else
            Body.AppendLine("SECDATA," & Num(mat.Prop(MaterialProp.Area)))
        End If
        Return id
    End Function

    ''' <summary>
    ''' The element commands. Each element gets TYPE, MAT and SECNUM when they change, then EN
    ''' with up to 8 nodes and EMORE for the rest, in ANSYS's node order.
    ''' </summary>
    Private Function Elements() As String
        Dim result As New StringBuilder
        Dim lastType = -1, lastMat = -1, lastSec = -1
        For Each elemId In Model.AllRealElementIds()
            Dim elem = Model.Element(elemId)
            Dim mat = elem.Material
            Dim typeName As String = Nothing
            Dim order As Integer() = Nothing
            Dim sectionKind As String = Nothing
            Select Case elem.Shape
                Case ShapeType.HEX8 : typeName = "SOLID185" : order = {1, 2, 3, 4, 5, 6, 7, 8}
                Case ShapeType.WEDGE6 : typeName = "SOLID185" : order = {1, 2, 3, 3, 4, 5, 6, 6}
                Case ShapeType.PYR5 : typeName = "SOLID185" : order = {1, 2, 3, 4, 5, 5, 5, 5}
                Case ShapeType.TET4 : typeName = "SOLID185" : order = {1, 2, 3, 3, 4, 4, 4, 4}
                Case ShapeType.HEX20 : typeName = "SOLID186" : order = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 17, 18, 19, 20, 13, 14, 15, 16}
                Case ShapeType.TET10 : typeName = "SOLID187" : order = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10}
                Case ShapeType.QUAD4 : typeName = "SHELL181" : order = {1, 2, 3, 4} : sectionKind = "SHELL"
                Case ShapeType.TRI3 : typeName = "SHELL181" : order = {1, 2, 3, 3} : sectionKind = "SHELL"
                Case ShapeType.QUAD8 : typeName = "SHELL281" : order = {1, 3, 5, 7, 2, 4, 6, 8} : sectionKind = "SHELL"
                Case ShapeType.TRI6 : typeName = "SHELL281" : order = {1, 3, 5, 5, 2, 4, 5, 6} : sectionKind = "SHELL"
                Case ShapeType.LINE2
                    If elem.Truss Then typeName = "LINK180" : order = {1, 2} : sectionKind = "LINK"
            End Select
            If typeName Is Nothing Then
                ErrorMessages.Add("Element " & elemId & " (" & elem.Shape.ToString & ") has no ANSYS equivalent here and is not written.")
                Continue For
            End If
            If sectionKind = "SHELL" AndAlso mat.GeometricType <> MaterialTypeType.Plate Then
                ErrorMessages.Add("Thickness not specified for shell in material " & mat.Name & ".")
                Continue For
            End If

            Dim typeId = ElementTypeId(typeName)
            Dim matId = MaterialId(mat)
            Dim secId = If(sectionKind Is Nothing, 0, SectionId(mat, sectionKind))
            If typeId <> lastType Then result.AppendLine("TYPE," & typeId) : lastType = typeId
            If matId <> lastMat AndAlso matId > 0 Then result.AppendLine("MAT," & matId) : lastMat = matId
            If secId <> lastSec AndAlso secId > 0 Then result.AppendLine("SECNUM," & secId) : lastSec = secId

            Dim nodes = order.Select(Function(k) elem.Node(k).ToString).ToList
            result.AppendLine("EN," & elemId & "," & String.Join(",", nodes.Take(8)))
            For first = 8 To nodes.Count - 1 Step 8
                result.AppendLine("EMORE," & String.Join(",", nodes.Skip(first).Take(8)))
            Next
        Next
        Return result.ToString
    End Function

End Class
