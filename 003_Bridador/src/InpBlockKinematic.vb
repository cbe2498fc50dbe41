''' <summary>
''' KINEMATIC block after a COUPLING: moves the coupled surface rigidly with the reference node, in the translational DOFs given (one data line per DOF).
''' Written only.
''' </summary>
Friend Class InpBlockKinematic
    Implements IInpBlock

    Private Dofs As New List(Of Integer)

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            ' A block built in code has no source line.
            Throw New Exception("E388142")
        End Get
    End Property

    Public Sub New(x As Boolean, y As Boolean, z As Boolean)
        If x Then Dofs.Add(1)
        If y Then Dofs.Add(2)
        If z Then Dofs.Add(3)
    End Sub

    Public Shared Function KeyWord() As String
        Return "KINEMATIC"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        For Each dof In Dofs
            rawBlock.AddDataLine(New String() {InpFile.NumStr(dof, False)})
        Next
    End Sub
End Class
