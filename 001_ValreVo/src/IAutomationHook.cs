using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Renvonix Design automation entry point interface pointer wrapper.
	/// <para>generated from IAutomationHook</para>
	/// </summary>
	[Guid("424539A8-7014-4174-B0BF-F5EE5BB71DF5")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IAutomationHook interface")]
	public interface IAutomationHook
	{
		/// <summary>
		/// Get the automation root object
		/// </summary>
		[DispId(1)]
		object Root
		{
			// The root is marshaled as IDispatch and typed as object; cast it to IADRoot before
			// use.
			[Description("Returns the automation root")]
			[return: MarshalAs(UnmanagedType.IDispatch)]
			get;
		}

		/// <summary>
		/// Initiate a new Design Automation client.
		/// </summary>
		[DispId(2)]
		[Description("Initiates a new Renvonix Design Automation client")]
		void Initialize( [In]string serverURL, [In]string loginID, [In]string passwd, [In]bool disableSecureMode, [In]int unused);

		/// <summary>
		/// Initiate a new Debug client.
		/// </summary>
		[DispId(3)]
		[Description("Initiates a new Debug client")]
		void InitializeDebug( [In]string serverURL, [In]string loginID, [In]string passwd, [In]bool disableSecureMode, [In]int unused);

        /// <summary>
        /// Initiate a new Service client.
        /// </summary>
        [DispId(4)]
        [Description("Initiates a new Service client")]
        void InitializeService();
    }
}
