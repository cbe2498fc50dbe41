''' <summary>
''' Defines four CSV exports on solve built on ExportOnSolve: DOF ordering, load vector, mass matrix
''' and stiffness matrix. Each class supplies a default path for new instances, its XML element name
''' and display name, and flags that decide whether the dialog shows the units label, the dense
''' option and the localize option. Each also has a shared validity test that requires the internal
''' solver plus an analysis type from its own list; the base ManagerTreeNode passes the result to
''' the error check. Deep copies create an instance with the default path, then overwrite every base
''' setting from the source.
''' </summary>
Class spExportDofOrdering
    Inherits ExportOnSolve

    ''' <summary>
    ''' False hides the units label in the dialog; the other three exports set this flag true.
    ''' </summary>
    Dim _HasUnitSystem As Boolean = False

    Protected Overrides ReadOnly Property HasUnitSystem() As Boolean
        Get
            Return _HasUnitSystem
        End Get
    End Property

#Region "Creation"
    ''' <summary>
    ''' Only new instances get this default path; the XML constructor takes the "filename" attribute
    ''' instead.
    ''' </summary>
    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        _Path = "<f> dof.csv"
    End Sub
    Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub

    ''' <summary>
    ''' DeepCopyHelper replaces the constructor's default path with the source's path.
    ''' _HasUnitSystem needs no copying, because its initializer gives every instance the same
    ''' value.
    ''' </summary>
    Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim result As New spExportDofOrdering(Nothing)
        MyBase.DeepCopyHelper(result)
        Return result
    End Function
#End Region

#Region "Property"
    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "export DOF ordering"
        End Get
    End Property

    Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    ''' <summary>
    ''' Used by the base WriteLimlFile as the element name, so saved files depend on this exact
    ''' string.
    ''' </summary>
    Shared ReadOnly Property TypeNameShared() As String
        Get
            Return "dofnumberfile"
        End Get
    End Property

    Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property

    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 72
        End Get
    End Property

    ''' <summary>
    ''' No dense option, so the format controls stay hidden and a format attribute read from XML is
    ''' not written back.
    ''' </summary>
    Protected Overrides ReadOnly Property HasDenseOption As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' All four exports offer the localize option, so Culture can follow the user's locale.
    ''' </summary>
    Protected Overrides ReadOnly Property HasLocalizeOption As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "ValidityAnalysisType"
    ''' <summary>
    ''' Requires the internal solver and one of twelve analysis types. For example, the internal
    ''' solver with Eigen3D gives True, while any other solver gives False whatever the type. And
    ''' and Or evaluate every operand here, which gives the same result as short-circuit forms for
    ''' these plain comparisons.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeShared(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return (solver = SolverType.Internal) And (analysisType = AnalysisTypeType.MinCode Or _
             analysisType = AnalysisTypeType.Static3D Or _
             analysisType = AnalysisTypeType.StaticAxi Or _
             analysisType = AnalysisTypeType.Eigen3D Or _
             analysisType = AnalysisTypeType.DynResp2D Or _
             analysisType = AnalysisTypeType.DynResp3D Or _
             analysisType = AnalysisTypeType.DynRespAxi Or _
             analysisType = AnalysisTypeType.Buckling3D Or _
             analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or _
             analysisType = AnalysisTypeType.HelmholtzAcoustic3D Or _
             analysisType = AnalysisTypeType.DCCurrent3D Or _
             analysisType = AnalysisTypeType.ThermalSteady3D)
    End Function

    ''' <summary>
    ''' Instance hook that the base class calls; the shared form can be called without an instance.
    ''' </summary>
    Protected Overrides Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
#End Region

End Class


''' <summary>
''' Load vector export: units label shown, no dense option, and valid only for the five types in its
''' own list.
''' </summary>
Class spExportLoadVector
    Inherits ExportOnSolve

    ''' <summary>
    ''' True shows the units label in the export dialog.
    ''' </summary>
    Dim _HasUnitSystem As Boolean = True

    Protected Overrides ReadOnly Property HasUnitSystem() As Boolean
        Get
            Return _HasUnitSystem
        End Get
    End Property

#Region "Creation"
    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        ' Default for new instances; the deep copy and the XML constructor both replace it.
        _Path = "<f> load.csv"
    End Sub
    Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub

    Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim result As New spExportLoadVector(Nothing)
        MyBase.DeepCopyHelper(result)
        Return result
    End Function
#End Region

#Region "Property"
    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "export load vector"
        End Get
    End Property

    Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Shared ReadOnly Property TypeNameShared() As String
        Get
            Return "loadvectorfile"
        End Get
    End Property

    Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property

    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 72
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDenseOption As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property HasLocalizeOption As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "ValidityAnalysisType"
    ''' <summary>
    ''' Accepts only MinCode, Static3D, StaticAxi, DCCurrent3D and ThermalSteady3D with the internal
    ''' solver. For example, Eigen3D with the internal solver gives False here, but True for the DOF
    ''' ordering and stiffness exports.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeShared(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return (solver = SolverType.Internal) And (analysisType = AnalysisTypeType.MinCode Or _
             analysisType = AnalysisTypeType.Static3D Or _
             analysisType = AnalysisTypeType.StaticAxi Or _
             analysisType = AnalysisTypeType.DCCurrent3D Or _
             analysisType = AnalysisTypeType.ThermalSteady3D)
    End Function

    Protected Overrides Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
#End Region

End Class


''' <summary>
''' Mass matrix export: the units label, dense option and localize option are all shown.
''' </summary>
Class spExportMassMatrix
    Inherits ExportOnSolve

    Dim _HasUnitSystem As Boolean = True

    Protected Overrides ReadOnly Property HasUnitSystem() As Boolean
        Get
            Return _HasUnitSystem
        End Get
    End Property

