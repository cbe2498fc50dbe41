''' <summary>
''' The work of the Refine x2 and Unrefine x2 commands, run by SlowThread on its worker thread. They
''' change the modeler model only; the view is redrawn when the slow thread ends.
''' </summary>
Partial Friend Class frmMain

    Private Sub MeshRefineX2(elements As ElementSelection, bgw As SlowThreadBgw)
        MeshTools.RefineX2Smart(Project.ModelerModel, elements, bgw, False)
    End Sub

    Private Sub MeshUnrefineX2(elements As IList(Of Integer), bgw As SlowThreadBgw)
        MeshTools.UnrefineX2(Project.ModelerModel, elements, bgw)
    End Sub

End Class
