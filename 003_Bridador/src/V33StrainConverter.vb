' Works out which strain measure the strain variables in a solution file hold, then renames those
' variables to match. DecideConversion reads the file format version. For versions 8 to 33 it also
' reads the solver and analysis type of the file's analysis element and of each solution that has
' results, and returns a Meaning. ConvertV33StrainVars then maps each field variable name using
' that Meaning. DecideConversion moves the iterator's current navigator down to child elements and
' back up again, so it ends on the node where it started.
Imports System.Xml.XPath

Friend Class V33StrainConverter
  ''' <summary>
  ''' DontTouch leaves names as they are, Unknown marks strain names with a prefix, and LinearLog
  ''' and GreenLagrange map strain names onto the matching program variables.
  ''' </summary>
  Enum Meaning
    DontTouch
    Unknown
    LinearLog
    GreenLagrange
  End Enum

  Public Shared Function DecideConversion(ByVal xpiter As XPathNodeIterator, ByVal fileFormatVersion As Integer) As Meaning
    'In most cases we can tell the meaning of strain used. Only in a few cases were we unsure
    Dim strainConversion As Meaning = Meaning.Unknown
    Select Case fileFormatVersion
      ' Format versions 1 to 7 are read as linear/log strain without looking at the file contents.
      Case 1 To 7
        strainConversion = Meaning.LinearLog
      Case 8 To 33
        ' For each solution with results, AnyCVersionIsLGD is set when its solver is ccx and
        ' AnyCVersionIsNotLGD when it is not, whatever the analysis type. AnyLGDVersionIsC is set
        ' when the solution is ccx with type L30 or D31, and AnyNotLGDVersionIsC is set for every
        ' other combination.
        Dim AnyCVersionIsLGD As Boolean = False
        Dim AnyCVersionIsNotLGD As Boolean = False
        Dim AnyLGDVersionIsC As Boolean = False
        Dim AnyNotLGDVersionIsC As Boolean = False
        'See if this file exactly matches one of the known ambiguous types
        Dim thisFileIsC As Boolean
        If xpiter.Current.MoveToChild("analysis", "") Then
          Dim thisAnalysisType As String = xpiter.Current.GetAttribute("type", "")
          ' Missing attributes read as empty strings, so a file without a solver or type is not
          ' counted as ccx. thisFileIsC stays False when there is no analysis child at all.
          thisFileIsC = xpiter.Current.GetAttribute("solver", "") = "ccx" And (thisAnalysisType = "L30" Or thisAnalysisType = "D31")
          xpiter.Current.MoveToParent()
        End If
        'See if any of the solutions stored in this file exactly match one of the known ambiguous types
        If xpiter.Current.MoveToChild("solution", "") Then
          Do
            Dim solution_ok As Boolean = False
            ' Solutions without a results child are skipped and set no flag.
            If xpiter.Current.MoveToChild("results", "") = True Then
              solution_ok = True
              xpiter.Current.MoveToParent()
            End If
            If solution_ok = True Then
              If xpiter.Current.MoveToChild("analysis", "") Then
                Dim thisSolver As String = xpiter.Current.GetAttribute("solver", "")
                Dim thisAnalysisType As String = xpiter.Current.GetAttribute("type", "")
                Dim isC As Boolean = thisSolver = "ccx"
                Dim isLGD As Boolean = thisAnalysisType = "L30" Or thisAnalysisType = "D31"
                If isC Then
                  AnyCVersionIsLGD = True
                Else
                  AnyCVersionIsNotLGD = True
                End If
                If isC And isLGD Then
                  AnyLGDVersionIsC = True
                Else
                  AnyNotLGDVersionIsC = True
                End If
                xpiter.Current.MoveToParent()
              End If
            End If
          Loop While xpiter.Current.MoveToNext("solution", "")
          xpiter.Current.MoveToParent()
        End If

        ' The result stays Unknown unless one of the rules below matches. The two rules in each
        ' branch need opposite values of thisFileIsC, so at most one of them applies.
        strainConversion = Meaning.Unknown
        'These files are ambiguous
        If fileFormatVersion >= 23 Then
          'For v23 onwards
          If thisFileIsC = False And AnyLGDVersionIsC = False Then
            strainConversion = Meaning.LinearLog
          End If
          If thisFileIsC = True And AnyNotLGDVersionIsC = False Then
            strainConversion = Meaning.GreenLagrange
          End If
        Else
          'For v8-v22
          If thisFileIsC = False And AnyCVersionIsLGD = False Then
            strainConversion = Meaning.LinearLog
          End If
          If thisFileIsC = True And AnyCVersionIsNotLGD = False Then
            strainConversion = Meaning.GreenLagrange
          End If
        End If

      ' Versions of 0 or below match no case and return Unknown.
      Case Is > 33
        strainConversion = Meaning.DontTouch
    End Select

    Return strainConversion
  End Function

  ''' <summary>
  ''' Only the nine exact names strainxx to principalstrain3 are changed. Every other name, and
  ''' every name under DontTouch, is returned unchanged.
  ''' </summary>
  Public Shared Function ConvertV33StrainVars(ByVal fieldVariableName As String, ByVal strainConversion As Meaning) As String
    Dim newFieldVariableName As String = fieldVariableName 'default value
    Select Case strainConversion
      Case Meaning.DontTouch
      Case Meaning.Unknown
        If fieldVariableName = "strainxx" Or fieldVariableName = "strainyy" Or fieldVariableName = "strainzz" Or
           fieldVariableName = "strainxy" Or fieldVariableName = "strainyz" Or fieldVariableName = "strainzx" Or
           fieldVariableName = "principalstrain1" Or fieldVariableName = "principalstrain2" Or fieldVariableName = "principalstrain3" Then
          'Rename the variables with an unknown meaning
          Dim oldPrefix As String = "old_"
          newFieldVariableName = oldPrefix & fieldVariableName
          ' The error is reported once for each renamed variable, not once per file.
          CommonCode.FileReadError("The strain variables in the solution have an unknown strain measure. They will be renamed with the '" & oldPrefix & "' prefix.")
        End If
      Case Meaning.LinearLog
        'Interpret the solution variables as Hencky strain
        If fieldVariableName = "strainxx" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.StrainXX)
        If fieldVariableName = "strainyy" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.StrainYY)
        If fieldVariableName = "strainzz" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.StrainZZ)
        If fieldVariableName = "strainxy" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.StrainXY)
        If fieldVariableName = "strainyz" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.StrainYZ)
        If fieldVariableName = "strainzx" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.StrainZX)
        If fieldVariableName = "principalstrain1" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.PrincipalStrain1)
        If fieldVariableName = "principalstrain2" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.PrincipalStrain2)
        If fieldVariableName = "principalstrain3" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.PrincipalStrain3)
      Case Meaning.GreenLagrange
        'Interpret the solution variables as Green-Lagrange strain
        If fieldVariableName = "strainxx" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangeStrainXX)
        If fieldVariableName = "strainyy" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangeStrainYY)
        If fieldVariableName = "strainzz" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangeStrainZZ)
        If fieldVariableName = "strainxy" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangeStrainXY)
        If fieldVariableName = "strainyz" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangeStrainYZ)
        If fieldVariableName = "strainzx" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangeStrainZX)
        If fieldVariableName = "principalstrain1" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangePrincipalStrain1)
        If fieldVariableName = "principalstrain2" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangePrincipalStrain2)
        If fieldVariableName = "principalstrain3" Then newFieldVariableName = FieldVariableNames.GetInstance.FieldVariableShortName(FieldVariableType.GreenLagrangePrincipalStrain3)
    End Select
    Return newFieldVariableName
  End Function
End Class
