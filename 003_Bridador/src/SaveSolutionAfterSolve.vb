''' <summary>
''' Holds a separate ProjectClass built from the given project, attaches solved models to its
''' configurations by name, and writes it to a LIML file.
''' </summary>
Friend Class SaveSolutionAfterSolve
   Private StoredProject As ProjectClass
   Private Path As String
   Public Sub New(ByVal project As ProjectClass, ByVal path As String)
      StoredProject = New ProjectClass(project, True)
      Me.Path = path
   End Sub
   Public Sub LinkNewSolution(ByVal solutionModel As ModelData, ByVal confName As String)
      StoredProject.Configurations.GetByName(confName).SolutionModel = solutionModel
   End Sub
   Public Sub SaveToFile(ByVal reportMessage As DelegateStringSub)
      Dim limlpath As String
      ' The extension check ignores case, so "run" becomes "run.LIML" while "a.liml" is kept as it
      ' is.
      If Path.ToUpper.EndsWith(".LIML") Then
         limlpath = Path
      Else
         limlpath = Path & ".LIML"
      End If
      limlpath = StoredProject.UserPathify.Invoke(limlpath)
      reportMessage.Invoke("Writing solution to " & limlpath)
      Try
         StoredProject.SaveLimlFile(limlpath, True, New SlowThreadBgw)
      Catch ex As Exception
         reportMessage.Invoke("Error writing solution to file " & limlpath)
      End Try
   End Sub
End Class
