''' <summary>
''' Holds one term of a constraint equation: a coefficient with its unit, a node number and a degree
''' of freedom. PrettyPrint renders it as an RTF fragment with the node number as a subscript,
''' optionally negating the coefficient and adding bold text and the unit.
''' </summary>
Class ConstraintEquationEditorTerm
  Public Coefficient As ValueWithUnit
  Public NodeId As Integer
  Public Dof As PointLoad.PointLoadType

  Function PrettyPrint(ByVal withUnits As Boolean, ByVal negateCoefficient As Boolean) As String
    Dim coefInSIUnits = Coefficient.UserValue
    If negateCoefficient Then coefInSIUnits *= -1
    Dim coord As String
    If withUnits Then
      coord = "\b " & coefInSIUnits & "\b0 (" & UnicodeToRtf(Coefficient.Unit.ToString) & ")" & UnicodeToRtf("×") + "\b " + PointLoad.TypeToShortTypeName(Dof) & "\sub " & NodeId & "\nosupersub \b0 "
    Else
      coord = coefInSIUnits & " " & PointLoad.TypeToShortTypeName(Dof) & "\sub " & NodeId & "\nosupersub "
    End If
    Return coord
  End Function
End Class
