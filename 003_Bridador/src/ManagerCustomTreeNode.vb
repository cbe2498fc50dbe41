''' <summary>
''' Provides a model-manager tree node that hands its context menu, activation, renaming and
''' expanded-state storage to the IManagerNodeOperations object given at construction. It also
''' collects two kinds of problem. One is individual messages with a severity; the other is a
''' replaceable list of file import errors tied to a ModelData. Either kind colours the node text
''' and adds a "What's wrong?" entry at the top of the context menu that displays them. The default
''' action clicks whichever menu items are bold, such as the one SetLastMenuItemToDefault marks.
''' </summary>
Friend Class ManagerCustomTreeNode
    Inherits TreeNode

    Public Const SuppressInConfMenuText As String = "Suppress"
    Public Const UnsuppressInConfMenuText As String = "Unsuppress"
    Public Const SuppressInAllConfMenuTest As String = "Suppress in all configurations"
    Public Const UnsuppressInAllConfMenuTest As String = "Unsuppress in all configurations"

    Private Operations As IManagerNodeOperations

    Public ReadOnly ErrorMessages As New List(Of ErrorMessageWithSeverity)
    Private ErrorMessageList As New List(Of String)
    Private ErrorMessageListSource As ModelData

    Public Sub New(displayName As String, contextMenuProvider As IManagerNodeOperations, Optional name As String = "")
        Text = displayName
        Operations = contextMenuProvider
        Me.Name = name
    End Sub

    Public Sub New(displayName As String, contextMenuProvider As IManagerNodeOperations, iconIndex As Integer, Optional name As String = "")
        Me.New(displayName, contextMenuProvider, name)
        Me.IconIndex = iconIndex
    End Sub

    Public WriteOnly Property IconIndex As Integer
        Set(value As Integer)
            ' Both the normal and selected image are set, so the icon stays the same when the node
            ' is selected.
            ImageIndex = value
            SelectedImageIndex = value
        End Set
    End Property

    Public Sub StoreExpandedState()
        Operations.StoreExpandedState(IsExpanded)
    End Sub

    Public Sub AfterSelect(controlKey As Boolean)
        Activate(controlKey)
        WindowView.RefreshAll(False, True, , True)
    End Sub

    Public Sub ShowContextMenu(location As Point)
        Dim menu As ContextMenuStrip = Operations.GetMenu()
        If menu IsNot Nothing Then
            ' The error entry is inserted at index 0 of the menu returned by GetMenu, and its
            ' colour follows the same red-or-orange rule as the node text.
            If ErrorMessages.Count > 0 Or ErrorMessageList.Count > 0 Then
                menu.Items.Insert(0, New ToolStripMenuItem("What's wrong?", My.Resources.error_checker, AddressOf WhatsWrong_Click))
                menu.Items(0).ForeColor = ErrorTextColor()
            End If

            menu.Show(TreeView, location)
        End If
    End Sub

    Public Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub)
        Return Operations.MultiSelectContextMenu
    End Function

    Private Sub WhatsWrong_Click(sender As Object, e As EventArgs)
        If ErrorMessageList.Count > 0 Then
            Dim form As New frmErrorList
            ' Import errors appear in one list form whose clear callback is bound to the ModelData
            ' stored by ReportErrorList; the severity messages follow, one message box each.
            form.SetMessages("File Import Errors", ErrorMessageList, AddressOf ErrorMessageListSource.ClearFileImportErrorList, True)
            UIState.ShowForm(form, True)
        End If
        For Each message As ErrorMessageWithSeverity In ErrorMessages
            Dim severityText As String
            If message.Severity = ErrorSeverity.Fatal Then
                severityText = "Error"
            Else
                severityText = "Warning"
            End If
            MsgBox(message.Message, MsgBoxStyle.OkOnly, severityText)
        Next
    End Sub

    Public Sub DoDefaultAction()
        Dim menu As ContextMenuStrip = Operations.GetMenu()
        If menu IsNot Nothing Then
            For Each item As ToolStripItem In menu.Items
                ' Clicks each bold item, then disposes the menu that was fetched only to find
                ' them.
                If item.Font.Style = FontStyle.Bold Then
                    item.PerformClick()
                End If
            Next
            menu.Dispose()
        End If
    End Sub

    Public Sub Rename()
        Operations.Rename()
    End Sub

    Public Sub Activate(controlKey As Boolean)
        ' Ancestors are activated first, top down, before this node's own Activate runs. A parent
        ' whose operations are SelectionPropertyOperations is skipped in favour of its own parent.
        ' Every parent must be a ManagerCustomTreeNode for the implicit cast.
        If Parent IsNot Nothing Then
            Dim parentNode As ManagerCustomTreeNode = Parent
            If TypeOf parentNode.Operations Is SelectionPropertyOperations Then
                Dim parentParentNode As ManagerCustomTreeNode = parentNode.Parent
                If parentParentNode IsNot Nothing Then
                    parentParentNode.Activate(controlKey)
                End If
            Else
                parentNode.Activate(controlKey)
            End If
        End If
        Operations.Activate(controlKey)
    End Sub

    Public Shared Sub SetLastMenuItemToDefault(menu As ContextMenuStrip)
        ' Bolds the last item as the one DoDefaultAction will click; the menu must have at least
        ' one item, or the index is -1.
        Dim index As Integer = menu.Items.Count() - 1
        menu.Items(index).Font = New Font(menu.Items(index).Font, FontStyle.Bold)
    End Sub

    Public Sub ReportError(message As String, severity As ErrorSeverity)
        ' Null or empty messages are ignored, and the rest accumulate, so a message reported twice
        ' is listed twice.
        If Not String.IsNullOrEmpty(message) Then
            ErrorMessages.Add(New ErrorMessageWithSeverity(message, severity))
            ForeColor = ErrorTextColor()
        End If
    End Sub

    Public Sub ReportErrorList(messages As IEnumerable(Of String), model As ModelData)
        ErrorMessageListSource = model
        ' Replaces the earlier import error list rather than adding to it.
        ErrorMessageList.Clear()
        ErrorMessageList.AddRange(messages)
        ForeColor = ErrorTextColor()
    End Sub

    Private Function ErrorTextColor() As Color
        ' Any import error or Fatal message gives red; otherwise the result is orange.
        If ErrorMessageList.Count > 0 Then
            Return Color.Red
        Else
            For Each msg As ErrorMessageWithSeverity In ErrorMessages
                If msg.Severity = ErrorSeverity.Fatal Then
                    Return Color.Red
                End If
            Next
            Return Color.Orange
        End If
    End Function

    Public ReadOnly Property MeshParameters As MesherParameters
        Get
            ' Only nodes backed by GeometryCadOperations return mesh parameters; all others return
            ' Nothing.
            If TypeOf Operations Is GeometryCadOperations Then
                Return DirectCast(Operations, GeometryCadOperations).CadGeometry.MeshParameters
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property OperationsObject As IManagerNodeOperations
        Get
            Return Operations
        End Get
    End Property
End Class
