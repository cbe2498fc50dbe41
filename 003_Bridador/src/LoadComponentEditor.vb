''' <summary>
''' Editor for one component of a load: a formula (a number, or an expression in t and, when
''' allowed, x, y, z) or, when time dependence is allowed, a time list with one "time value" pair
''' per line. The group box title is the component name.
''' </summary>
Partial Friend Class LoadComponentEditor
    Implements ILoadComponentEditor

    Public Event InputChanged As EventHandler Implements ILoadComponentEditor.InputChanged

    Private _UnitControl As UnitChooserControl
    Private _TimeUnitControl As UnitChooserControl
    Private _PositionUnitControl As UnitChooserControl
    Private _AllowPositionDependence As Boolean
    Private ReadOnly AllowTimeDependence As Boolean

    Sub New()
        Me.New(New UnitClass(QuantityType.Dimensionless), "", "", False, False)
    End Sub

    ''' <param name="text">The formula, or for a time list its lines of "time value".</param>
    ''' <param name="timeUnit">Unit of t; Nothing takes the default time unit.</param>
    ''' <param name="positionUnit">Unit of x, y, z; Nothing takes the default length unit.</param>
    Sub New(unit As UnitClass, text As String, label As String, allowTimeDependence As Boolean, allowPositionDependence As Boolean,
            Optional isTimeList As Boolean = False, Optional timeUnit As UnitClass = Nothing, Optional positionUnit As UnitClass = Nothing)
        MyBase.New()
        InitializeComponent()
        Me.AllowTimeDependence = allowTimeDependence
        _AllowPositionDependence = allowPositionDependence
        grpComponent.Text = label
        UnitControl = unit.UIEditControl()
        TimeUnitControl = If(timeUnit, DefaultUnitSystem(QuantityType.Time)).UIEditControl()
        PositionUnitControl = If(positionUnit, DefaultUnitSystem(QuantityType.First)).UIEditControl()
        optTimeList.Checked = isTimeList And allowTimeDependence
        optFormula.Checked = Not optTimeList.Checked
        rtbData.Text = text
        Redraw()
    End Sub

    Public Property AllowPositionDependence As Boolean
        Get
            Return _AllowPositionDependence
        End Get
        Set(value As Boolean)
            _AllowPositionDependence = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the time-list choice only when time dependence is allowed, and the time and
    ''' position units only where the text can use them.
    ''' </summary>
    Public Sub Redraw()
        optFormula.Visible = AllowTimeDependence
        optTimeList.Visible = AllowTimeDependence
        rtbData.Multiline = optTimeList.Checked
        Dim top = If(AllowTimeDependence, optFormula.Bottom + 2, 18)
        rtbData.Top = top
        rtbData.Height = If(optTimeList.Checked, 90, 23)
        _UnitControl.Top = top
        _UnitControl.Left = rtbData.Right + 2
        lblTimeUnit.Visible = AllowTimeDependence
        _TimeUnitControl.Visible = AllowTimeDependence
        lblPositionUnit.Visible = _AllowPositionDependence And Not optTimeList.Checked
        _PositionUnitControl.Visible = lblPositionUnit.Visible
        lblTimeUnit.Top = rtbData.Bottom + 6
        _TimeUnitControl.Top = rtbData.Bottom + 3
        _TimeUnitControl.Left = lblTimeUnit.Right + 2
        lblPositionUnit.Top = _TimeUnitControl.Bottom + 6
        _PositionUnitControl.Top = _TimeUnitControl.Bottom + 3
        _PositionUnitControl.Left = lblPositionUnit.Right + 2
        Dim bottom = rtbData.Bottom
        If _TimeUnitControl.Visible Then bottom = _TimeUnitControl.Bottom
        If _PositionUnitControl.Visible Then bottom = _PositionUnitControl.Bottom
        grpComponent.Height = bottom + 6
        Me.Height = grpComponent.Bottom + 2
        Me.Width = grpComponent.Right + 2
    End Sub

    Private Sub ReplaceChooser(ByRef field As UnitChooserControl, value As UnitChooserControl)
        If field IsNot Nothing Then
            RemoveHandler field.SelectedIndexChanged, AddressOf Input_Changed
            grpComponent.Controls.Remove(field)
        End If
        field = value
        If value IsNot Nothing Then
            value.Left = rtbData.Right + 2
            grpComponent.Controls.Add(value)
            AddHandler value.SelectedIndexChanged, AddressOf Input_Changed
        End If
    End Sub

    Public Property UnitControl As UnitChooserControl Implements ILoadComponentEditor.UnitControl
        Get
            Return _UnitControl
        End Get
        Set(value As UnitChooserControl)
            ReplaceChooser(_UnitControl, value)
        End Set
    End Property

    Public Property TimeUnitControl As UnitChooserControl Implements ILoadComponentEditor.TimeUnitControl
        Get
            Return _TimeUnitControl
        End Get
        Set(value As UnitChooserControl)
            ReplaceChooser(_TimeUnitControl, value)
        End Set
    End Property

    Public Property PositionUnitControl As UnitChooserControl Implements ILoadComponentEditor.PositionUnitControl
        Get
            Return _PositionUnitControl
        End Get
        Set(value As UnitChooserControl)
            ReplaceChooser(_PositionUnitControl, value)
        End Set
    End Property

    Public ReadOnly Property IsFormula As Boolean Implements ILoadComponentEditor.IsFormula
        Get
            Return Not optTimeList.Checked
        End Get
    End Property

    Public ReadOnly Property IsTimeList As Boolean Implements ILoadComponentEditor.IsTimeList
        Get
            Return optTimeList.Checked
        End Get
    End Property

    Public ReadOnly Property InputText As String Implements ILoadComponentEditor.InputText
        Get
            Return rtbData.Text
        End Get
    End Property

    Public Overloads Property Enabled As Boolean Implements ILoadComponentEditor.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' The formula at time zero and the origin, in native units. A time list, a blank box or a
    ''' formula with an error gives 0.
    ''' </summary>
    Public ReadOnly Property NativeValueConstant As Double
        Get
            If optTimeList.Checked OrElse rtbData.Text.Trim = "" Then Return 0
            Dim expression As New MathExpression(rtbData.Text, LoadComponentEditorSimple.VariableNames)
            If expression.HasError Then Return 0
            Return _UnitControl.GetUnit.ConvertToNative(expression.Evaluate(0, 0, 0, 0))
        End Get
    End Property

    Private Sub optTimeList_CheckedChanged(sender As Object, e As EventArgs) Handles optTimeList.CheckedChanged
        Redraw()
        RaiseEvent InputChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub rtbData_TextChanged(sender As Object, e As EventArgs) Handles rtbData.TextChanged
        If Not optTimeList.Checked Then CommonUtilities.FormulaErrorHighlight(rtbData, LoadComponentEditorSimple.VariableNames)
        RaiseEvent InputChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub Input_Changed(sender As Object, e As EventArgs)
        RaiseEvent InputChanged(Me, EventArgs.Empty)
    End Sub
End Class
