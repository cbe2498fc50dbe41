''' <summary>
''' An error in the model that stops a solve, with a message meant for the user. Callers catch it
''' apart from other exceptions and show or log only its Message.
''' </summary>
Public Class SolverException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
