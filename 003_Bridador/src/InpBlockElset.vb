''' <summary>
''' Builds an element set from an *ELSET block in one of two ways. With GENERATE present it expands
''' first/last/increment ranges; otherwise it takes a list of element ids and names of other element
''' sets. Parsing keeps only the raw tokens or range records, and resolution to ids happens in
''' AddToInpModel, so referenced set names are looked up in the model at that time. The second
''' constructor fills the same token list from an existing ThingSet, and FillRawBlock writes those
''' tokens back out.
''' </summary>
Friend Class InpBlockElset
    Implements IInpBlock
    ' Syntax
    '*ELSET, ELSET=name, <GENERATE>
    '<element numbers and/or element set names, ending with > if not generate
    '<first element, last element, increment> if generate

    Private ElsetName As String
    ''' <summary>
    ''' Chooses which of GenerateData or ElemIdAndSetList gets filled; each constructor creates only
    ''' one of them.
    ''' </summary>
    Private Generate As Boolean
    Private GenerateData As Generic.List(Of GenerateType)
    Private ElemIdAndSetList As Generic.List(Of String)

    Private Structure GenerateType
        Public FirstElement As Integer
        Public LastElement As Integer
        Public Increment As Integer
    End Structure


    Private Const ParamElset As String = "ELSET"
    Private Const ParamGenerate As String = "GENERATE"
    Private Const ParamInstance As String = "INSTANCE"
    Private Const ParamInternal As String = "INTERNAL"

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Public Sub New(ByVal rawBlock As InpRawBlock)
        LineNumber = rawBlock.LineNumber

        rawBlock.CompleteParameterNames(New String(){ParamElset _
                                                        , ParamGenerate _
                                                        , ParamInstance _
                                                        , ParamInternal _
                                                        })

        ElsetName = rawBlock(ParamElset)
        Generate = rawBlock.Parameters.ContainsKey(ParamGenerate)

        If Generate Then
            GenerateData = New Generic.List(Of GenerateType)
            ' GenerateType is a structure, so each Add stores a copy and reusing gd across lines
            ' carries no values into the list entries already stored.
            Dim gd As GenerateType
            For Each L As String() In rawBlock.Data
                gd.FirstElement = CommonUtilities.ValInt(L(0))
                gd.LastElement = CommonUtilities.ValInt(L(1))
                ' With only two fields the step defaults to 1.
                If L.Length > 2 Then
                    gd.Increment = CommonUtilities.ValInt(L(2))
                Else
                    gd.Increment = 1
                End If
                GenerateData.Add(gd)
            Next
        Else
            ElemIdAndSetList = New Generic.List(Of String)
            For Each l As String() In rawBlock.Data
                ElemIdAndSetList.AddRange(l)
            Next

        End If

    End Sub

    Public Sub New(ByVal elSet As String, ByVal elements As ThingSet)
        ElsetName = elSet

        ElemIdAndSetList = New Generic.List(Of String)
        For Each e In elements.Items
            ElemIdAndSetList.Add(InpFile.NumStr(e, False))
        Next

    End Sub


    Public Shared Function KeyWord() As String
        ' The keyword and the parameter name are the same string, so one constant serves both.
        Return ParamElset
    End Function

    Public ReadOnly Property KeywordName As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        Dim thisElSet As New Generic.List(Of Integer)
        If Generate Then
            For Each gd In GenerateData
                Dim st As Integer = gd.FirstElement
                Dim en As Integer = gd.LastElement
                Dim inc As Integer = gd.Increment
                ' Both ends are inclusive: first 1, last 10 and increment 3 yield 1, 4, 7 and 10.
                For i As Integer = st To en Step inc
                    thisElSet.Add(i)
                Next
            Next
        Else
            Dim elID As Integer
            For Each Data As String In ElemIdAndSetList
                ' A token that parses as an integer is an element id; anything else is treated as
                ' a set name.
                If Integer.TryParse(Data, elID) Then
                    thisElSet.Add(elID)
                Else
                    ' Only sets already present in model.ElemSets are expanded; an unknown name
                    ' adds nothing and produces no error message.
                    If model.ElemSets.GetSet(Data) IsNot Nothing Then
                        thisElSet.AddRange(model.ElemSets.GetSet(Data).Items)
                    End If
                End If
            Next
        End If

        ' All ids, including those from ranges and referenced sets, are collected first and then
        ' added in the order gathered.
        For Each elId As Integer In thisElSet
            model.AddToElemSet(ElsetName, elId)
        Next

    End Sub

    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New System.Collections.Generic.List(Of String) 'Empty list (no error contribution from this block)
    End Function

    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamElset) = ElsetName

        ' Each token is written on its own data line.
        For Each elemIdOrSetName As String In ElemIdAndSetList
            rawBlock.AddDataLine(New String() {elemIdOrSetName})
        Next
    End Sub
End Class
