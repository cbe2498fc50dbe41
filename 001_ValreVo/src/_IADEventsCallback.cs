using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo 
{
	/// <summary>
	/// Events interface for ADHook automation event generator.
	/// </summary>
	[Guid("EF769FEC-39E1-4be2-ABDC-150FF4273A8D")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[Description("Automation event callback dispinterface for Renvonix Design")]
	public interface _IADEventsCallback 
	{
		/// <summary>
		/// Raised when Renvonix Design has been initialized
		/// </summary>
		[DispId(1)]
		[Description("Event notifying that Renvonix Design has been initialized")]
		void OnInitialize();

		/// <summary>
		/// Raised when Renvonix Design has been terminated
		/// </summary>
		[DispId(2)]
		[Description("Event notifying that Renvonix Design has been terminated")]
		void OnTerminate();
		
		/// <summary>
		/// Raised when a new top level session (modelK or assemblY) has been opened.
		/// </summary>
		[DispId(3)]
		[Description("Event notifying that a new top level session has been opened")]
		void OnSessionOpen([In]IADSession pSession);
		   
		/// <summary>
		/// Raised when a session has been closed.
		/// </summary>
		[DispId(4)]
		[Description("Event notifying that a session has been closed")]
		void OnSessionClose([In]IADSession pSession);
        
		/// <summary>
		/// Raised when a session (any Object or Collection Interface
		/// sourced from the notifier) raised an event to receive notifications.
		/// Note: This is to notify client of modifications to a session with its
		/// notification flags enabled (e.g. client may subscribe to these events for
		/// a top level session like modelK).
		/// Session could be : Document/Part/Assy/DocObject/Part Feature/Assembly Feature/Sheet Metal Feature
		/// 
		/// Modified items: Set of COM pointers on which events were modified
		/// Change type: Set of Change types related to the object. It could be combination of the below events
		///		 ADChangeType_Write - Object changed. E.g.  Call GetFeatures to get all feautres
		///			related to the session, which will include all values modified by edit along with new features
		///		 ADChangeType_Delete - Objects whose pointers are passed in ModifiedItems were deleted. 
		///		 ADChangeType_AttrModify - Object's notification flags have been modified.
		///		 ADChangeType_CheckOut - Object has been checked out. E.g. Client can handle to prevent checkout
		///		 ADChangeType_CheckIn - Object has been checked in. E.g. Client can handle to prevent checkin
		/// Valid events are :
		/// --- Document - Session,ModifiedItems,ChangeType 
		/// --- Part  - Session,ModifiedItems,ChangeType
		/// --- Assembly - Session, ModifiedItems, ChangeType
		/// --- Component document - Session, ModifiedItems, ChangeType
		/// --- Part features (like Extrude, Loft, Pattern) - Session, ModifiedItems, ChangeType
		/// --- Assembly features (like Harness) - Session, ModifiedItems, ChangeType
		/// --- Sheet metal features - Session, ModifiedItems, ChangeType
		/// </summary>
		[DispId(5)]
		[Description("Event notifying that a session has been modified")]
		void OnSessionChange([In]IADSession pSession,
			[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)]ref Array pModifiedItems,
			[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_INT)]ref Array changeType);

        /// <summary>
        /// Raised when a model is completely loaded. 
        /// </summary>
        [DispId(6)]
        [Description("Event notifying that a model is completely loaded")]
        void OnModelLoadComplete([In]IADSession pSession);

	}
}
