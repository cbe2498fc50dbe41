/*
 * Declares the COM-visible dual interfaces an automation client uses to read and drive this object
 * model: assembly paths and sessions, bill-of-materials tables with their columns and rows, body
 * and coedge topology, chamfer features, circle and arc curves, and a composite sketch figure.
 * There is no implementation here, so the interfaces share no state. They are linked only by
 * return types: a session yields occurrences and constraints, a BOM table yields columns and rows
 * that point back to it, and a body yields its faces, edges and vertices. Every collection follows
 * one pattern: an enumerator at DispId -4, a default Item at DispId 0, then Count and Enum. The
 * binary contract with already-built clients rests on each Guid, each DispId and the member order.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo {

    /// <summary>
    /// The Guid is the interface identity COM clients query for. A dual interface exposes vtable
    /// slots in declaration order as well as IDispatch ids, so changing the Guid, reordering
    /// members or renumbering ids breaks compiled callers.
    /// </summary>
    [Guid("28EC7410-0B7B-4bb3-A652-6EFECF9CD465")]
    [Description("IADAssemblyPath interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADAssemblyPath {

        /// <summary>
        /// DispId -4 is DISPID_NEWENUM, the id COM automation uses for For Each, so keeping
        /// GetEnumerator on it is what lets scripting clients iterate the path.
        /// </summary>
        [Description("Returns an enumerator for the collection")]
        [DispId(-4)]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// DispId 0 is DISPID_VALUE, the default member, so a late-bound caller can write path(i)
        /// without naming Item; the object parameter lets a VARIANT holding either a number or a
        /// string through.
        /// </summary>
        [Description("Given an Occurrence's name or index, returns its Occurrence")]
        [DispId(0)]
        IADOccurrence Item(object index);

        [Description("Gets count of Occurrences in this path collection")]
        [DispId(1)]
        int Count { get; }

        /// <summary>
        /// A second enumeration route beside GetEnumerator, returned as an explicit object for
        /// callers that do not use For Each.
        /// </summary>
        [Description("Returns an enumerator for this path")]
        [DispId(2)]
        DIEnum Enum { get; }

        /// <summary>
        /// The [In] attribute marshals itemNestLevel to the callee only; nothing is copied back.
        /// </summary>
        [Description("Returns item of given Nest level")]
        [DispId(3)]
        IADOccurrence getItemOfNestLevel([In] int itemNestLevel);

        [Description("Returns first Occurrence in path")]
        [DispId(4)]
        IADOccurrence getFirstOccurrence();

        [Description("Returns last Occurrence in path")]
        [DispId(5)]
        IADOccurrence getLastOccurrence();

        [Description("Returns root Occurrence in path")]
        [DispId(6)]
        IADOccurrence getRootOccurrence();
    }

    /// <summary>
    /// When .NET exports an interface to COM, members inherited from IADDesignSession are not laid
    /// out in this interface's vtable, so COM callers reach those members through the base
    /// interface.
    /// </summary>
    [Guid("C34BFCE9-E873-497c-95EF-38C441157296")]
    [Description("IADAssemblySession interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADAssemblySession : IADDesignSession {

        [Description("Returns the root occurrence of the assembly.")]
        [DispId(2)]
        IADOccurrence RootOccurrence { get; }

        /// <summary>
        /// ActiveOccurrence is the only property in these interfaces with a setter; every other
        /// member is read-only or a method.
        /// </summary>
        [Description("Sets/Returns the Active Occurrence, which is the Occurrence API can modify.")]
        [DispId(3)]
        IADOccurrence ActiveOccurrence { get; set; }

        [Description("Returns Constraints in the Assembly Session")]
        [DispId(4)]
        IADAssemblyConstraints AssemblyConstraints { get; }

        /// <summary>
        /// Both groups are [Optional] ref object, so a COM caller may omit either; an omitted
        /// argument arrives as a missing-parameter value rather than null, and an implementation
        /// has to test for that case as well as for null.
        /// </summary>
        [Description("Checks interference on the assembly between occurrences groups given, if both Occurrence Groups are empty, interference check is done for the entire assembly else is done with one group")]
        [DispId(5)]
        IADInterferences CheckInterference([In, Optional] ref object occurrencesGroup1, [In, Optional] ref object occurrencesGroup2);

        /// <summary>
        /// All three arguments are [In] and the method returns nothing, so a failure reaches a COM
        /// caller only as an error HRESULT raised from an exception.
        /// </summary>
        [Description("Applies a set of transformations to a set of occurrences. Method should be used only in the assembly without any type of constraints. Setting runInOptimizedMode to True will avoid creating undo history and won't work in Team Design session.")]
        [DispId(6)]
        void ApplyTransformations([In] IObjectCollector pOccurrences, [In] IObjectCollector pTransformations, [In] bool runInOptimizedMode);

        [Description("Returns the collection of all exploded views in this assembly session")]
        [DispId(7)]
        IADExplodedViews ExplodedViews { get; }

        /// <summary>
        /// Suppress and Unsuppress take the same kind of constraint collector, so a set suppressed
        /// here can be passed back unchanged to UnsuppressConstraints.
        /// </summary>
        [Description("Suppresses the input set of constraints that are currently in unsuppressed state")]
        [DispId(8)]
        void SuppressConstraints([In] IObjectCollector pConstraints);

        [Description("Unsuppresses the input set of constraints that are currently in suppressed state")]
        [DispId(9)]
        void UnsuppressConstraints([In] IObjectCollector pConstraints);

        [Description("Returns True if assembly has atleast one constituent whose geometry depends on geometry from another constituent")]
        [DispId(10)]
        bool HasInterDesignRelations();

        /// <summary>
        /// This member has no Description, but its DispId still fixes how late-bound callers bind
        /// to it.
        /// </summary>
        [DispId(11)]
        void ApplyConstrainedTransformations(IObjectCollector occurrences, IObjectCollector transformations);

        [DispId(12)]
        int GetInclusionCount(string childSessionID);

        /// <summary>
        /// Features is placed last with the next free id. Adding members at the end this way keeps
        /// existing vtable slots and ids unchanged.
        /// </summary>
        [Description("Returns the collection of features in this assembly")]
        [DispId(13)]
        IADAssemblyFeatures Features { get; }
    }

    /// <summary>
    /// Every member is a getter, so this report cannot be altered through this interface.
    /// </summary>
    [Guid("C3BAC24B-21CF-451E-AE31-050653F84CED")]
    [Description("IADAutoBrepImportSummary interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADAutoBrepImportSummary {

        [Description("")]
        [DispId(1)]
        string FailReason { get; }

        /// <summary>
        /// This property is the only count in the summary, and IsMeshHealed below is its only bool.
        /// </summary>
        [Description("")]
        [DispId(2)]
        int Num_MeshComponent { get; }

        [Description("")]
        [DispId(3)]
        bool IsMeshHealed { get; }

        [Description("")]
        [DispId(4)]
        string PlannarFallbackReason { get; }

        [Description("")]
        [DispId(5)]
        string IsCreatedByFallback { get; }

        /// <summary>
        /// The timing values are typed as strings rather than numbers, so a client that wants to
        /// add or compare them has to parse them first.
        /// </summary>
        [Description("")]
        [DispId(6)]
        string SegmentationTime { get; }

        [Description("")]
        [DispId(7)]
        string GMCADCreationTime { get; }

        [Description("")]
        [DispId(8)]
        string CADCreationFromGMCADTime { get; }

        [Description("")]
        [DispId(9)]
        string CADExportTime { get; }
    }

    /// <summary>
    /// A read-only view of one column. Session leads back to the owning table, so column and table
    /// can be navigated in both directions.
    /// </summary>
    [Guid("28721880-03B0-46e0-B222-8C88CBB65D9C")]
    [Description("IADBOMColumn interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADBOMColumn {

        /// <summary>
        /// Type returns an ADObjectType constant, which lets a caller holding an untyped reference
        /// tell which interface to cast to.
        /// </summary>
        [Description("Gets the type of this object")]
        [DispId(1)]
        ADObjectType Type { get; }

        [Description("Gets the display name of this column")]
        [DispId(2)]
        string Name { get; }

        [Description("Gets the data alignment under this column")]
        [DispId(3)]
        ADBOMTextAlignment DataAlignment { get; }

        [Description("Gets the header alignment of this column")]
        [DispId(4)]
        ADBOMTextAlignment HeaderAlignment { get; }

        [Description("Gets the data type of the data stored in this column")]
        [DispId(5)]
        ADBOMDataType DataType { get; }

        [Description("Gets the column width")]
        [DispId(6)]
        double Width { get; }

        [Description("Returns true if this column is visible")]
        [DispId(7)]
        bool IsVisible { get; }

        [Description("Gets owning BOM Table session")]
        [DispId(8)]
        IADBOMTableSession Session { get; }
    }

    [Guid("40DEEB34-D1EF-4471-837F-DFC991557F6B")]
    [Description("IADBOMColumns interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADBOMColumns {

        [Description("Returns an enumerator for the collection")]
        [DispId(-4)]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// Item takes an object at DispId 0, making it the default member that late-bound code can
        /// call as columns(i).
        /// </summary>
        [Description("Given a column's index, returns the column in the BOM table")]
        [DispId(0)]
        IADBOMColumn Item(object index);

        [Description("Gets count of BOM columns in this collection")]
        [DispId(1)]
        int Count { get; }

        [Description("Returns an enumerator for the collection")]
        [DispId(2)]
        DIEnum Enum { get; }
    }

    [Guid("7A5F43A8-4B77-444a-AD34-D911A1561A80")]
    [Description("IADBOMRow interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADBOMRow {

        [Description("Gets the type of this object")]
        [DispId(1)]
        ADObjectType Type { get; }

        /// <summary>
        /// ItemNumber is typed string, not int, so callers should not assume it parses as a number.
        /// </summary>
        [Description("Get Row number")]
        [DispId(2)]
        string ItemNumber { get; }

        [Description("Gets height of this row")]
        [DispId(3)]
        double Height { get; }

        /// <summary>
        /// The row-local counterpart of IADBOMTableSession.Value: the row is fixed by this object,
        /// and only the column index is passed.
        /// </summary>
        [Description("Gets the value stored at the provided column index")]
        [DispId(4)]
        string Value([In] int pColumnIndex);

        [Description("Returns true if this row is visible")]
        [DispId(5)]
        bool IsVisible { get; }

        [Description("Returns true if this row is a custom defined row")]
        [DispId(6)]
        bool IsCustomDefined { get; }

        [Description("Gets owning BOM Table session")]
        [DispId(7)]
        IADBOMTableSession Session { get; }
    }

    [Guid("FB125F4E-AED1-47cf-B3DA-146DE501A428")]
    [Description("IADBOMRows interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADBOMRows {

        [Description("Returns an enumerator for the collection")]
        [DispId(-4)]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// Item is the default member at DispId 0 and accepts any VARIANT index.
        /// </summary>
        [Description("Given a row's index, returns the row in the BOM table")]
        [DispId(0)]
        IADBOMRow Item(object index);

        [Description("Gets count of BOM rows in this collection")]
        [DispId(1)]
        int Count { get; }

        [Description("Returns an enumerator for the collection")]
        [DispId(2)]
        DIEnum Enum { get; }
    }

    /// <summary>
    /// When exported to COM, members of IADSession are reached through that base interface, not
    /// through this one's vtable.
    /// </summary>
    [Guid("c95c0286-f202-4406-a359-870007a06f90")]
    [Description("IADBOMTableSession interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADBOMTableSession : IADSession {

        [Description("Exports the BOM Table session as a Renvonix STEP file at the specified filepath. This is an obsolete function.")]
        [DispId(1)]
        void ExportSTEP([In] string fileName);

        [Description("Export the bill of materials as a .csv file at the specified path.")]
        [DispId(2)]
        void ExportBOM([In] string fileName, [In] bool includeHiddenRows);

        [Description("Gets the BOM table style")]
        [DispId(3)]
        ADBOMTableStyle Style { get; }

        [Description("Gets the number of coulmns in BOM table")]
        [DispId(4)]
        int ColumnCount { get; }

        [Description("Gets the number of rows in BOM table")]
        [DispId(5)]
        int RowCount { get; }

        /// <summary>
        /// Columns and Rows are methods rather than properties because each takes the
        /// onlyVisibleOnes flag.
        /// </summary>
        [Description("Gets all the columns in the BOM table")]
        [DispId(6)]
        IADBOMColumns Columns([In] bool onlyVisibleOnes);

        [Description("Gets all the rows in the BOM table")]
        [DispId(7)]
        IADBOMRows Rows([In] bool onlyVisibleOnes);

        [Description("Gets the height of header row")]
        [DispId(8)]
        double HeaderRowHeight { get; }

        [Description("Gets header row font")]
        [DispId(9)]
        IADDataFont HeaderFont { get; }

        /// <summary>
        /// Colours are plain ints; this interface fixes only the integer type, not how channels are
        /// packed into it.
        /// </summary>
        [Description("Gets header font color")]
        [DispId(10)]
        int HeaderFontColor { get; }

        [Description("Gets the data font in the table")]
        [DispId(11)]
        IADDataFont DataFont { get; }

        [Description("Gets data font color in the table")]
        [DispId(12)]
        int DataFontColor { get; }

        /// <summary>
        /// A table-wide cell lookup by row and column index; both ints are [In] and passed by
        /// value.
        /// </summary>
        [Description("Gets the value stored at the provided row and column index")]
        [DispId(13)]
        string Value([In] int pRowIndex, [In] int pColumnIndex);

        [Description("Returns whether table is in Bottom Up Display i.e. column headers at the bottom")]
        [DispId(14)]
        bool IsBottomUpDisplay { get; }
    }

    /// <summary>
    /// Item here takes an int rather than an object, so unlike the BOM collections it cannot be
    /// indexed by a name VARIANT.
    /// </summary>
    [Guid("F7674E6C-128C-4ce4-B944-FAEE4875B78C")]
    [Description("IADBodies interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADBodies {

        [Description("Returns an enumerator for the collection")]
        [DispId(-4)]
        System.Collections.IEnumerator GetEnumerator();

        [Description("Given a numerical index into the collection, returns the corresponding Body")]
        [DispId(0)]
        IADBody Item(int index);

        [Description("Returns the number of Bodies in this collection")]
        [DispId(1)]
        int Count { get; }

        [Description("Returns an enumerator for the collection")]
        [DispId(2)]
        DIEnum Enum { get; }

        [Description("Returns the part session for the collection")]
        [DispId(3)]
        IADPartSession Session { get; }
    }

    [Guid("D0D4354C-F6C5-4d57-B389-FFD07F46ADC2")]
    [Description("IADBody interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADBody {

        /// <summary>
        /// The Type and TopologyType pair lets a late-bound caller identify this entity without a
        /// cast.
        /// </summary>
        [Description("Returns a pre-defined constant that identifies the type of this object")]
        [DispId(1)]
        ADObjectType Type { get; }

        [Description("Returns a pre-defined constant that identifies the topology type of this object")]
        [DispId(2)]
        ADTopologyType TopologyType { get; }

        /// <summary>
        /// DispIds jump from 2 to 4 here and from 10 to 22 below. The gaps hold no members, and the
        /// existing ids must stay as they are because late-bound clients bind by them.
        /// </summary>
        [Description("Get the part session owning the body")]
        [DispId(4)]
        IADPartSession Part { get; }

        [Description("Get all Lumps in a body")]
        [DispId(5)]
        IADLumps Lumps { get; }

        [Description("Get all Shells in a body")]
        [DispId(6)]
        IADShells Shells { get; }

        [Description("Get all Faces in a body")]
        [DispId(7)]
        IADFaces Faces { get; }

        [Description("Get all Edges in a body")]
        [DispId(8)]
        IADEdges Edges { get; }

        [Description("Get all Vertices in a body")]
        [DispId(9)]
        IADVertices Vertices { get; }

        /// <summary>
        /// Because this is a plain int, a client can cache derived data alongside it and re-read
        /// the body only when a later value differs.
        /// </summary>
        [Description("Returns time stamp of this body; time stamp changes when body has been modified")]
        [DispId(10)]
        int TimeStamp { get; }

        /// <summary>
        /// The getter carries its own Description in addition to the one on the property.
        /// </summary>
        [Description("Returns the topology summary of the body")]
        [DispId(22)]
        IADTopologySummary TopologySummary { [Description("Returns the part's topology summary")] get; }
    }

    [Guid("2BA59E06-69C9-4d02-A616-0563470506C7")]
    [Description("IADChamferFeature interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADChamferFeature : IADPartFeature {

        /// <summary>
        /// EdgesAndFaces is a generic IObjectCollector that can mix edges and faces, so callers
        /// must check each element's type before using it.
        /// </summary>
        [Description("Returns the collection of Chamfered Edges and Faces. Note that any Edge/Face consumed by either this feature or any other subsequent feature operation will not be available.")]
        [DispId(1)]
        IObjectCollector EdgesAndFaces { get; }

        /// <summary>
        /// Distance1, Distance2 and Angle return parameter objects rather than doubles, so a value
        /// is read or changed through IADParameter.
        /// </summary>
        [Description("Returns the parameter driving the chamfer distance 1")]
        [DispId(2)]
        IADParameter Distance1 { get; }

        [Description("Returns the parameter driving the chamfer distance 2")]
        [DispId(3)]
        IADParameter Distance2 { get; }

        [Description("Returns the parameter driving the chamfer angle if it exists")]
        [DispId(4)]
        IADParameter Angle { get; }

        [Description("Returns whether Tangent Propagate was chosen")]
        [DispId(5)]
        bool TangentPropagate { get; }
    }

    /// <summary>
    /// IADCircle and IADCircularArc put Center, Axis and Radius at the same DispIds 1–3, so
    /// late-bound code reading those ids works on either; the arc adds Start and End at 4 and 5.
    /// </summary>
    [Guid("10E20F0A-CCCF-49aa-AF6F-AF9B6EB852B5")]
    [Description("IADCircle interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADCircle : IADCurve {

        [Description("Gets center point of circle")]
        [DispId(1)]
        IADPoint Center { get; }

        [Description("Gets the unit vector perpendicular to the plane of the circle")]
        [DispId(2)]
        IADVector Axis { get; }

        [Description("Gets radius of circle")]
        [DispId(3)]
        double Radius { get; }
    }

    [Guid("6DA4DFB1-1E62-4efd-8EBB-A61EDF2FEBA9")]
    [Description("IADCircularArc interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADCircularArc : IADCurve {

        [Description("Gets center point of Circular Arc")]
        [DispId(1)]
        IADPoint Center { get; }

        [Description("Outputs the unit vector perpendicular to the plane of the Circular Arc")]
        [DispId(2)]
        IADVector Axis { get; }

        [Description("Gets Radius of the Circular Arc")]
        [DispId(3)]
        double Radius { get; }

        [Description("Returns start point")]
        [DispId(4)]
        IADPoint Start { get; }

        [Description("Returns end point")]
        [DispId(5)]
        IADPoint End { get; }
    }

    /// <summary>
    /// A coedge links one Loop to one Edge. Both are reachable from here, along with the owning
    /// Body and Part.
    /// </summary>
    [Guid("20F4B817-8B15-4b2c-85B5-02ED227A2A30")]
    [Description("IADCoedge interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADCoedge {

        [Description("Returns a pre-defined constant that identifies the type of this object")]
        [DispId(1)]
        ADObjectType Type { get; }

        [Description("Returns a pre-defined constant that identifies the topology type of this object")]
        [DispId(2)]
        ADTopologyType TopologyType { get; }

        [Description("Get the part session owning the body")]
        [DispId(4)]
        IADPartSession Part { get; }

        [Description("Get owning body")]
        [DispId(5)]
        IADBody Body { get; }

        [Description("Gets Loop of the coedge")]
        [DispId(6)]
        IADLoop Loop { get; }

        [Description("Get Edge of coedge")]
        [DispId(7)]
        IADEdge Edge { get; }

        /// <summary>
        /// PartnerCoedge returns the same interface, so a traversal can step from one coedge to its
        /// partner and keep going through Loop and Edge.
        /// </summary>
        [Description("Get Partner coedge")]
        [DispId(8)]
        IADCoedge PartnerCoedge { get; }

        [Description("Returns true if the direction of the Coedge is not in the direction of the Edge.")]
        [DispId(9)]
        bool IsSenseReversed { get; }
    }

    /// <summary>
    /// Like IADBodies, this collection is indexed only by int and exposes its owning part through
    /// Session.
    /// </summary>
    [Guid("87E8EC4B-6E89-4383-8FC8-E05EF3FD9CE9")]
    [Description("IADCoedges interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADCoedges {

        [Description("Returns an enumerator for the collection")]
        [DispId(-4)]
        System.Collections.IEnumerator GetEnumerator();

        [Description("Given a numerical index into the collection, returns the corresponding Co-edge")]
        [DispId(0)]
        IADCoedge Item(int index);

        [Description("Returns the number of Co-Edges in this collection")]
        [DispId(1)]
        int Count { get; }

        [Description("Returns an enumerator for the collection")]
        [DispId(2)]
        DIEnum Enum { get; }

        [Description("Returns the part session for the collection")]
        [DispId(3)]
        IADPartSession Session { get; }
    }

    /// <summary>
    /// The single member is at DispId 1. The figures themselves are reached through the returned
    /// IADCompositeFigure, not through this interface.
    /// </summary>
    [Guid("E159E8B5-53F9-4fa5-8D14-C097F27758D4")]
    [Description("IADComplexSketchFigure interface")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IADComplexSketchFigure : IADSketchFigure {

        [Description("Returns the IADCompositeFigure containing the collection of sketch figures in the shape.")]
        [DispId(1)]
        IADCompositeFigure CompositeFigure { get; }
    }
}
