''' <summary>
''' Holds initial-condition values for nodes or node sets, either parsed from a raw input block or
''' built in code through AddInitialCondition, and writes them back through FillRawBlock. The
''' parsing constructor accepts only temperature conditions: any other TYPE sets the type to None,
''' records an error and skips all data lines. A stored line names a node number or, when that
''' number is zero, a node-set label, and FillRawBlock uses the same zero test to choose which one
''' to write. Displacement and velocity output comes only from instances built in code.
''' </summary>
Friend Class InpBlockInitialConditions
    Implements IInpBlock

    Public Enum InitialConditionsTypeType
        None = 0
        Temperature = 1
        Displacement = 2
        Velocity = 3
    End Enum

    Const ParamTYPE = "TYPE"
    Const ParamSTEP = "STEP"
    Const ParamABSOLUTEEXTERIORTOLERANCE = "ABSOLUTEEXTERIORTOLERANCE"
    Const ParamDEFINITION = "DEFINITION"
    Const ParamEXTERIORTOLERANCE = "EXTERIORTOLERANCE"
    Const ParamFILE = "FILE"
    Const ParamFULLTENSOR = "FULLTENSOR"
    Const ParamGEOSTATIC = "GEOSTATIC"
    Const ParamINC = "INC"
    Const ParamINPUT = "INPUT"
    Const ParamINTERPOLATE = "INTERPOLATE"
    Const ParamMIDSIDE = "MIDSIDE"
    Const ParamNORMAL = "NORMAL"
    Const ParamNUMBERBACKSTRESSES = "NUMBERBACKSTRESSES"
    Const ParamOUTPUTVARIABLE = "OUTPUTVARIABLE"
    Const ParamREBAR = "REBAR"
    Const ParamSECTIONPOINTS = "SECTIONPOINTS"
    Const ParamUNBALANCEDSTRESS = "UNBALANCEDSTRESS"
    Const ParamUSER = "USER"
    Const ParamVARIABLE = "VARIABLE"

    Const TypeTEMPERATURE = "TEMPERATURE"
    Const TypeDISPLACEMENT = "DISPLACEMENT"
    Const TypeVELOCITY = "VELOCITY"



    ''' <summary>
    ''' None makes FillRawBlock write nothing, not even the TYPE parameter.
    ''' </summary>
    Dim InitialConditionsType As InitialConditionsTypeType

    ''' <summary>
    ''' NodeNumber 0 marks a line that refers to NodeSetLabel instead; Dof is written only for
    ''' displacement and velocity.
    ''' </summary>
    Private Class InitialConditionLine
        Public NodeSetLabel As String
        Public NodeNumber As Integer
        Public Dof As Integer
        Public Magnitude As Double
    End Class

    ''' <summary>
    ''' Filled only by the parsing constructor.
    ''' </summary>
    Dim _ErrorMessages As New List(Of String)

    Dim Lines As New List(Of InitialConditionLine)

    Dim _LineNumber As Integer

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber()

        ' The full list of known parameter names goes to the raw block before any parameter is
        ' looked up by its full name below.
        rawBlock.CompleteParameterNames(New String() {
          ParamTYPE, ParamSTEP, ParamABSOLUTEEXTERIORTOLERANCE, ParamDEFINITION, ParamEXTERIORTOLERANCE,
          ParamFILE, ParamFULLTENSOR, ParamGEOSTATIC, ParamINC, ParamINPUT, ParamINTERPOLATE, ParamMIDSIDE,
          ParamNORMAL, ParamNUMBERBACKSTRESSES, ParamOUTPUTVARIABLE, ParamREBAR, ParamSECTIONPOINTS,
          ParamUNBALANCEDSTRESS, ParamUSER, ParamVARIABLE
        })

        Dim typeValue As String = Nothing
        If rawBlock.Parameters.ContainsKey(ParamTYPE) Then
            typeValue = rawBlock(ParamTYPE)
        End If

        ' The value only has to be a leading part of "TEMPERATURE", so an abbreviation such as
        ' TEMP is accepted as well as the full word.
        If typeValue IsNot Nothing AndAlso TypeTEMPERATURE.StartsWith(typeValue) Then
            InitialConditionsType = InitialConditionsTypeType.Temperature
        Else
            InitialConditionsType = InitialConditionsTypeType.None

            ' A missing TYPE also ends up here with typeValue Nothing, so the message carries no
            ' type name.
            _ErrorMessages.Add("Unsupported TYPE=" & typeValue)
        End If

        'READ NODES NUMBERS OR NODESET NAMES
        Dim nodeId As Integer
        Dim nodeSetLabel As String = Nothing
        For Each line In rawBlock.Data
            If InitialConditionsType = InitialConditionsTypeType.Temperature Then
                ' TryParse sets nodeId to 0 on failure, so a label line gets NodeNumber 0. A label
                ' from an earlier line stays on later numeric lines but is ignored on output
                ' because their NodeNumber is non-zero. For example, {"NALL","20"} stores label
                ' NALL with magnitude 20, and {"5","20"} stores node 5.
                If Not Integer.TryParse(line(0), nodeId) Then
                    nodeSetLabel = line(0)
                End If

                Dim l As New InitialConditionLine
                l.NodeNumber = nodeId
                l.NodeSetLabel = nodeSetLabel

                ' A line with only its first field leaves Magnitude at 0.
                If line.Length > 1 Then
                    l.Magnitude = CommonUtilities.ValDbl(line(1))
                End If

                Lines.Add(l)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Instances built this way have LineNumber 0 and no error messages, and they get their values
    ''' from the AddInitialCondition overloads.
    ''' </summary>
    Public Sub New(initialConditionsType As InitialConditionsTypeType)
        Me.InitialConditionsType = initialConditionsType
    End Sub

    ''' <summary>
    ''' Dof stays 0; FillRawBlock writes it only under displacement or velocity.
    ''' </summary>
    Public Sub AddInitialCondition(nodeId As Integer, value As Double)
        Dim l As New InitialConditionLine
        l.NodeNumber = nodeId
        l.Magnitude = value
        Lines.Add(l)
    End Sub

    Public Sub AddInitialCondition(nodeId As Integer, dof As Integer, value As Double)
        Dim l As New InitialConditionLine
        l.NodeNumber = nodeId
        l.Dof = dof
        l.Magnitude = value
        Lines.Add(l)
    End Sub

    ''' <summary>
    ''' NodeNumber stays 0, which sends this line to the label branch in FillRawBlock.
    ''' </summary>
    Public Sub AddInitialCondition(nsetName As String, value As Double)
        Dim l As New InitialConditionLine
        l.NodeSetLabel = nsetName
        l.Magnitude = value
        Lines.Add(l)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Lines.Count
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "INITIAL CONDITIONS"
    End Function

    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        Select Case InitialConditionsType
            Case InitialConditionsTypeType.Temperature
                rawBlock.Parameters(ParamTYPE) = TypeTEMPERATURE

                For Each line In Lines
                    ' Because 0 selects the set label, node 0 can never be written as a number.
                    ' For example, node 12 with 300.0 gives the fields "12" and the formatted 300.
                    If line.NodeNumber = 0 Then
                        rawBlock.AddDataLine(New String() {line.NodeSetLabel, InpFile.NumStr(line.Magnitude, False)})
                    Else
                        rawBlock.AddDataLine(New String() {InpFile.NumStr(line.NodeNumber, False), InpFile.NumStr(line.Magnitude, False)})
                    End If
                Next

            ' Displacement and velocity write three fields each: target, DOF, magnitude.
            Case InitialConditionsTypeType.Displacement
                rawBlock.Parameters(ParamTYPE) = TypeDISPLACEMENT

                For Each line In Lines
                    If line.NodeNumber = 0 Then
                        rawBlock.AddDataLine(New String() {line.NodeSetLabel, InpFile.NumStr(line.Dof, False), InpFile.NumStr(line.Magnitude, False)})
                    Else
                        rawBlock.AddDataLine(New String() {InpFile.NumStr(line.NodeNumber, False), InpFile.NumStr(line.Dof, False), InpFile.NumStr(line.Magnitude, False)})
                    End If
                Next

            Case InitialConditionsTypeType.Velocity
                rawBlock.Parameters(ParamTYPE) = TypeVELOCITY

                For Each line In Lines
                    If line.NodeNumber = 0 Then
                        rawBlock.AddDataLine(New String() {line.NodeSetLabel, InpFile.NumStr(line.Dof, False), InpFile.NumStr(line.Magnitude, False)})
                    Else
                        rawBlock.AddDataLine(New String() {InpFile.NumStr(line.NodeNumber, False), InpFile.NumStr(line.Dof, False), InpFile.NumStr(line.Magnitude, False)})
                    End If
                Next

        End Select
    End Sub

End Class
