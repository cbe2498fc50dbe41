''' <summary>
''' Monitor of a CalculiX solve, as the ExternalSolver runner opens it: the solver monitor form set
''' to CCX, taking its file names in the runner's order.
''' </summary>
Friend Class frmCcxSolver

    Public Sub New(inpFile As String, convergenceFile As String, workDir As String, frdFile As String, file12d As String)
        MyBase.New(SolverType.CCX, workDir, inpFile, convergenceFile, frdFile, file12d)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class
