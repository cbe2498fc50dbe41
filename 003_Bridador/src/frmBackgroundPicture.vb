Partial Class frmBackgroundPicture

End Class
