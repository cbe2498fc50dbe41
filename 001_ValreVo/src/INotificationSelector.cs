using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Notification Selector Object interface pointer wrapper 
	/// <para>generated from INotificationSelector</para>
	/// </summary>
	[Guid("47230325-D233-4e28-930A-A54D23DB0673")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("INotificationSelector interface")]
	public interface INotificationSelector
	{
		/// <summary>
		/// Get/Set
		/// </summary>
		bool Write
		{
			// These properties have no DispIds, so late-bound callers reach them by name only.
			[Description("Sets/resets flag indicating whether to receive notification upon edit")]
			get;
			// Setting this to true subscribes to edit events, which arrive as change types in
			// OnSessionChange.
			set;
		}

		/// <summary>
		/// Get/Set
		/// </summary>
		bool Delete
		{
			[Description("Sets/resets flag indicating whether to receive notification upon delete")]
			get;
			set;
		}

		/// <summary>
		/// Get/Set
		/// </summary>
		bool CheckOut
		{
			[Description("Sets/resets flag indicating whether to receive notification upon check-out")]
			get;
			set;
		}

		/// <summary>
		/// Get/Set
		/// </summary>
		bool CheckIn
		{
			[Description("Sets/resets flag indicating whether to receive notification upon check-in")]
			get;
			set;
		}

		/// <summary>
		/// Get/Set
		/// </summary>
		bool Administrate
		{
			// This flag covers changes to administrative settings, kept apart from the read and
			// write flags.
			[Description("Sets/resets flag indicating whether to receive notification upon administrative changes")]
			get;
			set;
		}

	}
}
