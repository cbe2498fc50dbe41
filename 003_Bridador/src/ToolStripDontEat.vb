''' <summary>
''' Tool strip that acts on the first click even while its form is inactive.
''' </summary>
Public Class ToolStripDontEat
    Inherits ToolStrip

    Const WM_MOUSEACTIVATE As UInt32 = 33
    Const MA_ACTIVATE As UInt32 = 1
    Const MA_ACTIVATEANDEAT As UInt32 = 2

    Sub New()
        MyBase.New()
    End Sub

    'We just redefine WndProc to return MA_ACTIVATE instead of MA_ACTIVATEANDEAT.
    'Activateandeat means that clicking on the form will not select the control we clicked.
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)

        ' Base processing runs first; only the activate-and-eat answer is replaced, so the
        ' activating click still reaches the button.
        If m.Msg = WM_MOUSEACTIVATE AndAlso m.Result = New IntPtr(MA_ACTIVATEANDEAT) Then
            m.Result = New IntPtr(MA_ACTIVATE)
        End If
    End Sub

End Class
