''' <summary>
''' One value typed as a formula (a plain number or an expression such as 2*3) with its unit. The
''' text is in the chosen unit; NativeValueConstant gives it in native units. It has no time list,
''' so it serves values that do not depend on time.
''' </summary>
Partial Friend Class LoadComponentEditorSimple
    Implements ILoadComponentEditor

    ''' <summary>
    ''' ValueEditor: the box and unit only, placed where a ValueEditor would sit. HalfTitle: the
    ''' title at the left of the same row.
    ''' </summary>
    Public Enum StyleType
        ValueEditor
        HalfTitle
    End Enum

    Public Event InputChanged As EventHandler Implements ILoadComponentEditor.InputChanged

    Private _UnitControl As UnitChooserControl
    Private _TimeUnitControl As UnitChooserControl
    Private _PositionUnitControl As UnitChooserControl
    Private PreviousUnit As UnitClass
    Private _DisplayStyle As StyleType = StyleType.HalfTitle
    Private StyleChosen As Boolean
    Private ReadOnly AllowPositionDependence As Boolean

    ''' <summary>
    ''' Variable names a formula may use: time and the three position coordinates.
    ''' </summary>
    Public Shared ReadOnly VariableNames() As String = {"t", "x", "y", "z"}

    Sub New()
        Me.New(New UnitClass(QuantityType.Dimensionless), "", "", False)
    End Sub

    Sub New(unit As UnitClass, text As String, label As String, allowPositionDependence As Boolean)
        MyBase.New()
        InitializeComponent()
        Me.AllowPositionDependence = allowPositionDependence
        lblTitle.Text = label
        rtbData.Text = text
        UnitControl = unit.UIEditControl()
        _TimeUnitControl = DefaultUnitSystem(QuantityType.Time).UIEditControl()
        If allowPositionDependence Then _PositionUnitControl = DefaultUnitSystem(QuantityType.First).UIEditControl()
        ' A label given to the constructor is shown above the box; without one the box starts at
        ' the left edge.
        If String.IsNullOrEmpty(label) Then DisplayStyle = StyleType.ValueEditor Else LayoutControls(False)
    End Sub

    Public Property DisplayStyle As StyleType
        Get
            Return _DisplayStyle
        End Get
        Set(value As StyleType)
            _DisplayStyle = value
            StyleChosen = True
            LayoutControls(True)
        End Set
    End Property

    ''' <summary>
    ''' With the title on its own row (a labelled editor not yet given a style), the box goes below
    ''' it. Otherwise the box and unit share one row, after a half-width title for HalfTitle.
    ''' </summary>
    Private Sub LayoutControls(styleSet As Boolean)
        Dim rowTop As Integer
        If Not styleSet Then
            lblTitle.Visible = True
            lblTitle.Location = New Point(0, 0)
            rowTop = lblTitle.Bottom + 2
            rtbData.Left = 0
        ElseIf _DisplayStyle = StyleType.HalfTitle Then
            lblTitle.Visible = True
            lblTitle.Location = New Point(0, 4)
            rowTop = 0
            rtbData.Left = lblTitle.Right + 4
        Else
            lblTitle.Visible = False
            rowTop = 0
            rtbData.Left = 0
        End If
        rtbData.Top = rowTop
        If _UnitControl IsNot Nothing Then
            _UnitControl.Top = rowTop
            _UnitControl.Left = rtbData.Right + 1
            Me.Width = _UnitControl.Right
        Else
            Me.Width = rtbData.Right
        End If
        Me.Height = rtbData.Bottom + 2
    End Sub

    ''' <summary>
    ''' Callers often set the title after choosing the style, so the row is laid out again.
    ''' </summary>
    Private Sub lblTitle_TextChanged(sender As Object, e As EventArgs) Handles lblTitle.TextChanged
        LayoutControls(StyleChosen)
    End Sub

    Public Property UnitControl As UnitChooserControl Implements ILoadComponentEditor.UnitControl
        Get
            Return _UnitControl
        End Get
        Set(value As UnitChooserControl)
            If _UnitControl IsNot Nothing Then
                RemoveHandler _UnitControl.SelectedIndexChanged, AddressOf UnitControl_Changed
                Controls.Remove(_UnitControl)
            End If
            _UnitControl = value
            If value IsNot Nothing Then
                Controls.Add(value)
                value.Top = rtbData.Top
                value.Left = rtbData.Right + 1
                PreviousUnit = value.GetUnit
                AddHandler value.SelectedIndexChanged, AddressOf UnitControl_Changed
            End If
        End Set
    End Property

    Public Property TimeUnitControl As UnitChooserControl Implements ILoadComponentEditor.TimeUnitControl
        Get
            Return _TimeUnitControl
        End Get
        Set(value As UnitChooserControl)
            _TimeUnitControl = value
        End Set
    End Property

    Public Property PositionUnitControl As UnitChooserControl Implements ILoadComponentEditor.PositionUnitControl
        Get
            Return _PositionUnitControl
        End Get
        Set(value As UnitChooserControl)
            _PositionUnitControl = value
        End Set
    End Property

    Public ReadOnly Property IsFormula As Boolean Implements ILoadComponentEditor.IsFormula
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsTimeList As Boolean Implements ILoadComponentEditor.IsTimeList
        Get
            Return False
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
    ''' The formula evaluated with time and position at zero, in the unit shown. A blank box or a
    ''' formula with an error gives 0.
    ''' </summary>
    Public Function UserValueConstant() As Double
        If rtbData.Text.Trim = "" Then Return 0
        Dim expression As New MathExpression(rtbData.Text, VariableNames)
        If expression.HasError Then Return 0
        Return expression.Evaluate(0, 0, 0, 0)
    End Function

    ''' <summary>
    ''' The constant value converted from the unit shown to native units. Setting it writes the
    ''' value in the unit shown.
    ''' </summary>
    Public Property NativeValueConstant As Double
        Get
            Return _UnitControl.GetUnit.ConvertToNative(UserValueConstant())
        End Get
        Set(value As Double)
            rtbData.Text = _UnitControl.GetUnit.ConvertToUser(value).ToString
        End Set
    End Property

    ''' <summary>
    ''' A plain number is converted to the newly chosen unit, so the quantity stays the same. A
    ''' formula is left as typed.
    ''' </summary>
    Private Sub UnitControl_Changed(sender As Object, e As EventArgs)
        Dim unit = _UnitControl.GetUnit
        If PreviousUnit IsNot Nothing AndAlso rtbData.Text.Trim <> "" Then
            Dim expression As New MathExpression(rtbData.Text, VariableNames)
            If expression.IsSimpleNumber AndAlso Not expression.HasError Then
                rtbData.Text = unit.ConvertToUser(PreviousUnit.ConvertToNative(expression.Evaluate(0, 0, 0, 0))).ToString
            End If
        End If
        PreviousUnit = unit
        RaiseEvent InputChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub rtbData_TextChanged(sender As Object, e As EventArgs) Handles rtbData.TextChanged
        CommonUtilities.FormulaErrorHighlight(rtbData, VariableNames)
        RaiseEvent InputChanged(Me, EventArgs.Empty)
    End Sub
End Class
