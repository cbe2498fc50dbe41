using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Collections;

namespace ValreVo
{
	/// <summary>
	/// Renvonix Design Users interface pointer wrapper 
	/// <para>generated from IADUsers</para>
	/// </summary>
	[Guid("2E231F97-BDC1-4d2e-B020-CE98085BC905")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADUsers interface")]
	public interface IADUsers
	{
		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();

		/// <summary>
		/// Given an index into the collection, returns the corresponding user's interface
		/// </summary>
		[DispId(0)]
		[Description("Given an index into the collection, returns the corresponding user\'s interface")]
		IADUser Item(object index);

		/// <summary>
		/// Get
		/// </summary>
		[DispId(1)]
		int Count
		{
			// Index range depends on the server's convention; check Count before calling Item in a
			// loop.
			[Description("Returns the number of users in this collection")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(2)]
		DIEnum Enum
		{
			// This returns the same collection as GetEnumerator, exposed under DispId 2 so script
			// clients without DispId -4 support can iterate.
			[Description("Returns an enumerator for the collection")]
			get;
		}

    }
}
