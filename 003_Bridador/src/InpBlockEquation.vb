''' <summary>
''' Builds an equation constraint block from a fixed list of node, DOF and coefficient terms and
''' writes it to a raw block; nothing is parsed, added to the model or reported as an error.
''' FillRawBlock first maps every term's DOF through BridadorDofToInpDof, then writes the term count
''' followed by the terms packed four to a data line.
''' </summary>
Friend Class InpBlockEquation
    Implements IInpBlock

    Dim Terms As New List(Of NodeDofValue)

    Public Sub New(terms As IEnumerable(Of NodeDofValue))
        Me.Terms.AddRange(terms)
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub


    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987349")
        End Get
    End Property

    Public Shared Function KeyWord() As String
        Return "EQUATION"
    End Function

    Public ReadOnly Property BlockKeyword() As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        For Each t In Terms
            ' Every term is checked before anything else is written, so a single unmapped DOF
            ' anywhere makes the whole block body one line holding zero.
            If BridadorDofToInpDof(t.Dof) = -1 Then
                'DON'T EXPORT IF DOF HAS NO CORRESPONDING ABAQUS DOF
                rawBlock.AddDataLine(New String() {InpFile.NumStr(0.0, False)})
                Return
            End If
        Next

        'FIRST LINE IS NUMBER OF TERMS
        rawBlock.AddDataLine(New String() {InpFile.NumStr(Terms.Count, False)})

        ' Each term adds three fields (node, DOF, coefficient). For example, 5 terms give a count
        ' line of 5, then a line of 4 terms (12 fields), then a line of 1 term.
        Dim line As New List(Of String)
        For i As Integer = 0 To Terms.Count - 1
            line.Add(InpFile.NumStr(Terms(i).NodeId, False))
            line.Add(InpFile.NumStr(BridadorDofToInpDof(Terms(i).Dof), False))
            line.Add(InpFile.NumStr(Terms(i).Value, False))
            If line.Count = 12 Or i = Terms.Count - 1 Then
                'ONLY 4 TERMS PERMITTED PER LINE
                rawBlock.AddDataLine(line)
                line.Clear()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Translations map to 1-3, rotations to 4-6 and temperature to 11 (Abaqus DOF numbers); any
    ''' other load type gives -1, which FillRawBlock treats as not exportable.
    ''' </summary>
    Private Function BridadorDofToInpDof(dof As PointLoad.PointLoadType) As Integer
        Select Case dof
            Case PointLoad.PointLoadType.DisplX : Return 1
            Case PointLoad.PointLoadType.DisplY : Return 2
            Case PointLoad.PointLoadType.DisplZ : Return 3
            Case PointLoad.PointLoadType.RotX : Return 4
            Case PointLoad.PointLoadType.RotY : Return 5
            Case PointLoad.PointLoadType.RotZ : Return 6
            Case PointLoad.PointLoadType.Temperature : Return 11
            Case Else : Return -1
        End Select
    End Function
End Class
