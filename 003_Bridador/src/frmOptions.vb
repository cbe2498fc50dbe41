' Designer-generated part of a form that holds a public color dialog, view settings, an
' initializing flag and a custom color list.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmOptions
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Public CommonDialog1Color As System.Windows.Forms.ColorDialog

    Private displayInfo As ViewSettings
    Dim IsInitializing As Boolean
    Private CustomColorList As ColorList
End Class
