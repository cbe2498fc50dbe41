Friend Class frmTitleBlock

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Backed by the text box alone, so edits remain readable even after Cancel.
    ''' </summary>
    Public Property TitleBlockText As String
        Get
            Return txtText.Text
        End Get
        Set(value As String)
            txtText.Text = value
        End Set
    End Property
End Class
