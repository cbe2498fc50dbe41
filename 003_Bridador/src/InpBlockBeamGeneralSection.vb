Friend Class InpBlockBeamGeneralSection
    Implements IInpBlock
    Implements IInpToModelable
    Const ParamELSET As String = "ELSET"
    Const ParamMATERIAL As String = "MATERIAL"
    Const ParamSECTION As String = "SECTION"
    Const ParamORIENTATION As String = "ORIENTATION"
    Const ParamOFFSET1 As String = "OFFSET1"
    Const ParamOFFSET2 As String = "OFFSET2"
    Public Const SectionPipe As String = "PIPE"

    'ABAQUS supports other section types, but we offer no conversion path from them.
    '  
    ' Their common characteristics are:
    '  - the geometry and material are defined in the same statement, and cannot be defined by 
    '    separate blocks
    '  - geometry if defined by preset variables (e.g. for pipe, the pipe's radius and wall thickness)
    '  - general properties can be defined (area, inertia, shear center etc). These properties 
    '    are integrated from stress/strain. 
    '  - because these properties are defined by stress/strain, they are defined in terms of the 
    '    beam's axis and local frame, so are not supposed to change within a beam and are set using 
    '    *BEAM GENERAL SECTION and followed by the beam's axis, as well as whether to include shear
    '    deformation or not. 
    '  - *NSECTION can be used to simplify the geometry, to give a single number.
    '  - *SURFACE FACE also needed for certain section types - *
    Dim ElsetName As String
    Dim MaterialName As String
    Dim SectionName As String
    Dim GeometricData As Double()
    Dim SectionAxis As VectorDouble
    Dim Offset1 As Double
    Dim Offset2 As Double
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return Me._LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        Me._LineNumber = rawBlock.LineNumber

        rawBlock.CompleteParameterNames({ParamELSET, ParamMATERIAL, ParamSECTION, ParamORIENTATION, ParamOFFSET1, ParamOFFSET2})

        ElsetName = rawBlock(ParamELSET)
        MaterialName = rawBlock(ParamMATERIAL)
        SectionName = rawBlock(ParamSECTION)
        If Not String.IsNullOrEmpty(rawBlock(ParamOFFSET1)) Then Offset1 = CommonCode.ParseFortranDouble(rawBlock(ParamOFFSET1))
        If Not String.IsNullOrEmpty(rawBlock(ParamOFFSET2)) Then Offset2 = CommonCode.ParseFortranDouble(rawBlock(ParamOFFSET2))
        Dim NumberOfGeometryItems As Integer
        ' Any prefix of PIPE, such as P or PI, is accepted and stored as PIPE.
        If SectionPipe.StartsWith(SectionName) Then
            NumberOfGeometryItems = 2
            SectionName = SectionPipe
        Else
            ' With an unsupported section, NumberOfGeometryItems stays 0, so GeometricData is
            ' empty and the first data line is not read.
            _ErrorMessages.Add("SECTION=" & SectionName & " is not supported.")
        End If
        ReDim GeometricData(0 To NumberOfGeometryItems - 1)
        If rawBlock.DataCount > 0 Then
            For i = 0 To NumberOfGeometryItems - 1
                ' Values missing from a short first line stay 0.
                If rawBlock.Data(0).Length > i Then
                    GeometricData(i) = CommonCode.ParseFortranDouble(rawBlock.Data(0)(i))
                End If
            Next
            'For pipe, radius then thickness.

        End If
        SectionAxis = New VectorDouble(0, 0, -1) 'Defaults in case of TRANSVERSE SHEAR STIFFNESS
        ' Each component is replaced only if present, so a short second line keeps the defaults
        ' for the rest.
        If rawBlock.DataCount > 1 Then
            If rawBlock.Data(1).Length > 0 Then SectionAxis.X = CommonCode.ParseFortranDouble(rawBlock.Data(1)(0))
            If rawBlock.Data(1).Length > 1 Then SectionAxis.Y = CommonCode.ParseFortranDouble(rawBlock.Data(1)(1))
            If rawBlock.Data(1).Length > 2 Then SectionAxis.Z = CommonCode.ParseFortranDouble(rawBlock.Data(1)(2))
            ' A zero vector is reported but kept, and ToModel then skips the orientation.
            If SectionAxis.Magnitude = 0 Then
                _ErrorMessages.Add("Cannot read orientation vector.")
            End If
        End If
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        model.AddSection(Me)
    End Sub

    Public Shared Function KeyWord() As String
        Return "BEAM GENERAL SECTION"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
        Dim mecwaymat As MaterialProperties
        ' If the element set is not found, nothing is converted.
        If inpModel.ElemSets.GetSet(ElsetName) IsNot Nothing Then
            If inpModel.Material(MaterialName) IsNot Nothing Then
                mecwaymat = model.Materials.Add(MaterialName)
                inpModel.Material(MaterialName).ToModel(mecwaymat, conversionErrors)
                Select Case SectionName
                    Case SectionPipe
                        mecwaymat.GeometricType = MaterialTypeType.CircularTube
                        ' Radius r and wall thickness t give OD = 2r and ID = 2(r - t). For
                        ' example, r = 10 and t = 1 give OD 20 and ID 18.
                        mecwaymat.Prop(MaterialProp.RoundOD) = GeometricData(0) * 2
                        mecwaymat.Prop(MaterialProp.RoundID) = (GeometricData(0) - GeometricData(1)) * 2
                    Case Else
                        mecwaymat.GeometricType = MaterialTypeType.UniformGeneralSection
                End Select

            Else
                conversionErrors.Add(InpFile.MessageHeader(Me) & "Material " & MaterialName & " does not exist.")
            End If
            Dim component = model.Components.Add(KeyWord)
            model.Components.Material(component) = mecwaymat
            For Each element In inpModel.ElemSets.GetSet(ElsetName).Items
                ' Element numbers above model.NumElements are skipped.
                If element <= model.NumElements Then model.SetElementComponent(element, component)
            Next

            If SectionAxis.Magnitude <> 0 Then
                For Each element In inpModel.ElemSets.GetSet(ElsetName).Items
                    If element <= model.NumElements Then
                        ' SectionAxis becomes the per-element V orientation vector.
                        model.Mesh.Element(element).SetPerElementOrientation(OrientationType.VectorV, New VectorDouble, SectionAxis, Nothing)
                    End If
                Next
            End If
        End If


    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamELSET) = ElsetName ' "ELSET" 
        rawBlock(ParamMATERIAL) = MaterialName '"MATERIAL" 
        rawBlock(ParamSECTION) = SectionName '"SECTION" 
        ' Zero offsets are left out of the parameters.
        If Offset1 <> 0 Then
            rawBlock(ParamOFFSET1) = Offset1
        End If
        If Offset2 <> 0 Then
            rawBlock(ParamOFFSET2) = Offset2
        End If
        ' The first data line holds one value per geometric item, and the second always holds the
        ' three axis components.
        Dim FirstLine(GeometricData.Length - 1) As String
        For i = 0 To GeometricData.Length - 1
            FirstLine(i) = InpFile.NumStr(GeometricData(i), False)
        Next
        rawBlock.AddDataLine(FirstLine)
        rawBlock.AddDataLine({InpFile.NumStr(SectionAxis.X, False), InpFile.NumStr(SectionAxis.Y, False), InpFile.NumStr(SectionAxis.Z, False)})
    End Sub
End Class
