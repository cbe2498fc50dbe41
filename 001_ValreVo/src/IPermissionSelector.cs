using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Permission Selector Object interface pointer wrapper 
	/// <para>generated from IPermissionSelector</para>
	/// </summary>
	[Guid("D7C6116A-A81F-439e-B280-CE5DC2835500")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IPermissionSelector interface")]
	public interface IPermissionSelector
	{
		/// <summary>
		/// Get/Set
		/// </summary>
		bool Read
		{
			// Only Administrate carries a DispId, so the other flags are reached by name alone.
			[Description("Sets/resets flag indicating right to read")]
			get;
			set;
		}

		/// <summary>
		/// Get/Set
		/// </summary>
		bool Write
		{
			[Description("Sets/resets flag indicating right to edit")]
			get;
			set;
		}

		/// <summary>
		/// Get/Set
		/// </summary>
		bool Delete
		{
			[Description("Sets/resets flag indicating right to delete")]
			get;
			set;
		}

		/// <summary>
		/// Get/Set
		/// </summary>
		bool ViewOnly
		{
			// ViewOnly is marked obsolete in its description; leave it in place so existing
			// clients still bind.
			[Description("Sets/resets flag indicating right to check-in and check-out. This property is obsolete.")]
			get;
			set;
		}

		/// <summary>
		/// Get/Set
		/// </summary>
		bool Administrate
		{
			// The DispId sits on the getter, not on the property, which sets it apart from the
			// other interfaces.
			[DispId(10)]
			[Description("Sets/resets flag indicating right to administrate")]
			get;
			set;
		}

	}
}
