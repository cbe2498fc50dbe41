/*
 * Declares the COM dual interface for a design session and extends IADSession. It gathers file
 * export methods, regeneration control, the property objects, the point, axis, plane, mesh and
 * sketch collections, configurations, and view and camera state. Model change notifications can be
 * grouped by bracketing edits between StartChanges and StopChanges. Several members are marked
 * obsolete but keep their dispatch identifiers.
 */
namespace ValreVo
{
	using ValreVo;
	using System;
	using System.ComponentModel;
	using System.Runtime.InteropServices;

	/// <summary>
	///    The IADDesignSession interface
	/// </summary>
	[Guid("591B330B-4AF7-4dc5-B7CA-E68E6CBE12E8"),
	ComVisible(true),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADDesignSession interface")]
	public interface IADDesignSession : IADSession
	{

		/// <summary>
		/// Each export method takes a target file path. The variants differ only in format and in
		/// any extra format parameters.
		/// </summary>
		[DispId(1)]
		[Description("Exports the design session as a Renvonix STEP file at the specified filepath")]
		void ExportSTEP([In] string fileName);

		[DispId(2)]
		[Description("Exports the design session as ISO AP203 STEP file at the specified filepath")]
		void ExportAP203([In] string fileName);

		[DispId(3)]
		[Description("Exports the design session as ISO AP214 STEP file at the specified filepath")]
		void ExportAP214([In] string fileName);

		[DispId(4)]
		[Description("Exports the design session as an IGES file at the specified filepath")]
		void ExportIGES([In] string fileName);

		/// <summary>
		/// The version integer selects the SAT format version to write. ExportSAT2 adds a flag that
		/// controls whether color attributes are saved.
		/// </summary>
		[DispId(5)]
		[Description("Exports the design session as an ACIS SAT file at the specified filepath")]
		void ExportSAT([In] string fileName, [In] int version);

		/// <summary>
		/// The three doubles set the tessellation limits for the STL mesh: maximum cell size,
		/// normal deviation and surface deviation. ExportSTL2 uses the user's stored STL
		/// preferences instead.
		/// </summary>
		[DispId(6)]
		[Description("Exports the design session as an STL file at the specified filepath")]
		void ExportSTL([In] string fileName, [In] double maxCellSize, [In] double normalDeviation, [In] double surfaceDeviation);

		[DispId(7)]
		[Description("Export the bill of materials as a .csv file at the specified path. This is an obsolete method.")]
		void ExportBOM([In] string fileName);

		/// <summary>
		/// Regenerates every feature of the design. The boolean chooses a deep regeneration when
		/// true.
		/// </summary>
		[DispId(8)]
		[Description("Regenerate all the features of the design in this session")]
		void RegenerateDesign([In] bool deepRegenerate);

		[DispId(9)]
		[Description("Returns the design properties of the design")]
		IADDesignProperties DesignProperties { get; }

		[DispId(10)]
		[Description("Returns true if the design has errors")]
		bool HasErrors { get; }

		[DispId(11)]
		[Description("Exports the design session as an STL file at the specified filepath using the user's STL preferences")]
		void ExportSTL2([In] string fileName);

		[DispId(12)]
		[Description("Exports the design as an ACIS SAT file at the specified filepath")]
		void ExportSAT2([In] string fileName, [In] int version, [In] bool saveColorAttribute);

		[DispId(13)]
		[Description("Returns a collection of design points for this session")]
		IADDesignPoints DesignPoints {get;}

		[DispId(14)]
		[Description("Returns a collection of design axes for this session")]
		IADDesignAxes DesignAxes {get;}

		[DispId(15)]
		[Description("Returns a collection of design planes for this session")]
		IADDesignPlanes DesignPlanes {get;}

		/// <summary>
		/// This is a method rather than a property because it needs an accuracy setting, and the
		/// returned physical properties depend on that setting.
		/// </summary>
		[DispId(16)]
		[Description("Returns the physical properties of this design")]
		IADPhysicalProperties PhysicalProperties([In] ADAccuracySetting accuracy);

		[DispId(17)]
		[Description("Returns view transformation of this design session")]
		IADTransformation ViewTransform { get;}

		[DispId(18)]
		[Description("Returns Model tolerance")]
		double ModelTolerance { get;}

		/// <summary>
		/// The active configuration can be both read and written. The configurations collection
		/// below lists the values it can take.
		/// </summary>
		[DispId(19)]
		[Description("Gets/sets the Active Configuration for this design session")]
		IADConfiguration ActiveConfiguration {set;get;}

		[DispId(20)]
		[Description("Returns collection of configurations present in this design session")]
		IADConfigurations Configurations {get;}	

		[DispId(21)]
		[Description("Gets all the saved views for this session")]
		IADSavedViews SavedViews {get;}

		/// <summary>
		/// Both points are passed by reference in and out. The method fills them with the
		/// upper-left and bottom-right screen corners of the view instead of returning a value.
		/// </summary>
		[DispId(22)]
		[Description("Returns view extents of this design session, in screen co-ordinates")]
		void ViewExtents([In, Out] ref IAD2DPoint pUpperLeft, [In, Out] ref IAD2DPoint pBottomRight);

		[DispId(23)]
		[Description("Returns true if design has a current active section view.")]
		bool IsSectioning { get; }

		[DispId(24)]
		[Description("Returns IADIGESOptions containing the currently selected IGES options.")]
		IADIGESOptions IGESOptions { get; }
		
		[DispId(25)]
		[Description("Returns an IADPoint with the current location of the camera in this design session")]
		IADPoint CameraPosition { get; }

		[DispId(26)]
		[Description("Gets the current display setting for the minimal circular facets option of the design.")]
		int CircularFacets { get; }

		[DispId(27)]
		[Description("Returns true if the design is in perspective view mode, rather than orthogonal.")]
		bool IsPerspective { get;}

		[DispId(28)]
		[Description("Gets the interface to this design session's selection filter.")]
		IADDesignSelectionFilter SelectionFilter { get; }

		/// <summary>
		/// The two ExportBIP overloads have separate DispIds. A COM type library cannot hold
		/// overloads, so type library export gives the second one a decorated name for late-bound
		/// clients.
		/// </summary>
		[DispId(29)]
		[Description("Exports the design session as a BIP file at the specified filepath")]
		void ExportBIP([In] string fileName);
		
		/// <summary>
		/// Same as the single-argument ExportBIP, but it reads export options from the file at the
		/// given path.
		/// </summary>
		[DispId(30)]
		[Description("Exports the design session as a BIP file at the specified filepath with the options from the specified file.")]
		void ExportBIP([In] string fileName, [In] string optionFilePath);

		/// <summary>
		/// When this is true, the session regenerates automatically after each change. When it is
		/// false, callers must call RegenerateDesign themselves.
		/// </summary>
		[DispId(31)]
		[Description("Determines whether the DesignSession will be automatically regenerated after a change")]
		bool AutoRegenerate {get; set;}

		/// <summary>
		/// ViewTransform is read-only, so this method is the only member here that changes the view
		/// transformation.
		/// </summary>
		[DispId(32)]
		[Description("Sets the view transformation of this design session.")]
		void SetViewTransform(IADTransformation transform);

		/// <summary>
		/// The printability check, prepare, results and post-process methods are all described as
		/// obsolete. They stay declared so that their dispatch identifiers stay stable.
		/// </summary>
		[DispId(33)]
		[Description("Check Printability - obsolete")]
		bool CheckPrintability(bool bCheckStatus); //_AD_OBSOLETE

		[DispId(34)]
		[Description("Prepares printability meshes - obsolete")]
		bool preparePrintabilityChecking(); //_AD_OBSOLETE

		[DispId(35)]
		[Description("Returns the printability check results of this design - obsolete")]
		IADPrintabilityCheckResults PrintabilityCheckResults(); //_AD_OBSOLETE

		[DispId(36)]
		[Description("Prepares printability meshes - obsolete")]
		bool postProcessPrintabilityChecking(); //_AD_OBSOLETE

		[DispId(37)]
		[Description("Returns the AutoBrepImportSummary of this design.")]
		IADAutoBrepImportSummary AutoBrepImportSummary {get;}

		[DispId(38)]
		[Description("Returns a collection of design meshes for this session")]
		IADDesignMeshes DesignMeshes {get;}

		[DispId(39)]
		[Description("Returns the collection of sketches for this design")]
		IADSketches Sketches { get; }

		[DispId(40)]
		[Description("Exports the design session as a Parasolid file at the specified filepath")]
		void ExportParasolid([In] string fileName);

		/// <summary>
		/// Call this before a batch of model edits and match it with StopChanges. The session then
		/// holds change events until StopChanges and sends them as one combined set.
		/// </summary>
		[DispId(41)]
		[Description("Signal to session that you are about to make model changes. This will allow the session to wait until all changes are completed before sending model change events")]
		void StartChanges();

		/// <summary>
		/// Closes the bracket opened by StartChanges. If it is never called, the description
		/// implies that the combined change events are not sent.
		/// </summary>
		[DispId(42)]
		[Description("Signal to session that you have finished changing the model so that it can now send consolidated set of model change events")]
		void StopChanges();

		[DispId(43)]
		[Description("Exports the design session as a OBJ file at the specified filepath")]
		void ExportOBJ([In] string fileName);

		[DispId(44)]
		[Description("Exports the design session as ISO AP242 STEP file at the specified filepath")]
		void ExportAP242([In] string fileName);
	}
}
