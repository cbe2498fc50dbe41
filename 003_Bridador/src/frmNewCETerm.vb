''' <summary>
''' Dialog for choosing one degree of freedom from a set of option buttons and entering a
''' coefficient for it. The coefficient's unit is the inverse of that freedom's quantity. On load,
''' and whenever the selection changes to a different quantity, the coefficient editor is rebuilt
''' over txtCoefficient with its value reset to 1.0. GetDof turns the checked option into a point
''' load type.
''' </summary>
Friend Class frmNewCETerm
	''' <summary>
	''' Stays Nothing until Load runs, and is replaced rather than reused when the quantity changes.
	''' </summary>
	Public CoefficientControl As ValueEditor

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Options are tested in a fixed order, so the first checked one wins, and Invalid means none
    ''' is checked.
    ''' </summary>
    Public Function GetDof() As PointLoad.PointLoadType
        If optUx.Checked Then
            GetDof = PointLoad.PointLoadType.DisplX
        ElseIf optUy.Checked Then
            GetDof = PointLoad.PointLoadType.DisplY
        ElseIf optUz.Checked Then
            GetDof = PointLoad.PointLoadType.DisplZ
        ElseIf optRx.Checked Then
            GetDof = PointLoad.PointLoadType.RotX
        ElseIf optRy.Checked Then
            GetDof = PointLoad.PointLoadType.RotY
        ElseIf optRz.Checked Then
            GetDof = PointLoad.PointLoadType.RotZ
        ElseIf optT.Checked Then
            GetDof = PointLoad.PointLoadType.Temperature
        ElseIf optV.Checked Then
            GetDof = PointLoad.PointLoadType.ElectricPotential
        ElseIf optP.Checked Then
            GetDof = PointLoad.PointLoadType.Pressure
        Else
            GetDof = PointLoad.PointLoadType.Invalid
        End If
    End Function

    Private Sub SetCoefficientQuantity()
        ' The old editor is removed and disposed first, so the form holds only one coefficient
        ' editor at a time.
        Me.Controls.Remove(CoefficientControl)
        If CoefficientControl IsNot Nothing Then CoefficientControl.Dispose()

        Dim coefficientValue As New ValueWithUnit(CommonCode.DefaultUnitSystem(UnitClass.InverseQuantity(PointLoad.Quantity(GetDof))))
        coefficientValue.UserValue = 1.0
        CoefficientControl = coefficientValue.GetEditControl(True)

        Me.Controls.Add(CoefficientControl)
        CoefficientControl.Location = txtCoefficient.Location
    End Sub

    Private Sub frmNewCETerm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        SetCoefficientQuantity()
    End Sub

    Private Sub opt_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optUx.CheckedChanged, optUy.CheckedChanged, optUz.CheckedChanged, optT.CheckedChanged, optP.CheckedChanged, optV.CheckedChanged, optRx.CheckedChanged, optRy.CheckedChanged, optRz.CheckedChanged
        ' The Nothing test skips events that fire before Load, and the quantity comparison keeps
        ' the typed coefficient when the new option maps to the same quantity.
        If CoefficientControl IsNot Nothing AndAlso UnitClass.InverseQuantity(PointLoad.Quantity(GetDof())) <> CoefficientControl.UnitChooser.QuantityId Then
            SetCoefficientQuantity()
        End If
    End Sub
End Class
