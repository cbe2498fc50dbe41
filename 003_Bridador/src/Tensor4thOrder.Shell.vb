''' <summary>
''' Tensor4thOrder member used by the four-node shell element (Mitc4).
''' </summary>
Partial Friend Class Tensor4thOrder

	''' <summary>
	''' The 6x6 form without the through-thickness normal row and column (index 3), so the rows and
	''' columns are in the shell strain order 11, 22, 12, 23, 31.
	''' </summary>
	Public Function Matrix5x5() As LittleMatrix
		Dim kept() As Integer = {1, 2, 4, 5, 6}
		Dim result As New LittleMatrix(5, 5)
		For r = 1 To 5
			For c = 1 To 5
				result(r, c) = MatrixForm(kept(r - 1), kept(c - 1))
			Next
		Next
		Return result
	End Function

End Class
