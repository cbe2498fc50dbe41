''' <summary>
''' BEAM SECTION block: SECTION=RECT (a, b), CIRC (r), PIPE (outer radius, thickness) or BOX (a, b,
''' four wall thicknesses) on the first data line, the local 1-direction on the second.
''' </summary>
Friend Class InpBlockBeamSection
    Implements IInpBlock, IInpToModelable

    Private Const ParamELSET As String = "ELSET"
    Private Const ParamMATERIAL As String = "MATERIAL"
    Private Const ParamSECTION As String = "SECTION"
    Private Const ParamOFFSET1 As String = "OFFSET1"
    Private Const ParamOFFSET2 As String = "OFFSET2"

    Private ElsetName As String
    Private MaterialName As String
    Private Section As String
    ''' <summary>
    ''' Blank fields on the first data line are skipped, so later values move up: "2.0,,1.5" gives
    ''' {2.0, 1.5}, and 1.5 is then read as the second dimension.
    ''' </summary>
    Private Dimensions As New List(Of Double)
    ''' <summary>
    ''' Set only when the second data line has at least three fields.
    ''' </summary>
    Private Direction As VectorDouble
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamELSET, ParamMATERIAL, ParamSECTION, ParamOFFSET1, ParamOFFSET2})
        ElsetName = rawBlock(ParamELSET)
        MaterialName = rawBlock(ParamMATERIAL)
        Section = rawBlock(ParamSECTION)
        ' Offsets are read only so that a warning can be given; they never reach the model.
        If rawBlock(ParamOFFSET1) <> "" OrElse rawBlock(ParamOFFSET2) <> "" Then _ErrorMessages.Add("Beam offsets are ignored.")
        If rawBlock.DataCount > 0 Then
            For Each field In rawBlock.Data(0)
                If field <> "" Then Dimensions.Add(CommonUtilities.ValDbl(field))
            Next
        End If
        ' Only the first three fields of the second data line are used for the direction.
        If rawBlock.DataCount > 1 AndAlso rawBlock.Data(1).Length >= 3 Then
            Direction = New VectorDouble(CommonUtilities.ValDbl(rawBlock.Data(1)(0)), CommonUtilities.ValDbl(rawBlock.Data(1)(1)), CommonUtilities.ValDbl(rawBlock.Data(1)(2)))
        End If
    End Sub

    ''' <summary>
    ''' The section shape and sizes come from the material's geometric type. Shapes the keyword has
    ''' no form for get an error message and no dimensions.
    ''' </summary>
    Public Sub New(elSet As String, materialName As String, material As MaterialProperties, direction As VectorDouble)
        ElsetName = elSet
        Me.MaterialName = materialName
        Me.Direction = direction
        ' Worked examples: a rectangular tube with a=40, b=20 and thickness 2 gives BOX {40, 20,
        ' 2, 2, 2, 2}; a circular tube with OD 50 and ID 40 gives PIPE {25, 5}, the outer radius
        ' and (50-40)/2.
        Select Case material.GeometricType
            Case MaterialTypeType.RectangularBar
                Section = "RECT"
                Dimensions.AddRange({material.Prop(MaterialProp.Recta), material.Prop(MaterialProp.Rectb)})
            Case MaterialTypeType.RectangularTube
                Section = "BOX"
                Dim t = material.Prop(MaterialProp.RectThickness)
                Dimensions.AddRange({material.Prop(MaterialProp.Recta), material.Prop(MaterialProp.Rectb), t, t, t, t})
            Case MaterialTypeType.CircularBar
                Section = "CIRC"
                Dimensions.Add(material.Prop(MaterialProp.RoundOD) / 2)
            Case MaterialTypeType.CircularTube
                Section = "PIPE"
                Dimensions.AddRange({material.Prop(MaterialProp.RoundOD) / 2, (material.Prop(MaterialProp.RoundOD) - material.Prop(MaterialProp.RoundID)) / 2})
            Case Else
                ' Other geometric types are written as RECT with an empty dimension line, and the
                ' error message records this.
                Section = "RECT"
                _ErrorMessages.Add("Beam section of material """ & material.Name & """ has no CalculiX form.")
        End Select
    End Sub

    Public Shared Function KeyWord() As String
        Return "BEAM SECTION"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        model.AddSection(Me)
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    ''' <summary>
    ''' Missing positions read as 0, so a short data line yields zero sizes and no index error.
    ''' </summary>
    Private Function Dimension(index As Integer) As Double
        Return If(index < Dimensions.Count, Dimensions(index), 0.0)
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
        Dim elset = inpModel.ElemSets.GetSet(ElsetName)
        ' Without the element set nothing is added to the model: no material, no component.
        If elset Is Nothing Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Element set " & ElsetName & " does not exist.")
            Exit Sub
        End If
        ' The material is added under its name even when the file does not define it; it then
        ' keeps its default properties and an error is recorded.
        Dim newMaterial As MaterialProperties = model.Materials.Add(MaterialName)
        If inpModel.Material(MaterialName) IsNot Nothing Then
            inpModel.Material(MaterialName).ToModel(newMaterial, conversionErrors)
        Else
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Material " & MaterialName & " does not exist.")
        End If
        ' This reverses the writing constructor: CIRC r=12.5 gives OD 25; PIPE {25, 5} gives OD 50
        ' and ID 2*(25-5) = 40. BOX uses only the third dimension as the wall thickness, so
        ' differing wall thicknesses are not kept.
        Select Case Section
            Case "RECT"
                newMaterial.GeometricType = MaterialTypeType.RectangularBar
                newMaterial.Prop(MaterialProp.Recta) = Dimension(0)
                newMaterial.Prop(MaterialProp.Rectb) = Dimension(1)
            Case "BOX"
                newMaterial.GeometricType = MaterialTypeType.RectangularTube
                newMaterial.Prop(MaterialProp.Recta) = Dimension(0)
                newMaterial.Prop(MaterialProp.Rectb) = Dimension(1)
                newMaterial.Prop(MaterialProp.RectThickness) = Dimension(2)
            Case "CIRC"
                newMaterial.GeometricType = MaterialTypeType.CircularBar
                newMaterial.Prop(MaterialProp.RoundOD) = 2 * Dimension(0)
            Case "PIPE"
                newMaterial.GeometricType = MaterialTypeType.CircularTube
                newMaterial.Prop(MaterialProp.RoundOD) = 2 * Dimension(0)
                newMaterial.Prop(MaterialProp.RoundID) = 2 * (Dimension(0) - Dimension(1))
            Case Else
                ' An unknown section still gets its component below, with the material's geometric
                ' type left as it was.
                conversionErrors.Add(InpFile.MessageHeader(Me) & "SECTION=" & Section & " is not supported.")
        End Select
        ' One component per beam section, named after the element set, carries the new material.
        Dim newComponent As Integer = model.Components.Add(ElsetName)
        model.Components.Material(newComponent) = newMaterial
        For Each elem In elset.Items
            ' Element numbers above the model's element count are skipped without a message.
            If elem <= model.NumElements Then
                model.SetElementComponent(elem, newComponent)
                ' A zero direction leaves each element's orientation unchanged.
                If Not Direction.IsZero Then model.Mesh.Element(elem).SetPerElementOrientation(OrientationType.VectorV, Direction, Nothing, Nothing)
            End If
        Next
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamELSET) = ElsetName
        rawBlock(ParamMATERIAL) = MaterialName
        rawBlock(ParamSECTION) = Section
        ' The first data line holds the dimensions in the keyword's order, the second the
        ' direction's X, Y and Z.
        rawBlock.AddDataLine(Dimensions.Select(Function(d) InpFile.NumStr(d, False)).ToList)
        rawBlock.AddDataLine(New String() {InpFile.NumStr(Direction.X, False), InpFile.NumStr(Direction.Y, False), InpFile.NumStr(Direction.Z, False)})
    End Sub
End Class
