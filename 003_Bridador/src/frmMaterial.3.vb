' Builds the material form and fixes, once at construction, whether its material counts as a ply
' material.
Option Explicit On
Option Strict On
Option Infer Off


Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    Private ReadOnly IsAPlyMaterial As Boolean
    Public Sub New(theMaterial As MaterialProperties, assumePlyMaterial As Boolean)
        InitializeComponent()

        Material = theMaterial
        If assumePlyMaterial Then
            IsAPlyMaterial = True
            Exit Sub
        End If

        ' Otherwise any ply reference to it among the project's materials marks it a ply material.
        IsAPlyMaterial = CommonCode.Project.ModelerModel.Materials.FindPlyReferences(Material).Count > 0
    End Sub

End Class
