/*
 * Declares the COM interop contract for the collection of teams: foreach support through DispId
 * -4, a default Item member looked up by name or index, Count, and a separate DIEnum enumerator.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADTeams

	[ComVisible(true), ComImport,
	Guid("20779B1A-BB18-494b-822F-FEA7E9462016"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADTeams interface")
	]
	public interface IADTeams
	{
		
		#region Properties

		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();

		/// <summary>
		/// A name and an index share one VARIANT parameter, and the implementing object tells which
		/// kind it received.
		/// </summary>
		[DispId(0)]
		[Description("Given a team's name or an index into the collection, returns the team interface")]
		IADTeam Item(object index);

		[DispId(1)]
		[Description("Returns the number of teams in this collection")]
		int Count { get; }

		[DispId(2)]
		[Description("Returns an enumerator for the collection")]
		DIEnum Enum { get; }

		#endregion
	}
}
