Imports System
Imports System.Windows.Forms

''' <summary>
''' A menu strip that keeps the click that activates its window, so the first click also works on
''' the menu.
''' </summary>
Public Class MenuStripDontEat
    Inherits MenuStrip

    Public Sub New()
        MyBase.New()
    End Sub

    Const WM_MOUSEACTIVATE As UInteger = &H21
    Const MA_ACTIVATE As UInteger = 1
    Const MA_ACTIVATEANDEAT As UInteger = 2

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The base runs first so m.Result holds its answer before it is changed.
        MyBase.WndProc(m)
        'from MSDN http://support.microsoft.com/kb/241065
        'When a window is activated, the parent window receives a WM_MOUSEACTIVATE message immediately before receiving a WM_ACTIVATE message. 
        'If activating the window does not cause a change in the window's UI activation, or when a non-client area is clicked, the WM_MOUSEACTIVATE message is sent to the child of the parent that is to be activated and then the parent. WM_MOUSEACTIVATE passes four parameters to the WindowProc function. If the WM_MOUSEACTIVATE 	message is sent to the parent and is processed, DefWindowProc returns one of the following values that indicates how to continue.


        'A return value of MA_ACTIVATE (one) indicates that the window should be activated and the message is not passed on.
        'A return value of MA_ACTIVATEANDEAT (two) indicates that the window should be activated and the message is discarded.
        'When the child or a parent window of the DoubleBuffered control is activated by clicking the window, WM_MOUSEACTIVATE is passed to the parent first, and then to the child. If the parent is a control (like a menu) in this heirarachy you can skip processing the WM_MOUSEACTIVATE message 
        'in the parent depending upon the return value so that activation does not take place when you click on an element.
        If (m.Msg = WM_MOUSEACTIVATE And m.Result = New IntPtr(MA_ACTIVATEANDEAT)) Then
            ' The click is passed on instead of discarded. Any other result is left as it was.
            m.Result = New IntPtr(MA_ACTIVATE)
        End If
    End Sub
End Class
