using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	/// <summary>
	/// Dual interface, please see IDispatch in MSDN
	/// </summary>
	[ComVisible(true), Guid("B345B5A4-98DA-4c15-B9B8-D3BB53854AD7"),Description("IADPartFeature interface"),InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
	public interface IADPartFeature 
	{
		/// <summary>Returns a pre-defined constant that identifies the type of this object (r/o)</summary>
		[DispId(1)]
		ADObjectType Type {[Description("Returns a pre-defined constant that identifies the type of this object")] get;}

		/// <summary>Sets/Returns the name of this part feature (r/w)</summary>
		[DispId(2)]
		string Name {[Description("Sets/Returns the name of this part feature")] get;set;}

		/// <summary>Returns the automation root (r/o)</summary>
		[DispId(3)]
		IADRoot Root {[Description("Returns the automation root")] get;}

		/// <summary>Returns the session to which this feature belongs (r/o)</summary>
		[DispId(4)]
		IADSession Session {[Description("Returns the session to which this feature belongs")] get;}

		/// <summary>Returns the feature type (extrusion, revolution etc.) (r/o)</summary>
		[DispId(6)]
		ADPartFeatureType FeatureType {[Description("Returns the feature type (extrusion, revolution etc.)")] get;}

		/// <summary>Sets/Returns the suppression state of this feature (r/w)</summary>
		[DispId(7)]
		bool IsSuppressed {[Description("Sets/Returns the suppression state of this feature")] get;set;}

		/// <summary>Deletes feature from design</summary>
		[DispId(8)]
		[Description("Removes feature from design")]
		void Delete();

		/// <summary>Return True if error was encountered in computing the feature (r/o)</summary>
		[DispId(9)]
		bool HasError {[Description("Return True if error was encountered in computing the feature")] get;}

		/// <summary>Returns lower left and upper right corners of a 3D box (r/o)</summary>
		[DispId(10)]
		[Description("Returns lower left and upper right corners of a 3D box")]
		void GetExtents(out IADPoint ppLower, out IADPoint ppUpper);

		/// <summary>Returns whether this feature is a sheet metal feature. (r/o)</summary>
		[DispId(11)]
		bool IsSheetMetalFeature {[Description("Returns whether this feature is a sheet metal feature")] get;}

		/// <summary>Returns all the faces that comprise this feature.  (r/o)</summary>
		[DispId(12)]
		IADFaces Faces {[Description("Returns all the faces that comprise this feature.")] get;}

		/// <summary>Gets whether the part feature is active. (r/w).</summary>
		[DispId(13)]
		bool IsActive {[Description("Gets whether the part feature is active.")] get;set;}

		/// <summary>Sets/Gets the feature Face Color (r/w)</summary>
		[DispId(14)]
		int FaceColor {[Description("Sets/Gets the feature Face Color.")] get;set;}

		/// <summary>Sets/Gets the feature Edge Color (r/w)</summary>
		[DispId(15)]
		int EdgeColor {[Description("Sets/Gets the feature Edge Color.")] get;set;}

		/// <summary>Sets/Gets the feature Opacity (r/w)</summary>
		[DispId(16)]
		int Opacity {[Description("Sets/Gets the feature Opacity.")] get;set;}

		/// <summary>Sets/Gets the feature Color Reflectivity (r/w)</summary>
		[DispId(17)]
		int Reflectivity {[Description("Sets/Gets the feature Color Reflectivity.")] get;set;}

		/// <summary>Use the default part color or not (r/w)</summary>
		[DispId(18)]
		bool UsePartColor {[Description("Use the default part color or not.")] get;set;}
	}
}
