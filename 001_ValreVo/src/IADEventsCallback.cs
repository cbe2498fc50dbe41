/*
 * Defines the callbacks a client implements to hear about the application starting and stopping,
 * sessions opening, closing and changing, and model loading finishing. The interface derives from
 * IUnknown only, so the host calls these methods through the vtable and their declaration order
 * must stay fixed.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [Guid("67215708-25CF-484a-B462-8CB7FD341D82"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Description("Automation event callback interface for Renvonix Design"), ComVisible(true)]
    public interface IADEventsCallback
    {
        [Description("Event notifying that Renvonix Design has been initialized")]
        [DispId(1)]
        void OnInitialize();
        [DispId(2), Description("Event notifying that Renvonix Design has been terminated")]
        void OnTerminate();
        [Description("Event notifying that a new top level session has been opened"), DispId(3)]
        void OnSessionOpen([In] ValreVo.IADSession pSession);
        [Description("Event notifying that a session has been closed"), DispId(4)]
        void OnSessionClose([In] ValreVo.IADSession pSession);
        /// <summary>
        /// pModifiedItems is a SAFEARRAY of IDispatch objects and changeType is a SAFEARRAY of
        /// ints. Both are passed by reference and marked In.
        /// </summary>
        [DispId(5), Description("Event notifying that a session has been modified")]
        void OnSessionChange([In] ValreVo.IADSession pSession, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref Array pModifiedItems, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_INT)] ref Array changeType);
        [Description("Event notifying that model is loaded completely")]
        [DispId(6)]
        void OnModelLoadComplete([In] ValreVo.IADSession pSession);
    }

}
