Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("White")>  _
        Public Property BackgroundColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("BackgroundColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("BackgroundColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("White")>  _
        Public Property BackgroundColorSolution() As Global.System.Drawing.Color
            Get
                Return CType(Me("BackgroundColorSolution"),Global.System.Drawing.Color)
            End Get
            Set
                Me("BackgroundColorSolution") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property BdfEditorPath() As String
            Get
                Return CType(Me("BdfEditorPath"),String)
            End Get
            Set
                Me("BdfEditorPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property BeamTruss2D() As Boolean
            Get
                Return CType(Me("BeamTruss2D"),Boolean)
            End Get
            Set
                Me("BeamTruss2D") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CacheGeometry() As Boolean
            Get
                Return CType(Me("CacheGeometry"),Boolean)
            End Get
            Set
                Me("CacheGeometry") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CallUpgrade() As Boolean
            Get
                Return CType(Me("CallUpgrade"),Boolean)
            End Get
            Set
                Me("CallUpgrade") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CCXEditorPath() As String
            Get
                Return CType(Me("CCXEditorPath"),String)
            End Get
            Set
                Me("CCXEditorPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CCXSameFolder() As Boolean
            Get
                Return CType(Me("CCXSameFolder"),Boolean)
            End Get
            Set
                Me("CCXSameFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("ccx")>  _
        Public Property CCXSolverPath() As String
            Get
                Return CType(Me("CCXSolverPath"),String)
            End Get
            Set
                Me("CCXSolverPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CenterBanded() As Boolean
            Get
                Return CType(Me("CenterBanded"),Boolean)
            End Get
            Set
                Me("CenterBanded") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CodeAsterSameFolder() As Boolean
            Get
                Return CType(Me("CodeAsterSameFolder"),Boolean)
            End Get
            Set
                Me("CodeAsterSameFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CodeAsterSolverPath() As String
            Get
                Return CType(Me("CodeAsterSolverPath"),String)
            End Get
            Set
                Me("CodeAsterSolverPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CommEditorPath() As String
            Get
                Return CType(Me("CommEditorPath"),String)
            End Get
            Set
                Me("CommEditorPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ComplexAnimation() As Boolean
            Get
                Return CType(Me("ComplexAnimation"),Boolean)
            End Get
            Set
                Me("ComplexAnimation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("16")>  _
        Public Property ContourPlotResolution() As Integer
            Get
                Return CType(Me("ContourPlotResolution"),Integer)
            End Get
            Set
                Me("ContourPlotResolution") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CouplingOptions() As Boolean
            Get
                Return CType(Me("CouplingOptions"),Boolean)
            End Get
            Set
                Me("CouplingOptions") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DefaultFile() As String
            Get
                Return CType(Me("DefaultFile"),String)
            End Get
            Set
                Me("DefaultFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DefaultMeshingParameters() As String
            Get
                Return CType(Me("DefaultMeshingParameters"),String)
            End Get
            Set
                Me("DefaultMeshingParameters") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property DeformationScaleFactor() As Double
            Get
                Return CType(Me("DeformationScaleFactor"),Double)
            End Get
            Set
                Me("DeformationScaleFactor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DeformationScaleFactorLocked() As Boolean
            Get
                Return CType(Me("DeformationScaleFactorLocked"),Boolean)
            End Get
            Set
                Me("DeformationScaleFactorLocked") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Enable3dx() As Boolean
            Get
                Return CType(Me("Enable3dx"),Boolean)
            End Get
            Set
                Me("Enable3dx") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ExpandNodeClusters() As Boolean
            Get
                Return CType(Me("ExpandNodeClusters"),Boolean)
            End Get
            Set
                Me("ExpandNodeClusters") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ExtraCCXBeamFeatures() As Boolean
            Get
                Return CType(Me("ExtraCCXBeamFeatures"),Boolean)
            End Get
            Set
                Me("ExtraCCXBeamFeatures") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property FemasterEnabled() As Boolean
            Get
                Return CType(Me("FemasterEnabled"),Boolean)
            End Get
            Set
                Me("FemasterEnabled") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property FemasterSolverPath() As String
            Get
                Return CType(Me("FemasterSolverPath"),String)
            End Get
            Set
                Me("FemasterSolverPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property FoSMax() As Double
            Get
                Return CType(Me("FoSMax"),Double)
            End Get
            Set
                Me("FoSMax") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("gmsh")>  _
        Public Property GmshPath() As String
            Get
                Return CType(Me("GmshPath"),String)
            End Get
            Set
                Me("GmshPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property GraphGridLines() As Boolean
            Get
                Return CType(Me("GraphGridLines"),Boolean)
            End Get
            Set
                Me("GraphGridLines") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("100")>  _
        Public Property GraphicsSymbolSize() As Integer
            Get
                Return CType(Me("GraphicsSymbolSize"),Integer)
            End Get
            Set
                Me("GraphicsSymbolSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IgnoreUnvUnits() As Boolean
            Get
                Return CType(Me("IgnoreUnvUnits"),Boolean)
            End Get
            Set
                Me("IgnoreUnvUnits") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property InitialDisplacement() As Boolean
            Get
                Return CType(Me("InitialDisplacement"),Boolean)
            End Get
            Set
                Me("InitialDisplacement") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Labs() As Boolean
            Get
                Return CType(Me("Labs"),Boolean)
            End Get
            Set
                Me("Labs") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LibraryPath() As String
            Get
                Return CType(Me("LibraryPath"),String)
            End Get
            Set
                Me("LibraryPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MaterialsBranch() As Boolean
            Get
                Return CType(Me("MaterialsBranch"),Boolean)
            End Get
            Set
                Me("MaterialsBranch") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property MaxNumGraphs() As Integer
            Get
                Return CType(Me("MaxNumGraphs"),Integer)
            End Get
            Set
                Me("MaxNumGraphs") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Silver")>  _
        Public Property MeshColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("MeshColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("MeshColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
        Public Property MinBeamResolution() As Integer
            Get
                Return CType(Me("MinBeamResolution"),Integer)
            End Get
            Set
                Me("MinBeamResolution") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property ModelEdgesThickness() As Double
            Get
                Return CType(Me("ModelEdgesThickness"),Double)
            End Get
            Set
                Me("ModelEdgesThickness") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("none")>  _
        Public Property MouseAltLeft() As String
            Get
                Return CType(Me("MouseAltLeft"),String)
            End Get
            Set
                Me("MouseAltLeft") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("none")>  _
        Public Property MouseAltMiddle() As String
            Get
                Return CType(Me("MouseAltMiddle"),String)
            End Get
            Set
                Me("MouseAltMiddle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("none")>  _
        Public Property MouseAltRight() As String
            Get
                Return CType(Me("MouseAltRight"),String)
            End Get
            Set
                Me("MouseAltRight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("pan")>  _
        Public Property MouseMiddle() As String
            Get
                Return CType(Me("MouseMiddle"),String)
            End Get
            Set
                Me("MouseMiddle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("rotate")>  _
        Public Property MouseRight() As String
            Get
                Return CType(Me("MouseRight"),String)
            End Get
            Set
                Me("MouseRight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("zoom")>  _
        Public Property MouseShiftMiddle() As String
            Get
                Return CType(Me("MouseShiftMiddle"),String)
            End Get
            Set
                Me("MouseShiftMiddle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("pan")>  _
        Public Property MouseShiftRight() As String
            Get
                Return CType(Me("MouseShiftRight"),String)
            End Get
            Set
                Me("MouseShiftRight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("zoom")>  _
        Public Property MouseWheel() As String
            Get
                Return CType(Me("MouseWheel"),String)
            End Get
            Set
                Me("MouseWheel") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property NastranSameFolder() As Boolean
            Get
                Return CType(Me("NastranSameFolder"),Boolean)
            End Get
            Set
                Me("NastranSameFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("mystran")>  _
        Public Property NastranSolverPath() As String
            Get
                Return CType(Me("NastranSolverPath"),String)
            End Get
            Set
                Me("NastranSolverPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property NavigationDetail() As Integer
            Get
                Return CType(Me("NavigationDetail"),Integer)
            End Get
            Set
                Me("NavigationDetail") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Gray")>  _
        Public Property NoValueColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("NoValueColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("NoValueColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property NumberOfColors() As Integer
            Get
                Return CType(Me("NumberOfColors"),Integer)
            End Get
            Set
                Me("NumberOfColors") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property OpenRadiossEnginePath() As String
            Get
                Return CType(Me("OpenRadiossEnginePath"),String)
            End Get
            Set
                Me("OpenRadiossEnginePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property OpenRadiossEnvironmentVariables() As String
            Get
                Return CType(Me("OpenRadiossEnvironmentVariables"),String)
            End Get
            Set
                Me("OpenRadiossEnvironmentVariables") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property OpenRadiossSameFolder() As Boolean
            Get
                Return CType(Me("OpenRadiossSameFolder"),Boolean)
            End Get
            Set
                Me("OpenRadiossSameFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property OpenRadiossStarterPath() As String
            Get
                Return CType(Me("OpenRadiossStarterPath"),String)
            End Get
            Set
                Me("OpenRadiossStarterPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property OpenRadiossThreads() As Integer
            Get
                Return CType(Me("OpenRadiossThreads"),Integer)
            End Get
            Set
                Me("OpenRadiossThreads") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("240")>  _
        Public Property OutineTreeSize() As Integer
            Get
                Return CType(Me("OutineTreeSize"),Integer)
            End Get
            Set
                Me("OutineTreeSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LightGray")>  _
        Public Property OverRangeColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("OverRangeColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("OverRangeColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PreserveFrdNodeNumbering() As Boolean
            Get
                Return CType(Me("PreserveFrdNodeNumbering"),Boolean)
            End Get
            Set
                Me("PreserveFrdNodeNumbering") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ProductKeyType1() As String
            Get
                Return CType(Me("ProductKeyType1"),String)
            End Get
            Set
                Me("ProductKeyType1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RadEditorPath() As String
            Get
                Return CType(Me("RadEditorPath"),String)
            End Get
            Set
                Me("RadEditorPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"<ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" />")>  _
        Public Property RecentFiles() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("RecentFiles"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("RecentFiles") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property RenvonixDirectory() As String
            Get
                Return CType(Me("RenvonixDirectory"),String)
            End Get
            Set
                Me("RenvonixDirectory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ReverseMouseWheelZoom() As Boolean
            Get
                Return CType(Me("ReverseMouseWheelZoom"),Boolean)
            End Get
            Set
                Me("ReverseMouseWheelZoom") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"<ArrayOfString xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" />")>  _
        Public Property Scripts() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("Scripts"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("Scripts") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SelectionButtonsInGraphicsArea() As Boolean
            Get
                Return CType(Me("SelectionButtonsInGraphicsArea"),Boolean)
            End Get
            Set
                Me("SelectionButtonsInGraphicsArea") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("node")>  _
        Public Property SelectionType() As String
            Get
                Return CType(Me("SelectionType"),String)
            End Get
            Set
                Me("SelectionType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ShowHiddenModelEdges() As Boolean
            Get
                Return CType(Me("ShowHiddenModelEdges"),Boolean)
            End Get
            Set
                Me("ShowHiddenModelEdges") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ShowModelEdges() As Boolean
            Get
                Return CType(Me("ShowModelEdges"),Boolean)
            End Get
            Set
                Me("ShowModelEdges") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ShowOrigin() As Boolean
            Get
                Return CType(Me("ShowOrigin"),Boolean)
            End Get
            Set
                Me("ShowOrigin") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SmoothContours() As Boolean
            Get
                Return CType(Me("SmoothContours"),Boolean)
            End Get
            Set
                Me("SmoothContours") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property TemporaryFolder() As String
            Get
                Return CType(Me("TemporaryFolder"),String)
            End Get
            Set
                Me("TemporaryFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property TimeLineVertical() As Boolean
            Get
                Return CType(Me("TimeLineVertical"),Boolean)
            End Get
            Set
                Me("TimeLineVertical") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Gray")>  _
        Public Property UndeformedColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("UndeformedColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("UndeformedColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("DimGray")>  _
        Public Property UnderRangeColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("UnderRangeColor"),Global.System.Drawing.Color)
            End Get
            Set
                Me("UnderRangeColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Units() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("Units"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("Units") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property VersionMajor() As Integer
            Get
                Return CType(Me("VersionMajor"),Integer)
            End Get
            Set
                Me("VersionMajor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ViewZTop() As Boolean
            Get
                Return CType(Me("ViewZTop"),Boolean)
            End Get
            Set
                Me("ViewZTop") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property WindowLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("WindowLocation"),Global.System.Drawing.Point)
            End Get
            Set
                Me("WindowLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1024, 768")>  _
        Public Property WindowSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("WindowSize"),Global.System.Drawing.Size)
            End Get
            Set
                Me("WindowSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Normal")>  _
        Public Property WindowState() As Global.System.Windows.Forms.FormWindowState
            Get
                Return CType(Me("WindowState"),Global.System.Windows.Forms.FormWindowState)
            End Get
            Set
                Me("WindowState") = value
            End Set
        End Property

    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Bridador.My.MySettings
            Get
                Return Global.Bridador.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
