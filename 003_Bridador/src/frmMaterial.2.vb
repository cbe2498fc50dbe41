Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing
Partial Friend Class frmMaterial
	Inherits System.Windows.Forms.Form

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.Tab1 = New System.Windows.Forms.TabControl()
		Me.TabPageGeometric = New System.Windows.Forms.TabPage()
		Me.RdoComposite = New System.Windows.Forms.RadioButton()
		Me.rdoGeoNone = New System.Windows.Forms.RadioButton()
		Me.rdoUniformGeneralSection = New System.Windows.Forms.RadioButton()
		Me.rdoCircularTube = New System.Windows.Forms.RadioButton()
		Me.rdoCircularBar = New System.Windows.Forms.RadioButton()
		Me.rdoRectTube = New System.Windows.Forms.RadioButton()
		Me.rdoRectBar = New System.Windows.Forms.RadioButton()
		Me.rdoI = New System.Windows.Forms.RadioButton()
		Me.rdoL = New System.Windows.Forms.RadioButton()
		Me.rdoT = New System.Windows.Forms.RadioButton()
		Me.rdoC = New System.Windows.Forms.RadioButton()
		Me.rdoPlate = New System.Windows.Forms.RadioButton()
		Me.PnlStressRecovery = New System.Windows.Forms.Panel()
		Me.txtz = New System.Windows.Forms.TextBox()
		Me.lblPy = New System.Windows.Forms.Label()
		Me.txty = New System.Windows.Forms.TextBox()
		Me.lblPz = New System.Windows.Forms.Label()
		Me.grpUniformGeneralSection = New System.Windows.Forms.GroupBox()
		Me.TxtShearCenterW = New System.Windows.Forms.TextBox()
		Me.Label136 = New System.Windows.Forms.Label()
		Me.TxtShearCenterV = New System.Windows.Forms.TextBox()
		Me.Label137 = New System.Windows.Forms.Label()
		Me.ChkShearFlexibility = New System.Windows.Forms.CheckBox()
		Me.TxtShearFactorW = New System.Windows.Forms.TextBox()
		Me.Label16 = New System.Windows.Forms.Label()
		Me.TxtShearFactorV = New System.Windows.Forms.TextBox()
		Me.Label134 = New System.Windows.Forms.Label()
		Me.picGeneralSection = New System.Windows.Forms.PictureBox()
		Me.txtPerimeter = New System.Windows.Forms.TextBox()
		Me.Label33 = New System.Windows.Forms.Label()
		Me.txtArea = New System.Windows.Forms.TextBox()
		Me.Label27 = New System.Windows.Forms.Label()
		Me.txtTorsionConstant = New System.Windows.Forms.TextBox()
		Me.Label28 = New System.Windows.Forms.Label()
		Me.txtIzz = New System.Windows.Forms.TextBox()
		Me.Label29 = New System.Windows.Forms.Label()
		Me.txtIyy = New System.Windows.Forms.TextBox()
		Me.Label32 = New System.Windows.Forms.Label()
		Me.grpI = New System.Windows.Forms.GroupBox()
		Me.txtId = New System.Windows.Forms.TextBox()
		Me.txtIc = New System.Windows.Forms.TextBox()
		Me.txtIb = New System.Windows.Forms.TextBox()
		Me.txtIa = New System.Windows.Forms.TextBox()
		Me.PictureBox3 = New System.Windows.Forms.PictureBox()
		Me.Label12 = New System.Windows.Forms.Label()
		Me.Label14 = New System.Windows.Forms.Label()
		Me.Label15 = New System.Windows.Forms.Label()
		Me.Label13 = New System.Windows.Forms.Label()
		Me.grpT = New System.Windows.Forms.GroupBox()
		Me.txtTd = New System.Windows.Forms.TextBox()
		Me.txtTc = New System.Windows.Forms.TextBox()
		Me.txtTb = New System.Windows.Forms.TextBox()
		Me.txtTa = New System.Windows.Forms.TextBox()
		Me.PictureBox1 = New System.Windows.Forms.PictureBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.grpRectTube = New System.Windows.Forms.GroupBox()
		Me.txtRectThickness = New System.Windows.Forms.TextBox()
		Me.txtRectTubeb = New System.Windows.Forms.TextBox()
		Me.txtRectTubea = New System.Windows.Forms.TextBox()
		Me.PictureBox5 = New System.Windows.Forms.PictureBox()
		Me.Label23 = New System.Windows.Forms.Label()
		Me.Label24 = New System.Windows.Forms.Label()
		Me.Label25 = New System.Windows.Forms.Label()
		Me.grpC = New System.Windows.Forms.GroupBox()
		Me.txtCd = New System.Windows.Forms.TextBox()
		Me.lbld = New System.Windows.Forms.Label()
		Me.txtCc = New System.Windows.Forms.TextBox()
		Me.txtCb = New System.Windows.Forms.TextBox()
		Me.txtCa = New System.Windows.Forms.TextBox()
		Me.Picture2 = New System.Windows.Forms.PictureBox()
		Me.lblc = New System.Windows.Forms.Label()
		Me.lblb = New System.Windows.Forms.Label()
		Me.lbla = New System.Windows.Forms.Label()
		Me.GrpComposite = New System.Windows.Forms.GroupBox()
		Me.CmdCompositeRowDown = New System.Windows.Forms.Button()
		Me.CmdCompositeRowUp = New System.Windows.Forms.Button()
		Me.DgvComposite = New System.Windows.Forms.DataGridView()
		Me.ColPly = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ColMaterial = New System.Windows.Forms.DataGridViewComboBoxColumn()
		Me.ColThickness = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ColAngle = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.grpUniformCircularTube = New System.Windows.Forms.GroupBox()
		Me.txtCircularTubeID = New System.Windows.Forms.TextBox()
		Me.txtCircularTubeOD = New System.Windows.Forms.TextBox()
		Me.PictureBox7 = New System.Windows.Forms.PictureBox()
		Me.Label34 = New System.Windows.Forms.Label()
		Me.Label35 = New System.Windows.Forms.Label()
		Me.grpCircularBar = New System.Windows.Forms.GroupBox()
		Me.txtCircularBara = New System.Windows.Forms.TextBox()
		Me.PictureBox6 = New System.Windows.Forms.PictureBox()
		Me.Label30 = New System.Windows.Forms.Label()
		Me.grpPlate = New System.Windows.Forms.GroupBox()
		Me.chkPlainStrain = New System.Windows.Forms.CheckBox()
		Me.txtThickness = New System.Windows.Forms.TextBox()
		Me.lblThickness = New System.Windows.Forms.Label()
		Me.grpL = New System.Windows.Forms.GroupBox()
		Me.ChkLAxisAligned = New System.Windows.Forms.CheckBox()
		Me.txtTheta = New System.Windows.Forms.TextBox()
		Me.Label165 = New System.Windows.Forms.Label()
		Me.txtLc = New System.Windows.Forms.TextBox()
		Me.txtLb = New System.Windows.Forms.TextBox()
		Me.txtLa = New System.Windows.Forms.TextBox()
		Me.PictureBox2 = New System.Windows.Forms.PictureBox()
		Me.Label8 = New System.Windows.Forms.Label()
		Me.Label9 = New System.Windows.Forms.Label()
		Me.Label10 = New System.Windows.Forms.Label()
		Me.grpRectBar = New System.Windows.Forms.GroupBox()
		Me.txtRectBarb = New System.Windows.Forms.TextBox()
		Me.txtRectBara = New System.Windows.Forms.TextBox()
		Me.PictureBox4 = New System.Windows.Forms.PictureBox()
		Me.Label19 = New System.Windows.Forms.Label()
		Me.Label20 = New System.Windows.Forms.Label()
		Me.PnlSectionProperties = New System.Windows.Forms.Panel()
		Me.TxtShearCenterWOutput = New System.Windows.Forms.TextBox()
		Me.Label139 = New System.Windows.Forms.Label()
		Me.TxtShearCenterVOutput = New System.Windows.Forms.TextBox()
		Me.Label138 = New System.Windows.Forms.Label()
		Me.txtAreaOutput = New System.Windows.Forms.TextBox()
		Me.Label67 = New System.Windows.Forms.Label()
		Me.txtTorsionConstantOutput = New System.Windows.Forms.TextBox()
		Me.Label100 = New System.Windows.Forms.Label()
		Me.txtIzzOutput = New System.Windows.Forms.TextBox()
		Me.Label101 = New System.Windows.Forms.Label()
		Me.txtIyyOutput = New System.Windows.Forms.TextBox()
		Me.Label102 = New System.Windows.Forms.Label()
		Me.TabPageMechanical = New System.Windows.Forms.TabPage()
		Me.RdoSixDofSpring = New System.Windows.Forms.RadioButton()
		Me.RdoGap = New System.Windows.Forms.RadioButton()
		Me.rdoDamper = New System.Windows.Forms.RadioButton()
		Me.rdoSpringOnly = New System.Windows.Forms.RadioButton()
		Me.rdoTensionOnly = New System.Windows.Forms.RadioButton()
		Me.rdoNeoHooke = New System.Windows.Forms.RadioButton()
		Me.rdoComplianceMatrix = New System.Windows.Forms.RadioButton()
		Me.rdoMechNone = New System.Windows.Forms.RadioButton()
		Me.rdoAnisotropicSolid = New System.Windows.Forms.RadioButton()
		Me.rdoOrthotropicSolid = New System.Windows.Forms.RadioButton()
		Me.rdoIsotropic = New System.Windows.Forms.RadioButton()
		Me.rdoMooneyRivlin = New System.Windows.Forms.RadioButton()
		Me.grpMeTensionOnly = New System.Windows.Forms.GroupBox()
		Me.TxtCompressiveTensileModulusRatio = New System.Windows.Forms.TextBox()
		Me.Label135 = New System.Windows.Forms.Label()
		Me.txtYoungsModulusTensionOnly = New System.Windows.Forms.TextBox()
		Me.Label108 = New System.Windows.Forms.Label()
		Me.grpMeIsotropic = New System.Windows.Forms.GroupBox()
		Me.txtSpeedOfSound = New System.Windows.Forms.TextBox()
		Me.Label11 = New System.Windows.Forms.Label()
		Me.TxtThermalExpansion = New System.Windows.Forms.TextBox()
		Me.Label45 = New System.Windows.Forms.Label()
		Me.txtPoissonRatio = New System.Windows.Forms.TextBox()
		Me.Label38 = New System.Windows.Forms.Label()
		Me.txtYoungsModulus = New System.Windows.Forms.TextBox()
		Me.Label37 = New System.Windows.Forms.Label()
		Me.grpComplianceMatrix = New System.Windows.Forms.GroupBox()
		Me.Label76 = New System.Windows.Forms.Label()
		Me.Label77 = New System.Windows.Forms.Label()
		Me.Label79 = New System.Windows.Forms.Label()
		Me.Label80 = New System.Windows.Forms.Label()
		Me.Label81 = New System.Windows.Forms.Label()
		Me.Label82 = New System.Windows.Forms.Label()
		Me.txtS65 = New System.Windows.Forms.TextBox()
		Me.txtS64 = New System.Windows.Forms.TextBox()
		Me.txtS63 = New System.Windows.Forms.TextBox()
		Me.txtS62 = New System.Windows.Forms.TextBox()
		Me.txtS61 = New System.Windows.Forms.TextBox()
		Me.txtS54 = New System.Windows.Forms.TextBox()
		Me.txtS53 = New System.Windows.Forms.TextBox()
		Me.txtS52 = New System.Windows.Forms.TextBox()
		Me.txtS51 = New System.Windows.Forms.TextBox()
		Me.txtS43 = New System.Windows.Forms.TextBox()
		Me.txtS42 = New System.Windows.Forms.TextBox()
		Me.txtS41 = New System.Windows.Forms.TextBox()
		Me.txtS32 = New System.Windows.Forms.TextBox()
		Me.txtS31 = New System.Windows.Forms.TextBox()
		Me.txtS21 = New System.Windows.Forms.TextBox()
		Me.Label83 = New System.Windows.Forms.Label()
		Me.txtS66 = New System.Windows.Forms.TextBox()
		Me.txtS56 = New System.Windows.Forms.TextBox()
		Me.txtS55 = New System.Windows.Forms.TextBox()
		Me.txtUnitLocationCompliance = New System.Windows.Forms.TextBox()
		Me.txtS34 = New System.Windows.Forms.TextBox()
		Me.txtS35 = New System.Windows.Forms.TextBox()
		Me.txtS36 = New System.Windows.Forms.TextBox()
		Me.txtS33 = New System.Windows.Forms.TextBox()
		Me.txtS46 = New System.Windows.Forms.TextBox()
		Me.txtS45 = New System.Windows.Forms.TextBox()
		Me.txtS24 = New System.Windows.Forms.TextBox()
		Me.txtS25 = New System.Windows.Forms.TextBox()
		Me.txtS26 = New System.Windows.Forms.TextBox()
		Me.txtS23 = New System.Windows.Forms.TextBox()
		Me.txtS22 = New System.Windows.Forms.TextBox()
		Me.txtS44 = New System.Windows.Forms.TextBox()
		Me.txtS14 = New System.Windows.Forms.TextBox()
		Me.txtS15 = New System.Windows.Forms.TextBox()
		Me.txtS16 = New System.Windows.Forms.TextBox()
		Me.txtS13 = New System.Windows.Forms.TextBox()
		Me.txtS12 = New System.Windows.Forms.TextBox()
		Me.txtS11 = New System.Windows.Forms.TextBox()
		Me.grpOrthotropicSolid = New System.Windows.Forms.GroupBox()
		Me.Label17 = New System.Windows.Forms.Label()
		Me.Label54 = New System.Windows.Forms.Label()
		Me.txtThermalExpZOrth3D = New System.Windows.Forms.TextBox()
		Me.Label59 = New System.Windows.Forms.Label()
		Me.txtThermalExpYOrth3D = New System.Windows.Forms.TextBox()
		Me.Label60 = New System.Windows.Forms.Label()
		Me.txtThermalExpXOrth3D = New System.Windows.Forms.TextBox()
		Me.Label61 = New System.Windows.Forms.Label()
		Me.Label50 = New System.Windows.Forms.Label()
		Me.txtShearModulusZXOrth3D = New System.Windows.Forms.TextBox()
		Me.Label51 = New System.Windows.Forms.Label()
		Me.txtShearModulusYZOrth3D = New System.Windows.Forms.TextBox()
		Me.Label52 = New System.Windows.Forms.Label()
		Me.txtShearModulusXYOrth3D = New System.Windows.Forms.TextBox()
		Me.Label53 = New System.Windows.Forms.Label()
		Me.Label46 = New System.Windows.Forms.Label()
		Me.txtYoungsModulusZOrth3D = New System.Windows.Forms.TextBox()
		Me.Label47 = New System.Windows.Forms.Label()
		Me.txtYoungsModulusYOrth3D = New System.Windows.Forms.TextBox()
		Me.Label48 = New System.Windows.Forms.Label()
		Me.txtYoungsModulusXOrth3D = New System.Windows.Forms.TextBox()
		Me.Label49 = New System.Windows.Forms.Label()
		Me.Label58 = New System.Windows.Forms.Label()
		Me.txtPoissonRatio3Orth3D = New System.Windows.Forms.TextBox()
		Me.Label55 = New System.Windows.Forms.Label()
		Me.txtPoissonRatio2Orth3D = New System.Windows.Forms.TextBox()
		Me.Label56 = New System.Windows.Forms.Label()
		Me.txtPoissonRatio1Orth3D = New System.Windows.Forms.TextBox()
		Me.Label57 = New System.Windows.Forms.Label()
		Me.grpAnisotropicSolid = New System.Windows.Forms.GroupBox()
		Me.Label68 = New System.Windows.Forms.Label()
		Me.Label66 = New System.Windows.Forms.Label()
		Me.Label65 = New System.Windows.Forms.Label()
		Me.Label64 = New System.Windows.Forms.Label()
		Me.Label63 = New System.Windows.Forms.Label()
		Me.Label62 = New System.Windows.Forms.Label()
		Me.txtAniso3D65 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D64 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D63 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D62 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D61 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D54 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D53 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D52 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D51 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D43 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D42 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D41 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D32 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D31 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D21 = New System.Windows.Forms.TextBox()
		Me.Label44 = New System.Windows.Forms.Label()
		Me.txtAniso3D66 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D56 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D55 = New System.Windows.Forms.TextBox()
		Me.txtUnitLocationAniso3D = New System.Windows.Forms.TextBox()
		Me.txtAniso3D34 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D35 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D36 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D33 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D46 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D45 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D24 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D25 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D26 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D23 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D22 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D44 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D14 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D15 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D16 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D13 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D12 = New System.Windows.Forms.TextBox()
		Me.txtAniso3D11 = New System.Windows.Forms.TextBox()
		Me.GrpSixDofSpring = New System.Windows.Forms.GroupBox()
		Me.Label129 = New System.Windows.Forms.Label()
		Me.Label128 = New System.Windows.Forms.Label()
		Me.Label127 = New System.Windows.Forms.Label()
		Me.Label124 = New System.Windows.Forms.Label()
		Me.TxtKRW = New System.Windows.Forms.TextBox()
		Me.Label123 = New System.Windows.Forms.Label()
		Me.TxtKRV = New System.Windows.Forms.TextBox()
		Me.Label122 = New System.Windows.Forms.Label()
		Me.TxtKRU = New System.Windows.Forms.TextBox()
		Me.Label120 = New System.Windows.Forms.Label()
		Me.TxtKW = New System.Windows.Forms.TextBox()
		Me.Label112 = New System.Windows.Forms.Label()
		Me.TxtKV = New System.Windows.Forms.TextBox()
		Me.Label121 = New System.Windows.Forms.Label()
		Me.TxtKU = New System.Windows.Forms.TextBox()
		Me.GrpGap = New System.Windows.Forms.GroupBox()
		Me.TxtGapGraphLocator = New System.Windows.Forms.TextBox()
		Me.LblGapForce = New System.Windows.Forms.Label()
		Me.TxtForceAtInfinity = New System.Windows.Forms.TextBox()
		Me.Label119 = New System.Windows.Forms.Label()
		Me.TxtGapStiffness = New System.Windows.Forms.TextBox()
		Me.LblClearance = New System.Windows.Forms.Label()
		Me.TxtClearance = New System.Windows.Forms.TextBox()
		Me.grpDamper = New System.Windows.Forms.GroupBox()
		Me.lblDampingCoeff = New System.Windows.Forms.Label()
		Me.txtDampingCoeff = New System.Windows.Forms.TextBox()
		Me.grpSpring = New System.Windows.Forms.GroupBox()
		Me.Label166 = New System.Windows.Forms.Label()
		Me.txtSpringConstant = New System.Windows.Forms.TextBox()
		Me.grpNeoHooke = New System.Windows.Forms.GroupBox()
		Me.Label111 = New System.Windows.Forms.Label()
		Me.txtNeoHookeNu = New System.Windows.Forms.TextBox()
		Me.txtThermalExpansionNeoHooke = New System.Windows.Forms.TextBox()
		Me.Label104 = New System.Windows.Forms.Label()
		Me.PictureBox46 = New System.Windows.Forms.PictureBox()
		Me.PictureBox47 = New System.Windows.Forms.PictureBox()
		Me.txtNeoHookeD1 = New System.Windows.Forms.TextBox()
		Me.txtNeoHookeC10 = New System.Windows.Forms.TextBox()
		Me.grpMooneyRivlin = New System.Windows.Forms.GroupBox()
		Me.Label118 = New System.Windows.Forms.Label()
		Me.txtMooneyRivlinNu = New System.Windows.Forms.TextBox()
		Me.txtThermalExpansionMooneyRivlin = New System.Windows.Forms.TextBox()
		Me.Label106 = New System.Windows.Forms.Label()
		Me.PictureBox52 = New System.Windows.Forms.PictureBox()
		Me.PictureBox53 = New System.Windows.Forms.PictureBox()
		Me.PictureBox56 = New System.Windows.Forms.PictureBox()
		Me.txtMooneyRivlinD1 = New System.Windows.Forms.TextBox()
		Me.txtMooneyRivlinC01 = New System.Windows.Forms.TextBox()
		Me.txtMooneyRivlinC10 = New System.Windows.Forms.TextBox()
		Me.TabPageDensity = New System.Windows.Forms.TabPage()
		Me.LblMass2 = New System.Windows.Forms.Label()
		Me.LblMass1 = New System.Windows.Forms.Label()
		Me.GrpDensityMass = New System.Windows.Forms.GroupBox()
		Me.Label126 = New System.Windows.Forms.Label()
		Me.TxtRotationalInertia = New System.Windows.Forms.TextBox()
		Me.Label125 = New System.Windows.Forms.Label()
		Me.TxtMass = New System.Windows.Forms.TextBox()
		Me.Label117 = New System.Windows.Forms.Label()
		Me.RdoMass = New System.Windows.Forms.RadioButton()
		Me.rdoDensitySimple = New System.Windows.Forms.RadioButton()
		Me.rdoDensityNone = New System.Windows.Forms.RadioButton()
		Me.grpDensitySimple = New System.Windows.Forms.GroupBox()
		Me.txtDensitySimple = New System.Windows.Forms.TextBox()
		Me.Label43 = New System.Windows.Forms.Label()
		Me.TabPagePlastic = New System.Windows.Forms.TabPage()
		Me.RdoPlasticKinematicCurve = New System.Windows.Forms.RadioButton()
		Me.RdoPlasticIsotropicCurve = New System.Windows.Forms.RadioButton()
		Me.rdoPlasticRambergOsgood = New System.Windows.Forms.RadioButton()
		Me.rdoPlasticBilinearKinematic = New System.Windows.Forms.RadioButton()
		Me.rdoPlasticBilinearIsotropic = New System.Windows.Forms.RadioButton()
		Me.rdoPlasticNone = New System.Windows.Forms.RadioButton()
		Me.GrpPlasticHardeningCurve = New System.Windows.Forms.GroupBox()
		Me.Label114 = New System.Windows.Forms.Label()
		Me.TxtPlasticYoungsModulus = New System.Windows.Forms.TextBox()
		Me.Label105 = New System.Windows.Forms.Label()
		Me.Label107 = New System.Windows.Forms.Label()
		Me.Label113 = New System.Windows.Forms.Label()
		Me.GroupBox6 = New System.Windows.Forms.GroupBox()
		Me.grpBilinearIsotropic = New System.Windows.Forms.GroupBox()
		Me.Label92 = New System.Windows.Forms.Label()
		Me.txtTangentModulusIsotropic = New System.Windows.Forms.TextBox()
		Me.txtYieldStrengthIsotropic = New System.Windows.Forms.TextBox()
		Me.Label97 = New System.Windows.Forms.Label()
		Me.grpRambergOsgood = New System.Windows.Forms.GroupBox()
		Me.Label116 = New System.Windows.Forms.Label()
		Me.Label115 = New System.Windows.Forms.Label()
		Me.Label99 = New System.Windows.Forms.Label()
		Me.Label98 = New System.Windows.Forms.Label()
		Me.PictureBox20 = New System.Windows.Forms.PictureBox()
		Me.PictureBox19 = New System.Windows.Forms.PictureBox()
		Me.PictureBox18 = New System.Windows.Forms.PictureBox()
		Me.PictureBox17 = New System.Windows.Forms.PictureBox()
		Me.txtRambergAlpha = New System.Windows.Forms.TextBox()
		Me.Label95 = New System.Windows.Forms.Label()
		Me.txtRambergn = New System.Windows.Forms.TextBox()
		Me.txtRambergYieldStrength = New System.Windows.Forms.TextBox()
		Me.Label96 = New System.Windows.Forms.Label()
		Me.grpBilinearKinematic = New System.Windows.Forms.GroupBox()
		Me.Label93 = New System.Windows.Forms.Label()
		Me.txtTangentModulusKinematic = New System.Windows.Forms.TextBox()
		Me.txtYieldStrengthKinematic = New System.Windows.Forms.TextBox()
		Me.Label94 = New System.Windows.Forms.Label()
		Me.TabPageThermal = New System.Windows.Forms.TabPage()
		Me.rdoThOrthotropicLocal = New System.Windows.Forms.RadioButton()
		Me.rdoThermNone = New System.Windows.Forms.RadioButton()
		Me.rdoThTempDep = New System.Windows.Forms.RadioButton()
		Me.rdoThIsotropic = New System.Windows.Forms.RadioButton()
		Me.grpThIsotropic = New System.Windows.Forms.GroupBox()
		Me.txtSpecificHeatIso = New System.Windows.Forms.TextBox()
		Me.Label110 = New System.Windows.Forms.Label()
		Me.txtThermalCond = New System.Windows.Forms.TextBox()
		Me.Label109 = New System.Windows.Forms.Label()
		Me.grpThOrthotropicLocal = New System.Windows.Forms.GroupBox()
		Me.txtThermalCondW = New System.Windows.Forms.TextBox()
		Me.lblThermalCondW = New System.Windows.Forms.Label()
		Me.txtSpecificHeatOrth = New System.Windows.Forms.TextBox()
		Me.lblSpecificHeatLocal = New System.Windows.Forms.Label()
		Me.txtThermalCondV = New System.Windows.Forms.TextBox()
		Me.lblThermalCondV = New System.Windows.Forms.Label()
		Me.txtThermalCondU = New System.Windows.Forms.TextBox()
		Me.lblThermalCondU = New System.Windows.Forms.Label()
		Me.grpThTempDep = New System.Windows.Forms.GroupBox()
		Me.lblTempDepCp = New System.Windows.Forms.Label()
		Me.Label152 = New System.Windows.Forms.Label()
		Me.Label133 = New System.Windows.Forms.Label()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.GroupBox2 = New System.Windows.Forms.GroupBox()
		Me.TabPageEM = New System.Windows.Forms.TabPage()
		Me.rdoEMPermittivityMatrix = New System.Windows.Forms.RadioButton()
		Me.rdoEMTempDependent = New System.Windows.Forms.RadioButton()
		Me.rdoEMNone = New System.Windows.Forms.RadioButton()
		Me.rdoEMResistor = New System.Windows.Forms.RadioButton()
		Me.rdoEMOrthotropic = New System.Windows.Forms.RadioButton()
		Me.rdoEMIsotropic = New System.Windows.Forms.RadioButton()
		Me.grpEMPermittivityType = New System.Windows.Forms.GroupBox()
		Me.PictureBox16 = New System.Windows.Forms.PictureBox()
		Me.PictureBox15 = New System.Windows.Forms.PictureBox()
		Me.Label85 = New System.Windows.Forms.Label()
		Me.rdoEMConstantStrain = New System.Windows.Forms.RadioButton()
		Me.rdoEMConstantStress = New System.Windows.Forms.RadioButton()
		Me.grpEMTempDependent = New System.Windows.Forms.GroupBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.GroupBox4 = New System.Windows.Forms.GroupBox()
		Me.grpEMIsotropic = New System.Windows.Forms.GroupBox()
		Me.Label75 = New System.Windows.Forms.Label()
		Me.txtConductivity = New System.Windows.Forms.TextBox()
		Me.Label36 = New System.Windows.Forms.Label()
		Me.txtPermittivity = New System.Windows.Forms.TextBox()
		Me.grpEMPermittivityMatrix = New System.Windows.Forms.GroupBox()
		Me.Label84 = New System.Windows.Forms.Label()
		Me.txtPermittivity33 = New System.Windows.Forms.TextBox()
		Me.txtPermittivity32 = New System.Windows.Forms.TextBox()
		Me.txtPermittivity31 = New System.Windows.Forms.TextBox()
		Me.txtPermittivity23 = New System.Windows.Forms.TextBox()
		Me.txtPermittivity22 = New System.Windows.Forms.TextBox()
		Me.txtPermittivity21 = New System.Windows.Forms.TextBox()
		Me.txtPermittivity13 = New System.Windows.Forms.TextBox()
		Me.txtPermittivity12 = New System.Windows.Forms.TextBox()
		Me.txtPermittivity11 = New System.Windows.Forms.TextBox()
		Me.grpEMOrthotropic = New System.Windows.Forms.GroupBox()
		Me.Label18 = New System.Windows.Forms.Label()
		Me.txtConductivityZ = New System.Windows.Forms.TextBox()
		Me.Label177 = New System.Windows.Forms.Label()
		Me.txtConductivityY = New System.Windows.Forms.TextBox()
		Me.Label176 = New System.Windows.Forms.Label()
		Me.txtConductivityX = New System.Windows.Forms.TextBox()
		Me.Label175 = New System.Windows.Forms.Label()
		Me.txtPermittivityZ = New System.Windows.Forms.TextBox()
		Me.Label130 = New System.Windows.Forms.Label()
		Me.txtPermittivityY = New System.Windows.Forms.TextBox()
		Me.Label131 = New System.Windows.Forms.Label()
		Me.txtPermittivityX = New System.Windows.Forms.TextBox()
		Me.Label132 = New System.Windows.Forms.Label()
		Me.grpEMResistor = New System.Windows.Forms.GroupBox()
		Me.txtResistance = New System.Windows.Forms.TextBox()
		Me.Label164 = New System.Windows.Forms.Label()
		Me.TabPageFailure = New System.Windows.Forms.TabPage()
		Me.rdoFaTsaiWu = New System.Windows.Forms.RadioButton()
		Me.rdoFaVonMises = New System.Windows.Forms.RadioButton()
		Me.rdoFaNone = New System.Windows.Forms.RadioButton()
		Me.grpFaVonMises = New System.Windows.Forms.GroupBox()
		Me.txtTensileYieldStress = New System.Windows.Forms.TextBox()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.grpFaTsaiWu = New System.Windows.Forms.GroupBox()
		Me.PictureBox14 = New System.Windows.Forms.PictureBox()
		Me.PictureBox13 = New System.Windows.Forms.PictureBox()
		Me.PictureBox12 = New System.Windows.Forms.PictureBox()
		Me.PictureBox11 = New System.Windows.Forms.PictureBox()
		Me.PictureBox10 = New System.Windows.Forms.PictureBox()
		Me.PictureBox9 = New System.Windows.Forms.PictureBox()
		Me.PictureBox8 = New System.Windows.Forms.PictureBox()
		Me.Label41 = New System.Windows.Forms.Label()
		Me.Label40 = New System.Windows.Forms.Label()
		Me.Label39 = New System.Windows.Forms.Label()
		Me.Label31 = New System.Windows.Forms.Label()
		Me.Label26 = New System.Windows.Forms.Label()
		Me.Label22 = New System.Windows.Forms.Label()
		Me.txtTsaiWuFStar12 = New System.Windows.Forms.TextBox()
		Me.txtTsaiWuX12 = New System.Windows.Forms.TextBox()
		Me.txtTsaiWuXC2 = New System.Windows.Forms.TextBox()
		Me.txtTsaiWuXT2 = New System.Windows.Forms.TextBox()
		Me.txtTsaiWuXC1 = New System.Windows.Forms.TextBox()
		Me.txtTsaiWuXT1 = New System.Windows.Forms.TextBox()
		Me.Label21 = New System.Windows.Forms.Label()
		Me.TabPagePiezo = New System.Windows.Forms.TabPage()
		Me.rdoPzDMatrix = New System.Windows.Forms.RadioButton()
		Me.rdoPzEmatrix = New System.Windows.Forms.RadioButton()
		Me.rdoPzNone = New System.Windows.Forms.RadioButton()
		Me.grpPzDMatrix = New System.Windows.Forms.GroupBox()
		Me.Label103 = New System.Windows.Forms.Label()
		Me.Label90 = New System.Windows.Forms.Label()
		Me.Label42 = New System.Windows.Forms.Label()
		Me.Label78 = New System.Windows.Forms.Label()
		Me.Label86 = New System.Windows.Forms.Label()
		Me.Label87 = New System.Windows.Forms.Label()
		Me.Label88 = New System.Windows.Forms.Label()
		Me.Label89 = New System.Windows.Forms.Label()
		Me.txtdUnitLocation = New System.Windows.Forms.TextBox()
		Me.txtd323 = New System.Windows.Forms.TextBox()
		Me.txtd313 = New System.Windows.Forms.TextBox()
		Me.txtd312 = New System.Windows.Forms.TextBox()
		Me.txtd333 = New System.Windows.Forms.TextBox()
		Me.txtd322 = New System.Windows.Forms.TextBox()
		Me.txtd311 = New System.Windows.Forms.TextBox()
		Me.txtd223 = New System.Windows.Forms.TextBox()
		Me.txtd213 = New System.Windows.Forms.TextBox()
		Me.txtd212 = New System.Windows.Forms.TextBox()
		Me.txtd233 = New System.Windows.Forms.TextBox()
		Me.txtd222 = New System.Windows.Forms.TextBox()
		Me.txtd211 = New System.Windows.Forms.TextBox()
		Me.txtd123 = New System.Windows.Forms.TextBox()
		Me.txtd113 = New System.Windows.Forms.TextBox()
		Me.txtd112 = New System.Windows.Forms.TextBox()
		Me.txtd133 = New System.Windows.Forms.TextBox()
		Me.txtd122 = New System.Windows.Forms.TextBox()
		Me.txtd111 = New System.Windows.Forms.TextBox()
		Me.grpPzEmatrix = New System.Windows.Forms.GroupBox()
		Me.Label91 = New System.Windows.Forms.Label()
		Me.Label69 = New System.Windows.Forms.Label()
		Me.Label70 = New System.Windows.Forms.Label()
		Me.Label71 = New System.Windows.Forms.Label()
		Me.Label72 = New System.Windows.Forms.Label()
		Me.Label73 = New System.Windows.Forms.Label()
		Me.Label74 = New System.Windows.Forms.Label()
		Me.txteUnitLocation = New System.Windows.Forms.TextBox()
		Me.txte323 = New System.Windows.Forms.TextBox()
		Me.txte313 = New System.Windows.Forms.TextBox()
		Me.txte312 = New System.Windows.Forms.TextBox()
		Me.txte333 = New System.Windows.Forms.TextBox()
		Me.txte322 = New System.Windows.Forms.TextBox()
		Me.txte311 = New System.Windows.Forms.TextBox()
		Me.txte223 = New System.Windows.Forms.TextBox()
		Me.txte213 = New System.Windows.Forms.TextBox()
		Me.txte212 = New System.Windows.Forms.TextBox()
		Me.txte233 = New System.Windows.Forms.TextBox()
		Me.txte222 = New System.Windows.Forms.TextBox()
		Me.txte211 = New System.Windows.Forms.TextBox()
		Me.txte123 = New System.Windows.Forms.TextBox()
		Me.txte113 = New System.Windows.Forms.TextBox()
		Me.txte112 = New System.Windows.Forms.TextBox()
		Me.txte133 = New System.Windows.Forms.TextBox()
		Me.txte122 = New System.Windows.Forms.TextBox()
		Me.txte111 = New System.Windows.Forms.TextBox()
		Me.TabCcx = New System.Windows.Forms.TabPage()
		Me.GrpCcxCustom = New System.Windows.Forms.GroupBox()
		Me.TxtMaterialKeyword = New System.Windows.Forms.TextBox()
		Me.LblCcxUnits = New System.Windows.Forms.Label()
		Me.TxtCcxCustomText = New System.Windows.Forms.TextBox()
		Me.RdoCcxCustom = New System.Windows.Forms.RadioButton()
		Me.RdoCcxNone = New System.Windows.Forms.RadioButton()
		Me.TabRadioss = New System.Windows.Forms.TabPage()
		Me.RdoRadiossCustom = New System.Windows.Forms.RadioButton()
		Me.RdoRadiossNone = New System.Windows.Forms.RadioButton()
		Me.GrpRadiossCustom = New System.Windows.Forms.GroupBox()
		Me.TxtFieldGuide = New System.Windows.Forms.TextBox()
		Me.TxtMatTitle = New System.Windows.Forms.TextBox()
		Me.TxtUnitId = New System.Windows.Forms.TextBox()
		Me.TxtMatId = New System.Windows.Forms.TextBox()
		Me.TxtLawName = New System.Windows.Forms.TextBox()
		Me.TextBox1 = New System.Windows.Forms.TextBox()
		Me.LblRadiossUnits = New System.Windows.Forms.Label()
		Me.TxtRadiossFieldContents = New System.Windows.Forms.TextBox()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.CmdSaveToLibrary = New System.Windows.Forms.Button()
		Me.Tab1.SuspendLayout()
		Me.TabPageGeometric.SuspendLayout()
		Me.PnlStressRecovery.SuspendLayout()
		Me.grpUniformGeneralSection.SuspendLayout()
		CType(Me.picGeneralSection, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpI.SuspendLayout()
		CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpT.SuspendLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpRectTube.SuspendLayout()
		CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpC.SuspendLayout()
		CType(Me.Picture2, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.GrpComposite.SuspendLayout()
		CType(Me.DgvComposite, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpUniformCircularTube.SuspendLayout()
		CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpCircularBar.SuspendLayout()
		CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpPlate.SuspendLayout()
		Me.grpL.SuspendLayout()
		CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpRectBar.SuspendLayout()
		CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PnlSectionProperties.SuspendLayout()
		Me.TabPageMechanical.SuspendLayout()
		Me.grpMeTensionOnly.SuspendLayout()
		Me.grpMeIsotropic.SuspendLayout()
		Me.grpComplianceMatrix.SuspendLayout()
		Me.grpOrthotropicSolid.SuspendLayout()
		Me.grpAnisotropicSolid.SuspendLayout()
		Me.GrpSixDofSpring.SuspendLayout()
		Me.GrpGap.SuspendLayout()
		Me.grpDamper.SuspendLayout()
		Me.grpSpring.SuspendLayout()
		Me.grpNeoHooke.SuspendLayout()
		CType(Me.PictureBox46, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox47, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpMooneyRivlin.SuspendLayout()
		CType(Me.PictureBox52, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox53, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox56, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.TabPageDensity.SuspendLayout()
		Me.GrpDensityMass.SuspendLayout()
		Me.grpDensitySimple.SuspendLayout()
		Me.TabPagePlastic.SuspendLayout()
		Me.GrpPlasticHardeningCurve.SuspendLayout()
		Me.grpBilinearIsotropic.SuspendLayout()
		Me.grpRambergOsgood.SuspendLayout()
		CType(Me.PictureBox20, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox19, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox18, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpBilinearKinematic.SuspendLayout()
		Me.TabPageThermal.SuspendLayout()
		Me.grpThIsotropic.SuspendLayout()
		Me.grpThOrthotropicLocal.SuspendLayout()
		Me.grpThTempDep.SuspendLayout()
		Me.TabPageEM.SuspendLayout()
		Me.grpEMPermittivityType.SuspendLayout()
		CType(Me.PictureBox16, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpEMTempDependent.SuspendLayout()
		Me.grpEMIsotropic.SuspendLayout()
		Me.grpEMPermittivityMatrix.SuspendLayout()
		Me.grpEMOrthotropic.SuspendLayout()
		Me.grpEMResistor.SuspendLayout()
		Me.TabPageFailure.SuspendLayout()
		Me.grpFaVonMises.SuspendLayout()
		Me.grpFaTsaiWu.SuspendLayout()
		CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.TabPagePiezo.SuspendLayout()
		Me.grpPzDMatrix.SuspendLayout()
		Me.grpPzEmatrix.SuspendLayout()
		Me.TabCcx.SuspendLayout()
		Me.GrpCcxCustom.SuspendLayout()
		Me.TabRadioss.SuspendLayout()
		Me.GrpRadiossCustom.SuspendLayout()
		Me.SuspendLayout()
		'
		'Tab1
		'
		Me.Tab1.Controls.Add(Me.TabPageGeometric)
		Me.Tab1.Controls.Add(Me.TabPageMechanical)
		Me.Tab1.Controls.Add(Me.TabPageDensity)
		Me.Tab1.Controls.Add(Me.TabPagePlastic)
		Me.Tab1.Controls.Add(Me.TabPageThermal)
		Me.Tab1.Controls.Add(Me.TabPageEM)
		Me.Tab1.Controls.Add(Me.TabPageFailure)
		Me.Tab1.Controls.Add(Me.TabPagePiezo)
		Me.Tab1.Controls.Add(Me.TabCcx)
		Me.Tab1.Controls.Add(Me.TabRadioss)
		Me.Tab1.Location = New System.Drawing.Point(12, 12)
		Me.Tab1.Multiline = True
		Me.Tab1.Name = "Tab1"
		Me.Tab1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Tab1.SelectedIndex = 0
		Me.Tab1.Size = New System.Drawing.Size(767, 366)
		Me.Tab1.TabIndex = 0
		'
		'TabPageGeometric
		'
		Me.TabPageGeometric.BackColor = System.Drawing.SystemColors.Control
		Me.TabPageGeometric.Controls.Add(Me.PnlStressRecovery)
		Me.TabPageGeometric.Controls.Add(Me.RdoComposite)
		Me.TabPageGeometric.Controls.Add(Me.rdoGeoNone)
		Me.TabPageGeometric.Controls.Add(Me.rdoUniformGeneralSection)
		Me.TabPageGeometric.Controls.Add(Me.rdoCircularTube)
		Me.TabPageGeometric.Controls.Add(Me.rdoCircularBar)
		Me.TabPageGeometric.Controls.Add(Me.rdoRectTube)
		Me.TabPageGeometric.Controls.Add(Me.rdoRectBar)
		Me.TabPageGeometric.Controls.Add(Me.rdoI)
		Me.TabPageGeometric.Controls.Add(Me.rdoL)
		Me.TabPageGeometric.Controls.Add(Me.rdoT)
		Me.TabPageGeometric.Controls.Add(Me.rdoC)
		Me.TabPageGeometric.Controls.Add(Me.rdoPlate)
		Me.TabPageGeometric.Controls.Add(Me.grpUniformGeneralSection)
		Me.TabPageGeometric.Controls.Add(Me.grpI)
		Me.TabPageGeometric.Controls.Add(Me.grpT)
		Me.TabPageGeometric.Controls.Add(Me.grpRectTube)
		Me.TabPageGeometric.Controls.Add(Me.grpC)
		Me.TabPageGeometric.Controls.Add(Me.GrpComposite)
		Me.TabPageGeometric.Controls.Add(Me.grpUniformCircularTube)
		Me.TabPageGeometric.Controls.Add(Me.grpCircularBar)
		Me.TabPageGeometric.Controls.Add(Me.grpPlate)
		Me.TabPageGeometric.Controls.Add(Me.grpL)
		Me.TabPageGeometric.Controls.Add(Me.grpRectBar)
		Me.TabPageGeometric.Controls.Add(Me.PnlSectionProperties)
		Me.TabPageGeometric.Location = New System.Drawing.Point(4, 24)
		Me.TabPageGeometric.Name = "TabPageGeometric"
		Me.TabPageGeometric.Padding = New System.Windows.Forms.Padding(3)
		Me.TabPageGeometric.Size = New System.Drawing.Size(759, 338)
		Me.TabPageGeometric.TabIndex = 0
		Me.TabPageGeometric.Text = "Geometric"
		'
		'RdoComposite
		'
		Me.RdoComposite.AutoSize = True
		Me.RdoComposite.Location = New System.Drawing.Point(6, 56)
		Me.RdoComposite.Name = "RdoComposite"
		Me.RdoComposite.Size = New System.Drawing.Size(86, 19)
		Me.RdoComposite.TabIndex = 3
		Me.RdoComposite.Text = "Composite"
		Me.RdoComposite.UseVisualStyleBackColor = True
		'
		'rdoGeoNone
		'
		Me.rdoGeoNone.AutoSize = True
		Me.rdoGeoNone.Checked = True
		Me.rdoGeoNone.Location = New System.Drawing.Point(6, 6)
		Me.rdoGeoNone.Name = "rdoGeoNone"
		Me.rdoGeoNone.Size = New System.Drawing.Size(55, 19)
		Me.rdoGeoNone.TabIndex = 1
		Me.rdoGeoNone.TabStop = True
		Me.rdoGeoNone.Text = "None"
		Me.rdoGeoNone.UseVisualStyleBackColor = True
		'
		'rdoUniformGeneralSection
		'
		Me.rdoUniformGeneralSection.AutoSize = True
		Me.rdoUniformGeneralSection.Location = New System.Drawing.Point(6, 281)
		Me.rdoUniformGeneralSection.Name = "rdoUniformGeneralSection"
		Me.rdoUniformGeneralSection.Size = New System.Drawing.Size(112, 19)
		Me.rdoUniformGeneralSection.TabIndex = 12
		Me.rdoUniformGeneralSection.Text = "General section"
		Me.rdoUniformGeneralSection.UseVisualStyleBackColor = True
		'
		'rdoCircularTube
		'
		Me.rdoCircularTube.AutoSize = True
		Me.rdoCircularTube.Location = New System.Drawing.Point(6, 256)
		Me.rdoCircularTube.Name = "rdoCircularTube"
		Me.rdoCircularTube.Size = New System.Drawing.Size(95, 19)
		Me.rdoCircularTube.TabIndex = 11
		Me.rdoCircularTube.Text = "Circular tube"
		Me.rdoCircularTube.UseVisualStyleBackColor = True
		'
		'rdoCircularBar
		'
		Me.rdoCircularBar.AutoSize = True
		Me.rdoCircularBar.Location = New System.Drawing.Point(6, 231)
		Me.rdoCircularBar.Name = "rdoCircularBar"
		Me.rdoCircularBar.Size = New System.Drawing.Size(89, 19)
		Me.rdoCircularBar.TabIndex = 10
		Me.rdoCircularBar.Text = "Circular bar"
		Me.rdoCircularBar.UseVisualStyleBackColor = True
		'
		'rdoRectTube
		'
		Me.rdoRectTube.AutoSize = True
		Me.rdoRectTube.Location = New System.Drawing.Point(6, 206)
		Me.rdoRectTube.Name = "rdoRectTube"
		Me.rdoRectTube.Size = New System.Drawing.Size(119, 19)
		Me.rdoRectTube.TabIndex = 9
		Me.rdoRectTube.Text = "Rectangular tube"
		Me.rdoRectTube.UseVisualStyleBackColor = True
		'
		'rdoRectBar
		'
		Me.rdoRectBar.AutoSize = True
		Me.rdoRectBar.Location = New System.Drawing.Point(6, 181)
		Me.rdoRectBar.Name = "rdoRectBar"
		Me.rdoRectBar.Size = New System.Drawing.Size(113, 19)
		Me.rdoRectBar.TabIndex = 8
		Me.rdoRectBar.Text = "Rectangular bar"
		Me.rdoRectBar.UseVisualStyleBackColor = True
		'
		'rdoI
		'
		Me.rdoI.AutoSize = True
		Me.rdoI.Location = New System.Drawing.Point(6, 156)
		Me.rdoI.Name = "rdoI"
		Me.rdoI.Size = New System.Drawing.Size(71, 19)
		Me.rdoI.TabIndex = 7
		Me.rdoI.Text = "I section"
		Me.rdoI.UseVisualStyleBackColor = True
		'
		'rdoL
		'
		Me.rdoL.AutoSize = True
		Me.rdoL.Location = New System.Drawing.Point(6, 131)
		Me.rdoL.Name = "rdoL"
		Me.rdoL.Size = New System.Drawing.Size(75, 19)
		Me.rdoL.TabIndex = 6
		Me.rdoL.Text = "L section"
		Me.rdoL.UseVisualStyleBackColor = True
		'
		'rdoT
		'
		Me.rdoT.AutoSize = True
		Me.rdoT.Location = New System.Drawing.Point(6, 106)
		Me.rdoT.Name = "rdoT"
		Me.rdoT.Size = New System.Drawing.Size(75, 19)
		Me.rdoT.TabIndex = 5
		Me.rdoT.Text = "T section"
		Me.rdoT.UseVisualStyleBackColor = True
		'
		'rdoC
		'
		Me.rdoC.AutoSize = True
		Me.rdoC.Location = New System.Drawing.Point(6, 81)
		Me.rdoC.Name = "rdoC"
		Me.rdoC.Size = New System.Drawing.Size(77, 19)
		Me.rdoC.TabIndex = 4
		Me.rdoC.Text = "C section"
		Me.rdoC.UseVisualStyleBackColor = True
		'
		'rdoPlate
		'
		Me.rdoPlate.AutoSize = True
		Me.rdoPlate.Location = New System.Drawing.Point(6, 31)
		Me.rdoPlate.Name = "rdoPlate"
		Me.rdoPlate.Size = New System.Drawing.Size(123, 19)
		Me.rdoPlate.TabIndex = 2
		Me.rdoPlate.Text = "Shell / membrane"
		Me.rdoPlate.UseVisualStyleBackColor = True
		'
		'PnlStressRecovery
		'
		Me.PnlStressRecovery.Controls.Add(Me.txtz)
		Me.PnlStressRecovery.Controls.Add(Me.lblPy)
		Me.PnlStressRecovery.Controls.Add(Me.txty)
		Me.PnlStressRecovery.Controls.Add(Me.lblPz)
		Me.PnlStressRecovery.Location = New System.Drawing.Point(283, 269)
		Me.PnlStressRecovery.Name = "PnlStressRecovery"
		Me.PnlStressRecovery.Size = New System.Drawing.Size(432, 55)
		Me.PnlStressRecovery.TabIndex = 217
		'
		'txtz
		'
		Me.txtz.AcceptsReturn = True
		Me.txtz.BackColor = System.Drawing.SystemColors.Window
		Me.txtz.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtz.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtz.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtz.Location = New System.Drawing.Point(191, 31)
		Me.txtz.MaxLength = 0
		Me.txtz.Name = "txtz"
		Me.txtz.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtz.Size = New System.Drawing.Size(232, 21)
		Me.txtz.TabIndex = 51
		Me.txtz.Text = "Text1"
		Me.txtz.Visible = False
		'
		'lblPy
		'
		Me.lblPy.AutoSize = True
		Me.lblPy.BackColor = System.Drawing.SystemColors.Control
		Me.lblPy.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPy.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPy.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPy.Location = New System.Drawing.Point(5, 7)
		Me.lblPy.Name = "lblPy"
		Me.lblPy.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPy.Size = New System.Drawing.Size(131, 15)
		Me.lblPy.TabIndex = 147
		Me.lblPy.Text = "Stress recovery point V"
		'
		'txty
		'
		Me.txty.AcceptsReturn = True
		Me.txty.BackColor = System.Drawing.SystemColors.Window
		Me.txty.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txty.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txty.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txty.Location = New System.Drawing.Point(191, 4)
		Me.txty.MaxLength = 0
		Me.txty.Name = "txty"
		Me.txty.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txty.Size = New System.Drawing.Size(232, 21)
		Me.txty.TabIndex = 50
		Me.txty.Text = "Text1"
		Me.txty.Visible = False
		'
		'lblPz
		'
		Me.lblPz.AutoSize = True
		Me.lblPz.BackColor = System.Drawing.SystemColors.Control
		Me.lblPz.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPz.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPz.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPz.Location = New System.Drawing.Point(5, 34)
		Me.lblPz.Name = "lblPz"
		Me.lblPz.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPz.Size = New System.Drawing.Size(135, 15)
		Me.lblPz.TabIndex = 148
		Me.lblPz.Text = "Stress recovery point W"
		'
		'grpUniformGeneralSection
		'
		Me.grpUniformGeneralSection.Controls.Add(Me.TxtShearCenterW)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label136)
		Me.grpUniformGeneralSection.Controls.Add(Me.TxtShearCenterV)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label137)
		Me.grpUniformGeneralSection.Controls.Add(Me.ChkShearFlexibility)
		Me.grpUniformGeneralSection.Controls.Add(Me.TxtShearFactorW)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label16)
		Me.grpUniformGeneralSection.Controls.Add(Me.TxtShearFactorV)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label134)
		Me.grpUniformGeneralSection.Controls.Add(Me.picGeneralSection)
		Me.grpUniformGeneralSection.Controls.Add(Me.txtPerimeter)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label33)
		Me.grpUniformGeneralSection.Controls.Add(Me.txtArea)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label27)
		Me.grpUniformGeneralSection.Controls.Add(Me.txtTorsionConstant)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label28)
		Me.grpUniformGeneralSection.Controls.Add(Me.txtIzz)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label29)
		Me.grpUniformGeneralSection.Controls.Add(Me.txtIyy)
		Me.grpUniformGeneralSection.Controls.Add(Me.Label32)
		Me.grpUniformGeneralSection.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.grpUniformGeneralSection.Location = New System.Drawing.Point(144, 6)
		Me.grpUniformGeneralSection.Name = "grpUniformGeneralSection"
		Me.grpUniformGeneralSection.Size = New System.Drawing.Size(609, 325)
		Me.grpUniformGeneralSection.TabIndex = 24
		Me.grpUniformGeneralSection.TabStop = False
		'
		'TxtShearCenterW
		'
		Me.TxtShearCenterW.Location = New System.Drawing.Point(329, 177)
		Me.TxtShearCenterW.Name = "TxtShearCenterW"
		Me.TxtShearCenterW.Size = New System.Drawing.Size(87, 21)
		Me.TxtShearCenterW.TabIndex = 218
		Me.TxtShearCenterW.Visible = False
		'
		'Label136
		'
		Me.Label136.AutoSize = True
		Me.Label136.Location = New System.Drawing.Point(144, 180)
		Me.Label136.Name = "Label136"
		Me.Label136.Size = New System.Drawing.Size(91, 15)
		Me.Label136.TabIndex = 220
		Me.Label136.Text = "Shear center W"
		Me.Label136.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'TxtShearCenterV
		'
		Me.TxtShearCenterV.Location = New System.Drawing.Point(329, 150)
		Me.TxtShearCenterV.Name = "TxtShearCenterV"
		Me.TxtShearCenterV.Size = New System.Drawing.Size(87, 21)
		Me.TxtShearCenterV.TabIndex = 217
		Me.TxtShearCenterV.Visible = False
		'
		'Label137
		'
		Me.Label137.AutoSize = True
		Me.Label137.Location = New System.Drawing.Point(144, 153)
		Me.Label137.Name = "Label137"
		Me.Label137.Size = New System.Drawing.Size(87, 15)
		Me.Label137.TabIndex = 219
		Me.Label137.Text = "Shear center V"
		Me.Label137.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'ChkShearFlexibility
		'
		Me.ChkShearFlexibility.AutoSize = True
		Me.ChkShearFlexibility.Location = New System.Drawing.Point(6, 206)
		Me.ChkShearFlexibility.Name = "ChkShearFlexibility"
		Me.ChkShearFlexibility.Size = New System.Drawing.Size(107, 19)
		Me.ChkShearFlexibility.TabIndex = 46
		Me.ChkShearFlexibility.Text = "Shear flexibility"
		Me.ChkShearFlexibility.UseVisualStyleBackColor = True
		'
		'TxtShearFactorW
		'
		Me.TxtShearFactorW.Location = New System.Drawing.Point(329, 231)
		Me.TxtShearFactorW.Name = "TxtShearFactorW"
		Me.TxtShearFactorW.Size = New System.Drawing.Size(87, 21)
		Me.TxtShearFactorW.TabIndex = 48
		Me.TxtShearFactorW.Visible = False
		'
		'Label16
		'
		Me.Label16.AutoSize = True
		Me.Label16.Location = New System.Drawing.Point(144, 234)
		Me.Label16.Name = "Label16"
		Me.Label16.Size = New System.Drawing.Size(144, 15)
		Me.Label16.TabIndex = 216
		Me.Label16.Text = "Shear correction factor W"
		Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'TxtShearFactorV
		'
		Me.TxtShearFactorV.Location = New System.Drawing.Point(329, 204)
		Me.TxtShearFactorV.Name = "TxtShearFactorV"
		Me.TxtShearFactorV.Size = New System.Drawing.Size(87, 21)
		Me.TxtShearFactorV.TabIndex = 47
		Me.TxtShearFactorV.Visible = False
		'
		'Label134
		'
		Me.Label134.AutoSize = True
		Me.Label134.Location = New System.Drawing.Point(144, 207)
		Me.Label134.Name = "Label134"
		Me.Label134.Size = New System.Drawing.Size(140, 15)
		Me.Label134.TabIndex = 215
		Me.Label134.Text = "Shear correction factor V"
		Me.Label134.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'picGeneralSection
		'
		Me.picGeneralSection.Cursor = System.Windows.Forms.Cursors.Default
		Me.picGeneralSection.Location = New System.Drawing.Point(6, 15)
		Me.picGeneralSection.Name = "picGeneralSection"
		Me.picGeneralSection.Size = New System.Drawing.Size(126, 126)
		Me.picGeneralSection.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.picGeneralSection.TabIndex = 212
		Me.picGeneralSection.TabStop = False
		'
		'txtPerimeter
		'
		Me.txtPerimeter.Location = New System.Drawing.Point(329, 123)
		Me.txtPerimeter.Name = "txtPerimeter"
		Me.txtPerimeter.Size = New System.Drawing.Size(87, 21)
		Me.txtPerimeter.TabIndex = 45
		Me.txtPerimeter.Visible = False
		'
		'Label33
		'
		Me.Label33.AutoSize = True
		Me.Label33.Location = New System.Drawing.Point(144, 126)
		Me.Label33.Name = "Label33"
		Me.Label33.Size = New System.Drawing.Size(98, 15)
		Me.Label33.TabIndex = 211
		Me.Label33.Text = "Perimeter length"
		Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtArea
		'
		Me.txtArea.Location = New System.Drawing.Point(329, 96)
		Me.txtArea.Name = "txtArea"
		Me.txtArea.Size = New System.Drawing.Size(87, 21)
		Me.txtArea.TabIndex = 44
		Me.txtArea.Visible = False
		'
		'Label27
		'
		Me.Label27.AutoSize = True
		Me.Label27.Location = New System.Drawing.Point(144, 99)
		Me.Label27.Name = "Label27"
		Me.Label27.Size = New System.Drawing.Size(122, 15)
		Me.Label27.TabIndex = 209
		Me.Label27.Text = "Cross sectional area"
		Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtTorsionConstant
		'
		Me.txtTorsionConstant.Location = New System.Drawing.Point(329, 69)
		Me.txtTorsionConstant.Name = "txtTorsionConstant"
		Me.txtTorsionConstant.Size = New System.Drawing.Size(88, 21)
		Me.txtTorsionConstant.TabIndex = 43
		Me.txtTorsionConstant.Visible = False
		'
		'Label28
		'
		Me.Label28.AutoSize = True
		Me.Label28.Location = New System.Drawing.Point(145, 72)
		Me.Label28.Name = "Label28"
		Me.Label28.Size = New System.Drawing.Size(98, 15)
		Me.Label28.TabIndex = 207
		Me.Label28.Text = "Torsion constant"
		Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtIzz
		'
		Me.txtIzz.Location = New System.Drawing.Point(329, 42)
		Me.txtIzz.Name = "txtIzz"
		Me.txtIzz.Size = New System.Drawing.Size(88, 21)
		Me.txtIzz.TabIndex = 42
		Me.txtIzz.Visible = False
		'
		'Label29
		'
		Me.Label29.AutoSize = True
		Me.Label29.Location = New System.Drawing.Point(145, 45)
		Me.Label29.Name = "Label29"
		Me.Label29.Size = New System.Drawing.Size(166, 15)
		Me.Label29.TabIndex = 205
		Me.Label29.Text = "2nd moment of area about W"
		Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtIyy
		'
		Me.txtIyy.Location = New System.Drawing.Point(329, 15)
		Me.txtIyy.Name = "txtIyy"
		Me.txtIyy.Size = New System.Drawing.Size(88, 21)
		Me.txtIyy.TabIndex = 41
		Me.txtIyy.Visible = False
		'
		'Label32
		'
		Me.Label32.AutoSize = True
		Me.Label32.Location = New System.Drawing.Point(145, 18)
		Me.Label32.Name = "Label32"
		Me.Label32.Size = New System.Drawing.Size(162, 15)
		Me.Label32.TabIndex = 203
		Me.Label32.Text = "2nd moment of area about V"
		Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'grpI
		'
		Me.grpI.Controls.Add(Me.txtId)
		Me.grpI.Controls.Add(Me.txtIc)
		Me.grpI.Controls.Add(Me.txtIb)
		Me.grpI.Controls.Add(Me.txtIa)
		Me.grpI.Controls.Add(Me.PictureBox3)
		Me.grpI.Controls.Add(Me.Label12)
		Me.grpI.Controls.Add(Me.Label14)
		Me.grpI.Controls.Add(Me.Label15)
		Me.grpI.Controls.Add(Me.Label13)
		Me.grpI.Location = New System.Drawing.Point(144, 6)
		Me.grpI.Name = "grpI"
		Me.grpI.Size = New System.Drawing.Size(609, 325)
		Me.grpI.TabIndex = 18
		Me.grpI.TabStop = False
		'
		'txtId
		'
		Me.txtId.AcceptsReturn = True
		Me.txtId.BackColor = System.Drawing.SystemColors.Window
		Me.txtId.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtId.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtId.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtId.Location = New System.Drawing.Point(329, 87)
		Me.txtId.MaxLength = 0
		Me.txtId.Name = "txtId"
		Me.txtId.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtId.Size = New System.Drawing.Size(113, 21)
		Me.txtId.TabIndex = 40
		Me.txtId.Text = "Text4"
		Me.txtId.Visible = False
		'
		'txtIc
		'
		Me.txtIc.AcceptsReturn = True
		Me.txtIc.BackColor = System.Drawing.SystemColors.Window
		Me.txtIc.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtIc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtIc.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtIc.Location = New System.Drawing.Point(329, 63)
		Me.txtIc.MaxLength = 0
		Me.txtIc.Name = "txtIc"
		Me.txtIc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtIc.Size = New System.Drawing.Size(113, 21)
		Me.txtIc.TabIndex = 39
		Me.txtIc.Text = "Text3"
		Me.txtIc.Visible = False
		'
		'txtIb
		'
		Me.txtIb.AcceptsReturn = True
		Me.txtIb.BackColor = System.Drawing.SystemColors.Window
		Me.txtIb.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtIb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtIb.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtIb.Location = New System.Drawing.Point(329, 39)
		Me.txtIb.MaxLength = 0
		Me.txtIb.Name = "txtIb"
		Me.txtIb.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtIb.Size = New System.Drawing.Size(113, 21)
		Me.txtIb.TabIndex = 38
		Me.txtIb.Text = "Text2"
		Me.txtIb.Visible = False
		'
		'txtIa
		'
		Me.txtIa.AcceptsReturn = True
		Me.txtIa.BackColor = System.Drawing.SystemColors.Window
		Me.txtIa.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtIa.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtIa.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtIa.Location = New System.Drawing.Point(329, 15)
		Me.txtIa.MaxLength = 0
		Me.txtIa.Name = "txtIa"
		Me.txtIa.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtIa.Size = New System.Drawing.Size(113, 21)
		Me.txtIa.TabIndex = 37
		InitializeComponentPart2()
		InitializeComponentPart3()
		InitializeComponentPart4()
		InitializeComponentPart5()
	End Sub
End Class
