Imports System.Xml.XPath

''' <summary>
''' Saves results after solving. Unlike the other exports it suits every analysis type and every
''' solver.
''' </summary>
Friend Class SaveOnSolve
    Inherits ExportOnSolve
#Region "Constructors"
    ''' <summary>
    ''' Builds an item from a configuration collection alone. DeepCopyDerivedOnce uses this overload
    ''' and passes Nothing.
    ''' </summary>
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    ''' <summary>
    ''' Overload that also takes an XPathNodeIterator. Both arguments pass unchanged to the
    ''' ExportOnSolve constructor, so any reading of xpiter happens there, not in this class.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub
#End Region
#Region "Cloning"
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' The class adds no fields, so DeepCopyHelper does all the copying.
        Dim a As New SaveOnSolve(Nothing)
        ' The copy was created with Nothing for its configuration collection. It goes through
        ' DeepCopyHelper before it is returned, so callers never receive it in that bare state.
        DeepCopyHelper(a)
        Return a
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Shared so a display name is available without an instance. DefaultName returns this same
    ''' text, so the shared and instance values cannot differ.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "save after solve"
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    ''' <summary>
    ''' Shared so the name can be read without an instance. The instance TypeName returns the same
    ''' string.
    ''' </summary>
    Public Shared ReadOnly Property TypeNameShared() As String
        Get
            ' A compact identifier with no spaces, kept separate from the readable default name
            ' above. Each class in this file returns its own distinct value.
            Return "solutionfile"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property
    ''' <summary>
    ''' Each of the five classes here overrides this value. The save item returns 71, and all four
    ''' export items return 72.
    ''' </summary>
    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 71
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Both parameters are ignored. The result is True for any pairing of analysis type and solver,
    ''' including an analysis type added to AnalysisTypeType later.
    ''' </summary>
    Protected Overrides Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return True
    End Function
End Class
''' <summary>
''' Valid only with the internal solver, and only for the static, DC current and steady thermal
''' types listed below.
''' </summary>
Friend Class ExportLoadVector
    Inherits ExportOnSolve
#Region "Constructors"
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    ''' <summary>
    ''' Same pair of constructors as SaveOnSolve, forwarding to the base unchanged. This class keeps
    ''' no fields, so the constructors need nothing more.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub
#End Region
#Region "Cloning"
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        ' Nothing is passed for the configuration collection. The copy's contents come from
        ' DeepCopyHelper on the next line.
        Dim a As New ExportLoadVector(Nothing)
        DeepCopyHelper(a)
        Return a
    End Function
#End Region

#Region "Properties"
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "export load vector"
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property TypeNameShared() As String
        Get
            ' This differs from DefaultNameShared. That value is readable text with spaces, and
            ' this one is a single lowercase token.
            Return "loadvectorfile"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property
    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 72
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Of these exports, only the mass and stiffness matrix items offer the dense option. All four
    ''' offer localize.
    ''' </summary>
    Protected Overrides ReadOnly Property HasDenseOption() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected Overrides ReadOnly Property HasLocalizeOption() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Solver And Validity Control"
    ' if you add an analysis type be sure to add it to:
    ' arraysize.vb (if necessary)
    ' doallinput
    ' mytestsuite rhsvector usage in writeelementvectorcalc
    ' CCXMatrixWriter writeloadvectordef (if necessary)
    Public Shared Function ValidityAnalysisTypeShared(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' And and Or do not short-circuit here, but each operand is a plain comparison with no
        ' side effects, so the result is the same as AndAlso and OrElse.
        Return solver = SolverType.Internal And (analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.DCCurrent3D Or analysisType = AnalysisTypeType.ThermalSteady3D)
    End Function
    ''' <summary>
    ''' For example, Internal with StaticAxi gives True, and Internal with Eigen3D gives False. Any
    ''' non-internal solver gives False, even with Static3D.
    ''' </summary>
    Protected Overrides Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' The instance check delegates to the shared one, so validity can also be tested without
        ' creating an item.
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
#End Region
End Class
''' <summary>
''' Valid only with the internal solver.
''' </summary>
Friend Class ExportDofOrdering
    Inherits ExportOnSolve
#Region "Constructors"
    ''' <summary>
    ''' Constructors mirror the other export items. Both forward directly to ExportOnSolve.
    ''' </summary>
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub
#End Region
#Region "Cloning"
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim a As New ExportDofOrdering(Nothing)
        DeepCopyHelper(a)
        Return a
    End Function
#End Region

#Region "Properties"
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "export DOF ordering"
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property TypeNameShared() As String
        Get
            Return "dofnumberfile"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property
    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 72
        End Get
    End Property
#End Region
    ''' <summary>
    ''' False here and in ExportLoadVector. Only the mass and stiffness items return True.
    ''' </summary>
    Protected Overrides ReadOnly Property HasDenseOption() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected Overrides ReadOnly Property HasLocalizeOption() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Solver And Validity Control"
    ''' <summary>
    ''' This list is exactly the load vector list plus the mass matrix list. It is identical to the
    ''' stiffness matrix list, so keep all of them in step when an analysis type is added.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeShared(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' Five load-vector types plus ten mass-matrix types make fifteen accepted values. For
        ' example, Internal with DynRespAxi gives True. A non-internal solver gives False for all
        ' fifteen.
        Return solver = SolverType.Internal And (analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Eigen2D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.Buckling2D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or analysisType = AnalysisTypeType.HelmholtzAcoustic3D Or analysisType = AnalysisTypeType.AcousticModalResponse3D Or analysisType = AnalysisTypeType.DCCurrent3D Or analysisType = AnalysisTypeType.ThermalSteady3D)
    End Function
    ''' <summary>
    ''' Because the instance check only delegates, editing the shared list changes both the instance
    ''' and shared answers. The two cannot diverge.
    ''' </summary>
    Protected Overrides Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
#End Region
End Class
''' <summary>
''' Valid only with the internal solver and only for the types in ValidityAnalysisTypeShared below.
''' It returns True for both HasDenseOption and HasLocalizeOption.
''' </summary>
Friend Class ExportMassMatrix
    Inherits ExportOnSolve
#Region "Constructors"
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub
#End Region
#Region "Cloning"
    ''' <summary>
    ''' Returned as SelectionPropertyBase0. Callers that need members of ExportMassMatrix must cast
    ''' the result.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim a As New ExportMassMatrix(Nothing)
        DeepCopyHelper(a)
        Return a
    End Function
