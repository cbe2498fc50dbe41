' Pairs a numeric text box with a unit chooser so that one number can be edited in user units and
' read back in native units. The constructor places the chooser to the right of the text box and
' resizes the control to fit. It records the chooser's unit at that moment. Whenever the selection
' changes, the displayed number is converted from the recorded unit to the new one, and the record
' is then updated. NativeValue reads the control back through ValueWithUnit.UpdateFromControl.
' UserValue is just the text parsed by ValDbl.
Partial Friend Class ValueEditor
    Private ReadOnly _UnitChooser As UnitChooserControl
    Private PreviousUnit As UnitClass
    Private ReadOnly NumberFormat As String = Nothing

    Sub New()
        Me.New(New UnitChooserControl(QuantityType.SpecificHeat), Nothing)
    End Sub

    Sub New(ByVal unitChooser As UnitChooserControl, ByVal numberFormat As String)
        MyBase.New()
        InitializeComponent()
        Me.NumberFormat = numberFormat
        _UnitChooser = unitChooser

        ' Centres the chooser vertically on the text box. For example, a box with Top 10 and
        ' Height 20 and a chooser of height 22 give 10 + 10 - 11 - 1 = 8.
        _UnitChooser.Top = CInt(txtValue.Top + txtValue.Height / 2 - _UnitChooser.Height / 2) - 1
        _UnitChooser.Left = txtValue.Right + 1
        _UnitChooser.Width = Me.ClientSize.Width - _UnitChooser.Left
        Me.Controls.Add(_UnitChooser)

        Me.Width = _UnitChooser.Right

        PreviousUnit = _UnitChooser.GetUnit
        AddHandler _UnitChooser.SelectedIndexChanged, AddressOf UnitChooser_Changed
    End Sub

    Private Sub UnitChooser_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim unit = Me.UnitChooser.GetUnit
        ' The number is converted to native units with the old unit before PreviousUnit is
        ' refreshed on the next line. If these two steps were swapped, the new unit would convert
        ' both ways and the text would not change.
        UserValue = unit.ConvertToUser(PreviousUnit.ConvertToNative(ValDbl(txtValue.Text)))
        PreviousUnit.UpdateFromControl(_UnitChooser)
    End Sub

    Public ReadOnly Property UnitChooser() As UnitChooserControl
        Get
            Return _UnitChooser
        End Get
    End Property

    Public Property NativeValue() As Double
        Get
            Dim valueWithUnit As New ValueWithUnit(Me.UnitChooser.QuantityId)
            valueWithUnit.UpdateFromControl(Me)
            Return valueWithUnit.NativeValue
        End Get
        Set(ByVal value As Double)
            UserValue = _UnitChooser.GetUnit.ConvertToUser(value)
        End Set
    End Property

    Public Property UserValue() As Double
        Get
            Return ValDbl(txtValue.Text)
        End Get
        Set(ByVal value As Double)
            txtValue.Text = value.ToString(NumberFormat)
        End Set
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return txtValue.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            txtValue.ReadOnly = value
        End Set
    End Property

    Public Event valueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Private Sub txtValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtValue.TextChanged
        RaiseEvent valueChanged(sender, e)
    End Sub
End Class
