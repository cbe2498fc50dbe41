/*
 * Declares a COM automation surface as a set of dual interfaces. The root interface opens, imports
 * and creates sessions, and gives access to repositories, users, teams, agents and material
 * libraries. The session, session-collection, saved-view, scale-feature and screw-constraint
 * interfaces are what that root and its sessions hand out. Nothing here has a body: an
 * implementing class provides the behaviour, which compiled clients reach through the vtable and
 * script clients reach through IDispatch using the DispId numbers. Control enters at the root,
 * which returns sessions, and each session points back through its Root property, so a client can
 * navigate either way. Both collections use the same shape: a default Item at DispId 0, a Count,
 * and enumeration at DispId -4.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Collections;

namespace ValreVo
{
	/// <summary>
	/// The GUID fixes the interface identifier that compiled COM clients bind to. Changing it
	/// breaks clients built against the current layout, and so does renumbering a DispId or
	/// reordering the members of a dual interface, because the vtable follows declaration order.
	/// </summary>
	[System.Runtime.InteropServices.Guid("4C6B6C09-7A65-4E2C-89E8-0A08C1684ECD")]
	[Description("The automation root")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IADRoot
	{
		#region IADRoot : methods

        /// <summary>
        /// Type sits at DispId 1 on the root, the session and the saved view. A client holding an
        /// untyped IDispatch, such as one returned by BindReferenceToObject or BindKeyToItem, can
        /// read it to learn which interface to use.
        /// </summary>
        [DispId(1)]
		ADObjectType Type
		{
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get;
		}

        [DispId(2)]
		IADRepositories Repositories
		{
			[Description("Returns a collection of accessible repositories")]
			get;
		}

		[Description("Returns an interface to the repository identified by name")]
        [DispId(3)]
        IADRepository GetRepositoryByName(
		[In]  string name);

		/// <summary>
		/// Returned as a raw IDispatch rather than a typed interface because the concrete kind
		/// depends on objectType. The caller casts or queries the result to the interface that
		/// matches the ADObjectType it passed.
		/// </summary>
		[Description("Returns Object of specified ADObjectType represented by the repository reference")]
        [DispId(4)]
        [return : MarshalAs(UnmanagedType.IDispatch)] object BindReferenceToObject(
		[In]  string referenceString, 
		[In]  ADObjectType objectType);

		/// <summary>
		/// The plain import methods at DispIds 5 to 7 take only a path. Their Ex counterparts at
		/// DispIds 40 to 42 add flags for applying import options and for opening an editor. Both
		/// sets return the new session.
		/// </summary>
		[Description("Creates a new design or drawing session from contents of input STEP file")]
        [DispId(5)]
        IADSession ImportSTEPFile(
		[In]  string filePath);

		[Description("Creates a new design session from contents of input SAT file")]
        [DispId(6)]
        IADSession ImportSATFile(
		[In]  string filePath);

		[Description("Creates a new design session from contents of input IGES file")]
        [DispId(7)]
        IADSession ImportIGESFile(
		[In]  string filePath);

		/// <summary>
		/// DefaultParameterValue records AD_UNITLESS and true in metadata as the default values for
		/// overridingUnit and maintainProjection. The DXF import at DispId 9 declares the same pair
		/// of defaults.
		/// </summary>
		[Description("Creates a new drawing session from contents of input DWG file")]
        [DispId(8)]
        IADSession ImportDWGFile(
		[In]  string filePath, 
		[DefaultParameterValue(ADUnits.AD_UNITLESS), In]  ADUnits overridingUnit, 
		[In, DefaultParameterValue(true)]  bool maintainProjection);

		[Description("Creates a new drawing session from contents of input DXF file")]
        [DispId(9)]
        IADSession ImportDXFFile(
		[In]  string filePath, 
		[DefaultParameterValue(ADUnits.AD_UNITLESS), In]  ADUnits overridingUnit, 
		[In, DefaultParameterValue(true)]  bool maintainProjection);

        /// <summary>
        /// Every entry in this collection has the same IADSession shape that the import and open
        /// methods return.
        /// </summary>
        [DispId(10)]
        IADSessions Sessions
		{
			[Description("Returns a collection of open design and drawing sessions")]
			get;
		}

		[Description("Terminates the Automation client")]
        [DispId(11)]
        void Terminate();
        

        [DispId(12)]
        IADUser User
		{
			[Description("Returns interface describing user who initiated the client")]
			get;
		}

        [DispId(13)]
        IADTeams Teams
		{
			[Description("Returns a collection of accessible teams")]
			get;
		}

        [DispId(14)]
        IADUsers ListedUsers
		{
			[Description("Returns a collection of users available for collaboration")]
			get;
		}

		[Description("Creates an arbitrary user given a name")]
        [DispId(15)]
        IADUser CreateUser(
		[In]  string name);

		[Description("Returns interface describing existing user identified by name")]
        [DispId(16)]
        IADUser GetUserByName(
		[In]  string name);

		[Description("Creates a new team and automatically adds the owner to it")]
        [DispId(17)]
        IADTeam CreateTeam(
		[In]  string name);

		[Description("Returns interface describing existing team identified by name")]
        [DispId(18)]
        IADTeam GetTeamByName(
		[In]  string name);

		/// <summary>
		/// Recipients arrive as IObjectCollector instances, which a client can build with
		/// NewObjectCollector at DispId 20 before making the call. Users and teams travel in
		/// separate collectors.
		/// </summary>
		[Description("Sends a notification message to a collection of teams and/or users")]
        [DispId(19)]
        void SendMessage(
		[In]  IObjectCollector pUsers, 
		[In]  IObjectCollector pTeams, 
		[In]  string message);

		[Description("Creates a new empty collection object used for building a collection of objects")]
        [DispId(20)]
        IObjectCollector NewObjectCollector();

		[Description("Creates a new permission selector object used for setting access rights to a repository resource")]
        [DispId(21)]
        IPermissionSelector NewPermissionSelector();

		[Description("Creates a new notification selector object used for specifying the notifications associated with a repository resource")]
        [DispId(22)]
        INotificationSelector NewNotificationSelector();

		/// <summary>
		/// Agent properties are set and read as pairs of string name and string value through this
		/// method and GetAgentProperty at DispId 24.
		/// </summary>
		[DispId(23)]
        [Description("")]
        void SetAgentProperty(
		[In]  string name, 
		[In]  string value);

		[DispId(24)]
        [Description("")]
        string GetAgentProperty(
		[In]  string name);

		/// <summary>
		/// The agent arrives as a SAFEARRAY of unsigned bytes (VT_UI1) passed by reference, which
		/// is how the .NET Array parameter crosses into COM. RunAgent at DispId 26 takes a class
		/// name as a plain string.
		/// </summary>
		[DispId(25)]
        [Description("")]
        void RegisterAgent(
        [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]  ref Array pAgentBytes);

		[DispId(26)]
        [Description("")]
        void RunAgent(
		[In]  string className);

		[Description("Determines if a file(specified by its full disk path), is opened from the repository")]
        [DispId(27)]
        bool IsOpenedFromRepository(
		[In]  string filePathOnDisk);

		[Description("Returns the repository reference for a given file(specified by its full disk path),if it exists in the repository")]
        [DispId(28)]
        string GetRepositoryReference(
		[In]  string filePathOnDisk);

		[Description("Opens a Renvonix file from the file system")]
        [DispId(29)]
        IADSession OpenFile(
		[In]  string filePath);

        [DispId(30)]
        string Version
		{
			[Description("Returns the version number of the application")]
			get;
		}

		[Description("Creates an empty part if the isSheetMetal is false else creates an empty sheet metal part")]
        [DispId(31)]
        IADPartSession CreateEmptyPart(
		[In]  string name, 
		[In]  bool isSheetMetal);

		[Description("Creates an empty assembly")]
        [DispId(32)]
        IADAssemblySession CreateEmptyAssembly(
		[In]  string name);

        /// <summary>
        /// Marshaled as IUnknown rather than IDispatch, so the client receives a bare interface
        /// pointer and must query it for the callback-registration interface it expects.
        /// </summary>
        [DispId(33)]
        object EventManager
		{
			[Description("Returns the event manager object used for registering event callbacks")]
			[return: MarshalAs(UnmanagedType.IUnknown)]
			get;
		}

		[Description("Generates an encrypted password from a plain text one")]
        [DispId(34)]
        string EncryptPassword(
		[In]  string plainTextPassword);

		[Description("Creates a new design session from contents of input Open Nurbs file")]
        [DispId(35)]
        IADSession Import3DMFile(
		[In]  string filePath);

		/// <summary>
		/// The file paths travel as a SAFEARRAY of BSTR strings passed by reference, so a script
		/// client passes an array of path strings rather than a single path.
		/// </summary>
		[Description("Creates a new drawing session with the image files as sheets")]
        [DispId(36)]
        IADSession ImportImages(
		[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]  ref Array pFilePaths);

		[Description("Opens a file from the file system when Renvonix's UI is running; this method will show the version status page when constituents are out of date or missing")]
        [DispId(37)]
        void OpenFileWithUI(
		[In]  string filePath);
		
        [DispId(38)]
		string LanguageForResources
		{
			[Description("Returns the language Renvonix currently running on")]
            get;
		}
		
		
		[DispId(39)]
		IADSession TopmostSession
		{
			get;
		}
		
		[Description("Creates a new design or drawing session from contents of the input STEP file.")]
        [DispId(40)]
        IADSession ImportSTEPFileEx(
		[In]  string filePath, 
		[In]  bool applyImportOptions, 
		[In]  bool openEditor);
		
		[Description("Creates a new design session from contents of the input SAT file")]
        [DispId(41)]
        IADSession ImportSATFileEx(
		[In]  string filePath, 
		[In]  bool applyImportOptions, 
		[In]  bool openEditor);
		
		[Description("Creates a new design session from contents of the input IGES file")]
        [DispId(42)]
        IADSession ImportIGESFileEx(
		[In]  string filePath, 
		[In]  bool applyImportOptions, 
		[In]  bool openEditor);
		
        [DispId(43)]
		IADVaultInfo VaultInfo
		{
			[Description("Returns the Vault Information interface.")]
			get;
		}
		
		[Description("Attempt to terminate all running threads")]
        [DispId(44)]
		void TerminateAll();
		
        [DispId(45)]
		IADAddOns RenvonixAddOns
		{
			[Description("Returns the Add On context which is used to perform add on operation by automation.")]
			get;
		}
		
        /// <summary>
        /// A string[] return value is marshaled to COM as a SAFEARRAY of BSTR strings by default.
        /// </summary>
        [DispId(46)]
		string[] InstalledDrawingTemplates
		{
			[Description("Returns an array of the names of installed Drawing Templates.")]
			get;
		}

		/// <summary>
		/// Several later members, this one included, are declared on a single line with no
		/// Description and no [In]. Their by-value string and bool parameters still marshal as
		/// input-only by default.
		/// </summary>
		[DispId(47)] IADDrawingSession CreateEmptyDrawing(string name);
		[DispId(48)] string RestorePackage(string packageFilePath, string restoreDirectoryPath, bool overwrite);

		[Description("Creates a new design session from contents of input non-native 3D file")]
        [DispId(49)]
        IADSession ImportNonNative3DFile(
		[In]  string filePath, 
		[In]  ADUnits unitCodeForMeshFile);
		
		[Description("Checks whether input file is mesh type or not")]
        [DispId(50)]
        bool IsMeshTypeFile(
		[In]  string filePath);

		/// <summary>
		/// The method itself returns nothing; every result comes back through out parameters, which
		/// COM exposes as [out] pointers. The caller reads the GUID string and the three collectors
		/// after the call returns.
		/// </summary>
		[Description("Get the item GUID and constituent information (GUIDs, names and relative file paths) for the file specified in the path.")]
        [DispId(51)]
        void GetGuidAndConstituentInformation(
		string filePath, 
		out string guid, 
		out IObjectCollector constituentGuids, 
		out IObjectCollector constituentNames, 
		out IObjectCollector constituentRelativeFilePaths);

		/// <summary>
		/// Follows the same out-parameter pattern as DispId 51, with collectors for absolute and
		/// relative TP locations in place of relative file paths.
		/// </summary>
		[Description("Get the item GUID and TP constituents data (GUIDs, names and relative file paths) for the file specified in the path.")]
        [DispId(52)]
        void GetGuidAndTPConstituentsData(
		string filePath, 
		out string guid, 
		out IObjectCollector constituentGuids, 
		out IObjectCollector constituentNames, 
		out IObjectCollector constituentAbsoluteTPLocations, 
		out IObjectCollector constituentRelativeTPLocations);

		[DispId(53)] IADGlobalParameterSession CreateEmptyGlobalParameters(string name);

		/// <summary>
		/// OpenFileEx, CreateEmptyPartEx, CreateEmptyAssemblyEx and the two one-line Ex
		/// declarations after them repeat earlier members with an added openEditor flag. The
		/// earlier members keep their original DispIds alongside them.
		/// </summary>
		[Description("Opens a Renvonix file from the file system")]
        [DispId(54)]
        IADSession OpenFileEx(
		[In]  string filePath, 
		[In]  bool openEditor);

		[Description("Creates an empty part if the isSheetMetal is false else creates an empty sheet metal part")]
        [DispId(55)]
        IADPartSession CreateEmptyPartEx(
		[In]  string name, 
		[In]  bool isSheetMetal, 
		[In]  bool openEditor);

		[Description("Creates an empty assembly")]
        [DispId(56)]
        IADAssemblySession CreateEmptyAssemblyEx(
		[In]  string name, 
		[In]  bool openEditor);

		[DispId(57)] IADDrawingSession CreateEmptyDrawingEx(string name, [In] bool openEditor);
		[DispId(58)] IADGlobalParameterSession CreateEmptyGlobalParametersEx(string name, [In] bool openEditor);

        [DispId(59)]
        IADMaterials Materials
		{
			[Description("Returns a collection of materials in the material library.")]
			get;
		}

        [DispId(60)]
        IADMaterialLibraries MaterialLibraries
		{
			[Description("Returns a collection of libraries in the material library.")]
			get;
		}

		/// <summary>
		/// This member and removeMaterialLibrary keep their lower-case names, and COM clients see
		/// both names exactly as declared.
		/// </summary>
		[Description("Create a New Material Library")]
        [DispId(61)]
        IADMaterialLibrary createMaterialLibrary(
		string name);

		[Description("Remove Material Library")]
        [DispId(62)]
        void removeMaterialLibrary(
		string name);
		
        [DispId(63)]
        string AppTitle
		{
			[Description("Returns the title of the licensed product")]
			get;
		}

		#endregion
	}

	/// <summary>
	/// A read-only description of one saved camera setup belonging to a design session:
	/// orientation, camera and target positions, up vector, clipping distances and projection
	/// settings. GetExtents is the only method; every other member is a getter.
	/// </summary>
	[System.Runtime.InteropServices.Guid("360D4250-1EB7-4784-AAA3-4310624A47C0")]
	[Description("IADSavedView interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IADSavedView
	{
		#region IADSavedView : methods

        [DispId(1)]
		ADObjectType Type
		{
			[Description("Gets the type of this object")]
			get;
		}

        [DispId(2)]
		string Name
		{
			[Description("Gets the name of this Saved view")]
			get;
		}

        [DispId(3)]
		IADDesignSession DesignSession
		{
			[Description("Gets the design session for this saved view")]
			get;
		}

        [DispId(4)]
		IADTransformation Orientation
		{
			[Description("Gets the orientation of this view")]
			get;
		}

		/// <summary>
		/// Both points are passed [In, Out] by reference. The caller supplies point variables and
		/// reads the extents back from the same variables once the call returns.
		/// </summary>
		[Description("Gets the extents of the view, in screen co-ordinates")]
        [DispId(5)]
        void GetExtents(
		[In, Out]  ref IAD2DPoint pUpperLeft, 
		[In, Out]  ref IAD2DPoint pBottomRight);

		
        [DispId(6)]
		IADPoint CameraPosition
		{
			[Description("Returns position of the camera for this view, in world coordinate system.")]
			get;
		}
		
        [DispId(7)]
		IADPoint TargetPosition
		{
			[Description("Returns position of the target that is being looked at by the camera.")]
			get;
		}
		
        [DispId(8)]
		double NearClippingDistanceFromCamera
		{
			[Description("Returns distance of near clipping plane of view frustrum from camera")]
			get;
		}
		
        [DispId(9)]
		double FarClippingDistanceFromCamera
		{
			[Description("Returns distance of far clipping plane of view frustrum from camera")]
			get;
		}
		
        [DispId(10)]
		bool IsPerspective
		{
			[Description("Returns true if projection is set to perspective for this view.")]
			get;
		}
		
        /// <summary>
        /// The scale is screen pixels per model unit. For example, at a factor of 2 a 50-unit edge
        /// spans 100 pixels. FieldOfView covers the perspective case, which IsPerspective reports.
        /// </summary>
        [DispId(11)]
		double OrthographicScaleFactor
		{
			[Description("Returns the scale factor for the orthographic projection. Scale factor is the ratio of screen pixels/model units.")]
			get;
		}
		
        [DispId(12)]
		double FieldOfView
		{
			[Description("Returns field of view angle for perspective projection.")]
			get;
		}
		
        [DispId(13)]
		IADPoint UpVector
		{
			[Description("Returns up vector of the target that is being looked at by the camera.")]
			get;
		}

		#endregion
	}

	/// <summary>
	/// A collection of saved views with the same collection shape as IADSessions.
	/// </summary>
	[System.Runtime.InteropServices.Guid("033A1513-0507-45db-AD4C-B652B003215B")]
	[Description("IADSavedViews interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IADSavedViews
	{
		#region IADSavedViews : methods

		/// <summary>
		/// DispId -4 is the standard DISPID_NEWENUM, which For Each in script and Visual Basic
		/// clients uses to obtain the enumerator.
		/// </summary>
		[Description("Returns an enumerator for the collection")]
        [DispId(-4)]
        System.Collections.IEnumerator GetEnumerator();

		/// <summary>
		/// DispId 0 makes Item the default member, so a client can write views(name) or views(i).
		/// The object parameter carries either a name string or an index as a VARIANT.
		/// </summary>
		[Description("Given a view's name or index, returns the saved view")]
        [DispId(0)]
        IADSavedView Item(
		object index);

        [DispId(1)]
        int Count
		{
			[Description("Gets count of saved views in this collection")]
			get;
		}

        [DispId(2)]
        DIEnum Enum
		{
			[Description("Returns an enumerator for the collection")]
			get;
		}

		#endregion
	}

	/// <summary>
	/// Inherits IADPartFeature, so a scale feature can also be handled as a general part feature.
	/// The DispIds declared here start again at 1.
	/// </summary>
	[System.Runtime.InteropServices.Guid("A03FE8A6-750D-4c1d-8818-D1EB0C41A657")]
	[Description("IADScaleFeature interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IADScaleFeature : IADPartFeature
	{
		#region IADScaleFeature : methods

        [DispId(1)]
        bool ScaleAboutCenteroid
		{
			[Description("Returns if scaled about the centeroid. If false, it means that it was scaled about Origin")]
			get;
		}

        [DispId(2)]
        bool IsUniformScaling
		{
			[Description("Returns whether Uniform Scaling was chosen or not")]
			get;
		}
		
		
        /// <summary>
        /// Each of the factor getters returns its parameter only if that parameter exists, so a
        /// caller should check the result before using it.
        /// </summary>
        [DispId(3)]
		IADParameter UniformScaleFactor
		{
			[Description("Returns Parameter of UniformScaleFactor if it exists")]
			get;
		}
		
        [DispId(4)]
		IADParameter UniformScaleFactorX
		{
			[Description("Returns Parameter of UniformScaleFactorX if it exists")]
			get;
		}
		
        [DispId(5)]
		IADParameter UniformScaleFactorY
		{
			[Description("Returns Parameter of UniformScaleFactorY if it exists")]
			get;
		}
		
        [DispId(6)]
		IADParameter UniformScaleFactorZ
		{
			[Description("Returns Parameter of UniformScaleFactorZ if it exists")]
			get;
		}

		#endregion
	}

	/// <summary>
	/// Extends IADAssemblyConstraint with a pitch that is exposed as an IADParameter rather than as
	/// a raw number.
	/// </summary>
	[System.Runtime.InteropServices.Guid("EE56C2FB-66C3-4240-87AA-FFC19B0CC736")]
	[Description("IADScrewConstraint interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IADScrewConstraint : IADAssemblyConstraint
	{
		#region IADScrewConstraint : methods

        [DispId(1)]
		IADParameter Pitch
		{
			[Description("Gets the Pitch Parameter")]
			get;
		}

		#endregion
	}

	/// <summary>
	/// The common session contract returned by the import, open and session-collection members of
	/// the root. SessionType tells which kind of session a given instance is.
	/// </summary>
	[System.Runtime.InteropServices.Guid("6AFF3B68-FA68-458a-BF05-FD5A5101F6EC")]
	[Description("IADSession interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IADSession
	{
		#region IADSession : methods

        [DispId(1)]
		ADObjectType Type
		{
			[Description("Returns a pre-defined constant that identifies the type of this object")]
			get;
		}

        [DispId(2)]
		string Name
		{
			[Description("Returns this session's name")]
			get;
		}

        [DispId(3)]
		ADObjectSubType SessionType
		{
			[Description("Returns a pre-defined constant that identifies whether this session is a part or assembly or drawing session")]
			get;
		}

        [DispId(4)]
		IADRoot Root
		{
			[Description("Returns the automation root")]
			get;
		}
		
		/// <summary>
		/// pDestination is a VARIANT passed by reference, so it can hold either a folder path
		/// string or a dispatch pointer to a repository folder.
		/// </summary>
		[Description("Saves the session creating a new item with the given name; the destination can be a windows folder-path string or a dispatch interface to a repository folder")]
        [DispId(5)]
		void SaveAs(
		[In]  ref object pDestination, 
		[In]  string itemName);
		
		[Description("Saves modified session and sub-sessions, if any, to their original folder locations. Any sub-sessions that are being saved for the first time will get saved to this session’s folder location. Use SaveNew if this session is being saved for the first time")]
        [DispId(6)]
		void Save();
		
		/// <summary>
		/// saveSession is an optional parameter that defaults to false, so calling Close with no
		/// argument closes the session without saving it.
		/// </summary>
		[Description("Closes the session and saves the modified session and sub-sessions, if any, to their original folder locations, if the saveSession flag is set to true. Use SaveNew or SaveAs if this session is being saved for the first time")]
        [DispId(7)]
        void Close([In] bool saveSession = false);

        [DispId(8)]
		string Identifier
		{
			[Description("Returns the session's unique identifier")]
			get;
		}

        [DispId(9)]
		IADParameters Parameters
		{
			[Description("Returns a collection of parameters for this session")]
			get;
		}

        [DispId(10)]
		IADGeometryFactory GeometryFactory
		{
			[Description("Returns the Geometry Factory.")]
			get;
		}
		
		/// <summary>
		/// The key is a byte SAFEARRAY, and objectType tells the implementation which kind of item
		/// to bind. The result is a raw IDispatch that the caller casts to the matching interface.
		/// </summary>
		[Description("Given a Persistent Key, returns the corresponding Occurrence/Topology element")]
        [DispId(11)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object BindKeyToItem(
		[In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]  ref Array pKey, 
		[In]  ADObjectType objectType);
		
        [DispId(12)]
		IObjectCollector SelectedObjects
		{
			[Description("Returns all selected entities in the session's browser as a collection of target proxies; applies only when session is being edited in GUI")]
			get;
		}
		
        [DispId(13)]
		bool IsGUIVisible
		{
			[Description("Returns True if the GUI for this session is visible")]
			get;
		}
		
		[Description("Saves modified session and any sub-sessions, if any, to their original folder locations. The input pDestination (IADFolder or windows folder path string) is used if session and/or any of its sub-sessions are being saved for the first time")]
        [DispId(14)]
		void SaveNew(
		[In]  ref object pDestination);
		
        [DispId(15)]
		object PreviewSnapshot
		{
			[Description("Returns a OLE picture object containing the preview snapshot bitmap for the session")]
			[return: MarshalAs(UnmanagedType.IUnknown)]
			get;
		}
		
		[Description("Selects all objects passed in pEntities. Supported object types are IADOccurrence, IADTargetProxy, IADAssemblyConstraint, IADSketch, IAD3DSketch and all topological and design geometry objects. To deselect pass an empty IObjectCollector or NULL.")]
        [DispId(16)]
		void Select(
		[In]  IObjectCollector pEntities);
		
		/// <summary>
		/// ptarget is marshaled as IDispatch, so any automation object can be passed as the target
		/// alongside its occurrence.
		/// </summary>
		[Description("Creates a new TargetProxy for the given target and the occurrence")]
        [DispId(17)]
		IADTargetProxy NewTargetProxy(
		[In]  IADOccurrence poccurrence, 
		[In, MarshalAs(UnmanagedType.IDispatch)]  object ptarget);
		
		[Description("Highlights the object in the canvas. Supported object types are IADOccurrence, IADTargetProxy, IADAssemblyConstraint, IADSketch, IAD3DSketch and all topological objects and design geometry objects. To deselect pass a null value for pTarget.")]
        [DispId(18)]
		void Highlight(
		[In, MarshalAs(UnmanagedType.IDispatch)]  object pTarget);
		
		[Description("Saves the snapshot of the graphic canvas for current view in the session, at the given location and of the given size.")]
        [DispId(19)]
		void SaveCurrentViewSnapshot(
		[In]  string fullImagePath, 
		[In]  int width, 
		[In]  int height, 
		[In]  bool bUseCanvasAspectRatio = true, 
		[In]  bool bUseCanvasWidthAndHeight = false);

		/// <summary>
		/// lastSelectedPoint is passed in and out by reference, which gives the caller a second
		/// result beside the returned collector.
		/// </summary>
		[Description("Returns all selected entities in the session's browser as a collection of target proxies and last selected point; applies only when session is being edited in GUI")]
        [DispId(20)]
        IObjectCollector SelectedObjectsEx(
		[In, Out]  ref IADPoint lastSelectedPoint);

		[Description("Saves a copy of the session and all sub-sessions to the directory indicated by the destination parameter.")]
        [DispId(21)]
        void SaveAll(
		[In]  string destination);
		
		/// <summary>
		/// Because the value changes when changes are saved, comparing two reads tells a client
		/// whether a save happened between them.
		/// </summary>
		[Description("Returns time stamp of this session; the time stamp changes when changes are saved to the session.")]
        [DispId(22)]
		int TimeStamp 
		{ 
			get; 
		}
		
		[Description("Returns the location on disk of where the file was last saved.   If unsaved, returns null.")]
        [DispId(23)]
		string FilePath 
		{ 
			get; 
		}
		
		[DispId(24)]
		void CreatePackage(string filePath);
        
		/// <summary>
		/// The paths arrive inside an IObjectCollector rather than an array, the same container
		/// type used for selections.
		/// </summary>
		[Description("Returns file path strings for other Design files that are referenced by this session.")]
        [DispId(25)]
		IObjectCollector ConstituentFilePaths
		{
			get;
		}
		
		[Description("Captures the canvas image displayed for this session and silently saves it as the file snapshot property.")]
        [DispId(26)]
		void UpdatePreviewSnaphot(
		bool overwriteExistingSnapshot);
		#endregion
	}

	/// <summary>
	/// A collection of open sessions with the same shape as IADSavedViews: a default Item at DispId
	/// 0, a Count at DispId 1, and enumeration at DispId -4.
	/// </summary>
	[System.Runtime.InteropServices.Guid("A48FDDED-77AB-433f-9764-16EAF0B88FEE")]
	[Description("IADSessions Interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IADSessions
	{
		#region IADSessions : methods

		[Description("Returns an enumerator for the collection")]
        [DispId(-4)]
        System.Collections.IEnumerator GetEnumerator();

		/// <summary>
		/// index is a VARIANT, so a script client can pass either a session name or a numeric
		/// position.
		/// </summary>
		[Description("Given a numerical name or index, into the collection, returns the corresponding session")]
        [DispId(0)]
        IADSession Item(
		object index);

        [DispId(1)]
        int Count
		{
			[Description("Returns the number of sessions in this collection")]
			get;
		}

        [DispId(2)]
        DIEnum Enum
		{
			[Description("Returns an enumerator for the collection")]
			get;
		}

		#endregion
	}
}
