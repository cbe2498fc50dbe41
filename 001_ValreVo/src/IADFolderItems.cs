/*
 * Defines the COM collection of folder items that IADFolderItem.EnumConstituents returns.
 * GetEnumerator uses DispId -4, the standard new-enumerator ID that lets script For Each loops
 * iterate the collection. Item uses DispId 0, the default-member ID, so script can write items(x).
 * Item takes an object, so x may be either a name string or a numeric index.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADFolderItems Interface
	/// <summary>
	/// IADFolderItems Interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItems"]/IADFolderItems/*'/>
    [Guid("52D03117-57E8-48bf-8D85-782D0A7D989C"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADFolderItems Interface")]
	public interface IADFolderItems
	{
		#region Functions
		#region Function GetEnumerator

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItems"]/GetEnumerator/*'/>
		[DispId(-4), Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();
		#endregion

		#region Function Item

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItems"]/Item/*'/>
		[DispId(0), Description("Given a repository folder-item's name or index, returns its interface")]
		IADFolderItem Item(object index);
		#endregion


		#region Property get Count

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItems"]/Count/*'/>
		[DispId(1), Description("Returns the number of repository folder-items in this collection")]
		int Count
		{
			// Upper bound for index-based loops over Item. Whether the first index is 0 or 1
			// depends on the implementation, so test one end before looping.
			get;
		}
		#endregion


		#region Property get Enum

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolderItems"]/Enum/*'/>
		[DispId(2), Description("Returns an enumerator for the collection")]
		DIEnum Enum
		{
			// A second enumeration route alongside GetEnumerator, returning the project's DIEnum
			// type instead of System.Collections.IEnumerator, for clients that cannot consume the
			// latter.
			get;
		}
		#endregion

		#endregion
	}
	#endregion
}
