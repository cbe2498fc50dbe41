/*
 * Declares a dual COM interface for fastener assembly constraints that extends
 * IADAssemblyConstraint with three offset parameters.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	// Interfaces

	[Guid("42B4CF71-F9E0-4B61-A618-6CBBAF40304D")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADFastenerConstraint interface")]
	public interface IADFastenerConstraint : IADAssemblyConstraint
	{
		/// <summary>
		/// Each getter's description says the parameter is returned only if it exists, so callers
		/// should be ready for none to come back.
		/// </summary>
		[DispId(1)]
		IADParameter Offset
		{
			[Description("Gets Offset Parameter if exists")]
			get;
		}

		[DispId(2)]
		IADParameter MaximumOffset
		{
			[Description("Gets Maximum Offset Parameter if exists")]
			get;
		}

		[DispId(3)]
		IADParameter MinimumOffset
		{
			[Description("Gets Minimum Offset Parameter if exists")]
			get;
		}
	}
}
