' Gathers the blocks of one analysis step together with its step-level flags. ToInpFile writes a
' step header, then the inner blocks that are also inp blocks, then an end-step block. ToModel
' chooses one dimension code from the elements and passes it, along with this step, to each inner
' block in order. It then removes displacement supports in thermal analyses.
Option Compare Binary

Friend Class InpStep

    Public NlGeom As Boolean
    Public Perturbation As Boolean
    Public Inc As Integer
    Public AmplitudeStep As Boolean = False
    Private InnerBlocks As New List(Of IInpStepBlock)

    Public Sub AddBlock(newBlock As IInpStepBlock)
        InnerBlocks.Add(newBlock)
    End Sub
    Public Sub AddBlocks(newBlocks As IEnumerable(Of IInpStepBlock))
        For Each newBlock In newBlocks
            InnerBlocks.Add(newBlock)
        Next
    End Sub

    Public Sub ToInpFile(inpFileTarget As InpFile)
        inpFileTarget.AddBlock(New InpBlockStep(NlGeom, Perturbation, Inc, AmplitudeStep))
        For Each block In InnerBlocks
            If TypeOf block Is IInpBlock Then
                inpFileTarget.AddBlock(CType(block, IInpBlock))
            End If
        Next
        inpFileTarget.AddBlock(New InpBlockEndStep)
    End Sub

    ''' <summary>
    ''' Returns a copy, so a caller that adds to it does not change the step.
    ''' </summary>
    Public Function Blocks() As List(Of IInpStepBlock)
        Return New List(Of IInpStepBlock)(InnerBlocks)
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, elements As IEnumerable(Of InpElement), conversionErrors As IList(Of String))

        Dim has2d, has3d, hasAxisym As Boolean
        For Each ie In elements
            Select Case ie.Type.Dimensions
                Case 2
                    has2d = True
                Case 3
                    has3d = True
                Case 4
                    hasAxisym = True
            End Select
        Next
        ' If any two of the three kinds are present, one warning is added. All elements are then
        ' treated as the single kind chosen below.
        If (has2d And has3d) Or (has2d And hasAxisym) Or (has3d And hasAxisym) Then
            conversionErrors.Add("A mixture of 2D, 3D and/or axisymmetric elements exist. They have all been converted to the same type.")
        End If
        Dim convDimensions As Integer
        ' Each later check overrides the earlier ones, so 3D wins over axisymmetric, which wins
        ' over 2D. For example, 2D plus axisymmetric gives 4.
        If has2d Then
            convDimensions = 2
        End If
        If hasAxisym Then
            convDimensions = 4
        End If
        If has3d Then
            convDimensions = 3
        End If
        'Arbitrary 3 if no elements exist
        If convDimensions = 0 Then
            convDimensions = 3
        End If

        For Each i In InnerBlocks
            i.ToModel(model, inpModel, convDimensions, Me, conversionErrors)
        Next
        ' Runs after all inner blocks. In steady or transient thermal analyses, it deletes every
        ' displacement selection property and adds one message if any existed.
        If model.AnalysisType = AnalysisTypeType.ThermalSteady3D Or model.AnalysisType = AnalysisTypeType.ThermalTransient3D Then
            Dim unwantedDisps As New List(Of spDisplacement)(model.SelectionProperties.AllItems(Of spDisplacement))
            If unwantedDisps.Count > 0 Then
                conversionErrors.Add("*BOUNDARY with DOFs 1-3 ignored in *HEAT TRANSFER step.")
            End If
            For Each d In unwantedDisps
                model.SelectionProperties.Delete(d, model.NamedSelections)
            Next
        End If
    End Sub
End Class
