''' <summary>
''' Numbers analysis settings 1 through 15. MAX is declared first but equals
''' WorkConvergenceCriterion, the last one.
''' </summary>
Public Enum PropID
  MAX = 15

  LoadCases = 1
  NumberOfTimeSteps
  NumberOfModes
  Out_stiffnessfile
  Out_massfile
  Out_loadvectorfile
  Out_DOFreorderfile
  Out_SquareMatrixOutput
  GPF_RELAX
  GPF_TOL

  TimeStep
  EigenShiftPoint

  DisplacementConvergenceCriterion
  ForceConvergenceCriterion
  WorkConvergenceCriterion

End Enum
