Option Compare Binary

#Region "Shell section"

'Line 3+: 
'    a. Only appear if the section is not in the form of a composite laminate layup.
'       If composite is specified, this line is replaced by a set of lines in the form defined above.
'       One line of data per Integration point for this option.
'    b. Thickness: Material Thickness.
'    c. Material integration point: Number identifying integration 
'       point for which material point properties are used at this 
'       integration point. By default ABAQUS/CAE assigns material 
'       point 1 to the first integration point, 2 to the second, and 
'       so on, unless it is specified explicitly. Material orientation 
'       is specified by the ORIENTATION parameter or user subroutine 
'       ORIENT.
'    d. Ignored
'    e. Name describing material at this integration point.
'    f. Orientation name.
'    g. Name of field variable data with which this thickness variation
'       is associated. The thickness value at the ith integration point
'       will be taken from the ith column of data in PROPERTY 
'       TYPE=THICKNESS in the NAMED FIELD VARIABLE data that are 
'       active in the current step.
'Material_1, thickness_1, integration_point_1, field_name_1,
'material_2, thicknes_2, integration_point_2,  field_name_2,  ...
'Material_N, thickness_N, integration_point_N, field_name_N

''' <summary>
''' Represents a *SHELL SECTION block.
''' </summary>
''' <remarks></remarks>
Friend Class InpBlockShellSection
    Implements IInpBlock, IInpToModelable

    Private Const ParamELSET As String = "ELSET"
    Private Const ParamCOMPOSITE As String = "COMPOSITE"
    Private Const ParamMATERIAL As String = "MATERIAL"
    Private Const ParamCONTROLS As String = "CONTROLS"
    Private Const ParamDENSITY As String = "DENSITY"
    Private Const ParamLAYUP As String = "LAYUP"
    Private Const ParamNODALTHICKNESS As String = "NODALTHICKNESS"
    Private Const ParamOFFSET As String = "OFFSET"
    Private Const ParamORIENTATION As String = "ORIENTATION"
    Private Const ParamPOISSON As String = "POISSON"
    Private Const ParamSECTIONINTEGRATION As String = "SECTIONINTEGRATION"
    Private Const ParamSHELLTHICKNESS As String = "SHELLTHICKNESS"
    Private Const ParamSTACKDIRECTION As String = "STACKDIRECTION"
    Private Const ParamSYMMETRIC As String = "SYMMETRIC"
    Private Const ParamTEMPERATURE As String = "TEMPERATURE"
    Private Const ParamTHICKNESSMODULUS As String = "THICKNESSMODULUS"
    Private ElsetName As String
    Private MaterialName As String
    Private IsComposite As Boolean
    Private Thickness As Double
    Private OrientationName As String
    Private Offset As Double
    Private LayerThicknesses As List(Of Double)
    Private LayerMaterials As List(Of String)
    Private ReadOnly _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    'Parse raw data
    'Strings are kept here though numeric values are parsed as they are specifically used in the format.
    'Any errors encountered are added to the error list.
    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber

        'ELSET parameter
        rawBlock.CompleteParameterNames(New String() {ParamELSET, ParamCOMPOSITE, ParamMATERIAL, ParamCONTROLS, ParamDENSITY, ParamLAYUP, ParamNODALTHICKNESS, ParamOFFSET, ParamORIENTATION, ParamPOISSON, ParamSECTIONINTEGRATION, ParamSHELLTHICKNESS, ParamSTACKDIRECTION, ParamSYMMETRIC, ParamTEMPERATURE, ParamTHICKNESSMODULUS})
        ElsetName = rawBlock(ParamELSET)

        'ORIENTATION parameter
        OrientationName = rawBlock(ParamORIENTATION)

        ' MATERIAL takes precedence when both MATERIAL and COMPOSITE are present.
        If rawBlock.Parameters.ContainsKey(ParamMATERIAL) Then
            'Not composite
            IsComposite = False

            'MATERIAL parameter
            MaterialName = rawBlock(ParamMATERIAL)
            'THICKNESS parameter
            If rawBlock.DataCount > 0 Then
                ' Thickness is the first field of the first data line; any other fields and
                ' lines are ignored. With no data, it stays 0 and an error is recorded.
                Thickness = CommonUtilities.ValDbl(rawBlock.Data(0)(0))
            Else
                _ErrorMessages.Add("No thickness specified.")
            End If
        ElseIf rawBlock.Parameters.ContainsKey(ParamCOMPOSITE) Then
            IsComposite = True
            ' Only the flag is kept; layer data lines are not parsed.
            _ErrorMessages.Add("COMPOSITE parameter is not supported.")
        Else
            'One of material or composite is required
            _ErrorMessages.Add("MATERIAL or COMPOSITE parameter is missing.")
        End If
    End Sub

    'Construct from properties, for simple shell section
    'This assumes there is a block with matching name for the material
    Public Sub New(elSet As String, material As String, orientationName As String, thickness As Double, bridadorOffset As Double)
        ElsetName = elSet
        MaterialName = material
        Me.OrientationName = orientationName
        Me.Thickness = thickness

        'Offset as given in file is a fraction of the thickness
        If thickness <> 0 Then
            Offset = -bridadorOffset / thickness
        End If
    End Sub

    'Construct from properties, for composite shell layup
    Public Sub New(elSet As String, orientationBaseName As String, materials As IList(Of String), thicknesses As IList(Of Double), ByVal bridadorOffset As Double)
        ' Offset is relative to the total layer thickness. Example: layers 1 and 3 with offset
        ' 1 give -0.25. Materials must have at least as many entries as thicknesses, because
        ' FillRawBlock reads them by layer position.
        ElsetName = elSet
        IsComposite = True
        Me.OrientationName = orientationBaseName
        LayerMaterials = New List(Of String)(materials)
        LayerThicknesses = New List(Of Double)(thicknesses)
        Dim totalThickness As Double
        For Each t In LayerThicknesses
            totalThickness += t
        Next
        If totalThickness <> 0 Then
            Offset = -bridadorOffset / totalThickness
        End If
    End Sub

    'Directly from keyword
    Public Shared Function KeyWord() As String
        Return "SHELL SECTION"
    End Function

    'Keyword
    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    'Add to inp model
    'Do nothing more here, sections are applied after components
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        model.AddSection(Me)
    End Sub
    'Error messages encountered during conversion
    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
        ' A section whose element set is undefined is skipped without any message.
        If inpModel.ElemSets.GetSet(ElsetName) Is Nothing Then
            Exit Sub
        End If

        'Material for components
        Dim newMaterial As MaterialProperties
        ' If the material is not found, newMaterial stays Nothing, the component gets no
        ' material and the missing material is reported.
        If inpModel.Material(MaterialName) IsNot Nothing Then
            'Material
            newMaterial = model.Materials.Add(MaterialName)
            inpModel.Material(MaterialName).ToModel(newMaterial, conversionErrors)
            newMaterial.GeometricType = MaterialTypeType.Plate
            ' The shell thickness is carried as the first geometric property of a plate
            ' material.
            newMaterial.Prop(MaterialProp.FirstGeometric) = Thickness
        ElseIf Not IsComposite Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Material " & MaterialName & " does not exist.")
        End If

        'New component
        Dim newComponent As Integer = model.Components.Add(KeyWord())
        model.Components.Material(newComponent) = newMaterial

        'Elset
        For Each elem In inpModel.ElemSets.GetSet(ElsetName).Items() '***Not using sorted version
            ' Element ids above NumElements are skipped without any message.
            If elem <= model.NumElements Then
                model.SetElementComponent(elem, newComponent)
            End If
        Next

        'Orientation
        Dim orientation As InpBlockOrientation = inpModel.Orientation(OrientationName)
        If orientation Is Nothing Then
            'Default orientation
            If newMaterial IsNot Nothing AndAlso newMaterial.MechanicalType = MaterialTypeType.Orthotropic Then
                conversionErrors.Add(InpFile.MessageHeader(Me) & "No ORIENTATION specified for element set " & ElsetName & ". Assuming default. This may be incorrect for Calculix files.")
                For Each i In inpModel.ElemSets.GetSet(ElsetName).Items() '***Not using sorted version
                    ' Non-flat elements get no orientation.
                    If i <= model.NumElements AndAlso model.Element(i).IsFlat Then
                        Dim localNormal As VectorDouble = model.Element(i).Face(5).NormalApprox(Nothing)
                        Dim primaryNormal As New VectorDouble(1.0, 0.0, 0.0)
                        Dim dotProduct As Double = localNormal.Dot(primaryNormal)
                        ' 0.0017453292519943296 rad is 0.1 degrees. When the normal lies
                        ' within that of +X or -X, X cannot serve as an in-plane reference, so Z is
                        ' used instead.
                        Dim angle As Double = Math.Acos(Math.Min(1.0, Math.Abs(dotProduct)))
                        Dim vu As VectorDouble
                        If angle < 0.0017453292519943296 Then 'Degrees to 0.1
                            'Aligned with (1,0,0) just set to (0,0,1)
                            vu = VectorDouble.UnitAxis(AxisType.Z)
                        Else
                            'Set VU to (1,0,0) 
                            vu = VectorDouble.UnitAxis(AxisType.X)
                        End If
                        model.Mesh.Element(i).SetPerElementOrientation(OrientationType.VectorU, vu, Nothing, Nothing)
                    End If
                Next
            End If
        Else
            For Each i In inpModel.ElemSets.GetSet(ElsetName).Items() '***Not using sorted version
                If i <= model.NumElements Then
                    orientation.ApplyToElement(model, i, conversionErrors)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A composite writes one line per layer: thickness, an empty field, material, and an
    ''' orientation name with a 1-based layer suffix. Example: base name OR gives OR_L_1,
    ''' OR_L_2. No ORIENTATION parameter is written for composites.
    ''' </summary>
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamELSET) = ElsetName
        If IsComposite Then
            If Offset <> 0 Then
                rawBlock(ParamOFFSET) = InpFile.NumStr(Offset, False)
            End If
            ' COMPOSITE is written as a flag with an empty value.
            rawBlock(ParamCOMPOSITE) = ""
            Dim j As Integer = 1
            For Each t In LayerThicknesses
                rawBlock.AddDataLine({InpFile.NumStr(t, False), "", LayerMaterials(j - 1), OrientationName & "_L_" & j})
                j += 1
            Next
        Else
            rawBlock(ParamMATERIAL) = MaterialName
            If Offset <> 0 Then
                rawBlock(ParamOFFSET) = InpFile.NumStr(Offset, False)
            End If
            If String.IsNullOrEmpty(OrientationName) = False Then
                rawBlock(ParamORIENTATION) = OrientationName
            End If
            rawBlock.AddDataLine({InpFile.NumStr(Thickness, False)})
        End If
    End Sub
End Class
#End Region