#End Region

#Region "Properties"
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "export mass matrix"
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property TypeNameShared() As String
        Get
            Return "massmatrixfile"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property
    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 72
        End Get
    End Property
#End Region
    ''' <summary>
    ''' True here and in ExportStiffnessMatrix only. ExportLoadVector and ExportDofOrdering both
    ''' return False.
    ''' </summary>
    Protected Overrides ReadOnly Property HasDenseOption() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Like every export class in this file, the item exposes the localize option.
    ''' </summary>
    Protected Overrides ReadOnly Property HasLocalizeOption() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Solver And Validity Control"
    ''' <summary>
    ''' Covers the eigen, dynamic response, buckling and acoustic types only. The static, DC current
    ''' and steady thermal types are left out, unlike the DOF ordering and stiffness lists.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeShared(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' Ten types are accepted. For example, Internal with Buckling2D gives True, but Internal
        ' with Static3D gives False, because no static, DC current or steady thermal type appears
        ' here.
        Return solver = SolverType.Internal And (analysisType = AnalysisTypeType.Eigen2D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.Buckling2D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or analysisType = AnalysisTypeType.HelmholtzAcoustic3D Or analysisType = AnalysisTypeType.AcousticModalResponse3D)
    End Function
    Protected Overrides Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
#End Region
End Class
''' <summary>
''' Accepts the widest list of the four exports, the same fifteen types as ExportDofOrdering. It
''' offers both the dense and localize options and accepts only the internal solver.
''' </summary>
Friend Class ExportStiffnessMatrix
    Inherits ExportOnSolve
#Region "Constructors"
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    Public Sub New(ByVal xpiter As XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub
#End Region
#Region "Cloning"
    ''' <summary>
    ''' Same cloning pattern as the other items. The new object is created with Nothing, and
    ''' DeepCopyHelper supplies its contents before it is returned.
    ''' </summary>
    Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim a As New ExportStiffnessMatrix(Nothing)
        DeepCopyHelper(a)
        Return a
    End Function
#End Region

#Region "Properties"
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "export stiffness matrix"
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property TypeNameShared() As String
        Get
            Return "stiffnessmatrixfile"
        End Get
    End Property
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property
    ''' <summary>
    ''' Shares the value 72 with the other three export items, so all four display the same icon
    ''' index.
    ''' </summary>
    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 72
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Together with ExportMassMatrix, one of only two items here that enable the dense option.
    ''' </summary>
    Protected Overrides ReadOnly Property HasDenseOption() As Boolean
        Get
            Return True
        End Get
    End Property
    Protected Overrides ReadOnly Property HasLocalizeOption() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Solver And Validity Control"
    ''' <summary>
    ''' For example, Internal with ThermalSteady3D gives True here, though ExportMassMatrix rejects
    ''' it. Internal with HelmholtzAcoustic3D gives True in both classes.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeShared(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        ' Must list the same types as ExportDofOrdering.
        Return solver = SolverType.Internal And (analysisType = AnalysisTypeType.MinCode Or analysisType = AnalysisTypeType.Static3D Or analysisType = AnalysisTypeType.StaticAxi Or analysisType = AnalysisTypeType.Eigen2D Or analysisType = AnalysisTypeType.Eigen3D Or analysisType = AnalysisTypeType.DynResp2D Or analysisType = AnalysisTypeType.DynResp3D Or analysisType = AnalysisTypeType.DynRespAxi Or analysisType = AnalysisTypeType.Buckling2D Or analysisType = AnalysisTypeType.Buckling3D Or analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or analysisType = AnalysisTypeType.HelmholtzAcoustic3D Or analysisType = AnalysisTypeType.AcousticModalResponse3D Or analysisType = AnalysisTypeType.DCCurrent3D Or analysisType = AnalysisTypeType.ThermalSteady3D)
    End Function
    ''' <summary>
    ''' Delegates to the shared function, so this override and ValidityAnalysisTypeShared always
    ''' return the same answer for the same arguments.
    ''' </summary>
    Protected Overrides Function ValidityAnalysisType(ByVal analysisType As AnalysisTypeType, ByVal solver As SolverType) As Boolean
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
#End Region
End Class
