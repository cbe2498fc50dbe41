using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Collections;

namespace ValreVo
{
	/// <summary>
	/// ObjectCollector interface pointer wrapper 
	/// <para>generated from IObjectCollector</para>
	/// </summary>
	[Guid("CE2229D4-8E53-40ee-AD40-6932E966138A")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IObjectCollector interface")]
	public interface IObjectCollector
	{
		/// <summary>
		/// Returns an enumerator for the collection
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		System.Collections.IEnumerator GetEnumerator();

		/// <summary>
		/// Given an index into the collection, returns the corresponding element
		/// </summary>
		[DispId(0)]
		[Description("Given an index into the collection, returns the corresponding element")]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object Item( object index );

		/// <summary>
		/// Get
		/// </summary>
		[DispId(1)]
		int Count
		{
			// Count reflects Add, Remove and Clear at once, so cache it only when the collection
			// is not being changed.
			[Description("Returns the number of objects in this collection")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		[DispId(2)]
		DIEnum Enum
		{
			[Description("Returns an enumerator for the collection")]
			get;
		}

		/// <summary>
		/// Get
		/// </summary>
		ADObjectType ObjectType
		{
			// All items are expected to share this one type, so check it before casting the items
			// from Item.
			[Description("Returns the type of the objects in the collection")]
			get;
		}


		/// <summary>
		/// Add an object to the collection
		/// </summary>
		[Description("Adds an object to the collection")]
		void Add( [In][MarshalAs(UnmanagedType.IDispatch)]object pObject );

		/// <summary>
		/// Remove an object to the collection
		/// </summary>
		[Description("Removes an object from the collection")]
		void Remove( [In]object index );

		/// <summary>
		/// Remove all objects to the collection
		/// </summary>
		[Description("Removes all objects from the collection")]
		void Clear();

	}
}
