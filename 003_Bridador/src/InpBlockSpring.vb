''' <summary>
''' SPRING block for the elements of ELSET. SPRINGA elements take a blank first data line, SPRING1
''' and SPRING2 ones the DOF (or pair of DOFs) it acts on; the stiffness follows.
''' </summary>
Friend Class InpBlockSpring
    Implements IInpBlock, IInpToModelable

    Private Const ParamELSET As String = "ELSET"
    Private Const ParamORIENTATION As String = "ORIENTATION"
    Private Const ParamNONLINEAR As String = "NONLINEAR"

    Private ElsetName As String
    Private Stiffness As Double
    Private Dof1 As Integer
    Private Dof2 As Integer
    Private OrientationName As String
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        ' This runs before the parameter lookups below, so those lookups use these names.
        rawBlock.CompleteParameterNames(New String() {ParamELSET, ParamORIENTATION, ParamNONLINEAR})
        ElsetName = rawBlock(ParamELSET)
        OrientationName = rawBlock(ParamORIENTATION)
        ' NONLINEAR is only reported, and the remaining data is still read as a linear spring.
        If rawBlock.Parameters.ContainsKey(ParamNONLINEAR) Then _ErrorMessages.Add("Nonlinear springs are not supported.")
        ' Blank lines are dropped when reading, so a lone data line is the stiffness of a SPRINGA.
        If rawBlock.DataCount >= 2 Then
            ' With two or more lines, the first holds the DOF and an optional second DOF, and the
            ' second holds the stiffness. For example, {"1","3"},{"500"} gives Dof1=1, Dof2=3 and
            ' Stiffness=500. A one-field first line leaves Dof2 at 0.
            Dof1 = CommonUtilities.ValInt(rawBlock.Data(0)(0))
            If rawBlock.Data(0).Length > 1 Then Dof2 = CommonUtilities.ValInt(rawBlock.Data(0)(1))
            Stiffness = CommonUtilities.ValDbl(rawBlock.Data(1)(0))
        ElseIf rawBlock.DataCount = 1 Then
            ' Dof1 and Dof2 stay 0 here, which ToModel and FillRawBlock both treat as a SPRINGA.
            Stiffness = CommonUtilities.ValDbl(rawBlock.Data(0)(0))
        Else
            ' Stiffness then stays 0.
            _ErrorMessages.Add("Stiffness is missing.")
        End If
    End Sub

    ''' <summary>
    ''' dof1 = 0 writes a SPRINGA spring; dof2 = 0 a one-DOF spring; an empty orientation name is
    ''' not written.
    ''' </summary>
    Public Sub New(elSet As String, stiffness As Double, dof1 As Integer, dof2 As Integer, orientationName As String)
        ElsetName = elSet
        Me.Stiffness = stiffness
        Me.Dof1 = dof1
        Me.Dof2 = dof2
        Me.OrientationName = orientationName
    End Sub

    Public Shared Function KeyWord() As String
        Return "SPRING"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        ' The block is only registered here. Conversion into the model happens later through
        ' ToModel.
        model.AddSection(Me)
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    ''' <summary>
    ''' Axial springs become a spring material on the set's elements; others are reported.
    ''' </summary>
    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
        ' A missing set stops conversion before any material or component is created.
        Dim elset = inpModel.ElemSets.GetSet(ElsetName)
        If elset Is Nothing Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Element set " & ElsetName & " does not exist.")
            Exit Sub
        End If
        ' The set check comes first, so a spring with both a missing set and DOFs reports only the
        ' set.
        If Dof1 <> 0 Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Only axial springs (SPRINGA) are supported.")
            Exit Sub
        End If
        ' The material and the component both take the element set's name, and the component is
        ' given the new material.
        Dim newMaterial As MaterialProperties = model.Materials.Add(ElsetName)
        newMaterial.MechanicalType = MaterialTypeType.Spring
        newMaterial.Prop(MaterialProp.SpringConstant) = Stiffness
        Dim newComponent As Integer = model.Components.Add(ElsetName)
        model.Components.Material(newComponent) = newMaterial
        For Each elem In elset.Items
            ' Ids greater than NumElements are skipped without adding a conversion error.
            If elem <= model.NumElements Then model.SetElementComponent(elem, newComponent)
        Next
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamELSET) = ElsetName
        If Not String.IsNullOrEmpty(OrientationName) Then rawBlock(ParamORIENTATION) = OrientationName
        ' The blank line marks a SPRINGA. Reading drops blank lines, so the block reads back with
        ' one data line and again gets Dof1 = 0. A nonzero Dof2 with Dof1 = 0 is not written.
        If Dof1 = 0 Then
            rawBlock.AddDataLine(New String() {""})
        ElseIf Dof2 = 0 Then
            rawBlock.AddDataLine(New String() {InpFile.NumStr(Dof1, False)})
        Else
            rawBlock.AddDataLine(New String() {InpFile.NumStr(Dof1, False), InpFile.NumStr(Dof2, False)})
        End If
        ' The stiffness always follows the DOF line, matching the two-line layout the constructor
        ' reads.
        rawBlock.AddDataLine(New String() {InpFile.NumStr(Stiffness, False)})
    End Sub
End Class
