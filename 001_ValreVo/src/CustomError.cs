/*
 * Defines one int-based enum that gives failure codes symbolic names and attaches message text to
 * most of them through System.ComponentModel.Description attributes. Values start at 0x80040200
 * and rise by one per member up to 0x80040344, so every member is negative as an Int32 and no two
 * members share a value. Other code can cast a raw int result to this type, get the member name
 * from ToString, and read the message text by reflection over the matching enum field. The members
 * fall into runs: design and geometry codes, Java exception names, repository codes, then more
 * design, license, vault, loft and material codes.
 */
using System;

namespace ValreVo
{
   /// <summary>
   /// A general set of Renvonix custom errors.
   /// </summary>
   public enum CustomError
   {
      /// <summary>
      /// E_FIRST is the base of the numbering and has no Description, so a reflection lookup of
      /// DescriptionAttribute on its field returns null. The literal 0x80040200 is 2147746304,
      /// above int.MaxValue, so the unchecked cast is needed for it to compile; it wraps to
      /// -2147220992. Every later member equals this base plus its offset.
      /// </summary>
      E_FIRST = unchecked((int)0x80040200),
      /// <summary>
      /// Offset 1 from E_FIRST, so the signed value is -2147220992 + 1 = -2147220991. All members
      /// share the sign bit, so signed comparison keeps hex order, and a membership test can be
      /// written as value &gt; E_FIRST &amp;&amp; value &lt;= the last member.
      /// </summary>
      [System.ComponentModel.Description("Folder not found or cannot be root folder")]
      AD_E_FOLDER_NOT_FOUND = unchecked((int)0x80040201),
      /// <summary>
      /// Offset 2, value -2147220990. The next two members, SOBJECT_TYPE_UNKNOWN and
      /// SOBJECT_TYPE_UNDEFINED, are separate codes, so a handler can tell an unrecognised type
      /// value apart from a missing type property.
      /// </summary>
      [System.ComponentModel.Description("Unsupported repository object type")]
      AD_E_OBJECT_TYPE_UNSUPPORTED = unchecked((int)0x80040202),
      [System.ComponentModel.Description("Unknown secureObjectType")]
      AD_E_SOBJECT_TYPE_UNKNOWN = unchecked((int)0x80040203),
      [System.ComponentModel.Description("SecureObjectTypeProperty is not defined")]
      AD_E_SOBJECT_TYPE_UNDEFINED = unchecked((int)0x80040204),
      /// <summary>
      /// Offset 5, value -2147220987. Casting this member to uint, unchecked if the context is
      /// checked, gives back the original 0x80040205.
      /// </summary>
      [System.ComponentModel.Description("Unsupported variant type")]
      AD_E_VARIANT_TYPE_UNSUPPORTED = unchecked((int)0x80040205),
      /// <summary>
      /// Offset 6. AD_E_INDEX_OUT_OF_BOUNDS and the *_NOT_FOUND_AT_INDEX members that follow and at
      /// offset 16 each have their own value, so a caller that wants to catch every lookup-by-index
      /// failure must list each of them.
      /// </summary>
      [System.ComponentModel.Description("Index out of bounds")]
      AD_E_INDEX_OUT_OF_BOUNDS = unchecked((int)0x80040206),
      [System.ComponentModel.Description("Folder not found at index")]
      AD_E_FOLDER_NOT_FOUND_AT_INDEX = unchecked((int)0x80040207),
      /// <summary>
      /// Offset 8. Missing-file conditions also appear as JAVA_E_FILE_NOT_FOUND_EXCEPTION
      /// (0x80040260), ERR_REPO_ITEM_DOES_NOT_EXIST (0x800402EF) and AD_E_INVALID_FILE_NAME
      /// (0x80040316). Matching on only one of them misses the others.
      /// </summary>
      [System.ComponentModel.Description("File does not exist")]
      AD_E_FILE_DOES_NOT_EXIST = unchecked((int)0x80040208),
      [System.ComponentModel.Description("FolderItem not found at index")]
      AD_E_FOLDERITEM_NOT_FOUND_AT_INDEX = unchecked((int)0x80040209),
      [System.ComponentModel.Description("Occurrence not found at index")]
      AD_E_OCCURRENCE_NOT_FOUND_AT_INDEX = unchecked((int)0x8004020A),
      [System.ComponentModel.Description("Unsupported folder item type")]
      AD_E_FOLDERITEM_TYPE_UNSUPPORTED = unchecked((int)0x8004020B),
      /// <summary>
      /// Offset 12, value -2147220980. Its text names the three document kinds that cannot be
      /// withdrawn. That text exists only in the attribute, so anything that shows it to users
      /// shows it word for word.
      /// </summary>
      [System.ComponentModel.Description("Cannot withdraw native Renvonix part/assembly/drawing")]
      AD_E_CANNOT_WITHDRAW_INTERNAL_TYPE = unchecked((int)0x8004020C),
      [System.ComponentModel.Description("Session does not exist")]
      AD_E_SESSION_NOT_EXIST = unchecked((int)0x8004020D),
      /// <summary>
      /// Offset 14, hex 0x8004020E, value -2147220978. Its text sets a call order: a new session
      /// must go through SaveAs or SaveNew before Save or Close. A Save or Close before that falls
      /// under this code.
      /// </summary>
      [System.ComponentModel.Description("RepositoryVersionReference is invalid. This newly created session needs to be saved using SaveAs or SaveNew before calling Save/Close")]
      AD_E_REPOSVERSIONREF_INVALID = unchecked((int)0x8004020E),
      /// <summary>
      /// Offset 15. Design properties and physical properties (offset 25, 0x80040219) have separate
      /// codes, so one failure never reports as the other.
      /// </summary>
      [System.ComponentModel.Description("Design properties could not be calculated")]
      AD_E_DESIGN_PROPERTIES_UNAVIALABLE = unchecked((int)0x8004020F),
      [System.ComponentModel.Description("Item Not Found in the collection")]
      AD_E_OBJECT_NOT_FOUND_AT_INDEX = unchecked((int)0x80040210),
      /// <summary>
      /// Parameter codes run without a gap from 0x80040211 to 0x80040218, offsets 17 to 24. More
      /// parameter-related codes sit at 0x8004030E to 0x80040313, so a test on the first run alone
      /// misses them.
      /// </summary>
      [System.ComponentModel.Description("Unsupported parameter type")]
      AD_E_PARAMETER_TYPE_UNSUPPORTED = unchecked((int)0x80040211),
      /// <summary>
      /// Offset 18. This is the duplicate-name case for parameters. The repository has its own
      /// duplicate-name codes at 0x8004026A and 0x8004026B, which carry different values.
      /// </summary>
      [System.ComponentModel.Description("A parameter name already exists")]
      AD_E_PARAMETER_NAME_EXISTS = unchecked((int)0x80040212),
      [System.ComponentModel.Description("Unsupported parameter name format")]
      AD_E_PARAMETER_NAME_UNSUPPORTED = unchecked((int)0x80040213),
      [System.ComponentModel.Description("Unsupported parameter value format")]
      AD_E_PARAMETER_VALUE_UNSUPPORTED = unchecked((int)0x80040214),
      [System.ComponentModel.Description("Unsupported parameter equation format")]
      AD_E_PARAMETER_EQUATION_UNSUPPORTED = unchecked((int)0x80040215),
      [System.ComponentModel.Description("Unsupported parameter operation")]
      AD_E_PARAMETER_OPERATION_UNSUPPORTED = unchecked((int)0x80040216),
      [System.ComponentModel.Description("Parameter does not exist")]
      AD_E_PARAMETER_DOES_NOT_EXIST = unchecked((int)0x80040217),
      /// <summary>
      /// Offset 24, the end of the first parameter run. Transaction state problems are split out
      /// later into AD_E_NO_OPEN_TRANSACTION_TO_CLOSE_OR_CANCEL and
      /// AD_E_NO_OPEN_TRANSACTION_TO_MODIFY_PARAMETER.
      /// </summary>
      [System.ComponentModel.Description("Parameter transaction error")]
      AD_E_PARAMETER_TRANSACTION_ERROR = unchecked((int)0x80040218),
      [System.ComponentModel.Description("Physical properties could not be calculated")]
      AD_E_PHYSICAL_PROPERTIES_UNAVIALABLE = unchecked((int)0x80040219),
      /// <summary>
      /// Offset 26, value -2147220966. AD_E_GEOMETRY_CREATION_FAILURE is the general geometry
      /// failure. The members after it report narrower input conditions, and
      /// AD_E_GEOMETRY_QRY_FAILED at offset 86 covers reading geometry rather than creating it.
      /// </summary>
      [System.ComponentModel.Description("Geometry creation failed")]
      AD_E_GEOMETRY_CREATION_FAILURE = unchecked((int)0x8004021A),
      /// <summary>
      /// Offset 27. By its text, three points on one line cannot define a plane. For example,
      /// (0,0,0), (1,1,1) and (2,2,2) fall in this case.
      /// </summary>
      [System.ComponentModel.Description("Cannot create plane with Collinear points")]
      AD_E_COLLINEAR_POINTS = unchecked((int)0x8004021B),
      [System.ComponentModel.Description("Invalid expression")]
      AD_E_SERVER_INVALID_EXPRESSION = unchecked((int)0x8004021C),
      /// <summary>
      /// Offset 29. The sketch-session state codes are spread out rather than adjacent: an active
      /// session already exists at 0x8004021D, none is active at 0x80040224, the wrong session is
      /// current at 0x8004022E, and the session is invalid at 0x80040236.
      /// </summary>
      [System.ComponentModel.Description("Active Sketch Session already exists")]
      AD_E_ACTIVE_SKETCHSESSION_EXISTS = unchecked((int)0x8004021D),
      [System.ComponentModel.Description("Invalid input plane")]
      AD_E_INVALID_PLANE = unchecked((int)0x8004021E),
      /// <summary>
      /// Offset 31. Face and edge shape checks use four separate codes: curved face required here,
      /// circular edge at offset 32, planar face at offset 33, and curved face refused at offset
      /// 35. A caller can tell which shape rule failed from the value alone.
      /// </summary>
      [System.ComponentModel.Description("Invalid input face. Input face must be curved")]
      AD_E_INVALID_FACE = unchecked((int)0x8004021F),
      [System.ComponentModel.Description("Invalid input edge. Input edge must be circular")]
      AD_E_INVALID_EDGE = unchecked((int)0x80040220),
      [System.ComponentModel.Description("Invalid input face. Input face must be planar")]
      AD_E_NONPLANAR_FACE = unchecked((int)0x80040221),
      /// <summary>
      /// Offset 34, value -2147220958. Its text requires the axis to be parallel to the plane. The
      /// related AD_E_AXIS_PARALELL_SKETCH at offset 55 and AD_E_DIRECTION_PARALELL_SKETCH at
      /// offset 59 are distinct codes.
      /// </summary>
      [System.ComponentModel.Description("Invalid Axis/Plane. Axis must be parallel to the plane")]
      AD_E_AXIS_PLANE_PARALLEL = unchecked((int)0x80040222),
      [System.ComponentModel.Description("Input Face can't be a Cureved face")]
      AD_E_CURVED_FACE = unchecked((int)0x80040223),
      [System.ComponentModel.Description("No Active Sketch Session available")]
      AD_E_NO_ACTIVE_SKETCHSESSION = unchecked((int)0x80040224),
      [System.ComponentModel.Description("Failed while creating the geometry producer")]
      AD_E_GEOMETRY_PRODCUER_FAILED = unchecked((int)0x80040225),
      /// <summary>
      /// The reference-deletion codes for plane, surface, axis, point and sketch run in a row,
      /// 0x80040226 to 0x8004022A. Feature deletion (0x8004023C) and root occurrence deletion
      /// (0x8004024B) are separate codes outside this run.
      /// </summary>
      [System.ComponentModel.Description("Can not delete the reference plane")]
      AD_E_CANNOT_DELETE_PLANE = unchecked((int)0x80040226),
      [System.ComponentModel.Description("Cannot delete the design surface")]
      AD_E_CANNOT_DELETE_SURFACE = unchecked((int)0x80040227),
      [System.ComponentModel.Description("Can not delete the reference axis")]
      AD_E_CANNOT_DELETE_AXIS = unchecked((int)0x80040228),
      [System.ComponentModel.Description("Can not delete the reference point")]
      AD_E_CANNOT_DELETE_POINT = unchecked((int)0x80040229),
      [System.ComponentModel.Description("Can not delete the reference sketch")]
      AD_E_CANNOT_DELETE_SKETCH = unchecked((int)0x8004022A),
      /// <summary>
      /// Offset 43. Sketch creation failure here is separate from AD_E_SKETCH_CREATION_NOT_FEASIBLE
      /// at 0x8004033D, which its text ties to the given points.
      /// </summary>
      [System.ComponentModel.Description("Creating Sketch Session failed")]
      AD_E_SKETCH_CREATION_FAILED = unchecked((int)0x8004022B),
      /// <summary>
      /// Offset 44, value -2147220948. Per its text, the control point count must be at least the
      /// B-spline order. For example, order 4 with 3 control points falls in this case, while 4 or
      /// more does not.
      /// </summary>
      [System.ComponentModel.Description("No. of control points should be greater or equal to the order of the Bspline")]
      AD_E_TOOFEW_CTRLPOINTS = unchecked((int)0x8004022C),
      /// <summary>
      /// Offset 45. AD_E_OPEN_FIGURE covers open or overlapping figures. AD_E_OPEN_SKETCH at offset
      /// 51 covers feature operations on an open sketch, so the two cases report different values.
      /// </summary>
      [System.ComponentModel.Description("Open or overlapping figures are not supported")]
      AD_E_OPEN_FIGURE = unchecked((int)0x8004022D),
      [System.ComponentModel.Description("Invalid Sketch Session. Change the Current Sketch Session to Sketch Session associated with the Sketch Figure")]
      AD_E_INVALD_CURRENT_SKETCHSESSION = unchecked((int)0x8004022E),
      [System.ComponentModel.Description("Unsupported operation type")]
      AD_E_UNSUPPORTED_OPERATION = unchecked((int)0x8004022F),
      /// <summary>
      /// Zero depth (offset 48) and zero radius (offset 49) are adjacent codes. By their text, only
      /// the exact zero case is named here; negative input is not mentioned in either message.
      /// </summary>
      [System.ComponentModel.Description("Depth can not be zero")]
      AD_E_ZERO_DEPTH = unchecked((int)0x80040230),
      [System.ComponentModel.Description("Radius can not be zero")]
      AD_E_ZERO_RADIUS = unchecked((int)0x80040231),
      [System.ComponentModel.Description("Invalied input geometry")]
      AD_E_INVALID_GEOMETRY = unchecked((int)0x80040232),
      /// <summary>
      /// Offset 51. Open sketch and already-consumed sketch (offset 52) are separate states, so
      /// reusing a sketch for a second feature reports differently from using an unclosed one.
      /// </summary>
      [System.ComponentModel.Description("Feature operation can't be performed on an open sketch")]
      AD_E_OPEN_SKETCH = unchecked((int)0x80040233),
      [System.ComponentModel.Description("Sketch is already consumed")]
      AD_E_CONSUMED_SKETCH = unchecked((int)0x80040234),
      /// <summary>
      /// Offset 53, value -2147220939. This is the general angle input code. Angle units for angle
      /// parameters have their own code at 0x80040311.
      /// </summary>
      [System.ComponentModel.Description("Invalid angle input")]
      AD_E_INVALID_ANGLE = unchecked((int)0x80040235),
      [System.ComponentModel.Description("Invalid sketch session")]
      AD_E_INVALID_SKETCHSESSION = unchecked((int)0x80040236),
      [System.ComponentModel.Description("Invalid Axis. Axis parallel")]
      AD_E_AXIS_PARALELL_SKETCH = unchecked((int)0x80040237),
      [System.ComponentModel.Description("Invalid sketch")]
      AD_E_INVALID_SKETCH = unchecked((int)0x80040238),
      /// <summary>
      /// Offset 57. Invalid end condition and invalid or suppressed source object (offset 58) are
      /// adjacent but distinct, which lets a feature-building caller tell which input was refused.
      /// </summary>
      [System.ComponentModel.Description("The input endcondition is invalid")]
      AD_E_INVALID_ENDCONDITION = unchecked((int)0x80040239),
      [System.ComponentModel.Description("The source object is invalid or suppressed")]
      AD_E_INVALID_SOURCE_OBJECT = unchecked((int)0x8004023A),
      [System.ComponentModel.Description("Invalid Direction. Direction vector parallel to the normal of the sketch")]
      AD_E_DIRECTION_PARALELL_SKETCH = unchecked((int)0x8004023B),
      [System.ComponentModel.Description("Can't delete feature")]
      AD_E_CANNOT_DELETE_FEATURE = unchecked((int)0x8004023C),
      /// <summary>
      /// Offset 61. Per its text, the revolve axis must be a sketch line, edge or axis. Another
      /// object kind falls here rather than under AD_E_INVALID_AXIS_PLANE-style codes.
      /// </summary>
      [System.ComponentModel.Description("Invalid input for Revolve Axis. Input should be SketchLine/Edge/Axis")]
      AD_E_INVALID_AXIS = unchecked((int)0x8004023D),
      [System.ComponentModel.Description("Invalid input points. Only IADVertex/IADDesignPoint type are allowed")]
      AD_E_INVALID_POINT = unchecked((int)0x8004023E),
      /// <summary>
      /// Offset 63, value -2147220929. The transformation array must hold exactly 16 numbers, so a
      /// 12- or 9-element array falls here. AD_E_UNSUPPORTED_TRANSFORM_DATA at 0x80040309 covers a
      /// 16-element array whose contents are refused.
      /// </summary>
      [System.ComponentModel.Description("Incorrect no. of elements. The no. of elements of transformation array must be 16")]
      AD_E_INVALID_ARRAY = unchecked((int)0x8004023F),
      /// <summary>
      /// Offset 64. Its text lists three accepted path kinds. Any other object passed as a path
      /// falls under this code.
      /// </summary>
      [System.ComponentModel.Description("Invalid Path object. Only IADSketch, IAD3DSketch, and IADEdge are valid")]
      AD_E_INVALID_PATHOBJECT = unchecked((int)0x80040240),
      /// <summary>
      /// Occurrence insertion codes run from 0x80040241 to 0x80040244: part, generic insert, sheet
      /// metal and assembly. A handler can see which kind of inclusion failed from the value.
      /// </summary>
      [System.ComponentModel.Description("Failed to create Part Occurrence")]
      AD_E_PART_INCLUSION_FAILED = unchecked((int)0x80040241),
      [System.ComponentModel.Description("Can't insert Occurrence")]
      AD_E_CANNOT_INSERT_OCCURRENCE = unchecked((int)0x80040242),
      [System.ComponentModel.Description("Failed to create Sheet Metal Occurrence")]
      AD_E_SM_INCLUSION_FAILED = unchecked((int)0x80040243),
      [System.ComponentModel.Description("Failed to create Assembly Occurrence")]
      AD_E_ASSEMBLY_INCLUSION_FAILED = unchecked((int)0x80040244),
      /// <summary>
      /// AD_E_INVALID_ASSEMBLYFILE and the next member, AD_E_INVALID_FILE, have the same
      /// Description text. Mapping a message string back to a member is therefore ambiguous for
      /// these two, though their values (0x80040245, 0x80040246) differ.
      /// </summary>
      [System.ComponentModel.Description("Invalid input file type")]
      AD_E_INVALID_ASSEMBLYFILE = unchecked((int)0x80040245),
      [System.ComponentModel.Description("Invalid input file type")]
      AD_E_INVALID_FILE = unchecked((int)0x80040246),
      /// <summary>
      /// Part session (0x80040247) and assembly session (0x80040248) failures sit here. Drawing and
      /// global parameter session failures come much later at 0x8004033B and 0x8004033C.
      /// </summary>
      [System.ComponentModel.Description("Failed to create Part Session")]
      AD_E_PART_SESSION_FAILED = unchecked((int)0x80040247),
      [System.ComponentModel.Description("Failed to create Assembly Session")]
      AD_E_ASSEMBLY_SESSION_FAILED = unchecked((int)0x80040248),
      [System.ComponentModel.Description("Failed to locate inclusion node")]
      AD_E_NO_INCLUSIONNODE = unchecked((int)0x80040249),
      /// <summary>
      /// Offset 74. Its text ties the failure to the parent occurrence not being active, so the
      /// same call can succeed once that parent is made active.
      /// </summary>
      [System.ComponentModel.Description("Operation is invalid as the parent Occurrence is not active")]
      AD_E_ACTIVEOCCURRENCE = unchecked((int)0x8004024A),
      [System.ComponentModel.Description("Can't delete Root Occurrence")]
      AD_E_CANNOT_DELETE_ROOT = unchecked((int)0x8004024B),
      /// <summary>
      /// Offset 76, hex 0x8004024C. AD_E_INVALID_OBJECT differs from AD_INVALID_OBJECT at
      /// 0x80040322 only by the E_ segment, and the two have different values and texts.
      /// </summary>
      [System.ComponentModel.Description("Can't execute query. Object no longer exists in server")]
      AD_E_INVALID_OBJECT = unchecked((int)0x8004024C),
      [System.ComponentModel.Description("Input sketch figure is not valid for this dimension method")]
      AD_E_INVALID_SKETCHFIGURE = unchecked((int)0x8004024D),
      /// <summary>
      /// Offset 78, value -2147220914. This is the only code here whose text names the GUI being
      /// unavailable.
      /// </summary>
      [System.ComponentModel.Description("GUI is not available to perform operation")]
      AD_E_GUI_NOT_AVAILABLE = unchecked((int)0x8004024E),
      /// <summary>
      /// The four B-spline surface array size codes run in a row from 0x8004024F to 0x80040252:
      /// poles, U knots, V knots, weights. Each reports which array had the wrong length.
      /// </summary>
      [System.ComponentModel.Description("Invalid Array size for Control Points/Poles")]
      AD_E_INVALID_POLEARRAY_SIZE = unchecked((int)0x8004024F),
      [System.ComponentModel.Description("Invalid Array size for U-Knot Vector")]
      AD_E_INVALID_UKNOTARRAY_SIZE = unchecked((int)0x80040250),
      [System.ComponentModel.Description("Invalid Array size for V-Knot Vector")]
      AD_E_INVALID_VKNOTARRAY_SIZE = unchecked((int)0x80040251),
      [System.ComponentModel.Description("Invalid Array size for Weights")]
      AD_E_INVALID_WEIGHTARRAY_SIZE = unchecked((int)0x80040252),
      /// <summary>
      /// Offset 83. Transform failures on occurrences are split across this code, root occurrence
      /// (0x80040308), invalid occurrence transform (0x8004030B) and subassembly (0x8004030D).
      /// </summary>
      [System.ComponentModel.Description("Could not transform Occurrence")]
      AD_E_CANNOT_TRANSFORM_OCCURRENCE = unchecked((int)0x80040253),
      /// <summary>
      /// Offset 84. Per its text, a property query on an edge of zero length falls here rather than
      /// returning a number.
      /// </summary>
      [System.ComponentModel.Description("Zero length edge. Can't query the property.")]
      AD_E_EDGE_ZERO_LENGTH = unchecked((int)0x80040254),
      /// <summary>
      /// Offset 85. The illegal equation syntax code is separate from
      /// AD_E_PARAMETER_EQUATION_UNSUPPORTED at offset 21 and AD_E_SERVER_INVALID_EXPRESSION at
      /// offset 28.
      /// </summary>
      [System.ComponentModel.Description("Illegal equation syntax. Unable to process the equation")]
      AD_E_EQUATION_ILLEGAL = unchecked((int)0x80040255),
      [System.ComponentModel.Description("Geometry query failed. Unable to extract geometry data")]
      AD_E_GEOMETRY_QRY_FAILED = unchecked((int)0x80040256),
      /// <summary>
      /// Nineteen consecutive members, 0x80040257 to 0x80040269, carry fully qualified Java
      /// exception class names as their Description. Matching a class name to a member by
      /// Description text works only for the exact full name, such as java.io.EOFException, not for
      /// a short name like EOFException.
      /// </summary>
      [System.ComponentModel.Description("java.lang.reflect.InvocationTargetException")]
      JAVA_E_INVOCATION_TARGET_EXCEPTION = unchecked((int)0x80040257),
      [System.ComponentModel.Description("java.lang.InstantiationException")]
      JAVA_E_INSTANTIATION_EXCEPTION = unchecked((int)0x80040258),
      [System.ComponentModel.Description("java.lang.NoSuchFieldException")]
      JAVA_E_NO_SUCH_FIELD_EXCEPTION = unchecked((int)0x80040259),
      [System.ComponentModel.Description("java.lang.NegativeArraySizeException")]
      JAVA_E_NEGATIVE_ARRAY_SIZE_EXCEPTION = unchecked((int)0x8004025A),
      /// <summary>
      /// Offset 91. Among the Java names this is the one that is an Error class rather than an
      /// Exception. It still gets an ordinary code in the same run.
      /// </summary>
      [System.ComponentModel.Description("java.lang.NoClassDefFoundError")]
      JAVA_E_NO_CLASS_DEF_FOUND_ERROR = unchecked((int)0x8004025B),
      [System.ComponentModel.Description("java.lang.RuntimeException")]
      JAVA_E_JAVA_LANG_RUNTIME_EXCEPTION = unchecked((int)0x8004025C),
      [System.ComponentModel.Description("java.lang.StringIndexOutOfBoundsException")]
      JAVA_E_STRING_INDEX_OUT_OF_BOUNDS_EXCEPTION = unchecked((int)0x8004025D),
      [System.ComponentModel.Description("java.lang.IndexOutOfBoundsException")]
      JAVA_E_INDEX_OUT_OF_BOUNDS_EXCEPTION = unchecked((int)0x8004025E),
      /// <summary>
      /// The java.io group runs from 0x8004025F to 0x80040263. The java.net group follows from
      /// 0x80040264 to 0x80040267.
      /// </summary>
      [System.ComponentModel.Description("java.io.EOFException")]
      JAVA_E_EOF_EXCEPTION = unchecked((int)0x8004025F),
      [System.ComponentModel.Description("java.io.FileNotFoundException")]
      JAVA_E_FILE_NOT_FOUND_EXCEPTION = unchecked((int)0x80040260),
      [System.ComponentModel.Description("java.io.NotActiveException")]
      JAVA_E_NOT_ACTIVE_EXCEPTION = unchecked((int)0x80040261),
      [System.ComponentModel.Description("java.io.InvalidObjectException")]
      JAVA_E_INVALIDOBJECT_EXCEPTION = unchecked((int)0x80040262),
      [System.ComponentModel.Description("java.io.ObjectStreamException")]
      JAVA_E_OBJECT_STREAM_EXCEPTION = unchecked((int)0x80040263),
      [System.ComponentModel.Description("java.net.SocketException")]
      JAVA_E_SOCKET_EXCEPTION = unchecked((int)0x80040264),
      [System.ComponentModel.Description("java.net.MalformedURLException")]
      JAVA_E_MALFORMED_URL_EXCEPTION = unchecked((int)0x80040265),
      [System.ComponentModel.Description("java.net.NoRouteToHostException")]
      JAVA_E_NO_ROUTE_TO_HOST_EXCEPTION = unchecked((int)0x80040266),
      [System.ComponentModel.Description("java.net.ConnectException")]
      JAVA_E_CONNECT_EXCEPTION = unchecked((int)0x80040267),
      /// <summary>
      /// The two java.util names close the Java run. The last, at 0x80040269 (offset 105, value
      /// -2147220887), is followed directly by the first repository code.
      /// </summary>
      [System.ComponentModel.Description("java.util.NoSuchElementException")]
      JAVA_E_NO_SUCH_ELEMENT_EXCEPTION = unchecked((int)0x80040268),
      [System.ComponentModel.Description("java.util.EmptyStackException")]
      JAVA_E_EMPTY_STACK_EXCEPTION = unchecked((int)0x80040269),
      /// <summary>
      /// Repository codes start here at 0x8004026A, offset 106, value -2147220886, and run to
      /// 0x800402FE, 149 members in all. For most of them the Description repeats the member name,
      /// so showing the text shows an identifier rather than a sentence. One more repository code
      /// sits outside this run at 0x8004031A.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_FOLDER_NAME_ALREADY_EXISTS_IN_FOLDER")]
      ERR_REPO_FOLDER_NAME_ALREADY_EXISTS_IN_FOLDER = unchecked((int)0x8004026A),
      [System.ComponentModel.Description("ERR_REPO_ITEM_NAME_ALREADY_EXISTS_IN_FOLDER")]
      ERR_REPO_ITEM_NAME_ALREADY_EXISTS_IN_FOLDER = unchecked((int)0x8004026B),
      [System.ComponentModel.Description("ERR_REPO_NO_FOLDER_ITEM_NAME")]
      ERR_REPO_NO_FOLDER_ITEM_NAME = unchecked((int)0x8004026C),
      /// <summary>
      /// Offset 109. The version-already-exists case for an item is separate from the item and
      /// folder existence codes at 0x80040277 and 0x80040278.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_VERSION_ALREADY_EXISTS_FOR_ITEM")]
      ERR_REPO_VERSION_ALREADY_EXISTS_FOR_ITEM = unchecked((int)0x8004026D),
      [System.ComponentModel.Description("ERR_REPO_NO_HISTORY")]
      ERR_REPO_NO_HISTORY = unchecked((int)0x8004026E),
      [System.ComponentModel.Description("ERR_REPO_COULD_NOT_FIND_NOTE")]
      ERR_REPO_COULD_NOT_FIND_NOTE = unchecked((int)0x8004026F),
      /// <summary>
      /// Reference validation codes run from 0x80040270 to 0x80040276: null reference, missing
      /// repository name, missing folder path, then bad folder path, item name, repository name and
      /// version id.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_INVALID_NULL_REFERENCE")]
      ERR_REPO_INVALID_NULL_REFERENCE = unchecked((int)0x80040270),
      [System.ComponentModel.Description("ERR_REPO_INVALID_REF_MISSING_REPO_NAME")]
      ERR_REPO_INVALID_REF_MISSING_REPO_NAME = unchecked((int)0x80040271),
      [System.ComponentModel.Description("ERR_REPO_INVALID_REF_MISSING_FOLDER_PATH")]
      ERR_REPO_INVALID_REF_MISSING_FOLDER_PATH = unchecked((int)0x80040272),
      [System.ComponentModel.Description("ERR_REPO_INVALID_REF_BAD_FOLDER_PATH")]
      ERR_REPO_INVALID_REF_BAD_FOLDER_PATH = unchecked((int)0x80040273),
      [System.ComponentModel.Description("ERR_REPO_INVALID_REF_BAD_ITEM_NAME")]
      ERR_REPO_INVALID_REF_BAD_ITEM_NAME = unchecked((int)0x80040274),
      [System.ComponentModel.Description("ERR_REPO_INVALID_REF_BAD_REPO_NAME")]
      ERR_REPO_INVALID_REF_BAD_REPO_NAME = unchecked((int)0x80040275),
      [System.ComponentModel.Description("ERR_REPO_INVALID_REF_BAD_VERSION_ID")]
      ERR_REPO_INVALID_REF_BAD_VERSION_ID = unchecked((int)0x80040276),
      [System.ComponentModel.Description("ERR_REPO_ITEM_ALREADY_EXISTS")]
      ERR_REPO_ITEM_ALREADY_EXISTS = unchecked((int)0x80040277),
      [System.ComponentModel.Description("ERR_REPO_FOLDER_ALREADY_EXISTS")]
      ERR_REPO_FOLDER_ALREADY_EXISTS = unchecked((int)0x80040278),
      [System.ComponentModel.Description("ERR_REPO_FORWARDING_ADDRESS")]
      ERR_REPO_FORWARDING_ADDRESS = unchecked((int)0x80040279),
      [System.ComponentModel.Description("ERR_REPO_REPO_NOT_FOUND")]
      ERR_REPO_REPO_NOT_FOUND = unchecked((int)0x8004027A),
      /// <summary>
      /// The map-related codes sit at 0x8004027B to 0x80040282: not in map, reference and folder
      /// not found, collisions, and unregister failures. ERR_REPO_TARGET_REF_NOT_IN_MAP is apart
      /// from them at 0x800402A4.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_FOLDER_NOT_IN_MAP")]
      ERR_REPO_FOLDER_NOT_IN_MAP = unchecked((int)0x8004027B),
      [System.ComponentModel.Description("ERR_REPO_ITEM_NOT_IN_MAP")]
      ERR_REPO_ITEM_NOT_IN_MAP = unchecked((int)0x8004027C),
      [System.ComponentModel.Description("ERR_REPO_REFERENCE_NOT_FOUND")]
      ERR_REPO_REFERENCE_NOT_FOUND = unchecked((int)0x8004027D),
      [System.ComponentModel.Description("ERR_REPO_FOLDER_NOT_FOUND")]
      ERR_REPO_FOLDER_NOT_FOUND = unchecked((int)0x8004027E),
      [System.ComponentModel.Description("ERR_REPO_MAP_COLLISION_ITEM")]
      ERR_REPO_MAP_COLLISION_ITEM = unchecked((int)0x8004027F),
      [System.ComponentModel.Description("ERR_REPO_MAP_COLLISION_FOLDER")]
      ERR_REPO_MAP_COLLISION_FOLDER = unchecked((int)0x80040280),
      [System.ComponentModel.Description("ERR_REPO_UNREGISTER_FOLDER_FAILURE")]
      ERR_REPO_UNREGISTER_FOLDER_FAILURE = unchecked((int)0x80040281),
      [System.ComponentModel.Description("ERR_REPO_UNREGISTER_ITEM_FAILURE")]
      ERR_REPO_UNREGISTER_ITEM_FAILURE = unchecked((int)0x80040282),
      [System.ComponentModel.Description("ERR_REPO_REPO_INSTANCE_ALREADY_EXISTS")]
      ERR_REPO_REPO_INSTANCE_ALREADY_EXISTS = unchecked((int)0x80040283),
      [System.ComponentModel.Description("ERR_REPO_INVALID_SECURE_OBJECT_TYPE")]
      ERR_REPO_INVALID_SECURE_OBJECT_TYPE = unchecked((int)0x80040284),
      [System.ComponentModel.Description("ERR_REPO_ROOT_PATH_ALREADY_EXISTS")]
      ERR_REPO_ROOT_PATH_ALREADY_EXISTS = unchecked((int)0x80040285),
      /// <summary>
      /// Eight directory creation codes run in a row, 0x80040286 to 0x8004028D: root, histories,
      /// labels, projects, recycle bin, properties, versions and workspaces. A caller can tell from
      /// the value which directory could not be created.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_NOT_CREATE_ROOT_DIR")]
      ERR_REPO_NOT_CREATE_ROOT_DIR = unchecked((int)0x80040286),
      [System.ComponentModel.Description("ERR_REPO_NOT_CREATE_HISTORIES_DIR")]
      ERR_REPO_NOT_CREATE_HISTORIES_DIR = unchecked((int)0x80040287),
      [System.ComponentModel.Description("ERR_REPO_NOT_CREATE_LABELS_DIR")]
      ERR_REPO_NOT_CREATE_LABELS_DIR = unchecked((int)0x80040288),
      [System.ComponentModel.Description("ERR_REPO_NOT_CREATE_PROJECTS_DIR")]
      ERR_REPO_NOT_CREATE_PROJECTS_DIR = unchecked((int)0x80040289),
      [System.ComponentModel.Description("ERR_REPO_NOT_CREATE_RECYCLEBIN_DIR")]
      ERR_REPO_NOT_CREATE_RECYCLEBIN_DIR = unchecked((int)0x8004028A),
      [System.ComponentModel.Description("ERR_REPO_NOT_CREATE_PROPERTIES_DIR")]
      ERR_REPO_NOT_CREATE_PROPERTIES_DIR = unchecked((int)0x8004028B),
      [System.ComponentModel.Description("ERR_REPO_NOT_CREATE_VERSIONS_DIR")]
      ERR_REPO_NOT_CREATE_VERSIONS_DIR = unchecked((int)0x8004028C),
      [System.ComponentModel.Description("ERR_REPO_NOT_CREATE_WORKSPACES_DIR")]
      ERR_REPO_NOT_CREATE_WORKSPACES_DIR = unchecked((int)0x8004028D),
      [System.ComponentModel.Description("ERR_REPO_FOLDER_DOES_NOT_EXIST")]
      ERR_REPO_FOLDER_DOES_NOT_EXIST = unchecked((int)0x8004028E),
      /// <summary>
      /// Offset 143, value -2147220849. The undo and redo history code is separate from
      /// ERR_REPO_NOT_UNDO_RESTORE at 0x80040293 and ERR_REPO_UNDO_COPY_FAIL at 0x800402A3.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_NO_UNDO_REDO_HISTORY")]
      ERR_REPO_NO_UNDO_REDO_HISTORY = unchecked((int)0x8004028F),
      [System.ComponentModel.Description("ERR_REPO_ITEM_POLICY_INVALID_SECURE_OBJECT_TYPE")]
      ERR_REPO_ITEM_POLICY_INVALID_SECURE_OBJECT_TYPE = unchecked((int)0x80040290),
      [System.ComponentModel.Description("DELETE_DIR")]
      ERR_REPO_NOT_DELETE_DIR = unchecked((int)0x80040291),
      [System.ComponentModel.Description("ERR_REPO_NOT_FIND_RECYCLEBIN_DATA")]
      ERR_REPO_NOT_FIND_RECYCLEBIN_DATA = unchecked((int)0x80040292),
      [System.ComponentModel.Description("ERR_REPO_NOT_UNDO_RESTORE")]
      ERR_REPO_NOT_UNDO_RESTORE = unchecked((int)0x80040293),
      [System.ComponentModel.Description("ERR_REPO_UNKNOWN_OBJECT_TYPE")]
      ERR_REPO_UNKNOWN_OBJECT_TYPE = unchecked((int)0x80040294),
      [System.ComponentModel.Description("ERR_REPO_FOLDERITEM_IN_UNKNOWN_FORMAT")]
      ERR_REPO_FOLDERITEM_IN_UNKNOWN_FORMAT = unchecked((int)0x80040295),
      /// <summary>
      /// File input and output codes are scattered: write at 0x80040296, close at 0x80040297,
      /// delete at 0x8004029A and read at 0x8004029C. Recycle-bin load and store follow at
      /// 0x8004029D and 0x8004029E.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_NOT_WRITE_FILE_TO_DISK")]
      ERR_REPO_NOT_WRITE_FILE_TO_DISK = unchecked((int)0x80040296),
      [System.ComponentModel.Description("ERR_REPO_NOT_CLOSE_FILE")]
      ERR_REPO_NOT_CLOSE_FILE = unchecked((int)0x80040297),
      [System.ComponentModel.Description("ERR_REPO_INVALID_LABEL_FILENAME")]
      ERR_REPO_INVALID_LABEL_FILENAME = unchecked((int)0x80040298),
      [System.ComponentModel.Description("ERR_REPO_EXISTING_LABEL_REFERENCES")]
      ERR_REPO_EXISTING_LABEL_REFERENCES = unchecked((int)0x80040299),
      [System.ComponentModel.Description("ERR_REPO_NOT_DELETE_FILE")]
      ERR_REPO_NOT_DELETE_FILE = unchecked((int)0x8004029A),
      [System.ComponentModel.Description("ERR_REPO_INVALID_REFERENCE_COUNT")]
      ERR_REPO_INVALID_REFERENCE_COUNT = unchecked((int)0x8004029B),
      [System.ComponentModel.Description("ERR_REPO_NOT_READ_FILE_FROM_DISK")]
      ERR_REPO_NOT_READ_FILE_FROM_DISK = unchecked((int)0x8004029C),
      [System.ComponentModel.Description("ERR_REPO_NOT_LOAD_RECYCLEBIN_FROM_DISK")]
      ERR_REPO_NOT_LOAD_RECYCLEBIN_FROM_DISK = unchecked((int)0x8004029D),
      [System.ComponentModel.Description("ERR_REPO_NOT_STORE_RECYCLEBIN_TO_DISK")]
      ERR_REPO_NOT_STORE_RECYCLEBIN_TO_DISK = unchecked((int)0x8004029E),
      [System.ComponentModel.Description("ERR_REPO_VERSION_IN_UNKNOWN_FORMAT")]
      ERR_REPO_VERSION_IN_UNKNOWN_FORMAT = unchecked((int)0x8004029F),
      /// <summary>
      /// Offset 160, value -2147220832. This is the first member whose hex ends past 0x2A0. All
      /// members still fit in the low 16 bits' range 0x0200 to 0x0344 above the shared 0x8004
      /// prefix.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_INVALID_USERID")]
      ERR_REPO_INVALID_USERID = unchecked((int)0x800402A0),
      [System.ComponentModel.Description("ERR_REPO_NO_DATA_FOR_THAT_VERSION")]
      ERR_REPO_NO_DATA_FOR_THAT_VERSION = unchecked((int)0x800402A1),
      [System.ComponentModel.Description("ERR_REPO_VERSIONHISTORY_IN_UNKNOWN_FORMAT")]
      ERR_REPO_VERSIONHISTORY_IN_UNKNOWN_FORMAT = unchecked((int)0x800402A2),
      [System.ComponentModel.Description("ERR_REPO_UNDO_COPY_FAIL")]
      ERR_REPO_UNDO_COPY_FAIL = unchecked((int)0x800402A3),
      [System.ComponentModel.Description("ERR_REPO_TARGET_REF_NOT_IN_MAP")]
      ERR_REPO_TARGET_REF_NOT_IN_MAP = unchecked((int)0x800402A4),
      [System.ComponentModel.Description("ERR_REPO_NO_ITEM_OR_FOLDER_REFERENCES")]
      ERR_REPO_NO_ITEM_OR_FOLDER_REFERENCES = unchecked((int)0x800402A5),
      [System.ComponentModel.Description("ERR_REPO_NO_REPO_SELECTED")]
      ERR_REPO_NO_REPO_SELECTED = unchecked((int)0x800402A6),
      [System.ComponentModel.Description("ERR_REPO_NODE_ALREADY_EXISTS")]
      ERR_REPO_NODE_ALREADY_EXISTS = unchecked((int)0x800402A7),
      [System.ComponentModel.Description("ERR_REPO_NOT_REMOVE_NODE")]
      ERR_REPO_NOT_REMOVE_NODE = unchecked((int)0x800402A8),
      [System.ComponentModel.Description("ERR_REPO_INVALID_THUMBNAIL_TYPE")]
      ERR_REPO_INVALID_THUMBNAIL_TYPE = unchecked((int)0x800402A9),
      [System.ComponentModel.Description("ERR_REPO_INVALID_COLUMN_NUMBER")]
      ERR_REPO_INVALID_COLUMN_NUMBER = unchecked((int)0x800402AA),
      /// <summary>
      /// Six name-format codes run in a row, 0x800402AB to 0x800402B0: invalid length, tab
      /// character, invalid character, too long, leading period and trailing period.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_INVALID_NAME_LENGTH")]
      ERR_REPO_INVALID_NAME_LENGTH = unchecked((int)0x800402AB),
      [System.ComponentModel.Description("ERR_REPO_INVALID_CHAR_TAB")]
      ERR_REPO_INVALID_CHAR_TAB = unchecked((int)0x800402AC),
      [System.ComponentModel.Description("ERR_REPO_INVALID_CHAR")]
      ERR_REPO_INVALID_CHAR = unchecked((int)0x800402AD),
      [System.ComponentModel.Description("ERR_REPO_NAME_EXCEEDS_MAX_LENGTH")]
      ERR_REPO_NAME_EXCEEDS_MAX_LENGTH = unchecked((int)0x800402AE),
      [System.ComponentModel.Description("ERR_REPO_NAME_CANNOT_BEGIN_WITH_PERIOD")]
      ERR_REPO_NAME_CANNOT_BEGIN_WITH_PERIOD = unchecked((int)0x800402AF),
      [System.ComponentModel.Description("ERR_REPO_NAME_CANNOT_END_WITH_PERIOD")]
      ERR_REPO_NAME_CANNOT_END_WITH_PERIOD = unchecked((int)0x800402B0),
      /// <summary>
      /// Offset 177. The read-only repository code comes directly before the permission codes but
      /// is not one of them. A test on the NO_PERMISSION prefix does not include it.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_REPO_IS_READONLY")]
      ERR_REPO_REPO_IS_READONLY = unchecked((int)0x800402B1),
      /// <summary>
      /// Thirty permission-denied codes run without a gap from 0x800402B2 to 0x800402CF, with nine
      /// more from 0x800402F4 to 0x800402FC. A range test over the first run misses the second.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_ADD_NOTE")]
      ERR_REPO_NO_PERMISSION_TO_ADD_NOTE = unchecked((int)0x800402B2),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_BRANCH")]
      ERR_REPO_NO_PERMISSION_TO_BRANCH = unchecked((int)0x800402B3),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_COPY_FOLDER")]
      ERR_REPO_NO_PERMISSION_TO_COPY_FOLDER = unchecked((int)0x800402B4),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_COPY_ITEM")]
      ERR_REPO_NO_PERMISSION_TO_COPY_ITEM = unchecked((int)0x800402B5),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_CREATE_FOLDER")]
      ERR_REPO_NO_PERMISSION_TO_CREATE_FOLDER = unchecked((int)0x800402B6),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_CREATE_ITEM")]
      ERR_REPO_NO_PERMISSION_TO_CREATE_ITEM = unchecked((int)0x800402B7),
      [System.ComponentModel.Description("ERMISSION_TO_DELETE_FOLDER")]
      ERR_REPO_NO_PERMISSION_TO_DELETE_FOLDER = unchecked((int)0x800402B8),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_DELETE_ITEM")]
      ERR_REPO_NO_PERMISSION_TO_DELETE_ITEM = unchecked((int)0x800402B9),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_DELETE_NOTE")]
      ERR_REPO_NO_PERMISSION_TO_DELETE_NOTE = unchecked((int)0x800402BA),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_READ_FOLDER")]
      ERR_REPO_NO_PERMISSION_TO_READ_FOLDER = unchecked((int)0x800402BB),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_EMPTY_RECYCLEBIN")]
      ERR_REPO_NO_PERMISSION_TO_EMPTY_RECYCLEBIN = unchecked((int)0x800402BC),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_MOVE_ITEM")]
      ERR_REPO_NO_PERMISSION_TO_MOVE_ITEM = unchecked((int)0x800402BD),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_MOVE_FOLDER")]
      ERR_REPO_NO_PERMISSION_TO_MOVE_FOLDER = unchecked((int)0x800402BE),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_READ_HISTORY")]
      ERR_REPO_NO_PERMISSION_TO_READ_HISTORY = unchecked((int)0x800402BF),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_READ_ITEM")]
      ERR_REPO_NO_PERMISSION_TO_READ_ITEM = unchecked((int)0x800402C0),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_GET_READABLE_WORKSPACE")]
      ERR_REPO_NO_PERMISSION_TO_GET_READABLE_WORKSPACE = unchecked((int)0x800402C1),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_GET_WRITABLE_WORKSPACE")]
      ERR_REPO_NO_PERMISSION_TO_GET_WRITABLE_WORKSPACE = unchecked((int)0x800402C2),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_IMPORTMOVE_FOLDER")]
      ERR_REPO_NO_PERMISSION_TO_IMPORTMOVE_FOLDER = unchecked((int)0x800402C3),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_IMPORTMOVE_ITEM")]
      ERR_REPO_NO_PERMISSION_TO_IMPORTMOVE_ITEM = unchecked((int)0x800402C4),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_CHECKOUT")]
      ERR_REPO_NO_PERMISSION_TO_CHECKOUT = unchecked((int)0x800402C5),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_PIN")]
      ERR_REPO_NO_PERMISSION_TO_PIN = unchecked((int)0x800402C6),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_PURGE")]
      ERR_REPO_NO_PERMISSION_TO_PURGE = unchecked((int)0x800402C7),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_RENAME_FOLDER")]
      ERR_REPO_NO_PERMISSION_TO_RENAME_FOLDER = unchecked((int)0x800402C8),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_RENAME_ITEM")]
      ERR_REPO_NO_PERMISSION_TO_RENAME_ITEM = unchecked((int)0x800402C9),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_ROLLBACK")]
      ERR_REPO_NO_PERMISSION_TO_ROLLBACK = unchecked((int)0x800402CA),
      /// <summary>
      /// The two admin permission codes, for folder and item, sit inside the permission run at
      /// 0x800402CB and 0x800402CC. Their names carry AS_ADMIN rather than TO_.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_AS_ADMIN_FOR_FOLDER")]
      ERR_REPO_NO_PERMISSION_AS_ADMIN_FOR_FOLDER = unchecked((int)0x800402CB),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_AS_ADMIN_FOR_ITEM")]
      ERR_REPO_NO_PERMISSION_AS_ADMIN_FOR_ITEM = unchecked((int)0x800402CC),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_SHARE")]
      ERR_REPO_NO_PERMISSION_TO_SHARE = unchecked((int)0x800402CD),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_UNPIN")]
      ERR_REPO_NO_PERMISSION_TO_UNPIN = unchecked((int)0x800402CE),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_UPDATE")]
      ERR_REPO_NO_PERMISSION_TO_UPDATE = unchecked((int)0x800402CF),
      /// <summary>
      /// Offset 208, value -2147220784. GUID lookup failure is its own code, apart from the
      /// reference and map not-found codes earlier in the run.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_GUID_NOT_FOUND")]
      ERR_REPO_GUID_NOT_FOUND = unchecked((int)0x800402D0),
      /// <summary>
      /// Recycle-bin restrictions cluster from 0x800402D1 to 0x800402E3, with a few non-recycle-bin
      /// codes mixed in, such as root folder move at 0x800402DA and missing file repository at
      /// 0x800402DF.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_NO_BRANCHING_FROM_RECYCLEBIN")]
      ERR_REPO_NO_BRANCHING_FROM_RECYCLEBIN = unchecked((int)0x800402D1),
      [System.ComponentModel.Description("ERR_REPO_NO_BRANCHING_INTO_RECYCLEBIN")]
      ERR_REPO_NO_BRANCHING_INTO_RECYCLEBIN = unchecked((int)0x800402D2),
      [System.ComponentModel.Description("ERR_REPO_NO_COPY_RECYCLEBIN")]
      ERR_REPO_NO_COPY_RECYCLEBIN = unchecked((int)0x800402D3),
      [System.ComponentModel.Description("ERR_REPO_NO_COPY_FOLDERS_INTO_RECYCLEBIN")]
      ERR_REPO_NO_COPY_FOLDERS_INTO_RECYCLEBIN = unchecked((int)0x800402D4),
      [System.ComponentModel.Description("ERR_REPO_NO_COPY_ITEMS_FROM_RECYCLEBIN")]
      ERR_REPO_NO_COPY_ITEMS_FROM_RECYCLEBIN = unchecked((int)0x800402D5),
      [System.ComponentModel.Description("ERR_REPO_NO_COPY_ITEMS_INTO_RECYCLEBIN")]
      ERR_REPO_NO_COPY_ITEMS_INTO_RECYCLEBIN = unchecked((int)0x800402D6),
      [System.ComponentModel.Description("ERR_REPO_RECYCLEBIN_IS_RESERVED_NAME")]
      ERR_REPO_RECYCLEBIN_IS_RESERVED_NAME = unchecked((int)0x800402D7),
      [System.ComponentModel.Description("ERR_REPO_NO_DELETE_RECYCLEBIN")]
      ERR_REPO_NO_DELETE_RECYCLEBIN = unchecked((int)0x800402D8),
      [System.ComponentModel.Description("ERR_REPO_NO_MOVE_RECYCLEBIN")]
      ERR_REPO_NO_MOVE_RECYCLEBIN = unchecked((int)0x800402D9),
      /// <summary>
      /// Offset 218. Root folder move (0x800402DA) and root folder rename (0x800402E1) are separate
      /// codes from the recycle-bin move and rename codes near them.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_NO_MOVE_ROOT_FOLDER")]
      ERR_REPO_NO_MOVE_ROOT_FOLDER = unchecked((int)0x800402DA),
      [System.ComponentModel.Description("ERR_REPO_NO_ACCESS_TO_ITEMS_IN_RECYCLEBIN")]
      ERR_REPO_NO_ACCESS_TO_ITEMS_IN_RECYCLEBIN = unchecked((int)0x800402DB),
      [System.ComponentModel.Description("ERR_REPO_NO_MOVE_FOLDERS_INTO_RECYCLEBIN")]
      ERR_REPO_NO_MOVE_FOLDERS_INTO_RECYCLEBIN = unchecked((int)0x800402DC),
      [System.ComponentModel.Description("ERR_REPO_NO_MOVE_ITEMS_FROM_RECYCLEBIN")]
      ERR_REPO_NO_MOVE_ITEMS_FROM_RECYCLEBIN = unchecked((int)0x800402DD),
      [System.ComponentModel.Description("ERR_REPO_NO_MOVE_ITEMS_INTO_RECYCLEBIN")]
      ERR_REPO_NO_MOVE_ITEMS_INTO_RECYCLEBIN = unchecked((int)0x800402DE),
      [System.ComponentModel.Description("ERR_REPO_FILEREPO_DOES_NOT_EXIST")]
      ERR_REPO_FILEREPO_DOES_NOT_EXIST = unchecked((int)0x800402DF),
      [System.ComponentModel.Description("ERR_REPO_NO_RENAME_RECYCLEBIN")]
      ERR_REPO_NO_RENAME_RECYCLEBIN = unchecked((int)0x800402E0),
      [System.ComponentModel.Description("ERR_REPO_NO_RENAME_ROOT_FOLDER")]
      ERR_REPO_NO_RENAME_ROOT_FOLDER = unchecked((int)0x800402E1),
      [System.ComponentModel.Description("ERR_REPO_NO_SHARE_ITEMS_FROM_RECYCLEBIN")]
      ERR_REPO_NO_SHARE_ITEMS_FROM_RECYCLEBIN = unchecked((int)0x800402E2),
      [System.ComponentModel.Description("ERR_REPO_NO_SHARE_ITEMS_INTO_RECYCLEBIN")]
      ERR_REPO_NO_SHARE_ITEMS_INTO_RECYCLEBIN = unchecked((int)0x800402E3),
      /// <summary>
      /// Offset 228. An item already in the target (0x800402E4) and a folder already in the target
      /// (0x800402E9) use different values. The same holds for the destination-inside-source case
      /// at 0x800402EA.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_SOURCE_ITEM_ALREADY_IN_TARGET")]
      ERR_REPO_SOURCE_ITEM_ALREADY_IN_TARGET = unchecked((int)0x800402E4),
      [System.ComponentModel.Description("ERR_REPO_NO_CREATE_FOLDER")]
      ERR_REPO_NO_CREATE_FOLDER = unchecked((int)0x800402E5),
      [System.ComponentModel.Description("ERR_REPO_NO_DELETE_FOLDER_SECURITY_FILE")]
      ERR_REPO_NO_DELETE_FOLDER_SECURITY_FILE = unchecked((int)0x800402E6),
      [System.ComponentModel.Description("ERR_REPO_NO_DELETE_FOLDER")]
      ERR_REPO_NO_DELETE_FOLDER = unchecked((int)0x800402E7),
      [System.ComponentModel.Description("ERR_REPO_UNKNOWN_SECURE_OBJECT_TYPE")]
      ERR_REPO_UNKNOWN_SECURE_OBJECT_TYPE = unchecked((int)0x800402E8),
      [System.ComponentModel.Description("ERR_REPO_FOLDER_ALREADY_IN_TARGET")]
      ERR_REPO_FOLDER_ALREADY_IN_TARGET = unchecked((int)0x800402E9),
      [System.ComponentModel.Description("ERR_REPO_DEST_CANNOT_BE_SUBFOLDER_OF_SOURCE")]
      ERR_REPO_DEST_CANNOT_BE_SUBFOLDER_OF_SOURCE = unchecked((int)0x800402EA),
      /// <summary>
      /// Folder and item name, type and rename failures come in pairs: invalid folder name
      /// 0x800402EB and invalid item name 0x800402EE, not a directory 0x800402EC and not a file
      /// 0x800402F0, no rename folder 0x800402ED and no rename item 0x800402F1.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_INVALID_FOLDER_NAME")]
      ERR_REPO_INVALID_FOLDER_NAME = unchecked((int)0x800402EB),
      [System.ComponentModel.Description("ERR_REPO_FOLDER_REF_IS_NOT_DIRECTORY")]
      ERR_REPO_FOLDER_REF_IS_NOT_DIRECTORY = unchecked((int)0x800402EC),
      [System.ComponentModel.Description("ERR_REPO_NO_RENAME_FOLDER")]
      ERR_REPO_NO_RENAME_FOLDER = unchecked((int)0x800402ED),
      [System.ComponentModel.Description("ERR_REPO_INVALID_ITEM_NAME")]
      ERR_REPO_INVALID_ITEM_NAME = unchecked((int)0x800402EE),
      [System.ComponentModel.Description("ERR_REPO_ITEM_DOES_NOT_EXIST")]
      ERR_REPO_ITEM_DOES_NOT_EXIST = unchecked((int)0x800402EF),
      [System.ComponentModel.Description("ERR_REPO_ITEM_IS_NOT_A_FILE")]
      ERR_REPO_ITEM_IS_NOT_A_FILE = unchecked((int)0x800402F0),
      [System.ComponentModel.Description("ERR_REPO_NO_RENAME_ITEM")]
      ERR_REPO_NO_RENAME_ITEM = unchecked((int)0x800402F1),
      [System.ComponentModel.Description("ERR_REPO_NO_WRITE_FOLDER_LOCK_FILE")]
      ERR_REPO_NO_WRITE_FOLDER_LOCK_FILE = unchecked((int)0x800402F2),
      /// <summary>
      /// Offset 243, value -2147220749. A reference from another repository gets its own code,
      /// apart from the bad-reference codes at 0x80040273 to 0x80040276.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_REF_BELONGS_TO_ANOTHER_REPO")]
      ERR_REPO_REF_BELONGS_TO_ANOTHER_REPO = unchecked((int)0x800402F3),
      /// <summary>
      /// The second permission run starts here, 0x800402F4 to 0x800402FC. Several names end in
      /// _READ or _DELETE, naming the right that was missing for the compound operation.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_GET_NOTES")]
      ERR_REPO_NO_PERMISSION_TO_GET_NOTES = unchecked((int)0x800402F4),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_BRANCH_READ")]
      ERR_REPO_NO_PERMISSION_TO_BRANCH_READ = unchecked((int)0x800402F5),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_LABEL_ITEM_READ")]
      ERR_REPO_NO_PERMISSION_TO_LABEL_ITEM_READ = unchecked((int)0x800402F6),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_SHARE_READ")]
      ERR_REPO_NO_PERMISSION_TO_SHARE_READ = unchecked((int)0x800402F7),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_COPY_FOLDER_READ")]
      ERR_REPO_NO_PERMISSION_TO_COPY_FOLDER_READ = unchecked((int)0x800402F8),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_COPY_ITEM_READ")]
      ERR_REPO_NO_PERMISSION_TO_COPY_ITEM_READ = unchecked((int)0x800402F9),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_MOVE_FOLDER_DELETE")]
      ERR_REPO_NO_PERMISSION_TO_MOVE_FOLDER_DELETE = unchecked((int)0x800402FA),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_MOVE_ITEM_DELETE")]
      ERR_REPO_NO_PERMISSION_TO_MOVE_ITEM_DELETE = unchecked((int)0x800402FB),
      [System.ComponentModel.Description("ERR_REPO_NO_PERMISSION_TO_LABEL_FOLDER_READ")]
      ERR_REPO_NO_PERMISSION_TO_LABEL_FOLDER_READ = unchecked((int)0x800402FC),
      /// <summary>
      /// Offset 253. Disk full is the second-to-last code of the main repository run. The run ends
      /// at 0x800402FE, offset 254.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_DISK_IS_FULL")]
      ERR_REPO_DISK_IS_FULL = unchecked((int)0x800402FD),
      [System.ComponentModel.Description("ERR_REPO_NO_UPDATE_CONSTITUENTS")]
      ERR_REPO_NO_UPDATE_CONSTITUENTS = unchecked((int)0x800402FE),
      /// <summary>
      /// Design codes resume at 0x800402FF, offset 255, value -2147220737. Going on to 0x80040300
      /// is a step of one like any other, so the numbering has no gap at the 0x300 boundary.
      /// </summary>
      [System.ComponentModel.Description("Unsupported dimension type")]
      AD_E_UNSUPPORTED_DIMENSION_TYPE = unchecked((int)0x800402FF),
      /// <summary>
      /// Offset 256. Per its text, extents cannot be queried on a suppressed feature. The same call
      /// on that feature can succeed once it is unsuppressed.
      /// </summary>
      [System.ComponentModel.Description("Extents query failed. Extents cannot be found for a suppressed feature")]
      AD_E_EXTENTS_QRY_FAILED = unchecked((int)0x80040300),
      /// <summary>
      /// Invalid direction type (0x80040301) and a direction object that does not match its type
      /// (0x80040302) are adjacent, separating a bad kind from a bad value.
      /// </summary>
      [System.ComponentModel.Description("Invalid Direction. Direction is of Unknown Type")]
      AD_E_INVALID_DIRECTION = unchecked((int)0x80040301),
      [System.ComponentModel.Description("Invalid Direction Object. Direction Object doesn't match the direction type or is an invalid object")]
      AD_E_INVALID_DIRECTION_OBJECT = unchecked((int)0x80040302),
      /// <summary>
      /// Offset 259. Per its text, color, transparency and reflectivity reads fail for an assembly
      /// occurrence, so callers reading these properties must handle this code for assemblies.
      /// </summary>
      [System.ComponentModel.Description("Color properties read unsupported for an assembly. Color properties (color, transparency & reflectivity) are not meaningful for an assembly occurence")]
      AD_E_COLOR_PROPERTY_READ_UNSUPPORTED = unchecked((int)0x80040303),
      /// <summary>
      /// Surface transform (0x80040304) and occurrence transform (0x8004030B) have the same
      /// restriction text but separate codes. A handler can tell which object was refused.
      /// </summary>
      [System.ComponentModel.Description("Surface Transform is invalid. It should not have any scale, shear, reflect or perspective component")]
      AD_E_INVALID_SURFACE_TRANSFORM = unchecked((int)0x80040304),
      [System.ComponentModel.Description("RENVONIX_THE_SAVE_OPERATION")]
      AD_E_INVALID_SAVE_OPERATION = unchecked((int)0x80040305),
      [System.ComponentModel.Description("Invalid Override Unit. It has to be valid length unit")]
      AD_E_INVALID_OVERRIDE_UNIT = unchecked((int)0x80040306),
      /// <summary>
      /// Offset 263, value -2147220729. Its text marks a function as obsolete, so a caller can tell
      /// this apart from a failure caused by its input.
      /// </summary>
      [System.ComponentModel.Description("This function is obsolete. Please do not use this function")]
      AD_E_OBSOLETE_FUNCTION = unchecked((int)0x80040307),
      [System.ComponentModel.Description("Cannot apply transform on a root occurrence in an assembly")]
      AD_E_CANNOT_TRANSFORM_ROOT_OCCURRENCE = unchecked((int)0x80040308),
      /// <summary>
      /// Offset 265. Per its text, the last row of the 16-element array must be 0, 0, 0, 1. An
      /// array ending in 0, 0, 0, 2 falls here, as does one that scales any axis to zero.
      /// </summary>
      [System.ComponentModel.Description("Unsupported transform. Only affine transforms are supported. Perspective components and uniform scaling component(last element in array) should be [0 0 0 1]T. Also transform should not lead to zero scaling")]
      AD_E_UNSUPPORTED_TRANSFORM_DATA = unchecked((int)0x80040309),
      /// <summary>
      /// Offset 266. Per its text, scale factors below 0.000001 are refused. For example, 0.0000005
      /// and -2 fall in this case, while 0.000001 itself does not.
      /// </summary>
      [System.ComponentModel.Description("Invalid scale factor. Scale factor cannot be less than 0.000001 or a negative value")]
      AD_E_INVALID_SCALE_FACTOR = unchecked((int)0x8004030A),
      [System.ComponentModel.Description("Occurrence Transform is invalid. It should not have any scale, shear, reflect or perspective component")]
      AD_E_INVALID_OCCURRENCE_TRANSFORM = unchecked((int)0x8004030B),
      [System.ComponentModel.Description("This property is not supported for root occurrence and part occurences in an assembly")]
      AD_E_UNSUPPORTED_OCCURRENCE_PROPERTY = unchecked((int)0x8004030C),
      [System.ComponentModel.Description("Transformation of subassemblies is unsupported")]
      AD_E_SUBASSEMBLY_TRANSFORM_UNSUPPORTED = unchecked((int)0x8004030D),
      /// <summary>
      /// The transaction codes set a call order. Modifying a parameter with no transaction opened
      /// falls under 0x8004030F. Closing or cancelling when none is open falls under 0x8004030E.
      /// </summary>
      [System.ComponentModel.Description("No opened transaction found to Close or Cancel")]
      AD_E_NO_OPEN_TRANSACTION_TO_CLOSE_OR_CANCEL = unchecked((int)0x8004030E),
      [System.ComponentModel.Description("No opened transaction found. OpenParameterTransaction () should be called prior to any Parameter modifications. Can not modify parameter")]
      AD_E_NO_OPEN_TRANSACTION_TO_MODIFY_PARAMETER = unchecked((int)0x8004030F),
      /// <summary>
      /// Unit mismatch codes for distance, angle and unitless scale or count parameters run in a
      /// row, 0x80040310 to 0x80040312. Each names the parameter kind whose unit was refused.
      /// </summary>
      [System.ComponentModel.Description("Invalid length unit given for distance parameter")]
      AD_E_INVALID_LENGTH_UNIT_FOR_DISTANCE_PARAMETER = unchecked((int)0x80040310),
      [System.ComponentModel.Description("Invalid angle unit given for angle parameter")]
      AD_E_INVALID_ANGLE_UNIT_FOR_ANGLE_PARAMETER = unchecked((int)0x80040311),
      [System.ComponentModel.Description("Invalid unit given for unitless Scale/Count type parameter")]
      AD_E_INVALID_UNIT_FOR_SCALE_OR_COUNT_PARAMETER = unchecked((int)0x80040312),
      /// <summary>
      /// Offset 275, value -2147220717. Per its text, this blocks setting an equation on a
      /// parameter driven from outside, while other edits on it are not covered by this code.
      /// </summary>
      [System.ComponentModel.Description("Setting Equation is not permitted on Externally Driven parameter")]
      AD_E_CANNOT_SET_EQUATION_ON_EXTERNALLY_DRIVEN_PARAMETER = unchecked((int)0x80040313),
      /// <summary>
      /// Offset 276. A zero-length vector, such as (0, 0, 0), cannot define a transformation, so
      /// this code is distinct from the non-invertible transform code at 0x80040319.
      /// </summary>
      [System.ComponentModel.Description("Cannot create Transformation with Zero Vector")]
      AD_E_CANNOT_CREATE_TRANSFORM_WITH_ZERO_VECTOR = unchecked((int)0x80040314),
      [System.ComponentModel.Description("Next Element does not exist on this DIEnum")]
      AD_E_NEXT_ELEMENT_UNAVAILABLE = unchecked((int)0x80040315),
      /// <summary>
      /// File name and format codes run in a row from 0x80040316 to 0x80040318: invalid or missing
      /// name, unknown format, and target already existing. By its text, the last one refuses to
      /// overwrite.
      /// </summary>
      [System.ComponentModel.Description("Invalid or Null file name. No file name was supplied or the file does not exist")]
      AD_E_INVALID_FILE_NAME = unchecked((int)0x80040316),
      [System.ComponentModel.Description("Unknown or unsupported file format")]
      AD_E_UNSUPPORTED_FILE_FORMAT = unchecked((int)0x80040317),
      [System.ComponentModel.Description("The file already exists. Cannot overwrite the existing file")]
      AD_E_FILE_ALREADY_EXISTS = unchecked((int)0x80040318),
      [System.ComponentModel.Description("The transform is not invertible")]
      AD_E_TRANSFORM_NOT_INVERTIBLE = unchecked((int)0x80040319),
      /// <summary>
      /// Offset 282, value -2147220710. This repository code sits outside the main ERR_REPO run,
      /// 0x8004026A to 0x800402FE, so a test on that range alone misses it. Locked-file saving has
      /// its own code at 0x80040344.
      /// </summary>
      [System.ComponentModel.Description("ERR_REPO_FILE_LOCKED_BY_OTHER_USER")]
      ERR_REPO_FILE_LOCKED_BY_OTHER_USER = unchecked((int)0x8004031A),
      /// <summary>
      /// From 0x8004031B on, several members are named AD_ without the E_ segment. Code that picks
      /// members by the AD_E_ name prefix misses them even though their values continue the same
      /// sequence.
      /// </summary>
      [System.ComponentModel.Description("Application is already initialized. Initialization is not permitted again")]
      AD_APP_ALREADY_INITIALIZED = unchecked((int)0x8004031B),
      /// <summary>
      /// Already initialized (0x8004031B) and terminating (0x8004031C) are the two codes for
      /// initialization at the wrong point in the application lifecycle.
      /// </summary>
      [System.ComponentModel.Description("Application is terminating. Initialization is not permitted now")]
      AD_APP_IS_TERMINATING_CANNOT_INITIALIZE = unchecked((int)0x8004031C),
      [System.ComponentModel.Description("It is not valid to specify a format, when unit is required")]
      AD_NOT_VALID_TO_SPECIFY_FORMAT = unchecked((int)0x8004031D),
      /// <summary>
      /// Offset 286. Per its text, the feature was still created and added to the features list.
      /// Unlike most codes here, a caller receiving this value may find a new, flawed feature in
      /// the model.
      /// </summary>
      [System.ComponentModel.Description("Feature is created and is available in features list. This feature has error")]
      AD_FEATURE_HAS_ERROR = unchecked((int)0x8004031E),
      /// <summary>
      /// License codes are not adjacent: general key at 0x8004031F, sheet metal at 0x80040320 and
      /// drawings at 0x80040331. A check for license failures must list all three.
      /// </summary>
      [System.ComponentModel.Description("License key is not found or expired")]
      AD_INVALID_LICENSE_KEY = unchecked((int)0x8004031F),
      [System.ComponentModel.Description("License key is not valid to Create/Edit/Save/Export Sheet Metal workspaces")]
      AD_INVALID_LICENSE_KEY_FOR_SHEET_METAL = unchecked((int)0x80040320),
      [System.ComponentModel.Description("Browser is not found for this session")]
      AD_BROWSER_NOT_FOUND = unchecked((int)0x80040321),
      [System.ComponentModel.Description("Invalid object passed")]
      AD_INVALID_OBJECT = unchecked((int)0x80040322),
      /// <summary>
      /// The radius count code (0x80040323) and the general array size code (0x80040324) are
      /// adjacent. The first covers radius counts that differ from the number of topology objects,
      /// for example 3 radii for 4 edges.
      /// </summary>
      [System.ComponentModel.Description("Number of Start/End Radiui is not matching with the given number of Topology objects")]
      AD_NOT_MATCHING_NUMBER_OF_RADIUI = unchecked((int)0x80040323),
      [System.ComponentModel.Description("Array sizes not matching")]
      AD_ARRAY_SIZES_NOT_MATCHING = unchecked((int)0x80040324),
      /// <summary>
      /// Offset 293, value -2147220699. Per its text, this applies only when an assembly has
      /// constraints or fixed occurrences; the same operation on an assembly without them is not
      /// covered by this code.
      /// </summary>
      [System.ComponentModel.Description("Not applicable for assembly with constraints or fixed occurrences")]
      AD_NOT_AVAILABLE_FOR_ASSEMBLY_WITH_CONSTRAINTS_OR_FIXED_OCCURRENCES = unchecked((int)0x80040325),
      [System.ComponentModel.Description("Invalid tolerance value passed")]
      AD_INVALID_TOLERANCE = unchecked((int)0x80040326),
      /// <summary>
      /// Offset 295. Sketch figures owned by a shape are refused under this code, separate from the
      /// general invalid sketch figure code at 0x8004024D.
      /// </summary>
      [System.ComponentModel.Description("Operation not available for sketch figures owned by a shape")]
      AD_E_INVALID_OWNED_FIGURE_OPERATION = unchecked((int)0x80040327),
      /// <summary>
      /// Vault codes run from 0x80040328 to 0x8004032A: not available, operation failed, and a
      /// mixed save target. By its text, the last means one save cannot send files of one assembly
      /// to two stores.
      /// </summary>
      [System.ComponentModel.Description("The Renvonix Vault is not available")]
      AD_E_VAULT_NOT_AVAILABLE = unchecked((int)0x80040328),
      [System.ComponentModel.Description("The attempted operation on the Renvonix Vault failed")]
      AD_E_VAULT_OPERATION_FAILED = unchecked((int)0x80040329),
      [System.ComponentModel.Description("Saving some files in an assembly to the Renvonix Vault and some to the Windows File System is not allowed.  Use SaveAll to transition from one to the other.")]
      AD_E_MULTIPLE_SAVE_TARGETS_NOT_ALLOWED = unchecked((int)0x8004032A),
      /// <summary>
      /// Offset 299, value -2147220693. The selection filter code reports an option that does not
      /// fit the filter, not a missing selection.
      /// </summary>
      [System.ComponentModel.Description("The specified option is not valid for this selection filter.")]
      AD_E_INVALID_SELECTION_FILTER = unchecked((int)0x8004032B),
      /// <summary>
      /// Loft codes come in two places: cross sections unavailable at 0x8004032C, then six loft
      /// input codes from 0x80040335 to 0x8004033A. A handler that wants all loft failures must
      /// cover both.
      /// </summary>
      [System.ComponentModel.Description("One or more of the Cross Sections for this loft are unavailable, due to it being a face that is not available in the current design state.")]
      AD_E_LOFT_CROSS_SECTIONS_UNAVAILABLE = unchecked((int)0x8004032C),
      [System.ComponentModel.Description("The input array of interpolation points is invalid.")]
      AD_E_INVALID_INTERPOLATION_POINT_ARRAY = unchecked((int)0x8004032D),
      /// <summary>
      /// Coincident points (0x8004032E) and the two missing-ID codes for reference figures and
      /// non-node sketch points (0x8004032F, 0x80040330) are consecutive.
      /// </summary>
      [System.ComponentModel.Description("Points being coincident to eachother within this figure is not valid.")]
      AD_E_COINCIDENT_POINTS = unchecked((int)0x8004032E),
      [System.ComponentModel.Description("Reference figures do not have an ID.")]
      AD_E_NO_REFERENCE_FIGURE_ID = unchecked((int)0x8004032F),
      [System.ComponentModel.Description("Non-node sketch points do not have an ID.")]
      AD_E_NO_SKETCH_POINT_ID = unchecked((int)0x80040330),
      [System.ComponentModel.Description("License key is not valid to Create/Edit/Save/Export Drawing workspaces")]
      AD_INVALID_LICENSE_KEY_FOR_DRAWINGS = unchecked((int)0x80040331),
      /// <summary>
      /// Package restore failure (0x80040332) and missing drawing templates (0x80040333) sit
      /// between the drawing license code and the sketch constraint code, with no grouping by area
      /// in the numbering.
      /// </summary>
      [System.ComponentModel.Description("Restoration of Package File failed")]
      AD_RESTORE_PACKAGE_FAILED = unchecked((int)0x80040332),
      [System.ComponentModel.Description("No installed drawing template files were found on the system.")]
      AD_NO_INSTALLED_DRAWING_TEMPLATES = unchecked((int)0x80040333),
      [System.ComponentModel.Description("Unsupported sketch constraint type")]
      AD_E_UNSUPPORTED_SKETCH_CONSTRAINT_TYPE = unchecked((int)0x80040334),
      [System.ComponentModel.Description("Invalid object type for a Loft cross section.")]
      AD_E_INVALID_LOFT_CROSS_SECTION = unchecked((int)0x80040335),
      [System.ComponentModel.Description("Not enough cross sections to create a Loft feature.")]
      AD_E_INSUFFICIENT_LOFT_CROSS_SECTIONS = unchecked((int)0x80040336),
      [System.ComponentModel.Description("Invalid object type for a guide curve.")]
      AD_E_INVALID_LOFT_GUIDE_CURVE = unchecked((int)0x80040337),
      [System.ComponentModel.Description("Invalid Guide Curve Type.")]
      AD_E_INVALID_LOFT_GUIDE_CURVE_TYPE = unchecked((int)0x80040338),
      [System.ComponentModel.Description("Invalid Loft tangency control parameter.")]
      AD_E_INVALID_LOFT_TANGENCY = unchecked((int)0x80040339),
      /// <summary>
      /// Offset 314, value -2147220678. Per its text, the length check covers one or more tangency
      /// control arrays, so the value alone does not say which array was wrong.
      /// </summary>
      [System.ComponentModel.Description("Invalid array length for one or more of the tangency control arrays.")]
      AD_E_INVALID_LOFT_TANGENCY_ARRAY_LENGTH = unchecked((int)0x8004033A),
      /// <summary>
      /// Drawing session (0x8004033B) and global parameter session (0x8004033C) failures follow the
      /// same pattern as the part and assembly session codes at 0x80040247 and 0x80040248.
      /// </summary>
      [System.ComponentModel.Description("Failed to create Drawing Session.")]
      AD_E_CREATE_DRAWING_SESSION_FAILED = unchecked((int)0x8004033B),
      [System.ComponentModel.Description("Failed to create Global Parameters Session.")]
      AD_E_CREATE_GLOBAL_PARAM_SESSION_FAILED = unchecked((int)0x8004033C),
      [System.ComponentModel.Description("Sketch creation is not feasible with the given points.")]
      AD_E_SKETCH_CREATION_NOT_FEASIBLE = unchecked((int)0x8004033D),
      /// <summary>
      /// Material and library codes run from 0x8004033E to 0x80040343. AD_E_FOLDER_ALREADY_EXIST
      /// here (0x80040341) is a different value from ERR_REPO_FOLDER_ALREADY_EXISTS (0x80040278).
      /// </summary>
      [System.ComponentModel.Description("Invalid Material.")]
      AD_E_MATERIAL_INVALID = unchecked((int)0x8004033E),
      [System.ComponentModel.Description("Material does not exist.")]
      AD_E_MATERIAL_NOT_EXIST = unchecked((int)0x8004033F),
      [System.ComponentModel.Description("Given library name is already exist.")]
      AD_E_LIBRARY_ALREADY_EXIST = unchecked((int)0x80040340),
      [System.ComponentModel.Description("Given folder name is already exist.")]
      AD_E_FOLDER_ALREADY_EXIST = unchecked((int)0x80040341),
      [System.ComponentModel.Description("Given material name is already exist.")]
      AD_E_MATERIAL_ALREADY_EXIST = unchecked((int)0x80040342),
      /// <summary>
      /// Offset 323. A write-access denial on the default material library is its own code,
      /// separate from the repository permission runs.
      /// </summary>
      [System.ComponentModel.Description("Don't have write access for default material library.")]
      AD_E_MATERIAL_WRITE_ACCESS_DENIED = unchecked((int)0x80040343),
      /// <summary>
      /// The last member is at offset 324, value -2147220668. The next value in the sequence is
      /// 0x80040345. Casting an unlisted int such as -2147220667 to CustomError still succeeds, but
      /// its ToString gives the number rather than a name, and no Description field is found for
      /// it.
      /// </summary>
      [System.ComponentModel.Description("Cannot save a Locked file. Try opening it stand alone, unlock it and then try again.")]
      AD_E_FILE_LOCKED_SAVE_NOT_ALLOWED = unchecked((int)0x80040344),
   }
}
