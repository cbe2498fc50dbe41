/*
 * Defines the COM collection of IADFolder objects, laid out like IADFolderItems. GetEnumerator at
 * DispId -4 supports For Each in script clients. Item at DispId 0 is the default member and
 * accepts either a folder name or an index, because it is typed as object. Count and Enum complete
 * the usual automation collection shape.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.ComponentModel;
using Attributes;
namespace ValreVo
{
	#region IADFolders Interface
	/// <summary>
	/// IADFolders Interface
	/// </summary>
    /// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolders"]/IADFolders/*'/>
    [Guid("0AF38D3C-9752-40c8-BDB5-03FA2030A92B"),
	 InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true),
	 Description("IADFolders Interface")]
	public interface IADFolders
	{
		#region Functions

		#region Function GetEnumerator

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolders"]/GetEnumerator/*'/>
		[DispId(-4), Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();
		#endregion

		#region Function Item

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolders"]/Item/*'/>
		[DispId(0), Description("Given a repository folder's name or index, returns its interface")]
		IADFolder Item(object index);
		#endregion


		#region Property get Count

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolders"]/Count/*'/>
		[DispId(1), Description("Returns the number of repository folders in this collection")]
		int Count
		{
			// Number of folders in the collection, and the limit for index loops over Item. With
			// an empty collection it is 0, and any Item call then has no valid index.
			get;
		}
		#endregion


		#region Property get Enum

		/// <include file='RenvonixAxDocs.xml' path='docs/members[@name="IADFolders"]/Enum/*'/>
		[DispId(2), Description("Returns an enumerator for the collection")]
		DIEnum Enum
		{
			// Same DIEnum alternative as in IADFolderItems, for clients that cannot use the
			// IEnumerator from GetEnumerator.
			get;
		}
		#endregion
		#endregion
	}
	#endregion
}
