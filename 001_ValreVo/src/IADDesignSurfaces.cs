/*
 * Declares the COM dual interface for the design surface collection of a part session. It offers
 * the usual enumeration, indexing and count members, plus an import method that adds surfaces from
 * a file.
 */
namespace ValreVo
{
	using ValreVo;
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Runtime.InteropServices;

	/// <summary>
	///    The IADDesignSurfaces interface
	/// </summary>
	[Guid("0B7191E7-2B8F-4f34-8B9E-4F483DB8A8FC"),
	ComVisible(true),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADDesignSurfaces interface")]
	public interface IADDesignSurfaces
	{

		/// <summary>
		/// DispId -4 marks the standard COM new-enumerator member that For Each relies on.
		/// </summary>
		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();

		/// <summary>
		/// DispId 0 is the default member, and the index is passed as a variant.
		/// </summary>
		[DispId(0)]
		[Description("Given a numerical index into the collection, returns the corresponding design surface")]
		IADDesignSurface Item(object index);

		[DispId(1)]
		[Description("Returns the number of design surfaces in this collection")]
		int Count {get;}

		[DispId(2)]
		[Description("Returns an enumerator for the collection")]
		DIEnum Enum { get;}

		[DispId(3)]
		[Description("Returns the part session for the collection")]
		IADPartSession Session{get;}

		/// <summary>
		/// Imports surfaces from a file using the given face processing, healing and
		/// tolerant-modelling options. The unit parameter defaults to AD_UNITLESS when omitted. The
		/// result is an object collector rather than a single surface, because one file can yield
		/// several surfaces.
		/// </summary>
		[DispId(4)]
		[Description("Insert Surface(s) from the given file")]
		IObjectCollector InsertFromFile([In]string fileName, [In]ADFaceProcessingType faceProcessingType, [In] bool healOption, [In] bool makeTolerantOption, [In, DefaultParameterValue(ValreVo.ADUnits.AD_UNITLESS)] ADUnits overridingUnit);
	}
}
