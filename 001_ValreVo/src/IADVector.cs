using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Renvonix Design Vector interface pointer wrapper 
	/// <para>generated from IADVector</para>
	/// </summary>
	[Guid("8BEE896D-B026-4840-AC65-B98B1405E1C5")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADVector interface")]
	public interface IADVector
	{
		/// <summary>
		/// Get
		/// </summary>
		[DispId(1)]
		double X
		{
			// These components are read-only; build a new vector to change direction.
			[Description("Gets the X direction component")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(2)]
		double Y
		{
			[Description("Gets the Y direction component")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(3)]
		double Z
		{
			[Description("Gets the Z direction component")]
			get;
		}

		/// <summary>
		/// Returns whether this vector is equal to the given vector
		/// </summary>
		[DispId(4)]
		[Description("Returns whether this vector is equal to the given vector")]
		bool IsEqualTo( IADVector pVector );

		/// <summary>
		/// Returns the normalized vector. This vector remains unchanged.
		/// </summary>
		[DispId(5)]
		[Description("Returns the normalized vector. This vector remains unchanged.")]
		IADVector Normalize();

		/// <summary>
		/// Get
		/// </summary>
		[DispId(6)]
		double Length
		{
			// Normalize fails or yields an undefined result when Length is zero, so check Length
			// before normalizing.
			[Description("Returns the length of the vector")]
			get;
		}
	}
}
