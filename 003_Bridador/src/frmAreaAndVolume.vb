Partial Class frmAreaAndVolume

End Class
