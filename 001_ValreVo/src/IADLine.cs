/*
 * Extends IADCurve with the two values that define a straight line: a start point and a direction
 * vector.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADLine interface
	/// <summary>
	/// IADLine interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADLine"]/IADLine/*'/>
    [Guid("FEDB2DCF-BDDC-4629-9D20-985E8F899BC3"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADLine interface")]
	public interface IADLine : IADCurve
	{
		#region Functions


		#region Property get  StartPoint

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADLine"]/StartPoint/*'/>
		[DispId(1), Description("Gets starting point of the line")]
		IADPoint StartPoint
		{
			// Returned as an IADPoint, the same point type that IADGeometryFactory.CreatePoint
			// produces.
			get;
		}


		#endregion

		#region Property get DirectionVector

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADLine"]/DirectionVector/*'/>
		[DispId(2), Description("Gets the vector representing the line")]
		IADVector DirectionVector
		{
			// Returned as an IADVector. The line's end point is not a property of this interface;
			// it must be derived from the start point and this vector.
			get;
		}
		#endregion

		#endregion
	}
	#endregion
}
