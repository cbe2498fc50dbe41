' Declares the controls and working state of a Windows Forms dialog that inherits Form.
' Designer-style Friend WithEvents fields hold the text boxes, labels, check boxes, a radio button
' and a panel. Private fields hold a MaterialProperties object and a dictionary of ValueEditor
' instances keyed by MaterialProp. Separate named fields hold the value, list and unit-chooser
' editors, a LoadComponentGraph and a ComboBox reference. No methods are declared here.
Imports mecwayg
Imports mecwayf
Imports Ironpython.Hosting
Imports SlimDX.Direct3D9
Imports Microsoft.Scripting.Hosting
Imports System.ComponentModel
Imports SlimDX.DirectInput
Imports System.Math

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMaterial
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods declared with a Handles clause subscribe to these controls' events.
    ''' Friend makes the fields reachable anywhere in the assembly.
    ''' </summary>
    Friend WithEvents RdoSixDofSpring As RadioButton
    Friend WithEvents Label124 As Label
    Friend WithEvents TxtKRW As TextBox
    Friend WithEvents Label123 As Label
    Friend WithEvents TxtKRV As TextBox
    Friend WithEvents Label122 As Label
    Friend WithEvents TxtKRU As TextBox
    Friend WithEvents Label120 As Label
    Friend WithEvents TxtKW As TextBox
    Friend WithEvents Label112 As Label
    Friend WithEvents TxtKV As TextBox
    Friend WithEvents TxtRotationalInertia As TextBox
    Friend WithEvents Label125 As Label
    Friend WithEvents Label126 As Label
    Friend WithEvents LblMass2 As Label
    Friend WithEvents LblMass1 As Label
    Friend WithEvents Label127 As Label
    Friend WithEvents Label128 As Label
    Friend WithEvents Label129 As Label
    Friend WithEvents TxtShearFactorW As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents TxtShearFactorV As TextBox
    Friend WithEvents Label134 As Label
    Friend WithEvents ChkShearFlexibility As CheckBox
    Friend WithEvents TxtCompressiveTensileModulusRatio As TextBox
    Friend WithEvents Label135 As Label
    Friend WithEvents ChkLAxisAligned As CheckBox
    Friend WithEvents PnlStressRecovery As Panel
    Friend WithEvents TxtShearCenterW As TextBox
    Friend WithEvents Label136 As Label
    Friend WithEvents TxtShearCenterV As TextBox
    Friend WithEvents Label137 As Label
    Friend WithEvents TxtShearCenterWOutput As TextBox
    Friend WithEvents Label139 As Label
    Friend WithEvents TxtShearCenterVOutput As TextBox
    Friend WithEvents Label138 As Label

#Region " Winform Designer controls, variables and constants "

    ''' <summary>
    ''' Being Public, this field can be read or replaced by any code holding the form. It is Nothing
    ''' until something assigns it.
    ''' </summary>
    Public Material As MaterialProperties

    ''' <summary>
    ''' Declared without New, so it stays Nothing until an instance is assigned. Lookups before that
    ''' would throw.
    ''' </summary>
    Private ShapeAndTrussUsingIt As Dictionary(Of MaterialProperties.ShapeAndTrussOrPly, Integer)

    ''' <summary>
    ''' A Dictionary rejects a duplicate key on Add, so each MaterialProp can map to at most one
    ''' ValueEditor here.
    ''' </summary>
    Private EditingControls As Dictionary(Of MaterialProp, ValueEditor)
    ''' <summary>
    ''' Named fields give direct access to individual editors. Each one is Nothing until assigned.
    ''' </summary>
    Private ControlRectaBar As ValueEditor
    Private ControlRectaTube As ValueEditor
    Private ControlRectbBar As ValueEditor
    Private ControlRectbTube As ValueEditor
    Private ControlRoundODBar As ValueEditor
    Private ControlRoundODTube As ValueEditor
    Private ControlSpecificHeatIso As ValueEditor
    Private ControlSpecificHeatOrth As ValueEditor
    Private ControlYoungsModulusIsotropic As ValueEditor
    Private ControlYoungsModulusTensionOnly As ValueEditor
    Private ControlYieldStrengthIsotropic As ValueEditor
    Private ControlYieldStrengthKinematic As ValueEditor
    ''' <summary>
    ''' Typed as ListEditorControl rather than ValueEditor, like the three temperature-dependent
    ''' fields further down.
    ''' </summary>
    Private ControlPlasticHardening As ListEditorControl
    Private ControlYieldStrengthRambergOsgood As ValueEditor
    Private ControlTangentModulusIsotropic As ValueEditor
    Private ControlTangentModulusKinematic As ValueEditor
    Private ControlHyperelasticC10NeoHooke As ValueEditor
    Private ControlHyperelasticC10MooneyRivlin As ValueEditor
    Private ControlHyperelasticC01MooneyRivlin As ValueEditor
    Private ControlHyperelasticD1NeoHooke As ValueEditor
    Private ControlHyperelasticD1MooneyRivlin As ValueEditor
    Private ControlThermalExpansionIsotropic As ValueEditor
    Private ControlThermalExpansionNeoHooke As ValueEditor
    Private ControlThermalExpansionMooneyRivlin As ValueEditor
    Private ControlTempDepThermalConductivity As ListEditorControl
    Private ControlTempDepSpecificHeat As ListEditorControl
    Private ControlTempDepConductivity As ListEditorControl
    ''' <summary>
    ''' These fields hold UnitChooserControl instances, not value editors.
    ''' </summary>
    Private ControlAniso3DMatrixUnit As UnitChooserControl
    Private ControlComplianceMatrixUnit As UnitChooserControl
    Private ControlPiezoEMatrixUnit As UnitChooserControl
    Private ControlPiezoDMatrixUnit As UnitChooserControl
    ''' <summary>
    ''' These editors carry Output in their names, unlike the editors above.
    ''' </summary>
    Private ControlIyyOutput As ValueEditor
    Private ControlIzzOutput As ValueEditor
    Private ControlTorsionConstantOutput As ValueEditor
    Private ControlAreaOutput As ValueEditor
    Private ControlShearCenterVOutput As ValueEditor
    Private ControlShearCenterWOutput As ValueEditor
    Private ControlPlasticYoungsModulus As ValueEditor

    ''' <summary>
    ''' An Int32 field defaults to 0 until assigned.
    ''' </summary>
    Private RadiossMatId As Int32
#End Region

    ''' <summary>
    ''' Nothing until a LoadComponentGraph is assigned.
    ''' </summary>
    Private GapGraph As LoadComponentGraph

    Private ControlCompositeLengthUnit As UnitChooserControl
    Private ControlCompositeAngleUnit As UnitChooserControl

    ''' <summary>
    ''' As a Const it is fixed at compile time and shared by every instance. The literal 1 types it
    ''' as Integer, so in a zero-based column collection it selects the second column.
    ''' </summary>
    Const PlyMaterialColIndex = 1 ' 0-based sort of

    ''' <summary>
    ''' Dim at class level declares a Private field. It holds a ComboBox reference and is Nothing
    ''' until set.
    ''' </summary>
    Dim CurrentCombo As ComboBox


End Class
