' Define a post-solve export that saves the solution file, built on ExportOnSolve. The
' configurations-only constructor sets the default path, and the XML constructor leaves the path
' to the base class. DeepCopyDerivedOnce creates a fresh object and hands it to DeepCopyHelper.
' Validity depends only on the solver: Internal, CCX and Radioss are accepted, whatever the
' analysis type.
Option Explicit On
Friend Class spSaveOnSolve
    Inherits ExportOnSolve

    ''' <summary>
    ''' Nothing in this class ever assigns this field, so HasUnitSystem always reports False.
    ''' </summary>
    Private _HasUnitSystem As Boolean = False
    Protected Overrides ReadOnly Property HasUnitSystem() As Boolean
        Get
            Return _HasUnitSystem
        End Get
    End Property

    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' Only this constructor sets the default path, and the XML constructor does not set it.
        Me._Path = "<f> solution.liml"
    End Sub

    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub

    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' New(Nothing) resolves to the configurations-only constructor, so sp starts with the
        ' default path before DeepCopyHelper is called.
        Dim sp As New spSaveOnSolve(Nothing)
        Me.DeepCopyHelper(sp)
        Return sp
    End Function

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "save after solve"
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property TypeNameShared() As String
        Get
            Return "solutionfile"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared()
        End Get
    End Property

    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 71
        End Get
    End Property

    ''' <summary>
    ''' analysisType is ignored. For example, Radioss returns True and any solver outside the three
    ''' listed returns False.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeShared(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Select Case solver
            Case SolverType.Internal, SolverType.CCX, SolverType.Radioss
                Return True
            Case Else
                Return False
        End Select
    End Function
    Protected Overrides Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
End Class
