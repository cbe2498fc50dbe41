using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Collections;

namespace ValreVo
{
	#region V5
	/// <summary>
	/// Renvonix Design Vertices interface pointer wrapper 
	/// <para>generated from IADVertices</para>
	/// </summary>
	[Guid("83FD7BE3-8257-409d-AB3A-F53018AC7009")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADVertices interface")]
	public interface IADVertices
	{
		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();

		/// <summary>
		/// Given a numerical index into the collection, returns the corresponding Vertex
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index into the collection, returns the corresponding Vertex")]
		IADVertex Item( int index );

		/// <summary>
		/// Get
		/// </summary>
		[DispId(1)]
		int Count
		{
			// Item takes an int index here, unlike IADUsers, which takes an object index.
			[Description("Returns the number of Vertices in this collection")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(2)]
		DIEnum Enum
		{
			// This Enum has the same role as GetEnumerator, at DispId 2 for clients that cannot
			// call DispId -4.
			[Description("Returns an enumerator for the collection")]
			get;
		}
		
		/// <summary>
		/// Get the part session
		/// </summary>
		[DispId(3)]
		IADPartSession Session
		{
			// Session is the part session for the whole collection, so every vertex in it belongs
			// to that one part.
			[Description("Returns the part session for the collection")]
			get;
		}
	}
	#endregion
}
