/*
 * Defines the COM collection of IADInterference results. GetEnumerator at DispId -4 supports For
 * Each in script clients, and Item at DispId 0 is the default member. Unlike the folder
 * collections, Item here takes an int index only, not a name.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADInterferences interface
	/// <summary>
	/// IADInterferences interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterferences"]/IADInterferences/*'/>
    [Guid("509E94DA-D4A8-4f41-A444-B210FBE54C31"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADInterferences interface")]
	public interface IADInterferences
	{
		#region Functions

		#region Function GetEnumerator

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterferences"]/GetEnumerator/*'/>
		[DispId(-4), Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();
		#endregion


		#region Property get Count

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterferences"]/Count/*'/>
		[DispId(1), Description("Returns the count of Interferences")]
		int Count
		{
			// The limit for index loops over Item. It can be 0 when no interferences were found.
			get;
		}


		#endregion

		#region Function Item

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterferences"]/Item/*'/>
		[DispId(0), Description("Returns the item of given index")]
		IADInterference Item(int index);
		#endregion


		#region Property get Enum

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADInterferences"]/Enum/*'/>
		[DispId(2), Description("Returns an enumerator for the collection")]
		DIEnum Enum
		{
			// A DIEnum enumeration route, offered alongside GetEnumerator.
			get;
		}

		#endregion

		#endregion
	}
	#endregion
}