#Region "Creation"
    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        _Path = "<f> mass.csv"
    End Sub
    Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub

    Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim result As New spExportMassMatrix(Nothing)
        MyBase.DeepCopyHelper(result)
        Return result
    End Function
#End Region

#Region "Property"
    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "export mass matrix"
        End Get
    End Property

    Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Shared ReadOnly Property TypeNameShared() As String
        Get
            Return "massmatrixfile"
        End Get
    End Property

    Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property

    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 72
        End Get
    End Property

    ''' <summary>
    ''' True shows the sparse and dense radio buttons and lets WriteLimlFile save format="dense".
    ''' </summary>
    Protected Overrides ReadOnly Property HasDenseOption As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property HasLocalizeOption As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "ValidityAnalysisType"
    ''' <summary>
    ''' Accepts seven types, none of which is among the load vector's five. Together the two lists
    ''' make up the twelve accepted by the DOF ordering and stiffness exports. For example, Static3D
    ''' with the internal solver gives False here.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeShared(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return (solver = SolverType.Internal) And (analysisType = AnalysisTypeType.Eigen3D Or _
             analysisType = AnalysisTypeType.DynResp2D Or _
             analysisType = AnalysisTypeType.DynResp3D Or _
             analysisType = AnalysisTypeType.DynRespAxi Or _
             analysisType = AnalysisTypeType.Buckling3D Or _
             analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or _
             analysisType = AnalysisTypeType.HelmholtzAcoustic3D)
    End Function

    Protected Overrides Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
#End Region

End Class

''' <summary>
''' Stiffness matrix export: the same dense and localize options as the mass matrix, and the same
''' validity list as DOF ordering.
''' </summary>
Class spExportStiffnessMatrix
    Inherits ExportOnSolve

    Dim _HasUnitSystem As Boolean = True

    Protected Overrides ReadOnly Property HasUnitSystem() As Boolean
        Get
            Return _HasUnitSystem
        End Get
    End Property

#Region "Creation"
    Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
        _Path = "<f> stiffness.csv"
    End Sub
    Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal configurations As IConfigurationCollection)
        MyBase.New(xpiter, configurations)
    End Sub

    ''' <summary>
    ''' Same copy pattern as the other exports: the default path comes from the constructor, then
    ''' every base setting is copied from the source.
    ''' </summary>
    Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim result As New spExportStiffnessMatrix(Nothing)
        MyBase.DeepCopyHelper(result)
        Return result
    End Function
#End Region

#Region "Property"
    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "export stiffness matrix"
        End Get
    End Property

    Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property

    Shared ReadOnly Property TypeNameShared() As String
        Get
            Return "stiffnessmatrixfile"
        End Get
    End Property

    Overrides ReadOnly Property TypeName() As String
        Get
            Return TypeNameShared
        End Get
    End Property

    Protected Overrides ReadOnly Property IconIndex() As Integer
        Get
            Return 72
        End Get
    End Property

    ''' <summary>
    ''' Dense output is offered, as for the mass matrix.
    ''' </summary>
    Protected Overrides ReadOnly Property HasDenseOption As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property HasLocalizeOption As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "ValidityAnalysisType"
    ''' <summary>
    ''' Accepts the same twelve types as DOF ordering. For example, Buckling3D with the internal
    ''' solver gives True here, while the same case gives False for the load vector.
    ''' </summary>
    Public Shared Function ValidityAnalysisTypeShared(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return (solver = SolverType.Internal) And (analysisType = AnalysisTypeType.MinCode Or _
             analysisType = AnalysisTypeType.Static3D Or _
             analysisType = AnalysisTypeType.StaticAxi Or _
             analysisType = AnalysisTypeType.Eigen3D Or _
             analysisType = AnalysisTypeType.DynResp2D Or _
             analysisType = AnalysisTypeType.DynResp3D Or _
             analysisType = AnalysisTypeType.DynRespAxi Or _
             analysisType = AnalysisTypeType.Buckling3D Or _
             analysisType = AnalysisTypeType.HelmholtzAcoustic2D Or _
             analysisType = AnalysisTypeType.HelmholtzAcoustic3D Or _
             analysisType = AnalysisTypeType.DCCurrent3D Or _
             analysisType = AnalysisTypeType.ThermalSteady3D)
    End Function

    Protected Overrides Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return ValidityAnalysisTypeShared(analysisType, solver)
    End Function
#End Region

End Class
