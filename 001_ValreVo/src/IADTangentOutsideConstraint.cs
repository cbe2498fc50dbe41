/*
 * Declares the COM interop contract for a tangent-outside assembly constraint, which adds only an
 * offset parameter to the members it inherits.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADTangentOutsideConstraint

	[ComVisible(true), ComImport,
	Guid("8C43DC51-7F39-49f3-A62D-1EECAAEEEBD2"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADTangentOutsideConstraint interface")
	]
	public interface IADTangentOutsideConstraint : IADAssemblyConstraint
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
