Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    Public WithEvents txtCb As System.Windows.Forms.TextBox

    Public WithEvents txtCa As System.Windows.Forms.TextBox

    Public WithEvents Picture2 As System.Windows.Forms.PictureBox

    Public WithEvents lblc As System.Windows.Forms.Label

    Public WithEvents lblb As System.Windows.Forms.Label

    Public WithEvents lbla As System.Windows.Forms.Label

    Friend WithEvents grpUniformCircularTube As System.Windows.Forms.GroupBox

    Public WithEvents txtCircularTubeID As System.Windows.Forms.TextBox

    Public WithEvents txtCircularTubeOD As System.Windows.Forms.TextBox

    Public WithEvents PictureBox7 As System.Windows.Forms.PictureBox

    Public WithEvents Label34 As System.Windows.Forms.Label

    Public WithEvents Label35 As System.Windows.Forms.Label

    Friend WithEvents grpCircularBar As System.Windows.Forms.GroupBox

    Public WithEvents txtCircularBara As System.Windows.Forms.TextBox

    Public WithEvents PictureBox6 As System.Windows.Forms.PictureBox

    Public WithEvents Label30 As System.Windows.Forms.Label

    Friend WithEvents grpUniformGeneralSection As System.Windows.Forms.GroupBox

    Friend WithEvents txtPerimeter As System.Windows.Forms.TextBox

    Friend WithEvents Label33 As System.Windows.Forms.Label

    Friend WithEvents txtArea As System.Windows.Forms.TextBox

    Friend WithEvents Label27 As System.Windows.Forms.Label

    Friend WithEvents txtTorsionConstant As System.Windows.Forms.TextBox

    Friend WithEvents Label28 As System.Windows.Forms.Label

    Friend WithEvents txtIzz As System.Windows.Forms.TextBox

    Friend WithEvents Label29 As System.Windows.Forms.Label

    Friend WithEvents txtIyy As System.Windows.Forms.TextBox

    Friend WithEvents Label32 As System.Windows.Forms.Label

    Friend WithEvents grpMeIsotropic As System.Windows.Forms.GroupBox

    Friend WithEvents txtPoissonRatio As System.Windows.Forms.TextBox

    Friend WithEvents Label38 As System.Windows.Forms.Label

    Friend WithEvents txtYoungsModulus As System.Windows.Forms.TextBox

    Friend WithEvents Label37 As System.Windows.Forms.Label

    Friend WithEvents TxtThermalExpansion As System.Windows.Forms.TextBox

    Friend WithEvents Label45 As System.Windows.Forms.Label

    Friend WithEvents grpOrthotropicSolid As System.Windows.Forms.GroupBox

    Friend WithEvents Label58 As System.Windows.Forms.Label

    Friend WithEvents txtPoissonRatio3Orth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label55 As System.Windows.Forms.Label

    Friend WithEvents txtPoissonRatio2Orth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label56 As System.Windows.Forms.Label

    Friend WithEvents txtPoissonRatio1Orth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label57 As System.Windows.Forms.Label

    Friend WithEvents Label54 As System.Windows.Forms.Label

    Friend WithEvents txtThermalExpZOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label59 As System.Windows.Forms.Label

    Friend WithEvents txtThermalExpYOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label60 As System.Windows.Forms.Label

    Friend WithEvents txtThermalExpXOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label61 As System.Windows.Forms.Label

    Friend WithEvents Label50 As System.Windows.Forms.Label

    Friend WithEvents txtShearModulusZXOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label51 As System.Windows.Forms.Label

    Friend WithEvents txtShearModulusYZOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label52 As System.Windows.Forms.Label

    Friend WithEvents txtShearModulusXYOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label53 As System.Windows.Forms.Label

    Friend WithEvents Label46 As System.Windows.Forms.Label

    Friend WithEvents txtYoungsModulusZOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label47 As System.Windows.Forms.Label

    Friend WithEvents txtYoungsModulusYOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label48 As System.Windows.Forms.Label

    Friend WithEvents txtYoungsModulusXOrth3D As System.Windows.Forms.TextBox

    Friend WithEvents Label49 As System.Windows.Forms.Label

    Friend WithEvents grpAnisotropicSolid As System.Windows.Forms.GroupBox

    Friend WithEvents grpThIsotropic As System.Windows.Forms.GroupBox

    Friend WithEvents txtSpecificHeatIso As System.Windows.Forms.TextBox

    Friend WithEvents Label110 As System.Windows.Forms.Label

    Friend WithEvents txtThermalCond As System.Windows.Forms.TextBox

    Friend WithEvents Label109 As System.Windows.Forms.Label

    Friend WithEvents rdoEMOrthotropic As System.Windows.Forms.RadioButton

    Friend WithEvents rdoEMIsotropic As System.Windows.Forms.RadioButton

    Friend WithEvents grpEMOrthotropic As System.Windows.Forms.GroupBox

    Friend WithEvents txtPermittivityZ As System.Windows.Forms.TextBox
End Class
