''' <summary>
''' SOLID SECTION block: gives the elements of ELSET a material, and an orientation. The optional
''' data value is the thickness of plane elements or the area of truss elements.
''' </summary>
Friend Class InpBlockSolidSection
    Implements IInpBlock, IInpToModelable

    Private Const ParamELSET As String = "ELSET"
    Private Const ParamMATERIAL As String = "MATERIAL"
    Private Const ParamORIENTATION As String = "ORIENTATION"
    Private Const ParamCONTROLS As String = "CONTROLS"

    Private ElsetName As String
    Private MaterialName As String
    Private OrientationName As String
    ''' <summary>
    ''' Set only when the data line gives a value; ToModel stores it as area for line elements and
    ''' as thickness otherwise.
    ''' </summary>
    Private ThicknessOrArea As Double
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamELSET, ParamMATERIAL, ParamORIENTATION, ParamCONTROLS})
        ElsetName = rawBlock(ParamELSET)
        MaterialName = rawBlock(ParamMATERIAL)
        OrientationName = rawBlock(ParamORIENTATION)
        ' A missing material is reported, but the rest of the block is still read.
        If MaterialName = "" Then _ErrorMessages.Add("MATERIAL parameter is missing.")
        If rawBlock.DataCount > 0 AndAlso rawBlock.Data(0).Length > 0 Then
            ThicknessOrArea = CommonUtilities.ValDbl(rawBlock.Data(0)(0))
        End If
    End Sub

    ''' <summary>
    ''' An empty orientation name and a zero thickness or area are not written.
    ''' </summary>
    Public Sub New(elSet As String, material As String, orientationName As String, thicknessOrArea As Double)
        ElsetName = elSet
        MaterialName = material
        Me.OrientationName = orientationName
        Me.ThicknessOrArea = thicknessOrArea
    End Sub

    Public Shared Function KeyWord() As String
        Return "SOLID SECTION"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        ' The block is only registered here. Conversion happens later in ToModel, which needs the
        ' element set in inpModel and the elements in model to exist.
        model.AddSection(Me)
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
        Dim elset = inpModel.ElemSets.GetSet(ElsetName)
        If elset Is Nothing Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Element set " & ElsetName & " does not exist.")
            ' Without the set nothing is created: no material and no component.
            Exit Sub
        End If
        Dim isLine As Boolean = False
        ' Only the first element of the set decides whether the section is for line elements; an
        ' id beyond the model's element count leaves it false.
        For Each elem In elset.Items
            If elem <= model.NumElements Then isLine = model.Element(elem).IsLine()
            Exit For
        Next
        Dim newMaterial As MaterialProperties = Nothing
        If inpModel.Material(MaterialName) IsNot Nothing Then
            ' A model material is added under MaterialName by this call and filled by the input
            ' material's ToModel.
            newMaterial = model.Materials.Add(MaterialName)
            inpModel.Material(MaterialName).ToModel(newMaterial, conversionErrors)
            If ThicknessOrArea <> 0 Then
                newMaterial.Prop(If(isLine, MaterialProp.Area, MaterialProp.Thickness)) = ThicknessOrArea
            End If
        Else
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Material " & MaterialName & " does not exist.")
        End If
        ' The component is named after the set and created even when the material is missing, in
        ' which case its material is Nothing.
        Dim newComponent As Integer = model.Components.Add(ElsetName)
        model.Components.Material(newComponent) = newMaterial
        Dim orientation As InpBlockOrientation = inpModel.Orientation(OrientationName)
        For Each elem In elset.Items
            ' Ids beyond the model's element count are skipped. Each remaining element gets the
            ' component, the truss flag for line sections, and the orientation if one was found by
            ' name.
            If elem <= model.NumElements Then
                model.SetElementComponent(elem, newComponent)
                If isLine Then model.Mesh.Element(elem).Truss = True
                If orientation IsNot Nothing Then orientation.ApplyToElement(model, elem, conversionErrors)
            End If
        Next
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamELSET) = ElsetName
        rawBlock(ParamMATERIAL) = MaterialName
        ' Empty orientation names and zero thickness or area are left out, matching what the
        ' reading constructor takes as absent.
        If Not String.IsNullOrEmpty(OrientationName) Then rawBlock(ParamORIENTATION) = OrientationName
        If ThicknessOrArea <> 0 Then rawBlock.AddDataLine(New String() {InpFile.NumStr(ThicknessOrArea, False)})
    End Sub
End Class
