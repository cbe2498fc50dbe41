''' <summary>
''' CLOAD (forces and moments, DOFs 1-6) or CFLUX (heat flux, DOF 11) block: node or node set, DOF,
''' value. Always a step block.
''' </summary>
Friend Class InpBlockCloadCflux
    Implements IInpBlock, IInpStepBlock

    Private Const ParamAMPLITUDE As String = "AMPLITUDE"
    Private Const ParamOP As String = "OP"

    ''' <summary>
    ''' One data line. NodeId &gt; 0 means a single node; otherwise NodeSetLabel names a node set.
    ''' </summary>
    Private Class CloadLine
        Public NodeSetLabel As String
        Public NodeId As Integer
        Public Dof As Integer
        Public Value As Double
    End Class

    ''' <summary>
    ''' Chooses only the keyword written and used in selection names; each line's DOF decides
    ''' whether it becomes a force, a moment or a heat flow.
    ''' </summary>
    Private IsFlux As Boolean
    Private Amplitude As String
    Private Lines As New List(Of CloadLine)
    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock, tf As Boolean)
        _LineNumber = rawBlock.LineNumber
        IsFlux = tf
        rawBlock.CompleteParameterNames(New String() {ParamAMPLITUDE, ParamOP})
        Amplitude = rawBlock(ParamAMPLITUDE)
        For Each fields In rawBlock.Data
            ' The target, the DOF and the value are all required; shorter lines are dropped with a
            ' message.
            If fields.Length < 3 Then
                _ErrorMessages.Add("Too few values on a data line.")
                Continue For
            End If
            Dim line As New CloadLine
            ' A first field that parses as an integer is a node number; anything else is a set
            ' label.
            If Not Integer.TryParse(fields(0), line.NodeId) Then line.NodeSetLabel = fields(0)
            line.Dof = CommonUtilities.ValInt(fields(1))
            line.Value = CommonUtilities.ValDbl(fields(2))
            Lines.Add(line)
        Next
    End Sub

    ''' <summary>
    ''' tf selects CFLUX. An empty amplitude means none is written.
    ''' </summary>
    Public Sub New(tf As Boolean, amplitudeName As String)
        IsFlux = tf
        Amplitude = amplitudeName
    End Sub

    Public Sub AddLine(nodeId As Integer, dof As PointLoad.PointLoadType, value As Double)
        ' The DOF comes from the BOUNDARY mapping, so ForceY gives 2. A type with no solver DOF
        ' gives 0, which is reported at conversion.
        Lines.Add(New CloadLine With {.NodeId = nodeId, .Dof = InpBlockBoundary.DofToInp(dof), .Value = value})
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Lines.Count
        End Get
    End Property

    Public Shared Function KeyWord(tf As Boolean) As String
        Return If(tf, "CFLUX", "CLOAD")
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord(IsFlux)
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    ''' <summary>
    ''' Lines of one node or set are gathered into one force, moment or heat flow property on a
    ''' node selection. Forces and moments are given in the node's transformed axes.
    ''' </summary>
    Public Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String)) Implements IInpStepBlock.ToModel
        If Amplitude <> "" Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "AMPLITUDE=" & Amplitude & " is ignored.")
        End If
        ' Sums are kept per key, which is the node number as text or the set label. Each key ends
        ' with at most one force, one moment and one heat flow.
        Dim forces As New Dictionary(Of String, VectorDouble)
        Dim moments As New Dictionary(Of String, VectorDouble)
        Dim fluxes As New Dictionary(Of String, Double)
        Dim selections As New Dictionary(Of String, INamedSelection)
        For Each line In Lines
            ' Integer labels are always parsed as node numbers, so a set label can never clash
            ' with a node key.
            Dim key As String = If(line.NodeId > 0, CStr(line.NodeId), line.NodeSetLabel)
            Dim firstNode As Integer = line.NodeId
            ' A selection is made once per key. A single node gets a new selection named with the
            ' keyword and node number; a set reuses its existing selection.
            If Not selections.ContainsKey(key) Then
                Dim nsel As INamedSelection = Nothing
                If line.NodeId > 0 Then
                    If line.NodeId > model.NumNodes Then
                        conversionErrors.Add(InpFile.MessageHeader(Me) & "Node " & line.NodeId & " does not exist.")
                        ' The node is skipped before its selection is stored, so each later line
                        ' for the same node reports again. No sum ever gets this key, so the
                        ' selections(key) lookups below always find a selection.
                        Continue For
                    End If
                    nsel = model.NamedSelections.AddNodeSelection(KeyWord(IsFlux) & " " & line.NodeId, False)
                    model.NamedSelections.AddNode(model, nsel, line.NodeId)
                ElseIf inpModel.NodeSetMap Is Nothing OrElse Not inpModel.NodeSetMap.TryGetValue(line.NodeSetLabel, nsel) Then
                    conversionErrors.Add(InpFile.MessageHeader(Me) & "Node set " & line.NodeSetLabel & " does not exist.")
                    Continue For
                End If
                selections(key) = nsel
            End If
            ' For a set, the first node's axes stand for the whole set.
            If firstNode = 0 Then
                For Each n In inpModel.NodeSets.GetSet(line.NodeSetLabel).Items
                    firstNode = n
                    Exit For
                Next
            End If
            Select Case line.Dof
                Case 1 To 3
                    Dim v As VectorDouble = Nothing
                    ' When the key is new, TryGetValue leaves v at its default and this line
                    ' starts the sum.
                    forces.TryGetValue(key, v)
                    ' For example, lines "7, 1, 10" and "7, 2, 5" give node 7 one force: 10 times
                    ' its first axis plus 5 times its second.
                    forces(key) = v.Plus(inpModel.NodeAxis(firstNode, CType(line.Dof, AxisType)).Times(line.Value))
                Case 4 To 6
                    Dim v As VectorDouble = Nothing
                    moments.TryGetValue(key, v)
                    ' DOFs 4 to 6 are shifted by 3 to reach axes 1 to 3.
                    moments(key) = v.Plus(inpModel.NodeAxis(firstNode, CType(line.Dof - 3, AxisType)).Times(line.Value))
                Case 11
                    Dim f As Double
                    ' For a new key, f stays 0, so the first value starts the sum.
                    fluxes.TryGetValue(key, f)
                    fluxes(key) = f + line.Value
                Case Else
                    conversionErrors.Add(InpFile.MessageHeader(Me) & "DOF " & line.Dof & " is not supported.")
            End Select
        Next
        ' Properties are added only after all lines are summed, so each key gets a single property
        ' of each kind.
        For Each key In forces.Keys
            model.SelectionProperties.Add(New spForce(selections(key), forces(key), model.Configurations), Nothing)
        Next
        For Each key In moments.Keys
            model.SelectionProperties.Add(New spMoment(selections(key), moments(key), model.Configurations), Nothing)
        Next
        For Each key In fluxes.Keys
            model.SelectionProperties.Add(New spHeatFlow(selections(key), fluxes(key), model.Configurations), Nothing)
        Next
    End Sub

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        If Amplitude <> "" Then rawBlock(ParamAMPLITUDE) = Amplitude
        For Each line In Lines
            Dim target As String = If(line.NodeId > 0, InpFile.NumStr(line.NodeId, False), line.NodeSetLabel)
            ' Each line is written with a single DOF; there is no last-DOF field as in BOUNDARY.
            rawBlock.AddDataLine(New String() {target, InpFile.NumStr(line.Dof, False), InpFile.NumStr(line.Value, False)})
        Next
    End Sub
End Class
