/*
 * Declares a COM dual collection of IADRepository objects, offering enumeration, lookup by name or
 * index, and a count.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	[Guid("C5E87CF5-27B2-4ea8-9098-2F255E5C7269")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADRepositories Interface")]
	public interface IADRepositories
	{
		/// <summary>
		/// DispId -4 is the standard COM new-enum identifier, which lets late-bound clients loop
		/// over the collection with For Each.
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator	GetEnumerator();

		/// <summary>
		/// DispId 0 makes Item the default member, so late-bound callers can index the collection
		/// directly.
		/// </summary>
		[DispId(0)]
		[Description("Given a repository name or index, returns the repository's interface")]
		IADRepository Item(object index);

		[DispId(1)]
		int Count{[Description("Returns the number of repositories in this collection")]get;}

		[DispId(2)]
		DIEnum Enum{[Description("Returns an enumerator for the collection")]get;}
	}
}
