''' <summary>
''' Represents a MEMBRANE SECTION block in a bridador .inp file
''' e.g.
''' ** SECTION: Section-Membrane-SP
''' *MEMBRANE SECTION, ELSET=Set-Membrane, MATERIAL=AL6061, CONTROLS=CTRL-1
''' 1.,
''' </summary>
Friend Class InpBlockMembraneSection
    Inherits Object
    Implements IInpBlock, IInpToModelable

    ''' <summary>
    ''' Reads a membrane section keyword block, keeps its element set name, material name and a
    ''' thickness taken from the first data value, and registers itself as a section of the parsed
    ''' input model. Conversion to model data looks up that element set and material in the parsed
    ''' model. It then creates a plate material carrying the thickness, adds a component using that
    ''' material and assigns the set's elements to it.
    ''' </summary>
    Const ParamELSET = "ELSET"
    Const ParamMATERIAL = "MATERIAL"
    Const ParamCONTROLS = "CONTROLS"
    Const ParamDENSITY = "DENSITY"
    Const ParamMEMBRANETHICKNESS = "MEMBRANETHICKNESS"
    Const ParamORIENTATION = "ORIENTATION"
    Const ParamPOISSON = "POISSON"

    Dim ElsetName As String
    Dim MaterialName As String
    Dim Thickness As Double

    Sub New(rawBlock As InpRawBlock)
        Me._LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames({ParamELSET, ParamMATERIAL, ParamCONTROLS, ParamDENSITY, ParamMEMBRANETHICKNESS, ParamORIENTATION, ParamPOISSON})
        Me.ElsetName = rawBlock(ParamELSET)
        Me.MaterialName = rawBlock(ParamMATERIAL)
        ' Thickness stays 0 when there is no data line or the first data line is empty; for the
        ' data line "1.," it becomes 1.
        If rawBlock.DataCount > 0 AndAlso rawBlock.Data(0).Length > 0 Then
            Me.Thickness = CommonUtilities.ValDbl(rawBlock.Data(0)(0))
        End If
    End Sub

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
    Dim _ErrorMessages As New List(Of String)

    Public Shared Function KeyWord() As String
        Return "MEMBRANE SECTION"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return InpBlockMembraneSection.KeyWord
        End Get
    End Property

    ''' <summary>
    ''' Only this block is consumed; blocks and blockIndex are left unchanged.
    ''' </summary>
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        model.AddSection(Me)
    End Sub


    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return Me._ErrorMessages
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
        Dim elset = inpModel.ElemSets.GetSet(ElsetName)
        ' An unknown element set produces neither a component nor an error message.
        If elset Is Nothing Then Return
        Dim material As MaterialProperties = Nothing
        ' If the material is undefined, it is reported and the component is still created and its
        ' elements assigned, with a Nothing material.
        If inpModel.Material(MaterialName) IsNot Nothing Then
            material = model.Materials.Add(MaterialName)
            inpModel.Material(MaterialName).ToModel(material, conversionErrors)
            material.GeometricType = Bridador.MaterialTypeType.Plate
            material.Prop(Bridador.MaterialProp.FirstGeometric) = Thickness

        Else
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Material " & MaterialName & " does not exist.")
        End If

        ' The component is named after the keyword, so every membrane section adds its own
        ' component with the same name.
        Dim compno = model.Components.Add(KeyWord)
        model.Components.Material(compno) = material
        For Each n In elset.Items
            ' Element numbers greater than NumElements are skipped without any message.
            If n > model.NumElements Then
                Continue For
            End If
            model.SetElementComponent(n, compno)
        Next n
    End Sub

    Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock

    End Sub

End Class
