using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	#region V4
	/// <summary>
	/// Renvonix Vault Information interface pointer wrapper 
	/// <para>generated from IADVaultInfo</para>
	/// </summary>
	[Guid("262300A8-2FFC-4480-A1C7-F7A3D373E0DD")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("The Renvonix Vault information class.")]
	public interface IADVaultInfo
	{
		/// <summary>
		/// Returns true if the user has selected to use the Renvonix Vault to save their designs.
		/// </summary>
		[DispId(1)]
		bool IsUsingVault
		{
			// When this is false, the drive letter and vault name may carry no meaning, so read
			// this flag first.
			[Description("Returns true if the user has selected to use the Renvonix Vault to save their designs.")]
			get;
		}

		/// <summary>
		/// Gets the drive letter for the Vault.
		/// </summary>
		[DispId(2)]
		string VaultDriveLetter
		{
			// Returned as a string, not a path; callers add their own separator before joining it
			// with folders.
			[Description("Gets the drive letter for the Vault.")]
			get;
		}

		/// <summary>
		/// Gets the name of the active Vault.
		/// </summary>
		[DispId(3)]
		string SelectedVaultName
		{
			// This is the name of the vault in use now, which can differ from other vaults the
			// user can reach.
			[Description("Gets the name of the active Vault.")]
			get;
		}

		/// <summary>
		/// Returns the automation root object.
		/// </summary>
		[DispId(4)]
		IADRoot Root
		{
			[Description("Returns the automation root object.")]
			get;
		}

	}
	#endregion
}
