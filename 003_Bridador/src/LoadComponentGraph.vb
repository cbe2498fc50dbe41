''' <summary>
''' Shows one red curve on a ZedGraph control as a display-only load component editor. The
''' constructor sets the pane up once, with one curve, axes crossing at zero and a floating text
''' object in place of the x-axis title. SetPoints then swaps in new points, titles and axis ranges
''' and redraws. The zoom buttons only step ScaleLevel and raise InputChanged, so a listener must
''' rebuild the data and call SetPoints again. Enabled changes recolor the pane.
''' </summary>
Class LoadComponentGraph
    Implements ILoadComponentEditor
    Public Event InputChanged As EventHandler Implements ILoadComponentEditor.InputChanged

    ''' <summary>
    ''' Drawn at 95% of the chart's width and height, anchored by its bottom-right corner; SetPoints
    ''' writes the x title into it.
    ''' </summary>
    Private XTitleObj As ZedGraph.TextObj

    ''' <summary>
    ''' Zoom step for InputChanged listeners; starts at -3, and the zoom handlers keep it between
    ''' ScaleMin and ScaleMax, though outside code can assign any value.
    ''' </summary>
    Public ScaleLevel As Integer
    Private ScaleMin As Integer
    Private ScaleMax As Integer

    Public Sub New()
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ScaleMin = -12
        ScaleMax = +1
        ScaleLevel = -3

        graphGraph.IsShowContextMenu = False

        With graphGraph.GraphPane
            ' SetPoints reaches this curve as CurveList(0), so it must stay the first curve in the
            ' list.
            Dim myCurve As ZedGraph.LineItem = .AddCurve(Nothing, New ZedGraph.PointPairList(), Drawing.Color.Red, ZedGraph.SymbolType.None)
            myCurve.Line.IsAntiAlias = True
            myCurve.Line.Width = 3
            myCurve.IsVisible = True
            myCurve.Label.IsVisible = False

            .Chart.Border.IsVisible = False

            Dim r As RectangleF
            r = .Rect
            ' Shrinks the chart area to 90% and centers it in the pane, e.g. a 200x100 pane gives
            ' a 180x90 chart at (10,5).
            r.Width *= 0.9
            r.Height *= 0.9
            r.X = ((.Rect.Width - r.Width) / 2)
            r.Y = ((.Rect.Height - r.Height) / 2)
            .Chart.Rect = r

            .Title.IsVisible = False

            .XAxis.Title.IsVisible = False
            .XAxis.MinorTic.IsAllTics = False
            .XAxis.MajorTic.IsOpposite = False
            ' Fixing the cross at 0 makes the axes meet at the origin; IsSkipCrossLabel hides the
            ' label where they meet.
            .XAxis.CrossAuto = False
            .XAxis.Cross = 0
            .XAxis.Scale.FontSpec.Size = 20
            .XAxis.Scale.IsSkipCrossLabel = True
            ' Keeps tick labels free of an automatic power-of-ten multiplier.
            .XAxis.Scale.MagAuto = False

            XTitleObj = New ZedGraph.TextObj("#", 0.95, 0.95, ZedGraph.CoordType.ChartFraction, ZedGraph.AlignH.Right, ZedGraph.AlignV.Bottom)
            XTitleObj.FontSpec.Size = 30
            XTitleObj.FontSpec.IsBold = False
            XTitleObj.FontSpec.Border.IsVisible = False
            XTitleObj.FontSpec.Fill.IsVisible = False
            .GraphObjList.Add(XTitleObj)

            .YAxis.Title.FontSpec.IsBold = False
            .YAxis.Title.FontSpec.Size = 30
            .YAxis.IsVisible = True
            .YAxis.MinorTic.IsAllTics = False
            .YAxis.MajorTic.IsOpposite = False
            .YAxis.CrossAuto = False
            .YAxis.Cross = 0
            .YAxis.Scale.FontSpec.Size = 20
            .YAxis.Scale.IsSkipCrossLabel = True

        End With

        ' Applies the enabled or disabled colors once, because EnabledChanged has not fired yet.
        Call Me_Enabled(Nothing, Nothing)
    End Sub

    Public Overloads Property Enabled As Boolean Implements ILoadComponentEditor.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set
            MyBase.Enabled = Value
        End Set
    End Property

    Public Sub SetPoints(pairs As ZedGraph.PointPairList, xTitle As String, yTitle As String, xMin As Double, xMax As Double, yMin As Double, yMax As Double)

        With graphGraph.GraphPane
            XTitleObj.Text = xTitle
            .YAxis.Title.Text = yTitle

            .XAxis.Scale.Min = xMin
            .XAxis.Scale.Max = xMax

            .YAxis.Scale.Min = yMin
            .YAxis.Scale.Max = yMax

            ' A step equal to xMax gives only sparse x labels, e.g. 0 and 10 for a 0 to 10 range.
            .XAxis.Scale.MajorStep = xMax

            ' Uses the larger magnitude of the y limits, e.g. yMin -4 and yMax 2 give a step of 4.
            .YAxis.Scale.MajorStep = Math.Max(Math.Abs(yMin), Math.Abs(yMax))
            .CurveList(0).Clear()
            .CurveList(0).Points = pairs
        End With

        '-> Update Panel
        graphGraph.AxisChange()
        graphGraph.Refresh()
    End Sub

    Private Sub Me_Enabled(sender As Object, e As EventArgs) Handles Me.EnabledChanged
        If Me.Enabled Then
            graphGraph.GraphPane.Fill.Color = Color.White
            graphGraph.GraphPane.Chart.Fill.Brush = New SolidBrush(Color.White)
            graphGraph.GraphPane.Border.Color = Color.Black
        Else
            ' When disabled, the pane blends into the control background and gets a light gray
            ' border.
            graphGraph.GraphPane.Fill.Color = Me.BackColor
            graphGraph.GraphPane.Chart.Fill.Brush = New SolidBrush(Me.BackColor)
            graphGraph.GraphPane.Border.Color = Color.LightGray
        End If
    End Sub

    Public ReadOnly Property IsFormula As Boolean Implements ILoadComponentEditor.IsFormula
        Get
            ' This editor has no formula or time-list input.
            Return False
        End Get
    End Property

    Public ReadOnly Property IsTimeList As Boolean Implements ILoadComponentEditor.IsTimeList
        Get
            Return False
        End Get
    End Property

    Public Property UnitControl As UnitChooserControl Implements ILoadComponentEditor.UnitControl
        Get
            ' There is no unit chooser, and the setter ignores its value.
            Return Nothing
        End Get
        Set(value As UnitChooserControl)

        End Set
    End Property

    Public Property PositionUnitControl As UnitChooserControl Implements ILoadComponentEditor.PositionUnitControl
        Get
            ' Each read returns a new chooser, and the setter discards its value.
            Return New UnitChooserControl(QuantityType.First)
        End Get
        Set(value As UnitChooserControl)

        End Set
    End Property

    Public Property TimeUnitControl As UnitChooserControl Implements ILoadComponentEditor.TimeUnitControl
        Get
            Return New UnitChooserControl(QuantityType.Time)
        End Get
        Set(value As UnitChooserControl)

        End Set
    End Property

    Public ReadOnly Property InputText As String Implements ILoadComponentEditor.InputText
        Get
            Return Nothing
        End Get
    End Property


    Private Sub PicZoomMinus_Click(sender As Object, e As EventArgs) Handles PicZoomMinus.Click, PicZoomMinus.DoubleClick
        ' Zooming out raises the level, capped at 1; the event fires even when the level is
        ' already at the cap.
        ScaleLevel = Math.Min(ScaleLevel + 1, ScaleMax)
        RaiseEvent InputChanged(Me, New EventArgs)
    End Sub

    Private Sub PicZoomPlus_Click(sender As Object, e As EventArgs) Handles PicZoomPlus.Click, PicZoomPlus.DoubleClick
        ' Zooming in lowers the level, with a floor at -12.
        ScaleLevel = Math.Max(ScaleLevel - 1, ScaleMin)
        RaiseEvent InputChanged(Me, New EventArgs)
    End Sub
End Class
