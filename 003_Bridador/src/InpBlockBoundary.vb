''' <summary>
''' BOUNDARY block: prescribed DOFs of nodes or node sets. Each line gives the node or set, the
''' first and last DOF, and the value (0 when absent). A block outside a step holds constraints of
''' the model; inside a step it is a step block.
''' </summary>
Friend Class InpBlockBoundary
    Implements IInpBlock, IInpStepBlock

    Private Const ParamAMPLITUDE As String = "AMPLITUDE"
    Private Const ParamOP As String = "OP"
    Private Const ParamLOADCASE As String = "LOAD CASE"
    Private Const ParamUSER As String = "USER"
    Private Const ParamTYPE As String = "TYPE"
    Private Const ParamFIXED As String = "FIXED"
    Private Const ParamMASSFLOW As String = "MASS FLOW"

    ''' <summary>
    ''' One prescribed DOF range. NodeId &gt; 0 means a single node; otherwise NodeSetLabel names a
    ''' node set and NodeId is 0. Value stays 0 unless a fourth field gives it.
    ''' </summary>
    Private Class BoundaryLine
        Public NodeSetLabel As String
        Public NodeId As Integer
        Public FirstDof As Integer
        Public LastDof As Integer
        Public Value As Double
    End Class

    ''' <summary>
    ''' Kept only so FillRawBlock can write it back; ToModel reports it as ignored and applies the
    ''' values as given.
    ''' </summary>
    Private Amplitude As String
    ''' <summary>
    ''' Lines in file order. Word groups such as ENCASTRE or XSYMM are stored already expanded into
    ''' numeric ranges, so FillRawBlock writes them back as numbers, not words.
    ''' </summary>
    Private Lines As New List(Of BoundaryLine)
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        ' The two-word parameter names are passed with their spaces removed. Of all these names,
        ' only AMPLITUDE and TYPE are read by this class.
        rawBlock.CompleteParameterNames(New String() {ParamAMPLITUDE, ParamOP, ParamLOADCASE.Replace(" ", ""), ParamUSER, ParamTYPE, ParamFIXED, ParamMASSFLOW.Replace(" ", "")})
        Amplitude = rawBlock(ParamAMPLITUDE)
        ' Any TYPE other than DISPLACEMENT is recorded as an error, but the data lines are still
        ' read and kept.
        If rawBlock(ParamTYPE) <> "" AndAlso rawBlock(ParamTYPE) <> "DISPLACEMENT" Then
            _ErrorMessages.Add("Unsupported " & ParamTYPE & "=" & rawBlock(ParamTYPE) & ".")
        End If
        For Each fields In rawBlock.Data
            ' A line needs at least the target and either a first DOF or a DOF word; shorter lines
            ' are dropped with a message.
            If fields.Length < 2 Then
                _ErrorMessages.Add("Too few values on a data line.")
                Continue For
            End If
            Dim line As New BoundaryLine
            ' A first field that parses as an integer is taken as a node number. Anything else
            ' becomes a node set label, and NodeId stays 0.
            If Not Integer.TryParse(fields(0), line.NodeId) Then
                line.NodeSetLabel = fields(0)
            End If
            ' Abaqus also names whole groups of DOFs with a word.
            Select Case fields(1)
                Case "ENCASTRE"
                    line.FirstDof = 1 : line.LastDof = 6
                Case "PINNED"
                    line.FirstDof = 1 : line.LastDof = 3
                ' XSYMM becomes two lines: DOF 1 is stored here, and DOFs 5 to 6 go in through the
                ' Add after the Select.
                Case "XSYMM"
                    Lines.Add(New BoundaryLine With {.NodeId = line.NodeId, .NodeSetLabel = line.NodeSetLabel, .FirstDof = 1, .LastDof = 1})
                    line.FirstDof = 5 : line.LastDof = 6
                ' YSYMM needs DOFs 2, 4 and 6, which form no single range, so it becomes three
                ' lines. DOF 2 is stored here and DOF 4 just below; a fresh 6 to 6 line replaces
                ' line and is stored by the Add after the Select.
                Case "YSYMM"
                    Lines.Add(New BoundaryLine With {.NodeId = line.NodeId, .NodeSetLabel = line.NodeSetLabel, .FirstDof = 2, .LastDof = 2})
                    line.FirstDof = 4 : line.LastDof = 4
                    Lines.Add(line)
                    line = New BoundaryLine With {.NodeId = line.NodeId, .NodeSetLabel = line.NodeSetLabel, .FirstDof = 6, .LastDof = 6}
                ' ZSYMM becomes DOF 3 here and DOFs 4 to 5 stored after the Select.
                Case "ZSYMM"
                    Lines.Add(New BoundaryLine With {.NodeId = line.NodeId, .NodeSetLabel = line.NodeSetLabel, .FirstDof = 3, .LastDof = 3})
                    line.FirstDof = 4 : line.LastDof = 5
                Case Else
                    ' For example, "N1, 1, 3, 0.5" gives DOFs 1 to 3 with value 0.5, and "N1, 2"
                    ' gives DOF 2 to 2 with value 0.
                    line.FirstDof = CommonUtilities.ValInt(fields(1))
                    ' A missing or empty last DOF means the first DOF only.
                    If fields.Length > 2 AndAlso fields(2) <> "" Then
                        line.LastDof = CommonUtilities.ValInt(fields(2))
                    Else
                        line.LastDof = line.FirstDof
                    End If
                    If fields.Length > 3 AndAlso fields(3) <> "" Then
                        line.Value = CommonUtilities.ValDbl(fields(3))
                    End If
            End Select
            Lines.Add(line)
        Next
    End Sub

    ''' <summary>
    ''' Starts empty. An empty amplitude means none is written.
    ''' </summary>
    Public Sub New(amplitudeName As String)
        Amplitude = amplitudeName
    End Sub

    ''' <summary>
    ''' Stores a single DOF for one node. A PointLoadType with no solver DOF maps to 0, which
    ''' ToModel later reports as unsupported.
    ''' </summary>
    Public Sub AddBoundaryCondition(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double)
        Dim inpDof = DofToInp(dof)
        Lines.Add(New BoundaryLine With {.NodeId = nodeId, .FirstDof = inpDof, .LastDof = inpDof, .Value = value})
    End Sub

    Public Sub AddBoundaryCondition(nodeSetName As String, dof As PointLoad.PointLoadType, value As Double)
        Dim inpDof = DofToInp(dof)
        Lines.Add(New BoundaryLine With {.NodeSetLabel = nodeSetName, .FirstDof = inpDof, .LastDof = inpDof, .Value = value})
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Lines.Count
        End Get
    End Property

    ''' <summary>
    ''' Nodes given by number whose DOF range takes in a rotation (4 to 6).
    ''' </summary>
    Public Function NodesWithRotDofs() As IEnumerable(Of Integer)
        ' Node set lines are skipped, since their NodeId is 0. A node is added once per qualifying
        ' line, so it can appear more than once. For example, 1 to 3 does not qualify, while 3 to
        ' 4 and 1 to 6 do.
        Dim result As New List(Of Integer)
        For Each line In Lines
            If line.NodeId > 0 AndAlso line.FirstDof <= 6 AndAlso line.LastDof >= 4 Then result.Add(line.NodeId)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The solver's DOF number: 1-3 displacements, 4-6 rotations, 11 temperature; 0 for none.
    ''' </summary>
    Public Shared Function DofToInp(dof As PointLoad.PointLoadType) As Integer
        ' The displacement and force members of each axis share one number, so this mapping serves
        ' both BOUNDARY and CLOAD/CFLUX.
        Select Case dof
            Case PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.ForceX : Return 1
            Case PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.ForceY : Return 2
            Case PointLoad.PointLoadType.DisplZ, PointLoad.PointLoadType.ForceZ : Return 3
            Case PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.MomX : Return 4
            Case PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.MomY : Return 5
            Case PointLoad.PointLoadType.RotZ, PointLoad.PointLoadType.MomZ : Return 6
            Case PointLoad.PointLoadType.Temperature, PointLoad.PointLoadType.HeatFlux : Return 11
            Case Else : Return 0
        End Select
    End Function

    Public Shared Function KeyWord() As String
        Return "BOUNDARY"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        model.AddBoundary(Me)
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    ''' <summary>
    ''' Node sets keep their selection; lines naming single nodes are gathered by DOF, value and
    ''' node axes into one node selection each. Each DOF becomes a displacement along the node's
    ''' (transformed) axis, a rotation about it, or a temperature.
    ''' </summary>
    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
        ' Amplitude time dependence is not converted; the values become constant properties.
        If Amplitude <> "" Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "AMPLITUDE=" & Amplitude & " is ignored.")
        End If
        ' Single-node lines that agree on DOF, value and transform block share one selection and
        ' one property. For example, nodes 3 and 4, each with "1, 2" and value 0 under the same
        ' transform, give two groups, (1, 0, T) and (2, 0, T), each holding both nodes.
        Dim nodeGroups As New Dictionary(Of Tuple(Of Integer, Double, InpBlockTransform), List(Of Integer))
        For Each line In Lines
            If line.NodeId > 0 Then
                ' Node numbers are checked only against the upper bound NumNodes.
                If line.NodeId > model.NumNodes Then
                    conversionErrors.Add(InpFile.MessageHeader(Me) & "Node " & line.NodeId & " does not exist.")
                    Continue For
                End If
                For dof = line.FirstDof To line.LastDof
                    ' Putting the transform block in the key means every node in a group has the
                    ' same axes, so AddProperty can take the axis from the group's first node.
                    Dim key = Tuple.Create(dof, line.Value, inpModel.NodeTransformBlock(line.NodeId))
                    If Not nodeGroups.ContainsKey(key) Then nodeGroups(key) = New List(Of Integer)
                    nodeGroups(key).Add(line.NodeId)
                Next
            Else
                Dim nsel As INamedSelection = Nothing
                If inpModel.NodeSetMap Is Nothing OrElse Not inpModel.NodeSetMap.TryGetValue(line.NodeSetLabel, nsel) Then
                    conversionErrors.Add(InpFile.MessageHeader(Me) & "Node set " & line.NodeSetLabel & " does not exist.")
                    Continue For
                End If
                ' A set's axis is taken from its first node. For an empty set, FirstOrDefault
                ' gives 0.
                Dim firstNode As Integer = inpModel.NodeSets.GetSet(line.NodeSetLabel).Items.FirstOrDefault()
                For dof = line.FirstDof To line.LastDof
                    AddProperty(model, inpModel, nsel, firstNode, dof, line.Value, conversionErrors)
                Next
            End If
        Next
        ' Each group gets a new node selection named with the keyword.
        For Each key In nodeGroups.Keys
            Dim nsel As INamedSelection = model.NamedSelections.AddNodeSelection(KeyWord(), False)
            For Each n In nodeGroups(key)
                model.NamedSelections.AddNode(model, nsel, n)
            Next
            ' nodeGroups(key)(0) always exists, because a list is created only when a node is
            ' being added to it.
            AddProperty(model, inpModel, nsel, nodeGroups(key)(0), key.Item1, key.Item2, conversionErrors)
        Next
    End Sub

    Private Sub AddProperty(model As ModelData, inpModel As InpModel, nsel As INamedSelection, firstNode As Integer, dof As Integer, value As Double, conversionErrors As IList(Of String))
        Dim sp As ISelectionProperty = Nothing
        ' DOFs 1 to 3 are cast straight to AxisType. DOFs 4 to 6 are shifted by 3, so DOF 5 uses
        ' the same axis as DOF 2.
        Select Case dof
            Case 1 To 3
                sp = New spDisplacement(nsel, inpModel.NodeAxis(firstNode, CType(dof, AxisType)), value, model.Configurations)
            Case 4 To 6
                sp = New spNodeRotation(nsel, inpModel.NodeAxis(firstNode, CType(dof - 3, AxisType)), value, model.Configurations)
            Case 11
                ' Temperatures are shifted by AbsoluteZero. For example, a value of 20 with
                ' AbsoluteZero of -273.15 gives 293.15.
                sp = New spTemperature(nsel, value - inpModel.AbsoluteZero, model.Configurations)
            ' Any other DOF, such as 0 or 7 to 10, produces a message and no property.
            Case Else
                conversionErrors.Add(InpFile.MessageHeader(Me) & "DOF " & dof & " is not supported.")
        End Select
        If sp IsNot Nothing Then model.SelectionProperties.Add(sp, Nothing)
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        If Amplitude <> "" Then rawBlock(ParamAMPLITUDE) = Amplitude
        For Each line In Lines
            ' Every line is written with four fields, including the last DOF and the value even
            ' when they equal their defaults.
            Dim target As String = If(line.NodeId > 0, InpFile.NumStr(line.NodeId, False), line.NodeSetLabel)
            rawBlock.AddDataLine(New String() {target, InpFile.NumStr(line.FirstDof, False), InpFile.NumStr(line.LastDof, False), InpFile.NumStr(line.Value, False)})
        Next
    End Sub
End Class
