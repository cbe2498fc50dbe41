/*
 * Declares COM-visible dual interfaces for a solid-modelling object model: loft and offset-face
 * features, topology loops and lumps with their collections, mate constraints, a material library
 * hierarchy, and assembly occurrences. Each interface fixes a Guid (its IID) and DispId values,
 * which are what early-bound and script clients bind to. Collections share one shape:
 * GetEnumerator at DispId -4, Item at DispId 0, then Count and Enum. Navigation runs both ways,
 * from a loop or lump up to its body and session and down to its edges, faces and shells. In an
 * occurrence tree, parents, children and the root each expose transforms and sessions.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
    /// <summary>
    /// The Guid is the interface's IID and InterfaceIsDual exposes both a vtable and IDispatch, so
    /// early-bound clients depend on member declaration order and late-bound clients on the DispId
    /// numbers. Reordering members, renumbering ids or changing the Guid breaks clients that were
    /// built against the current layout.
    /// </summary>
    [ComVisible(true)]
    [Guid("D98B366E-BDFE-413a-B8EE-98C3D438E759")]
    [Description("IADLoftFeature interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADLoftFeature : IADPartFeature
    {
        /// <summary>
        /// DispIds 1 to 9 are properties and 10 to 12 are methods; a new member needs an unused id.
        /// </summary>
        [DispId(1)]
        bool IsCutout
        {
            [Description("Returns True if sweep feature is a cutout")]
            get;
        }

        /// <summary>
        /// Returned through IObjectCollector rather than a typed collection, so callers must check
        /// each element's type before they use it.
        /// </summary>
        [DispId(2)]
        IObjectCollector CrossSections
        {
            [Description("Returns the path sketch used to create sweep feature")]
            get;
        }

        [DispId(3)]
        bool IsUsingGuideCurves
        {
            [Description("Returns True if sweep feature is a cutout")]
            get;
        }

        /// <summary>
        /// Is meaningful only alongside IsUsingGuideCurves and GuideCurves; the enum value itself
        /// says nothing about whether guide curves exist.
        /// </summary>
        [DispId(4)]
        ADLoftGuideType GuideCurveType
        {
            [Description("Returns True if sweep feature is a cutout")]
            get;
        }

        [DispId(5)]
        IObjectCollector GuideCurves
        {
            [Description("Returns the path sketch used to create sweep feature")]
            get;
        }

        [DispId(6)]
        bool IsMinimizeTwist
        {
            [Description("Returns True if sweep feature is a cutout")]
            get;
        }

        [DispId(7)]
        bool IsMinimizeCurvature
        {
            [Description("Returns True if sweep feature is a cutout")]
            get;
        }

        [DispId(8)]
        bool IsSimplifySurface
        {
            [Description("Returns True if sweep feature is a cutout")]
            get;
        }

        [DispId(9)]
        bool IsConnectEnds
        {
            [Description("Returns True if sweep feature is a cutout")]
            get;
        }

        /// <summary>
        /// Takes the cross section as an object, which marshals as a VARIANT, and the two getters
        /// below take it the same way. Callers check this flag before reading magnitude or angle,
        /// because the interface gives no sentinel for an unspecified tangent.
        /// </summary>
        [DispId(10)]
        bool IsTangentSpecified(object crossSection);

        [DispId(11)]
        double GetTangentMagnitude(object crossSection);

        [DispId(12)]
        double GetTangentAngle(object crossSection);

    }
    /// <summary>
    /// Exposes a face boundary loop with links upward (part, body, face) and downward (edges,
    /// coedges). The ids run 1, 2, 4 and on, so the number for each member must be kept exactly as
    /// declared.
    /// </summary>
    [ComVisible(true)]
    [Guid("6005509B-2EA0-4ae6-BAB2-98B94EE6C69E")]
    [Description("IADLoop interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADLoop
    {
        [DispId(1)]
        ADObjectType Type
        {
            [Description("Returns a pre-defined constant that identifies the type of this object")]
            get;
        }

        [DispId(2)]
        ADTopologyType TopologyType
        {
            [Description("Returns a pre-defined constant that identifies the topology type of this object")]
            get;
        }

        /// <summary>
        /// The session comes back through IADPartSession, so a loop is only reachable within a part
        /// context.
        /// </summary>
        [DispId(4)]
        IADPartSession Part
        {
            [Description("Get the part session owning the loop")]
            get;
        }

        [DispId(5)]
        IADBody Body
        {
            [Description("Get owning body")]
            get;
        }

        [DispId(6)]
        IADFace Face
        {
            [Description("Get owning Face")]
            get;
        }

        [DispId(7)]
        IADEdges Edges
        {
            [Description("Get all Edges in a Loop")]
            get;
        }

        [DispId(8)]
        IADCoedges Coedges
        {
            [Description("Get all Co-edges in a Loop")]
            get;
        }

        /// <summary>
        /// Tells the outer boundary of the owning face from inner boundaries such as holes.
        /// </summary>
        [DispId(9)]
        bool IsOuter
        {
            [Description("Returns true if this loop is an outer loop")]
            get;
        }

    }
    /// <summary>
    /// Follows the shared collection pattern. Late-bound clients reach Item by default because its
    /// DispId is 0, so loops(i) resolves to Item(i).
    /// </summary>
    [ComVisible(true)]
    [Guid("0668C416-5187-45d0-A59A-16635BFA280E")]
    [Description("IADLoops interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADLoops
    {
        /// <summary>
        /// DispId -4 is the standard id for a new enumerator, which lets For Each in scripting
        /// clients walk the collection through GetEnumerator.
        /// </summary>
        [DispId(-4)]
        [Description("Returns an enumerator for the collection")]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// Unlike the material and occurrence collections, this Item takes an int, so lookup by
        /// name is not possible here.
        /// </summary>
        [DispId(0)]
        [Description("Given a numerical index into the collection, returns the corresponding Loop")]
        IADLoop Item(int index);

        [DispId(1)]
        int Count
        {
            [Description("Returns the number of Loops in this collection")]
            get;
        }

        /// <summary>
        /// Offers a second route to enumeration through the DIEnum type, alongside the standard
        /// GetEnumerator.
        /// </summary>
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
    /// <summary>
    /// Sits between body and shells in the topology. It exposes faces and edges directly, so
    /// callers can skip the walk through shells when they only need those.
    /// </summary>
    [ComVisible(true)]
    [Guid("52D91049-1BA5-4243-96DF-C13AC01DCBE5")]
    [Description("IADLump interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADLump
    {
        [DispId(1)]
        ADObjectType Type
        {
            [Description("Returns a pre-defined constant that identifies the type of this object")]
            get;
        }

        [DispId(2)]
        ADTopologyType TopologyType
        {
            [Description("Returns a pre-defined constant that identifies the topology type of this object")]
            get;
        }

        [DispId(4)]
        IADPartSession Part
        {
            [Description("Get the part session owning the lump")]
            get;
        }

        [DispId(5)]
        IADBody Body
        {
            [Description("Get owning body")]
            get;
        }

        /// <summary>
        /// Returns the shells that make up this lump; the faces and edges below can be read without
        /// going through them.
        /// </summary>
        [DispId(6)]
        IADShells Shells
        {
            [Description("Get all Shells in a Lump")]
            get;
        }

        [DispId(7)]
        IADFaces Faces
        {
            [Description("Get all Faces in a Lump")]
            get;
        }

        [DispId(8)]
        IADEdges Edges
        {
            [Description("Get all Edges in a Lump")]
            get;
        }

    }
    /// <summary>
    /// Uses the same shape as IADLoops: an int-indexed Item at DispId 0 and an enumerator at DispId
    /// -4.
    /// </summary>
    [ComVisible(true)]
    [Guid("5BA35EB8-63B6-4529-979C-483921B3D006")]
    [Description("IADLumps interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADLumps
    {
        [DispId(-4)]
        [Description("Returns an enumerator for the collection")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(0)]
        [Description("Given a numerical index into the collection, returns the corresponding Lump")]
        IADLump Item(int index);

        [DispId(1)]
        int Count
        {
            [Description("Returns the number of Lumps in this collection")]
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
    /// <summary>
    /// Extends IADAssemblyConstraint with offset parameters; the mate's other members are on the
    /// base interface.
    /// </summary>
    [ComVisible(true)]
    [Guid("038F4CB1-F2D1-4e0f-B986-7EDA437B138C")]
    [Description("IADMateConstraint interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADMateConstraint : IADAssemblyConstraint
    {
        [DispId(1)]
        IADParameter Offset
        {
            [Description("Returns the Offset upto which the two selected items are mated")]
            get;
        }

        /// <summary>
        /// The descriptions say maximum and minimum exist only in some cases, so callers handle a
        /// missing parameter before they dereference it.
        /// </summary>
        [DispId(2)]
        IADParameter MaximumOffset
        {
            [Description("Gets Maximum Offset Parameter if exists")]
            get;
        }

        [DispId(3)]
        IADParameter MinimumOffset
        {
            [Description("Gets Minimum Offset Parameter if exists")]
            get;
        }

    }
    /// <summary>
    /// Exposes a material with a fixed Name and Density, plus a keyed lookup for other properties.
    /// </summary>
    [ComVisible(true)]
    [Guid("8D869325-2CE7-40D7-AC37-F78319B3B19D")]
    [Description("IADMaterial interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADMaterial
    {
        [DispId(1)]
        ADObjectType Type
        {
            [Description("Returns a pre-defined constant that identifies the type of this object")]
            get;
        }

        [DispId(2)]
        IADRoot Root
        {
            [Description("Returns the automation root")]
            get;
        }

        [DispId(3)]
        string Name
        {
            [Description("Returns the material's name")]
            get;
        }

        [DispId(4)]
        double Density
        {
            [Description("Returns the density of the material")]
            get;
        }

        /// <summary>
        /// Reads one property chosen by an ADMaterialPropertyKey value and returns it as a double,
        /// so every property read this way is numeric.
        /// </summary>
        [DispId(5)]
        [Description("Get material property value")]
        double getMaterialPropertyValue(ADMaterialPropertyKey materialAPIPropertyKey);
    }
    /// <summary>
    /// The top of the material hierarchy: libraries hold folders and materials, and folders nest
    /// further folders and materials.
    /// </summary>
    [ComVisible(true)]
    [Guid("A9BCD13D-C427-48A4-841B-98B49088C61B")]
    [Description("IADMaterialLibraries interface.")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADMaterialLibraries
    {
        [DispId(-4)]
        [Description("Returns an enumerator for the collection.")]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// Item takes an object, which marshals as a VARIANT, so the index type is decided by the
        /// implementation and not by this signature.
        /// </summary>
        [DispId(0)]
        [Description("Given a numerical index into the collection, returns the corresponding library.")]
        IADMaterialLibrary Item(object index);

        [DispId(1)]
        int Count
        {
            [Description("Returns the number of libraries in this collection.")]
            get;
        }

        [DispId(2)]
        DIEnum Enum
        {
            [Description("Returns an enumerator for the collection.")]
            get;
        }

    }
    /// <summary>
    /// The library members use DispIds 1 to 3 and then 59 to 62. The gap is harmless in COM, but
    /// the listed numbers must stay exactly as declared.
    /// </summary>
    [ComVisible(true)]
    [Guid("A33BBD43-0DCB-4FB9-A336-927F4BCAD4DE")]
    [Description("IADMaterialLibrary interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADMaterialLibrary
    {
        [DispId(1)]
        ADObjectType Type
        {
            [Description("Returns a pre-defined constant that identifies the type of this object")]
            get;
        }

        [DispId(2)]
        IADRoot Root
        {
            [Description("Returns the automation root")]
            get;
        }

        [DispId(3)]
        string Name
        {
            [Description("Returns the library's name")]
            get;
        }

        /// <summary>
        /// Folders and Materials are separate collections, and nothing in this signature says
        /// whether Materials also covers the folders' contents.
        /// </summary>
        [DispId(59)]
        IADMaterialLibraryFolders Folders
        {
            [Description("Returns a collection of folders in the material library.")]
            get;
        }

        /// <summary>
        /// Creates a folder by name and returns it, so the caller can add materials or subfolders
        /// to it straight away.
        /// </summary>
        [DispId(60)]
        [Description("Create a New Folder")]
        IADMaterialLibraryFolder createFolder(string folderName);

        [DispId(61)]
        [Description("Create a New Material")]
        IADMaterial createMaterial(string materialName);

        [DispId(62)]
        IADMaterials Materials
        {
            [Description("Returns a collection of materials in the library.")]
            get;
        }

    }
    /// <summary>
    /// Mirrors IADMaterialLibrary, so a tree of any depth is built by calling createSubFolder on
    /// each returned folder.
    /// </summary>
    [ComVisible(true)]
    [Guid("48DE661E-6CD8-4855-A5BE-00599E7634FD")]
    [Description("IADMaterialLibraryFolder interface.")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADMaterialLibraryFolder
    {
        [DispId(1)]
        ADObjectType Type
        {
            [Description("Returns a pre-defined constant that identifies the type of this object")]
            get;
        }

        [DispId(2)]
        IADRoot Root
        {
            [Description("Returns the automation root")]
            get;
        }

        [DispId(3)]
        string Name
        {
            [Description("Returns the folders's name")]
            get;
        }

        [DispId(59)]
        IADMaterials Materials
        {
            [Description("Returns a collection of materials in the folder.")]
            get;
        }

        /// <summary>
        /// Returns the new subfolder. It then appears through SubFolders, the same way the
        /// library's createFolder result appears through Folders.
        /// </summary>
        [DispId(60)]
        [Description("Create a New Sub Folder")]
        IADMaterialLibraryFolder createSubFolder(string folderName);

        [DispId(61)]
        [Description("Create a New Material")]
        IADMaterial createMaterial(string materialName);

        [DispId(62)]
        IADMaterialLibraryFolders SubFolders
        {
            [Description("Returns a collection of sub folders.")]
            get;
        }

    }
    /// <summary>
    /// Item takes an object index, as in the other material collections.
    /// </summary>
    [ComVisible(true)]
    [Guid("BC14B812-A78E-441A-AD11-344B747A02A4")]
    [Description("IADMaterialLibraryFolders interface.")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADMaterialLibraryFolders
    {
        [DispId(-4)]
        [Description("Returns an enumerator for the collection.")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(0)]
        [Description("Given a numerical index into the collection, returns the corresponding folder.")]
        IADMaterialLibraryFolder Item(object index);

        [DispId(1)]
        int Count
        {
            [Description("Returns the number of folders in this collection.")]
            get;
        }

        [DispId(2)]
        DIEnum Enum
        {
            [Description("Returns an enumerator for the collection.")]
            get;
        }

    }
    /// <summary>
    /// This one collection type is returned both by a library's Materials and by a folder's
    /// Materials.
    /// </summary>
    [ComVisible(true)]
    [Guid("BD7228F5-496A-47E1-AFA7-D2B8DE14C2AE")]
    [Description("IADMaterials interface.")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADMaterials
    {
        [DispId(-4)]
        [Description("Returns an enumerator for the collection.")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(0)]
        [Description("Given a numerical index into the collection, returns the corresponding material.")]
        IADMaterial Item(object index);

        [DispId(1)]
        int Count
        {
            [Description("Returns the number of materials in this collection.")]
            get;
        }

        [DispId(2)]
        DIEnum Enum
        {
            [Description("Returns an enumerator for the collection.")]
            get;
        }

    }
    /// <summary>
    /// Represents one node in an assembly tree. It has links to its parent, its children and the
    /// root, transforms relative to the parent and to the root assembly, display state, and meshes
    /// of a sectioned body.
    /// </summary>
    [ComVisible(true)]
    [Guid("D4D44F26-50E3-4d92-895C-859F09D20D84")]
    [Description("IADOccurrence interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADOccurrence
    {
        [DispId(1)]
        ADObjectType Type
        {
            [Description("Returns a pre-defined constant that identifies the type of this object")]
            get;
        }

        [DispId(2)]
        string Name
        {
            [Description("Returns the Renvonix Occurrence's name")]
            get;
        }

        /// <summary>
        /// Color, Transparency and Reflectivity are plain ints with setters. This interface sets no
        /// range or packing for them.
        /// </summary>
        [DispId(3)]
        int Color
        {
            [Description("Gets/Sets the Occurrence's Color")]
            get;
            set;
        }

        [DispId(4)]
        int Transparency
        {
            [Description("Gets/Sets the Occurrence's Transparency")]
            get;
            set;
        }

        [DispId(5)]
        int Reflectivity
        {
            [Description("Gets/Sets the Occurrence's Reflectivity")]
            get;
            set;
        }

        /// <summary>
        /// Path, ParentOccurrence, RootOccurrence and NestLevel all describe where this occurrence
        /// sits in the tree.
        /// </summary>
        [DispId(6)]
        IADAssemblyPath Path
        {
            [Description("Gets Path of Occurrence")]
            get;
        }
        [DispId(7)]
        IADOccurrences Occurrences
        {
            [Description("Returns child Occurrences")]
            get;
        }
        [DispId(8)]
        IADOccurrence ParentOccurrence
        {
            [Description("Returns Parent Occurrence")]
            get;
        }

        /// <summary>
        /// Counts how deep this occurrence sits below the root.
        /// </summary>
        [DispId(9)]
        int NestLevel
        {
            [Description("Gets NestLevel of this Occurrence")]
            get;
        }

        /// <summary>
        /// Counts leaf nodes in the whole subtree, not just direct children, so it can differ from
        /// Occurrences.Count.
        /// </summary>
        [DispId(10)]
        int TotalLeafNodes
        {
            [Description("Gets total number of leaf nodes under this Occurrence")]
            get;
        }

        /// <summary>
        /// WorldTransform is relative to the root assembly and LocalTransform to the immediate
        /// parent. For a child of the root the two describe the same frame, and deeper down the
        /// world transform also folds in every ancestor's local transform.
        /// </summary>
        [DispId(11)]
        IADTransformation WorldTransform
        {
            [Description("Returns world transformation of this Occurrence that is relative to the root assembly")]
            get;
        }

        [DispId(12)]
        IADTransformation LocalTransform
        {
            [Description("Returns local transformation of this Occurrence that is relative to its immediate parent")]
            get;
        }

        /// <summary>
        /// Applies the given transform to this occurrence, and the [In] marks the argument as input
        /// only.
        /// </summary>
        [DispId(13)]
        [Description("Applies input transformation on this Occurrence")]
        void ApplyTransform([In] IADTransformation pTransform);

        [DispId(14)]
        IADOccurrence RootOccurrence
        {
            [Description("Returns Root Occurrence")]
            get;
        }

        [DispId(15)]
        IADDesignSession DesignSession
        {
            [Description("Returns session of Occurrence")]
            get;
        }

        [DispId(16)]
        bool IsAnchored
        {
            [Description("Gets/Sets the Anchored property of this Occurrence")]
            get;
            set;
        }

        [DispId(17)]
        bool IsHidden
        {
            [Description("Gets/Sets the hidden property of this Occurrence")]
            get;
            set;
        }

        /// <summary>
        /// Writes the two corners of an axis-aligned bounding box to the out parameters, the lower
        /// one with minimum coordinates and the upper one with maximum coordinates.
        /// </summary>
        [DispId(18)]
        [Description("Returns Range Box that denotes the max/min of a 3D box for this Occurrence")]
        void GetExtents(out IADPoint ppLower, out IADPoint ppUpper);

        [DispId(19)]
        Array Key
        {
            // The SafeArray of VT_UI1 marshals as a byte array, which .NET clients see as a
            // System.Array of bytes. Compare keys by their contents, not by reference.
            [Description("Gets the Persistent Key property of this Occurrence")]
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_UI1)]
            get;
        }

        [DispId(20)]
        IADAssemblySession ParentAssemblySession
        {
            [Description("Returns Assembly session of Parent Occurrence")]
            get;
        }

        [DispId(21)]
        IADAssemblySession RootAssemblySession
        {
            [Description("Returns Assembly session of Root Occurrence")]
            get;
        }

        /// <summary>
        /// Flexible, suppressed and hidden are separate settable flags. Setting one does not set
        /// another through this interface.
        /// </summary>
        [DispId(22)]
        bool IsFlexible
        {
            [Description("Gets/sets the flexible property of this Occurrence")]
            get;
            set;
        }

        [DispId(23)]
        bool IsSuppressed
        {
            [Description("Gets/sets the suppression state of occurrence")]
            get;
            set;
        }

        /// <summary>
        /// Assigning a configuration switches which variant of the referenced design this
        /// occurrence shows.
        /// </summary>
        [DispId(24)]
        IADConfiguration Configuration
        {
            [Description("Gets/sets the configuration of the occurrence")]
            get;
            set;
        }

        /// <summary>
        /// This is the first half of a two-call pair. Its [In, Out] ref ints report the index-array
        /// and vertex-array sizes, and the sized arrays are then filled by
        /// GetMeshDataForSectionView.
        /// </summary>
        [DispId(25)]
        [Description("Returns definition of index-based triangular mesh data of a sectioned body. faceDataSize returns size of index array containing indices of triangles in mesh and vertexDataSize returns size of an array containing co-ordinates of vertices in the mesh.")]
        void GetMeshDefinitionForSectionView([In, Out] ref int faceDataSize, [In, Out] ref int vertexDataSize);

        /// <summary>
        /// The arrays are passed by ref as SafeArrays, VT_INT for indices and VT_R8 for
        /// coordinates. Vertices are stored as (x,y,z) triplets, so if faceData[i] is 5, that
        /// point's x, y and z sit at vertexData[15], [16] and [17].
        /// </summary>
        [DispId(26)]
        [Description("Returns index-based triangular mesh data of a sectioned body. The faceData contains zero-based indices for facets in mesh. vertexData contains (x,y,z) co-ordinates for triplets of points. The x co-ordinate of point i is at [3*faceData[i]] in vertex array.")]
        void GetMeshDataForSectionView([In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_INT)] ref Array faceData, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array vertexData);

        /// <summary>
        /// Works like the earlier definition call but also reports a normal-array size. The [In]
        /// minCircularFacets argument sets how many facets a circular edge gets at least, which
        /// changes all three sizes.
        /// </summary>
        [DispId(27)]
        [Description("Returns definition of index-based triangular mesh data of a sectioned body. faceDataSize returns size of index array containing indices of triangles in mesh and vertexDataSize returns size of an array containing co-ordinates of vertices in the mesh.")]
        void GetMeshDefinitionForSectionViewEx([In] int minCircularFacets, [In, Out] ref int faceDataSize, [In, Out] ref int vertexDataSize, [In, Out] ref int normalDataSize);

        /// <summary>
        /// Fills a third VT_R8 normalData array beside the face and vertex arrays, using the layout
        /// reported by the Ex definition call.
        /// </summary>
        [DispId(28)]
        [Description("Returns index-based triangular mesh data of a sectioned body. The faceData contains zero-based indices for facets in mesh. vertexData contains (x,y,z) co-ordinates for triplets of points. The x co-ordinate of point i is at [3*faceData[i]] in vertex array.")]
        void GetMeshDataForSectionViewEx([In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_INT)] ref Array faceData, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array vertexData, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array normalData);

        [DispId(29)]
        IADBody SectionBody
        {
            [Description("Returns the section body of this occurrence.")]
            get;
        }

        [DispId(30)]
        bool ShowFeatureColor
        {
            [Description("Returns whether the feature color is shown for this occurrence or not.")]
            get;
        }

    }
    /// <summary>
    /// Item takes an object, so by its description a caller can pass either a name or an index. The
    /// Add methods put new children under the occurrence that owns this collection.
    /// </summary>
    [ComVisible(true)]
    [Guid("E1F4DA56-3383-4827-BE0A-8469395BA577")]
    [Description("IADOccurrences interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADOccurrences
    {
        [DispId(-4)]
        [Description("Returns an enumerator for the collection")]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// Passing an int selects by position and passing a string selects by name, and both
        /// marshal through the same VARIANT parameter.
        /// </summary>
        [DispId(0)]
        [Description("Given an Occurrence's name or index, returns its Occurrence")]
        IADOccurrence Item(object index);

        [DispId(1)]
        int Count
        {
            [Description("Gets count of Occurrences in this collection")]
            get;
        }

        [DispId(2)]
        DIEnum Enum
        {
            [Description("Returns an enumerator for the collection")]
            get;
        }

        /// <summary>
        /// Creates a new empty part. isSheetMetal picks the kind of part, and pTransform places the
        /// new occurrence.
        /// </summary>
        [DispId(3)]
        [Description("Adds an empty part Occurrence")]
        IADOccurrence AddEmptyPart([In] string name, [In] bool isSheetMetal, [In] IADTransformation pTransform);

        [DispId(4)]
        [Description("Adds an empty Assembly Occurrence")]
        IADOccurrence AddEmptyAssembly([In] string name, [In] IADTransformation pTransform);

        /// <summary>
        /// designObject is a ref object, so it marshals as a VARIANT by reference. It accepts a
        /// design session, a folder item or a file-path string, and the implementation decides
        /// which it was given.
        /// </summary>
        [DispId(5)]
        [Description("Adds an Occurrence of a part or subassembly which can be input as IADDesignSession, IADFolderItem or a Windows file-path string")]
        IADOccurrence Add([In] ref object designObject, [In] IADTransformation pTransform);

    }
    /// <summary>
    /// Extends IADPartFeature with the faces that were offset and the parameter that holds the
    /// offset distance.
    /// </summary>
    [ComVisible(true)]
    [Guid("C85B34EC-E715-4fd9-9E8D-0B4905E698CB")]
    [Description("IADOffsetFaceFeature interface")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADOffsetFaceFeature : IADPartFeature
    {
        /// <summary>
        /// The description says the faces are returned only if they are available, so callers allow
        /// for an empty or missing collection.
        /// </summary>
        [DispId(1)]
        IObjectCollector OffsetFaces
        {
            [Description("Returns the faces selected to offset if available")]
            get;
        }

        [DispId(2)]
        IADParameter OffsetParameter
        {
            [Description("Returns the offset parameter")]
            get;
        }

    }
}
