/*
 * Declares the COM interop contract for a tangent-inside assembly constraint, which adds only an
 * offset parameter to the members it inherits.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADTangentInsideConstraint

	[ComVisible(true), ComImport,
	Guid("82E2103C-06F9-4d4b-A040-5656C111CFC4"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADTangentInsideConstraint interface")
	]
	public interface IADTangentInsideConstraint : IADAssemblyConstraint
	{

		#region Properties
		
		/// <summary>
		/// A parameter object rather than a double, so the offset is read and driven through
		/// IADParameter.
		/// </summary>
		[DispId(1)]
		[Description("Gets the Offset Parameter if it exists")]
		IADParameter Offset { get; }

		#endregion

	}
}
