' A dialog that shows a list of messages in one text box. SetMessages fills it and decides whether
' the Clear button and its callback are active. SetText and AppendText change the text later.
Option Explicit On
Option Strict On
Imports System.Text
Friend Class frmErrorList
    'Variables to store function references.
    Private ListClearFunciton As DelegateParameterlessSub

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' For a file import, this uses Arial, keeps the callback and shows Clear. Otherwise it uses
    ''' fixed-width Courier New, drops any earlier callback and hides Clear.
    ''' </summary>
    Public Sub SetMessages(ByVal title As String, ByVal messages As IEnumerable(Of String), ByVal listClearFunction As DelegateParameterlessSub, ByVal forFileImport As Boolean)
        Dim fontName As String
        If forFileImport Then
            fontName = "Arial"
            Me.ListClearFunciton = listClearFunction
            cmdClear.Visible = True
        Else
            fontName = "Courier New"
            Me.ListClearFunciton = Nothing
            cmdClear.Visible = False
        End If
        ' The font is 9 point regular, with character set 0.
        txtMessages.Font = New Font(fontName, 9, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

        Me.Text = title
        Dim messageBuilder As New StringBuilder
        For Each msg In messages
            ' Each message ends with CR LF, so messages "a" and "b" become "a", CR LF, "b", CR LF.
            messageBuilder.Append(msg + vbCrLf)
        Next
        Me.txtMessages.Text = messageBuilder.ToString
        ' Puts the caret at the start with nothing selected.
        Me.txtMessages.Select(0, 0)
    End Sub

    Private Sub cmdClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClear.Click
        ' Only a stored callback can clear the text box. The box is emptied after the callback
        ' returns, so if the callback throws the text stays.
        If ListClearFunciton IsNot Nothing Then
            ListClearFunciton.Invoke()
            txtMessages.Clear()
        End If
    End Sub

    Public Sub SetText(ByVal newText As String)
        txtMessages.Text = newText
    End Sub

    Public Sub AppendText(ByVal newText As String)
        ' Adds text at the end with no newline in between.
        txtMessages.AppendText(newText)
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
