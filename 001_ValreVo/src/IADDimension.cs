/*
 * Declares the COM dual interface for one sketch dimension. It exposes the parameter that drives
 * the dimension, its object and dimension types, the automation root and the owning design
 * session.
 */
namespace ValreVo
{
	using ValreVo;
	using System;
	using System.ComponentModel;
	using System.Runtime.InteropServices;

	/// <summary>
	///    The IADDimension interface
	/// </summary>
	[Guid("FE5C1BBB-3725-422e-9F10-DFBB03D72334"),
	ComVisible(true),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADDimension interface")]
	public interface IADDimension
	{
        /// <summary>
        /// The value of the dimension lives in this parameter object, so callers read or change the
        /// size through it.
        /// </summary>
        [DispId(1)]
        [Description("Returns parameter associated with this dimension")]
        IADParameter Parameter { get; }

		[DispId(2)]
		[Description("Get the object type")]
		ADObjectType Type {get;}

		/// <summary>
		/// Tells radial, linear and diametric dimensions apart. Callers can use it to check which
		/// placement method created a given dimension.
		/// </summary>
		[DispId(3)]
		[Description("Returns the dimension type (Radial/Linear/Diametric)")]
		ADDimensionType DimensionType  {get;}

		[DispId(4)]
		[Description("Returns the automation root")]
		IADRoot Root{get;}

		[DispId(5)]
		[Description("Returns the part session for the collection")]
		IADDesignSession Session{get;}
	}
}
