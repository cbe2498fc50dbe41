/*
 * Declares the COM-visible dual collection of faces, through which clients count the faces, fetch
 * one by index, enumerate them and reach the owning part session.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	// Interfaces

	[Guid("71012787-A91F-4d00-BE8D-F8C0B9958A8C")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	[Description("IADFaces interface")]
    public interface IADFaces
	{
		/// <summary>
		/// DispId -4 is the standard DISPID_NEWENUM, which lets late-bound clients such as VBA or
		/// VBScript walk the collection with For Each.
		/// </summary>
		[DispId(-4), Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();

		/// <summary>
		/// DispId 0 makes Item the default member, so late-bound callers can index the collection
		/// directly.
		/// </summary>
		[DispId(0), Description("Given a numerical index into the collection, returns the corresponding face")]
		IADFace Item(int index);

		[DispId(1)]
		int Count
		{
			[Description("Returns the number of faces in this collection")]
			get;
		}

		[DispId(2)]
		DIEnum Enum
		{
			[Description("Returns an enumerator for the collection")]
			get;
		}

		[DispId(3)]
		IADPartSession Session
		{
			[Description("Returns the part session for the collection")]
			get;
		}
	}
}
