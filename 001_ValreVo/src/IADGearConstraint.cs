/*
 * Extends IADAssemblyConstraint with the two ratio values of a gear constraint. Everything else
 * comes from the base interface. The ratios are returned as IADParameter objects rather than plain
 * doubles, so callers read or change them through the parameter interface.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADGearConstraint interface
	/// <summary>
	/// IADGearConstraint interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGearConstraint"]/IADGearConstraint/*'/>
    [Guid("C7201542-30CB-4E69-A428-DF0FF0F59290"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADGearConstraint interface")]
	public interface IADGearConstraint : IADAssemblyConstraint
	{
		#region Functions
		#region Property get Ratio1

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGearConstraint"]/Ratio1/*'/>
		[DispId(1), Description("Gets Ratio 1 Parameter")]
		IADParameter Ratio1
		{
			// One side of the ratio. Read it together with Ratio2, because the relationship is
			// defined by the pair, not by either value alone.
			get;
		}
		#endregion

		#region Property get Ratio2

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADGearConstraint"]/Ratio2/*'/>
		[DispId(2), Description("Gets Ratio 2 Parameter")]
		IADParameter Ratio2
		{
			// The other side of the ratio, exposed as a separate parameter object rather than as a
			// single combined number.
			get;
		}
		#endregion
		#endregion
	}
	#endregion
}
