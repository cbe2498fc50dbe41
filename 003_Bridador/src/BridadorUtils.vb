' Defines a plain time/value record and a toolbar item that hosts a horizontal scroll bar inside a
' ToolStrip. The host relays the inner bar's Scroll events as its own Scroll event. A right-click
' menu lets the user type a percentage position or reset the bar, and both actions then raise
' Scroll with EndScroll so listeners treat them like a finished drag.
Imports System.Security.Cryptography

Friend Class TimeValuePair
    Property Time As Double
    Property Value As Double

    Sub New(time As Double, value As Double)
        Me.Time = time
        Me.Value = value
    End Sub

    Sub New()
    End Sub
End Class


Friend Class ToolStripScrollBar
    Inherits ToolStripControlHost

    Sub New()

        ' Call the base class constructor specifying the control to host.
        MyBase.New(New HScrollBar())
        Dim menuItem = New MenuItem("Position")

        AddHandler menuItem.Click, AddressOf PositionMenu_Click
        Dim menuItemReset = New MenuItem("Reset")

        AddHandler menuItemReset.Click, AddressOf Reset_Click
        ' The menu goes on the hosted bar itself, so it opens when the user right-clicks the bar.
        HScrollBarControl.ContextMenu = New ContextMenu(New MenuItem() {menuItem, menuItemReset})
    End Sub

    ReadOnly Property HScrollBarControl() As HScrollBar
        Get
            Return DirectCast(Me.Control, HScrollBar)
        End Get
    End Property

    ''' <summary>
    ''' The host calls this when it attaches the control, so this is where the bar's Scroll is wired
    ''' to the relay.
    ''' </summary>
    Protected Overloads Overrides Sub OnSubscribeControlEvents(ByVal c As Control)

        ' Call the base class method so that base class events
        ' are connected.
        MyBase.OnSubscribeControlEvents(c)

        ' Cast the control to a HScrollBar control.
        Dim sc As HScrollBar = CType(c, HScrollBar)

        ' Add the event.
        AddHandler sc.Scroll, AddressOf HandleScroll

    End Sub

    ' This method handles the Scroll  event of the
    ' underlying control.
    Public Shadows Event Scroll As ScrollEventHandler

    Private Sub HandleScroll(ByVal sender As Object,
                             ByVal e As ScrollEventArgs)
        RaiseEvent Scroll(Me, e)
    End Sub


    Private Sub PositionMenu_Click(sender As Object, e As EventArgs)
        Dim range = HScrollBarControl.Maximum - HScrollBarControl.Minimum
        ' With Minimum 0, Maximum 200 and Value 50, the box starts at 25.
        Dim currentProp = (HScrollBarControl.Value * 100) / range
        Dim result = InputBox("Distance from foreground(%) 0-100", "Position", currentProp,)
        If Not String.IsNullOrEmpty(result) Then
            ' The percentage maps back onto the range and is clamped, so 150 with range 200 gives
            ' 300, then 200.
            Dim newValue = Math.Max(Math.Min(CommonUtilities.ValDbl(result) * range / 100, HScrollBarControl.Maximum), HScrollBarControl.Minimum)
            HScrollBarControl.Value = newValue
        End If
        ' Raised even when the box is cancelled and the value is unchanged.
        RaiseEvent Scroll(Me, New ScrollEventArgs(ScrollEventType.EndScroll, HScrollBarControl.Value))
    End Sub

    Private Sub Reset_Click(sender As Object, e As EventArgs)
        HScrollBarControl.Value = 0
        RaiseEvent Scroll(Me, New ScrollEventArgs(ScrollEventType.EndScroll, HScrollBarControl.Value))
    End Sub
End Class
