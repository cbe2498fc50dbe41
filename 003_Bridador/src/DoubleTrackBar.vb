''' <summary>
''' An upright slider with two thumbs, for picking a range: the left thumb holds the lower value
''' and the right thumb the upper one. Values run from Minimum at the bottom of the track to
''' Maximum at its top, and are also given as Doubles between DoubleMinimum and DoubleMaximum.
''' </summary>
Friend Class DoubleTrackBar
    Inherits UserControl

    ''' <summary>
    ''' Raised when the user moves a thumb, or a value is set, unless ChangeEventsDisabled.
    ''' </summary>
    Public Event ValueChanged As EventHandler

    Public Property ChangeEventsDisabled As Boolean

    Private ReadOnly ThumbSize As Integer
    Private _Minimum As Integer = 0
    Private _Maximum As Integer = 100
    Private _DoubleMinimum As Double = 0
    Private _DoubleMaximum As Double = 100
    ' The values are held as Doubles, so a Double set is read back unchanged.
    Private _Left As Double
    Private _Right As Double
    Private _EffectiveTrackTop As Integer
    Private _EffectiveTrackHeight As Integer
    Private Dragging As Integer   '0 none, 1 left thumb, 2 right thumb

    Public Sub New(commonScaleFactor As Single)
        ThumbSize = CInt(Math.Max(1, 8 * commonScaleFactor))
        DoubleBuffered = True
        _EffectiveTrackTop = ThumbSize
        _EffectiveTrackHeight = 100
    End Sub

    Public Property Minimum As Integer
        Get
            Return _Minimum
        End Get
        Set(value As Integer)
            _Minimum = value
            Invalidate()
        End Set
    End Property

    Public Property Maximum As Integer
        Get
            Return _Maximum
        End Get
        Set(value As Integer)
            _Maximum = value
            Invalidate()
        End Set
    End Property

    Public Property DoubleMinimum As Double
        Get
            Return _DoubleMinimum
        End Get
        Set(value As Double)
            _DoubleMinimum = value
            Invalidate()
        End Set
    End Property

    Public Property DoubleMaximum As Double
        Get
            Return _DoubleMaximum
        End Get
        Set(value As Double)
            _DoubleMaximum = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Pixel row of the top of the track (the Maximum end) within the control.
    ''' </summary>
    Public Property EffectiveTrackTop As Integer
        Get
            Return _EffectiveTrackTop
        End Get
        Set(value As Integer)
            _EffectiveTrackTop = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Height in pixels of the track, from Maximum at its top to Minimum at its bottom.
    ''' </summary>
    Public Property EffectiveTrackHeight As Integer
        Get
            Return _EffectiveTrackHeight
        End Get
        Set(value As Integer)
            _EffectiveTrackHeight = value
            Invalidate()
        End Set
    End Property

    Private Function ToInteger(value As Double) As Integer
        If _DoubleMaximum = _DoubleMinimum Then Return _Minimum
        Return CInt(Math.Round(_Minimum + (value - _DoubleMinimum) / (_DoubleMaximum - _DoubleMinimum) * (_Maximum - _Minimum)))
    End Function

    Private Function ToDouble(value As Integer) As Double
        If _Maximum = _Minimum Then Return _DoubleMinimum
        Return _DoubleMinimum + (value - _Minimum) / (_Maximum - _Minimum) * (_DoubleMaximum - _DoubleMinimum)
    End Function

    Public Property ValueLeft As Integer
        Get
            Return ToInteger(_Left)
        End Get
        Set(value As Integer)
            SetValues(ToDouble(value), _Right)
        End Set
    End Property

    Public Property ValueRight As Integer
        Get
            Return ToInteger(_Right)
        End Get
        Set(value As Integer)
            SetValues(_Left, ToDouble(value))
        End Set
    End Property

    Public Property ValueLeftDouble As Double
        Get
            Return _Left
        End Get
        Set(value As Double)
            SetValues(value, _Right)
        End Set
    End Property

    Public Property ValueRightDouble As Double
        Get
            Return _Right
        End Get
        Set(value As Double)
            SetValues(_Left, value)
        End Set
    End Property

    Private Sub SetValues(left As Double, right As Double)
        If left = _Left AndAlso right = _Right Then Return
        _Left = left
        _Right = right
        Invalidate()
        If Not ChangeEventsDisabled Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Pixel row of a Double value on the track.
    ''' </summary>
    Private Function RowOf(value As Double) As Integer
        Dim span = _DoubleMaximum - _DoubleMinimum
        Dim fraction = If(span = 0, 0.0, (value - _DoubleMinimum) / span)
        fraction = Math.Min(Math.Max(fraction, 0), 1)
        Return CInt(_EffectiveTrackTop + (1 - fraction) * _EffectiveTrackHeight)
    End Function

    ''' <summary>
    ''' The Double value at a pixel row, kept within the range.
    ''' </summary>
    Private Function ValueAtRow(row As Integer) As Double
        If _EffectiveTrackHeight <= 0 Then Return _DoubleMinimum
        Dim fraction = 1 - (row - _EffectiveTrackTop) / _EffectiveTrackHeight
        fraction = Math.Min(Math.Max(fraction, 0), 1)
        Return _DoubleMinimum + fraction * (_DoubleMaximum - _DoubleMinimum)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g = e.Graphics
        Dim middle = Width \ 2
        g.DrawLine(Pens.Gray, middle, _EffectiveTrackTop, middle, _EffectiveTrackTop + _EffectiveTrackHeight)
        DrawThumb(g, RowOf(_Left), True)
        DrawThumb(g, RowOf(_Right), False)
    End Sub

    ''' <summary>
    ''' A triangle pointing at the track from the left edge (lower value) or the right edge
    ''' (upper value).
    ''' </summary>
    Private Sub DrawThumb(g As Graphics, row As Integer, onLeft As Boolean)
        Dim points As Point()
        If onLeft Then
            points = {New Point(0, row - ThumbSize \ 2), New Point(ThumbSize, row), New Point(0, row + ThumbSize \ 2)}
        Else
            points = {New Point(Width - 1, row - ThumbSize \ 2), New Point(Width - 1 - ThumbSize, row), New Point(Width - 1, row + ThumbSize \ 2)}
        End If
        g.FillPolygon(Brushes.Black, points)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button <> MouseButtons.Left Then Return
        ' The nearer thumb is taken; on a tie, the side of the control that was pressed decides.
        Dim toLeft = Math.Abs(e.Y - RowOf(_Left))
        Dim toRight = Math.Abs(e.Y - RowOf(_Right))
        If toLeft < toRight OrElse (toLeft = toRight AndAlso e.X < Width \ 2) Then
            Dragging = 1
        Else
            Dragging = 2
        End If
        MoveThumb(e.Y)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Dragging <> 0 Then MoveThumb(e.Y)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        Dragging = 0
    End Sub

    ''' <summary>
    ''' Moves the dragged thumb to a row; a thumb cannot pass the other one.
    ''' </summary>
    Private Sub MoveThumb(row As Integer)
        Dim value = ValueAtRow(row)
        If Dragging = 1 Then
            SetValues(Math.Min(value, _Right), _Right)
        ElseIf Dragging = 2 Then
            SetValues(_Left, Math.Max(value, _Left))
        End If
    End Sub

End Class
