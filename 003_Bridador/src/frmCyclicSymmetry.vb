Friend Class frmCyclicSymmetry

    ''' <summary>
    ''' Designer controls exist only after this call, so it stays first.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
End Class
