' Manager tree node operations: context menus, activation with or without Control, storing the
' expanded state, and renaming.
Imports System

Friend Interface IManagerNodeOperations

  Function GetMenu() As System.Windows.Forms.ContextMenuStrip

  Function MultiSelectContextMenu() As Dictionary(Of StandardMenuItem, DelegateObjectSub)

  Sub Activate(controlKey As Boolean)

  Sub StoreExpandedState(isExpanded As Boolean)

  Sub Rename()

End Interface
