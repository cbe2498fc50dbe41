/*
 * Describes one clash between two assembly occurrences. It reports the two occurrences involved,
 * the overlapping volume, and, through GetExtents, the lower and upper corners of the box that
 * bounds the overlap. Items of this type are obtained from an IADInterferences collection.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{	
	/// <summary>
	/// IADInterference interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterference"]/IADInterference/*'/>
    [Guid("CDD15733-D36F-47d2-BF8F-5FD4BF4800EF"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADInterference interface")]
	public interface IADInterference
	{
		#region Properties		
		#region Property get Part1

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterference"]/Part1/*'/>
		[System.Runtime.InteropServices.DispId(1), Description("Returns Part 1 in the interference")]
		IADOccurrence Part1
		{
			// Returned as an IADOccurrence, an instance within the assembly, rather than as a part
			// definition.
			get;
		}


		#endregion

		#region Property get Part2

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterference"]/Part2/*'/>
		[DispId(2), Description("Returns Part 2 in the interference")]
		IADOccurrence Part2
		{
			// The second occurrence. Nothing in this interface defines which occurrence is
			// reported as Part1 and which as Part2.
			get;
		}


		#endregion

		#region Property get InterferenceVolume

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterference"]/InterferenceVolume/*'/>
		[DispId(3), Description("Returns volume of this interference in CM^3")]
		double InterferenceVolume
		{
			// Reported in cubic centimetres. Convert as needed: an overlap that is a 10 mm cube is
			// 1000 mm³, which is reported as 1.0.
			get;
		}

		#endregion
		#endregion

		#region Functions		


		#region Function GetExtents

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterference"]/GetExtents/*'/>
		[DispId(4), Description("Returns the diagonal points of bounding box for the interference volume")]
		void GetExtents([Out]out IADPoint ppLower,[Out]out IADPoint ppUpper);
		#endregion

		#endregion
	}
}
