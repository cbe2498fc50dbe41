' Stand-in for _3Dconnexion.SiApp, the wrapper of the 3D mouse (navigation device) driver, which
' is not to be had here. A plain stand-in for a device: SiInitialize reports that no driver is
' there, so the program opens no device and carries on without it; no window message is a device
' message and no event ever arrives. Only the members the program uses.
Public NotInheritable Class SiApp
    Public Enum SpwRetVal
        SPW_NO_ERROR
        SI_IS_EVENT
        SI_NO_DRIVER
    End Enum

    Public Enum SiEventType
        SI_MOTION_EVENT
        SI_ZERO_EVENT
        SI_CMD_EVENT
    End Enum

    Public Enum SiHintEnum
        SI_UISHOW_ALL_MSGS
        SI_HINT_APP_VERSION
    End Enum

    Public Class SiOpenData
    End Class

    Public Class SiOpenDataEx
    End Class

    Public Class SiGetEventData
    End Class

    Public Class SiSpwData
        Public mData(5) As Integer
        Public period As Integer
    End Class

    Public Class SiCmdEventData
        Public functionNumber As Integer
        Public pressed As Integer
    End Class

    Public Class SiSpwEvent
        Public type As SiEventType
        Public spwData As New SiSpwData
        Public cmdEventData As New SiCmdEventData
    End Class

    Private Sub New()
    End Sub

    Public Shared Function SiInitialize() As SpwRetVal
        Return SpwRetVal.SI_NO_DRIVER
    End Function

    Public Shared Sub SiTerminate()
    End Sub

    Public Shared Sub SiOpenWinInit(data As SiOpenData, hWnd As IntPtr)
    End Sub

    Public Shared Sub SiOpenWinInitEx(data As SiOpenDataEx, hWnd As IntPtr)
    End Sub

    Public Shared Sub SiOpenWinAddHintBoolEnum(data As SiOpenDataEx, hint As SiHintEnum, value As Integer)
    End Sub

    Public Shared Sub SiOpenWinAddHintStringEnum(data As SiOpenDataEx, hint As SiHintEnum, value As String)
    End Sub

    Public Shared Function SiOpen(appName As String, devID As Integer, typeMask As IntPtr, mode As Integer, data As SiOpenData) As IntPtr
        Return IntPtr.Zero
    End Function

    Public Shared Function SiOpenEx(appName As String, devID As Integer, typeMask As IntPtr, mode As Integer, data As SiOpenDataEx) As IntPtr
        Return IntPtr.Zero
    End Function

    Public Shared Sub SiClose(deviceHandle As IntPtr)
    End Sub

    Public Shared Function IsSpaceMouseMessage(msg As Integer) As Boolean
        Return False
    End Function

    Public Shared Sub SiGetEventWinInit(data As SiGetEventData, msg As Integer, wParam As IntPtr, lParam As IntPtr)
    End Sub

    Public Shared Function SiGetEvent(deviceHandle As IntPtr, flags As Integer, data As SiGetEventData, spwEvent As SiSpwEvent) As SpwRetVal
        Return SpwRetVal.SI_NO_DRIVER
    End Function
End Class
