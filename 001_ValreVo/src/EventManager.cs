using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using ValreVo;

namespace ValreVo
{
	[Guid("4D3116BE-F976-4e96-8450-3E2FA7860B29")]
	[ComSourceInterfaces(typeof(_IADEventsCallback), typeof(IADEventsCallback))]
	[ComVisible(true)]
	[Description("Renvonix Automation Event Manager")]
	public class EventManager
	{

		#region Delegate types
		// implement these, they can return nothing.  When Renvonix unwinds an event, it uses
		// delegates to invoke the callback method to generate the event.  We have to
		// have the generic function and the delegates so that they map to the C++ delegate methods
		// this implementation of IADEvents.

		[ComVisible(false)]
		public delegate void InitializeHandler();

		[ComVisible(false)]
		public delegate void TerminateHandler();

		[ComVisible(false)]
		public delegate void SessionOpenHandler(IADSession pSession);

		[ComVisible(false)]
		public delegate void SessionCloseHandler(IADSession pSession);

		[ComVisible(false)]
		public delegate void SessionChangeHandler(IADSession pSession,
				[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)]
				ref Array pModifiedItems,
				[MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_INT)]
				ref Array changeType);

		[ComVisible(false)]
		public delegate void SessionLoadCompleteHandler(IADSession pSession);

		#endregion

		#region Event handler callers

		protected void fireOnInitializeInternal()
		{
			if (OnInitialize != null)
			{
				OnInitialize();
			}
		}
		protected void fireOnTerminateInternal()
		{
			if (OnTerminate != null)
			{
				OnTerminate();
			}
		}
		protected void fireOnSessionOpenInternal(IADSession session)
		{
			if (OnSessionOpen != null)
			{
				OnSessionOpen(session);
			}
		}
		protected void fireOnSessionCloseInternal(IADSession session)
		{
			if (OnSessionClose != null)
			{
				OnSessionClose(session);
			}
		}
		protected void fireOnSessionChangeInternal(IADSession session, Array modifiedItems, Array change)
		{
			if (OnSessionChange != null)
			{
				OnSessionChange(session, ref modifiedItems, ref change);
			}
		}

		protected void fireOnSessionLoadCompleteInternal(IADSession session)
		{
			if (OnModelLoadComplete != null)
			{
				OnModelLoadComplete(session);
			}
		}



		#endregion

		#region Actual public events


		/// <summary>
		/// For VB and other COM models, the consumer of the event just needs to implement a method
		/// with the exact signature as the InitializeHandler delegate. This converts COM object to 
		/// something .NET understands so we can map delegates from MS-world to Unix-world
		/// </summary>
		public event InitializeHandler OnInitialize;

		/// <summary>
		/// see OnInitialize
		/// </summary>
		public event TerminateHandler OnTerminate;

		/// <summary>
		/// see OnInitialize
		/// </summary>
		public event SessionOpenHandler OnSessionOpen;

		/// <summary>
		/// see OnInitialize
		/// </summary>
		public event SessionCloseHandler OnSessionClose;

		/// <summary>
		/// see OnInitialize
		/// </summary>
		public event SessionChangeHandler OnSessionChange;

		/// <summary>
		/// see OnInitialize
		/// </summary>
		public event SessionLoadCompleteHandler OnModelLoadComplete;

		#endregion


		protected void terminateInternal()
		{
		}



	}
}
