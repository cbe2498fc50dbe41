''' <summary>
''' One shared, read-only description per element keyword. Elements hold a reference to the entry
''' instead of copies of its fields. The entries are built once during type initialization, and
''' Instance keeps them referenced for the rest of the program.
''' </summary>
Friend NotInheritable Class InpElementType
    ''' <summary>
    ''' Key in Instance and the value ToString returns. It is stored exactly as passed, with case
    ''' kept.
    ''' </summary>
    Public ReadOnly TypeName As String
    ''' <summary>
    ''' Independent of Shape: several entries carry more nodes than their shape name suggests. For
    ''' example, MCL6 has 6 nodes with QUAD4, and GK3D18 has 18 with HEX8. Size per-element node
    ''' storage from this field, not from Shape.
    ''' </summary>
    Public ReadOnly NumberOfNodes As Integer
    ''' <summary>
    ''' The one-node entries SPRING1 and MASS use ShapeType.None, so code branching on Shape must
    ''' allow a type without a shape.
    ''' </summary>
    Public ReadOnly Shape As ShapeType
    ''' <summary>
    ''' The values used in this catalog are 2, 3 and 4, and the three-argument constructor leaves it
    ''' at 0. It is therefore not limited to 2 or 3.
    ''' </summary>
    Public ReadOnly Dimensions As Integer
    ''' <summary>
    ''' Exactly one value per type. It defaults to FeatureType.None when the three-argument
    ''' constructor is used.
    ''' </summary>
    Public ReadOnly Feature As FeatureType

    ' These constructors with extra parameters are to save memory. Rather than
    ' saving the same info repeatedly for every element, it's stored once for each type.
    ' Save here all Types which aren't actually created as an instance below (because
    ' they aren't used with fields, but only with entities, for example).
    Private Shared ReadOnly Instance As New Dictionary(Of String, InpElementType)

    ''' <summary>
    ''' Public, so code outside the class can add types at run time. Dimensions stays 0 and Feature
    ''' stays FeatureType.None, since neither is assigned here. A keyword that matches a catalog
    ''' entry replaces that entry in the lookup. CType then returns the new object while the Shared
    ''' field still holds the old one, and = between the two is False. A Nothing typeName makes the
    ''' dictionary indexer throw ArgumentNullException.
    ''' </summary>
    Public Sub New(typeName As String, numberOfNodes As Integer, shape As ShapeType)
        ' ReadOnly fields can be assigned only inside a constructor, so once this call returns the
        ' entry's keyword, node count and shape stay fixed for its lifetime. An entry added at run
        ' time through this path can never later be given Dimensions or Feature values.
        Me.TypeName = typeName
        ' The count is stored exactly as passed. Nothing here rejects zero, a negative number, or
        ' a count that disagrees with the shape, so any code that sizes per-element storage from
        ' NumberOfNodes depends on the caller passing a sensible value.
        Me.NumberOfNodes = numberOfNodes
        Me.Shape = shape

        ' Instance is declared above every catalog field, and Visual Basic runs shared field
        ' initializers in textual order, so the dictionary already exists when each catalog entry
        ' below is built. A catalog field placed above that declaration would find Instance still
        ' Nothing here, and the class would fail to initialize with a TypeInitializationException.
        ' The indexer assignment replaces an existing key instead of throwing, so a keyword
        ' registered twice keeps only the later object. Registration is the last statement, so
        ' every field is set before the lookup can return the entry.
        Instance(typeName) = Me
    End Sub

    ''' <summary>
    ''' Private, and used by the catalog fields below. It is the path that sets Dimensions and
    ''' Feature.
    ''' </summary>
    Private Sub New(typeName As String, numberOfNodes As Integer, shape As ShapeType, dimensions As Integer, feature As FeatureType)
        ' Every catalog field below is built through this constructor, so each catalog entry has
        ' all five fields set. For example, T3D2 is stored as TypeName "T3D2", NumberOfNodes 2,
        ' Shape LINE2, Dimensions 3 and Feature Truss.
        Me.TypeName = typeName
        Me.NumberOfNodes = numberOfNodes
        Me.Shape = shape
        ' Dimensions is copied without a range check. The catalog itself passes only 2, 3 or 4,
        ' but nothing in this constructor would stop another value.
        Me.Dimensions = dimensions
        ' Feature holds a single enum value, so an entry carries at most one of Truss, Spring or
        ' PlaneStrain, never a combination.
        Me.Feature = feature

        ' Same registration as the public constructor, kept last for the same reason: every field
        ' is assigned before CType can return the entry.
        Instance(typeName) = Me
    End Sub

    ' LINEAR ELEMENTS

    Public Shared ReadOnly SPRING1 As New InpElementType("SPRING1", 1, ShapeType.None, 3, FeatureType.Spring)
    ''' <summary>
    ''' New catalog entries must stay below the Instance declaration so that the registration in the
    ''' constructor finds the dictionary.
    ''' </summary>
    Public Shared ReadOnly MASS As New InpElementType("MASS", 1, ShapeType.None, 3, FeatureType.None)

    ''' <summary>
    ''' DCCAX2 is the first entry in the file with Dimensions 4. The same value appears later on the
    ''' CAX, CGAX, DCAX and COHAX area entries, so a branch on Dimensions = 4 picks up these
    ''' two-node line entries together with those triangles and quads.
    ''' </summary>
    Public Shared ReadOnly DCCAX2 As New InpElementType("DCCAX2", 2, ShapeType.LINE2, 4, FeatureType.None)
    ''' <summary>
    ''' Every field here matches DCCAX2 on the line above, and only the keyword differs. Equality is
    ''' by identity, so the two entries never compare equal even though their fields agree.
    ''' </summary>
    Public Shared ReadOnly DCCAX2D As New InpElementType("DCCAX2D", 2, ShapeType.LINE2, 4, FeatureType.None) ' undocumented
    ''' <summary>
    ''' From MAX1 down to GKAX2N, every entry has NumberOfNodes 2, LINE2, Dimensions 4 and Feature
    ''' None. Only the keyword tells them apart, so code that must treat one of them specially has
    ''' to compare the entry itself or its keyword, not its fields.
    ''' </summary>
    Public Shared ReadOnly MAX1 As New InpElementType("MAX1", 2, ShapeType.LINE2, 4, FeatureType.None)
    Public Shared ReadOnly MGAX1 As New InpElementType("MGAX1", 2, ShapeType.LINE2, 4, FeatureType.None)
    Public Shared ReadOnly SAX1 As New InpElementType("SAX1", 2, ShapeType.LINE2, 4, FeatureType.None)
    Public Shared ReadOnly DSAX1 As New InpElementType("DSAX1", 2, ShapeType.LINE2, 4, FeatureType.None)
    ''' <summary>
    ''' The four SAXA1 entries differ only in the last digit of the keyword. CType("SAXA13") and
    ''' CType("SAXA14") return two distinct objects whose fields are all equal.
    ''' </summary>
    Public Shared ReadOnly SAXA11 As New InpElementType("SAXA11", 2, ShapeType.LINE2, 4, FeatureType.None)
    Public Shared ReadOnly SAXA12 As New InpElementType("SAXA12", 2, ShapeType.LINE2, 4, FeatureType.None)
    Public Shared ReadOnly SAXA13 As New InpElementType("SAXA13", 2, ShapeType.LINE2, 4, FeatureType.None)
    Public Shared ReadOnly SAXA14 As New InpElementType("SAXA14", 2, ShapeType.LINE2, 4, FeatureType.None)
    ''' <summary>
    ''' GKAX2 and GKAX2N close the two-node group with the same field values as MAX1, so they fall
    ''' into exactly the same Shape and Dimensions branches.
    ''' </summary>
    Public Shared ReadOnly GKAX2 As New InpElementType("GKAX2", 2, ShapeType.LINE2, 4, FeatureType.None)
    Public Shared ReadOnly GKAX2N As New InpElementType("GKAX2N", 2, ShapeType.LINE2, 4, FeatureType.None)

    ''' <summary>
    ''' These are the three-node counterparts of the group above. They keep Dimensions 4 and Feature
    ''' None but carry NumberOfNodes 3 with LINE3, so MAX1 and MAX2 differ in both node count and
    ''' shape.
    ''' </summary>
    Public Shared ReadOnly MAX2 As New InpElementType("MAX2", 3, ShapeType.LINE3, 4, FeatureType.None)
    Public Shared ReadOnly MGAX2 As New InpElementType("MGAX2", 3, ShapeType.LINE3, 4, FeatureType.None)
    Public Shared ReadOnly SAX2 As New InpElementType("SAX2", 3, ShapeType.LINE3, 4, FeatureType.None)
    Public Shared ReadOnly DSAX2 As New InpElementType("DSAX2", 3, ShapeType.LINE3, 4, FeatureType.None)
    ''' <summary>
    ''' The T suffix on SAX2T changes no field: it has the same values as SAX2, and only the keyword
    ''' separates the two.
    ''' </summary>
    Public Shared ReadOnly SAX2T As New InpElementType("SAX2T", 3, ShapeType.LINE3, 4, FeatureType.None)
    ''' <summary>
    ''' SAXA21 to SAXA24 repeat the SAXA1 pattern with 3 nodes and LINE3. For example,
    ''' CType("SAXA22").NumberOfNodes is 3.
    ''' </summary>
    Public Shared ReadOnly SAXA21 As New InpElementType("SAXA21", 3, ShapeType.LINE3, 4, FeatureType.None)
    Public Shared ReadOnly SAXA22 As New InpElementType("SAXA22", 3, ShapeType.LINE3, 4, FeatureType.None)
    Public Shared ReadOnly SAXA23 As New InpElementType("SAXA23", 3, ShapeType.LINE3, 4, FeatureType.None)
    Public Shared ReadOnly SAXA24 As New InpElementType("SAXA24", 3, ShapeType.LINE3, 4, FeatureType.None)

    ''' <summary>
    ''' Dimensions doesn't follow the digits in the keyword. DC1D2 carries 3, and no entry in this
    ''' catalog carries 1, so a keyword's dimension label can't be recovered from this field.
    ''' </summary>
    Public Shared ReadOnly DC1D2 As New InpElementType("DC1D2", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly DCC1D2 As New InpElementType("DCC1D2", 2, ShapeType.LINE2, 3, FeatureType.None)
    ''' <summary>
    ''' Like the other D-suffixed keywords, DCC1D2D has the same fields as the keyword without the
    ''' suffix, here DCC1D2.
    ''' </summary>
    Public Shared ReadOnly DCC1D2D As New InpElementType("DCC1D2D", 2, ShapeType.LINE2, 3, FeatureType.None) ' undocumented
    ''' <summary>
    ''' The E suffix changes no field either: DC1D2E matches DC1D2 in node count, shape, Dimensions
    ''' and Feature.
    ''' </summary>
    Public Shared ReadOnly DC1D2E As New InpElementType("DC1D2E", 2, ShapeType.LINE2, 3, FeatureType.None)

    ''' <summary>
    ''' AC1D2 has the same field values as DC1D2, so a search by fields for "two nodes, LINE2,
    ''' Dimensions 3" returns both of them and many more.
    ''' </summary>
    Public Shared ReadOnly AC1D2 As New InpElementType("AC1D2", 2, ShapeType.LINE2, 3, FeatureType.None)

    ''' <summary>
    ''' Truss is set on entries with Dimensions 2 and with Dimensions 3, so Feature and Dimensions
    ''' must be checked separately.
    ''' </summary>
    Public Shared ReadOnly T2D2 As New InpElementType("T2D2", 2, ShapeType.LINE2, 2, FeatureType.Truss)
    ''' <summary>
    ''' Within the truss block, the digit after T matches Dimensions: every T2D entry carries 2 and
    ''' every T3D entry carries 3. Tracing T3D2H gives 2 nodes, LINE2, Dimensions 3 and Feature
    ''' Truss.
    ''' </summary>
    Public Shared ReadOnly T2D2H As New InpElementType("T2D2H", 2, ShapeType.LINE2, 2, FeatureType.Truss)
    Public Shared ReadOnly T3D2 As New InpElementType("T3D2", 2, ShapeType.LINE2, 3, FeatureType.Truss)
    Public Shared ReadOnly T3D2H As New InpElementType("T3D2H", 2, ShapeType.LINE2, 3, FeatureType.Truss)
    ''' <summary>
    ''' The T and E suffixes on the truss keywords leave the field values unchanged. T2D2T equals
    ''' T2D2 in every field except TypeName.
    ''' </summary>
    Public Shared ReadOnly T2D2T As New InpElementType("T2D2T", 2, ShapeType.LINE2, 2, FeatureType.Truss)
    Public Shared ReadOnly T3D2T As New InpElementType("T3D2T", 2, ShapeType.LINE2, 3, FeatureType.Truss)
    Public Shared ReadOnly T2D2E As New InpElementType("T2D2E", 2, ShapeType.LINE2, 2, FeatureType.Truss)
    Public Shared ReadOnly T3D2E As New InpElementType("T3D2E", 2, ShapeType.LINE2, 3, FeatureType.Truss)

    ''' <summary>
    ''' These entries have the same node count, shape and Dimensions as T2D2, so when only fields
    ''' are inspected, Feature alone separates them from the truss entries. B21 carries None, while
    ''' T2D2 carries Truss.
    ''' </summary>
    Public Shared ReadOnly B21 As New InpElementType("B21", 2, ShapeType.LINE2, 2, FeatureType.None)
    Public Shared ReadOnly B21H As New InpElementType("B21H", 2, ShapeType.LINE2, 2, FeatureType.None)
    ''' <summary>
    ''' B23 has the same two-node LINE2 fields as B21, and the keyword is the only difference.
    ''' </summary>
    Public Shared ReadOnly B23 As New InpElementType("B23", 2, ShapeType.LINE2, 2, FeatureType.None)
    Public Shared ReadOnly B23H As New InpElementType("B23H", 2, ShapeType.LINE2, 2, FeatureType.None)
    ''' <summary>
    ''' The PIPE21 entries match the B21 entries field for field.
    ''' </summary>
    Public Shared ReadOnly PIPE21 As New InpElementType("PIPE21", 2, ShapeType.LINE2, 2, FeatureType.None)
    Public Shared ReadOnly PIPE21H As New InpElementType("PIPE21H", 2, ShapeType.LINE2, 2, FeatureType.None)

    ''' <summary>
    ''' This block mirrors the B21 group with Dimensions 3. For example, B31 gives 2 nodes, LINE2,
    ''' Dimensions 3 and Feature None.
    ''' </summary>
    Public Shared ReadOnly B31 As New InpElementType("B31", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly B31H As New InpElementType("B31H", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly B33 As New InpElementType("B33", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly B33H As New InpElementType("B33H", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly PIPE31 As New InpElementType("PIPE31", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly PIPE31H As New InpElementType("PIPE31H", 2, ShapeType.LINE2, 3, FeatureType.None)
    ''' <summary>
    ''' The OS, R and T suffixes in this block add no distinguishing field values, so B31OS, B31R
    ''' and B31T look identical to B31 apart from their keywords.
    ''' </summary>
    Public Shared ReadOnly B31OS As New InpElementType("B31OS", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly B31OSH As New InpElementType("B31OSH", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly B31R As New InpElementType("B31R", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly B31T As New InpElementType("B31T", 2, ShapeType.LINE2, 3, FeatureType.None)
    ''' <summary>
    ''' FRAME2D sits among entries with Dimensions 3 but carries 2, while FRAME3D on the next line
    ''' carries 3. The order of declarations doesn't group entries by field value.
    ''' </summary>
    Public Shared ReadOnly FRAME2D As New InpElementType("FRAME2D", 2, ShapeType.LINE2, 2, FeatureType.None)
    Public Shared ReadOnly FRAME3D As New InpElementType("FRAME3D", 2, ShapeType.LINE2, 3, FeatureType.None)
    ''' <summary>
    ''' The ELBOW31 entries have the same field values as B31, so nothing outside the keyword
    ''' distinguishes them.
    ''' </summary>
    Public Shared ReadOnly ELBOW31 As New InpElementType("ELBOW31", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly ELBOW31B As New InpElementType("ELBOW31B", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly ELBOW31C As New InpElementType("ELBOW31C", 2, ShapeType.LINE2, 3, FeatureType.None)

    ''' <summary>
    ''' Spring is set here on two-node entries and above on the one-node SPRING1, so Feature doesn't
    ''' imply a node count.
    ''' </summary>
    Public Shared ReadOnly SPRINGA As New InpElementType("SPRINGA", 2, ShapeType.LINE2, 3, FeatureType.Spring)
    Public Shared ReadOnly SPRING2 As New InpElementType("SPRING2", 2, ShapeType.LINE2, 3, FeatureType.Spring)
    ''' <summary>
    ''' DASHPOTA and DASHPOT2 also carry Feature Spring, so a test for Spring selects them together
    ''' with the spring keywords, five entries in all.
    ''' </summary>
    Public Shared ReadOnly DASHPOTA As New InpElementType("DASHPOTA", 2, ShapeType.LINE2, 3, FeatureType.Spring)
    Public Shared ReadOnly DASHPOT2 As New InpElementType("DASHPOT2", 2, ShapeType.LINE2, 3, FeatureType.Spring)

    ''' <summary>
    ''' The GK entries follow the T2D/T3D convention: GK2D2 carries Dimensions 2 and GK3D2 carries
    ''' 3, both with 2 nodes on LINE2 and Feature None.
    ''' </summary>
    Public Shared ReadOnly GK2D2 As New InpElementType("GK2D2", 2, ShapeType.LINE2, 2, FeatureType.None)
    Public Shared ReadOnly GK2D2N As New InpElementType("GK2D2N", 2, ShapeType.LINE2, 2, FeatureType.None)
    Public Shared ReadOnly GK3D2 As New InpElementType("GK3D2", 2, ShapeType.LINE2, 3, FeatureType.None)
    Public Shared ReadOnly GK3D2N As New InpElementType("GK3D2N", 2, ShapeType.LINE2, 3, FeatureType.None)

    ''' <summary>
    ''' GAPUNI ends the two-node group with LINE2, Dimensions 3 and Feature None, which matches B31
    ''' field for field.
    ''' </summary>
    Public Shared ReadOnly GAPUNI As New InpElementType("GAPUNI", 2, ShapeType.LINE2, 3, FeatureType.None)

    ' QUADRATIC ELEMENTS

    Public Shared ReadOnly DC1D3 As New InpElementType("DC1D3", 3, ShapeType.LINE3, 3, FeatureType.None)
    ''' <summary>
    ''' The three-node one-dimensional entries repeat the DC1D2 pattern with NumberOfNodes 3 and
    ''' LINE3, and again keep Dimensions 3.
    ''' </summary>
    Public Shared ReadOnly DC1D3E As New InpElementType("DC1D3E", 3, ShapeType.LINE3, 3, FeatureType.None)

    ''' <summary>
    ''' AC1D3 matches DC1D3 in every field, as AC1D2 matched DC1D2.
    ''' </summary>
    Public Shared ReadOnly AC1D3 As New InpElementType("AC1D3", 3, ShapeType.LINE3, 3, FeatureType.None)

    ''' <summary>
    ''' The three-node truss entries keep Feature Truss and the same T2D/T3D split of Dimensions. A
    ''' check on Feature alone returns both T2D2 and T2D3, and only NumberOfNodes (2 versus 3) or
    ''' Shape tells them apart.
    ''' </summary>
    Public Shared ReadOnly T2D3 As New InpElementType("T2D3", 3, ShapeType.LINE3, 2, FeatureType.Truss)
    Public Shared ReadOnly T2D3H As New InpElementType("T2D3H", 3, ShapeType.LINE3, 2, FeatureType.Truss)
    Public Shared ReadOnly T3D3 As New InpElementType("T3D3", 3, ShapeType.LINE3, 3, FeatureType.Truss)
    Public Shared ReadOnly T3D3H As New InpElementType("T3D3H", 3, ShapeType.LINE3, 3, FeatureType.Truss)
    Public Shared ReadOnly T2D3T As New InpElementType("T2D3T", 3, ShapeType.LINE3, 2, FeatureType.Truss)
    Public Shared ReadOnly T3D3T As New InpElementType("T3D3T", 3, ShapeType.LINE3, 3, FeatureType.Truss)
    Public Shared ReadOnly T2D3E As New InpElementType("T2D3E", 3, ShapeType.LINE3, 2, FeatureType.Truss)
    Public Shared ReadOnly T3D3E As New InpElementType("T3D3E", 3, ShapeType.LINE3, 3, FeatureType.Truss)

    ''' <summary>
    ''' B22 and PIPE22 are the three-node forms of B21 and PIPE21, with LINE3 and Dimensions 2.
    ''' </summary>
    Public Shared ReadOnly B22 As New InpElementType("B22", 3, ShapeType.LINE3, 2, FeatureType.None)
    Public Shared ReadOnly B22H As New InpElementType("B22H", 3, ShapeType.LINE3, 2, FeatureType.None)
    Public Shared ReadOnly PIPE22 As New InpElementType("PIPE22", 3, ShapeType.LINE3, 2, FeatureType.None)
    Public Shared ReadOnly PIPE22H As New InpElementType("PIPE22H", 3, ShapeType.LINE3, 2, FeatureType.None)

    ''' <summary>
    ''' This block holds the three-node entries with Dimensions 3. For example, B32 gives 3 nodes,
    ''' LINE3, Dimensions 3 and Feature None.
    ''' </summary>
    Public Shared ReadOnly B32 As New InpElementType("B32", 3, ShapeType.LINE3, 3, FeatureType.None)
    Public Shared ReadOnly B32H As New InpElementType("B32H", 3, ShapeType.LINE3, 3, FeatureType.None)
    Public Shared ReadOnly PIPE32 As New InpElementType("PIPE32", 3, ShapeType.LINE3, 3, FeatureType.None)
    Public Shared ReadOnly PIPE32H As New InpElementType("PIPE32H", 3, ShapeType.LINE3, 3, FeatureType.None)
    Public Shared ReadOnly B32OS As New InpElementType("B32OS", 3, ShapeType.LINE3, 3, FeatureType.None)
    Public Shared ReadOnly B32OSH As New InpElementType("B32OSH", 3, ShapeType.LINE3, 3, FeatureType.None)
    Public Shared ReadOnly B32R As New InpElementType("B32R", 3, ShapeType.LINE3, 3, FeatureType.None)
    ''' <summary>
    ''' ELBOW32 has the same fields as B32.
    ''' </summary>
    Public Shared ReadOnly ELBOW32 As New InpElementType("ELBOW32", 3, ShapeType.LINE3, 3, FeatureType.None)
    ''' <summary>
    ''' The keyword here is the single letter "D", so CType("D") returns this entry. Its values are
    ''' 3 nodes, LINE3, Dimensions 3 and Feature None.
    ''' </summary>
    Public Shared ReadOnly D As New InpElementType("D", 3, ShapeType.LINE3, 3, FeatureType.None)

    ''' <summary>
    ''' These TRI3 entries carry Dimensions 3, while CPE3 further down has TRI3 with Dimensions 2.
    ''' Shape and Dimensions are set independently and can't be inferred from each other.
    ''' </summary>
    Public Shared ReadOnly STRI3 As New InpElementType("STRI3", 3, ShapeType.TRI3, 3, FeatureType.None)
    Public Shared ReadOnly S3 As New InpElementType("S3", 3, ShapeType.TRI3, 3, FeatureType.None)
    Public Shared ReadOnly S3R As New InpElementType("S3R", 3, ShapeType.TRI3, 3, FeatureType.None)
    Public Shared ReadOnly S3RS As New InpElementType("S3RS", 3, ShapeType.TRI3, 3, FeatureType.None)
    ''' <summary>
    ''' M3D3 has the same fields as S3, with 3 nodes on TRI3 and Dimensions 3.
    ''' </summary>
    Public Shared ReadOnly M3D3 As New InpElementType("M3D3", 3, ShapeType.TRI3, 3, FeatureType.None)
    Public Shared ReadOnly DS3 As New InpElementType("DS3", 3, ShapeType.TRI3, 3, FeatureType.None)
    ''' <summary>
    ''' The T suffix on S3T and S3RT adds no field difference from S3.
    ''' </summary>
    Public Shared ReadOnly S3T As New InpElementType("S3T", 3, ShapeType.TRI3, 3, FeatureType.None)
    Public Shared ReadOnly S3RT As New InpElementType("S3RT", 3, ShapeType.TRI3, 3, FeatureType.None)

    ''' <summary>
    ''' The four-node QUAD4 entries keep Dimensions 3. S4 and C3D4 both have 4 nodes and Dimensions
    ''' 3 but differ in Shape (QUAD4 versus TET4), so node count and Dimensions together don't
    ''' identify a shape.
    ''' </summary>
    Public Shared ReadOnly S4 As New InpElementType("S4", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly S4R As New InpElementType("S4R", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly S4RS As New InpElementType("S4RS", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly S4RSW As New InpElementType("S4RSW", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly S4R5 As New InpElementType("S4R5", 4, ShapeType.QUAD4, 3, FeatureType.None)
    ''' <summary>
    ''' M3D4 and M3D4R match S4 in every field.
    ''' </summary>
    Public Shared ReadOnly M3D4 As New InpElementType("M3D4", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly M3D4R As New InpElementType("M3D4R", 4, ShapeType.QUAD4, 3, FeatureType.None)
    ''' <summary>
    ''' MCL6 has 6 nodes with the QUAD4 shape, and so do GK3D6L and GK3D6LN below.
    ''' </summary>
    Public Shared ReadOnly MCL6 As New InpElementType("MCL6", 6, ShapeType.QUAD4, 3, FeatureType.None)
    ''' <summary>
    ''' After MCL6 the node count returns to 4, so neighbouring entries with the same Shape can
    ''' still differ in NumberOfNodes.
    ''' </summary>
    Public Shared ReadOnly DS4 As New InpElementType("DS4", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly S4T As New InpElementType("S4T", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly S4RT As New InpElementType("S4RT", 4, ShapeType.QUAD4, 3, FeatureType.None)
    ''' <summary>
    ''' GK3D4L and GK3D4LN have 4 nodes on QUAD4, while GK3D6L two lines below has 6 on the same
    ''' shape.
    ''' </summary>
    Public Shared ReadOnly GK3D4L As New InpElementType("GK3D4L", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly GK3D4LN As New InpElementType("GK3D4LN", 4, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly GK3D6L As New InpElementType("GK3D6L", 6, ShapeType.QUAD4, 3, FeatureType.None)
    Public Shared ReadOnly GK3D6LN As New InpElementType("GK3D6LN", 6, ShapeType.QUAD4, 3, FeatureType.None)

    ''' <summary>
    ''' The six-node triangle entries use TRI6 with NumberOfNodes 6 and Dimensions 3.
    ''' </summary>
    Public Shared ReadOnly S6 As New InpElementType("S6", 6, ShapeType.TRI6, 3, FeatureType.None)
    Public Shared ReadOnly M3D6 As New InpElementType("M3D6", 6, ShapeType.TRI6, 3, FeatureType.None)
    Public Shared ReadOnly STRI65 As New InpElementType("STRI65", 6, ShapeType.TRI6, 3, FeatureType.None)
    Public Shared ReadOnly DS6 As New InpElementType("DS6", 6, ShapeType.TRI6, 3, FeatureType.None)

    ''' <summary>
    ''' The eight-node QUAD8 entries keep Dimensions 3 and Feature None. For example, S8R gives 8
    ''' nodes, QUAD8, Dimensions 3.
    ''' </summary>
    Public Shared ReadOnly S8 As New InpElementType("S8", 8, ShapeType.QUAD8, 3, FeatureType.None)
    Public Shared ReadOnly S8R As New InpElementType("S8R", 8, ShapeType.QUAD8, 3, FeatureType.None)
    Public Shared ReadOnly S8R5 As New InpElementType("S8R5", 8, ShapeType.QUAD8, 3, FeatureType.None)
    Public Shared ReadOnly M3D8 As New InpElementType("M3D8", 8, ShapeType.QUAD8, 3, FeatureType.None)
    Public Shared ReadOnly M3D8R As New InpElementType("M3D8R", 8, ShapeType.QUAD8, 3, FeatureType.None)
    Public Shared ReadOnly DS8 As New InpElementType("DS8", 8, ShapeType.QUAD8, 3, FeatureType.None)
    Public Shared ReadOnly S8RT As New InpElementType("S8RT", 8, ShapeType.QUAD8, 3, FeatureType.None)
    ''' <summary>
    ''' NumberOfNodes is 9 for these entries while their Shape is QUAD8.
    ''' </summary>
    Public Shared ReadOnly S9R5 As New InpElementType("S9R5", 9, ShapeType.QUAD8, 3, FeatureType.None)
    ''' <summary>
    ''' M3D9 and M3D9R carry 9 nodes, the same as S9R5, on QUAD8.
    ''' </summary>
    Public Shared ReadOnly M3D9 As New InpElementType("M3D9", 9, ShapeType.QUAD8, 3, FeatureType.None)
    Public Shared ReadOnly M3D9R As New InpElementType("M3D9R", 9, ShapeType.QUAD8, 3, FeatureType.None)
    Public Shared ReadOnly MCL9 As New InpElementType("MCL9", 9, ShapeType.QUAD8, 3, FeatureType.None)

    ''' <summary>
    ''' Feature is set per keyword, not by keyword prefix. In this group CPE3 carries PlaneStrain,
    ''' while CPS3 and CPS4 carry None. Code that needs the feature must read Feature from the
    ''' entry rather than parse the keyword.
    ''' </summary>
    Public Shared ReadOnly CPE3 As New InpElementType("CPE3", 3, ShapeType.TRI3, 2, FeatureType.PlaneStrain)
    ''' <summary>
    ''' CPE3H carries PlaneStrain, like CPE3. In this catalog, every entry with PlaneStrain has a
    ''' keyword starting with CPE, and all of them carry Dimensions 2.
    ''' </summary>
    Public Shared ReadOnly CPE3H As New InpElementType("CPE3H", 3, ShapeType.TRI3, 2, FeatureType.PlaneStrain)
    ''' <summary>
    ''' CPS3 has the same node count, shape and Dimensions as CPE3, and only Feature (None versus
    ''' PlaneStrain) separates them when fields are compared.
    ''' </summary>
    Public Shared ReadOnly CPS3 As New InpElementType("CPS3", 3, ShapeType.TRI3, 2, FeatureType.None)
    ''' <summary>
    ''' The CPEG entries also start with CPE and carry PlaneStrain, so CPEG3 and CPE3 have identical
    ''' fields.
    ''' </summary>
    Public Shared ReadOnly CPEG3 As New InpElementType("CPEG3", 3, ShapeType.TRI3, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG3H As New InpElementType("CPEG3H", 3, ShapeType.TRI3, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE3T As New InpElementType("CPE3T", 3, ShapeType.TRI3, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPS3T As New InpElementType("CPS3T", 3, ShapeType.TRI3, 2, FeatureType.None) ' undocumented!
    Public Shared ReadOnly CPEG3T As New InpElementType("CPEG3T", 3, ShapeType.TRI3, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPEG3HT As New InpElementType("CPEG3HT", 3, ShapeType.TRI3, 2, FeatureType.PlaneStrain) ' undocumented!
    ''' <summary>
    ''' DC2D3 is a TRI3 entry with Dimensions 2 and Feature None, the same fields as CPS3.
    ''' </summary>
    Public Shared ReadOnly DC2D3 As New InpElementType("DC2D3", 3, ShapeType.TRI3, 2, FeatureType.None)
    Public Shared ReadOnly DC2D3E As New InpElementType("DC2D3E", 3, ShapeType.TRI3, 2, FeatureType.None)
    Public Shared ReadOnly AC2D3 As New InpElementType("AC2D3", 3, ShapeType.TRI3, 2, FeatureType.None)
    ''' <summary>
    ''' The E suffix doesn't affect Feature: CPE3E carries PlaneStrain like CPE3, and CPS3E carries
    ''' None like CPS3.
    ''' </summary>
    Public Shared ReadOnly CPE3E As New InpElementType("CPE3E", 3, ShapeType.TRI3, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPS3E As New InpElementType("CPS3E", 3, ShapeType.TRI3, 2, FeatureType.None)
    Public Shared ReadOnly EMC2D3 As New InpElementType("EMC2D3", 3, ShapeType.TRI3, 2, FeatureType.None)
    ''' <summary>
    ''' The CAX and CGAX triangles carry Dimensions 4 on TRI3. Tracing CAX3 gives 3 nodes, TRI3,
    ''' Dimensions 4 and Feature None.
    ''' </summary>
    Public Shared ReadOnly CAX3 As New InpElementType("CAX3", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly CAX3H As New InpElementType("CAX3H", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly CGAX3 As New InpElementType("CGAX3", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly CGAX3H As New InpElementType("CGAX3H", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly DCAX3 As New InpElementType("DCAX3", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly DCAX3E As New InpElementType("DCAX3E", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly CAX3T As New InpElementType("CAX3T", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly CGAX3T As New InpElementType("CGAX3T", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly CGAX3HT As New InpElementType("CGAX3HT", 3, ShapeType.TRI3, 4, FeatureType.None)
    ''' <summary>
    ''' ACAX3 follows the same values as CAX3, so both land in the same Dimensions = 4 branch.
    ''' </summary>
    Public Shared ReadOnly ACAX3 As New InpElementType("ACAX3", 3, ShapeType.TRI3, 4, FeatureType.None)
    Public Shared ReadOnly CAX3E As New InpElementType("CAX3E", 3, ShapeType.TRI3, 4, FeatureType.None)

    ''' <summary>
    ''' The four-node CPE and CPEG entries carry PlaneStrain with QUAD4 and Dimensions 2. For
    ''' example, CPE4R gives 4 nodes, QUAD4, Dimensions 2 and PlaneStrain.
    ''' </summary>
    Public Shared ReadOnly CPE4 As New InpElementType("CPE4", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4H As New InpElementType("CPE4H", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4I As New InpElementType("CPE4I", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4IH As New InpElementType("CPE4IH", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4R As New InpElementType("CPE4R", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4RH As New InpElementType("CPE4RH", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    ''' <summary>
    ''' The CPS4 entries differ from CPE4 only by Feature None, which is the same split as in the
    ''' three-node group.
    ''' </summary>
    Public Shared ReadOnly CPS4 As New InpElementType("CPS4", 4, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly CPS4I As New InpElementType("CPS4I", 4, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly CPS4R As New InpElementType("CPS4R", 4, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly CPEG4 As New InpElementType("CPEG4", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG4H As New InpElementType("CPEG4H", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG4I As New InpElementType("CPEG4I", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG4IH As New InpElementType("CPEG4IH", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG4R As New InpElementType("CPEG4R", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG4RH As New InpElementType("CPEG4RH", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4T As New InpElementType("CPE4T", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPE4HT As New InpElementType("CPE4HT", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPE4RT As New InpElementType("CPE4RT", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPE4RHT As New InpElementType("CPE4RHT", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPS4T As New InpElementType("CPS4T", 4, ShapeType.QUAD4, 2, FeatureType.None) ' undocumented!
    Public Shared ReadOnly CPS4RT As New InpElementType("CPS4RT", 4, ShapeType.QUAD4, 2, FeatureType.None) ' undocumented!
    Public Shared ReadOnly CPEG4T As New InpElementType("CPEG4T", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPEG4HT As New InpElementType("CPEG4HT", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPEG4RT As New InpElementType("CPEG4RT", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain) ' undocumented!
    Public Shared ReadOnly CPEG4RHT As New InpElementType("CPEG4RHT", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain) ' undocumented!
    ''' <summary>
    ''' DC2D4 and DCC2D4 are QUAD4 entries with Dimensions 2 and Feature None, field for field the
    ''' same as CPS4.
    ''' </summary>
    Public Shared ReadOnly DC2D4 As New InpElementType("DC2D4", 4, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly DCC2D4 As New InpElementType("DCC2D4", 4, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly DCC2D4D As New InpElementType("DCC2D4D", 4, ShapeType.QUAD4, 2, FeatureType.None) ' undocumented!
    Public Shared ReadOnly DC2D4E As New InpElementType("DC2D4E", 4, ShapeType.QUAD4, 2, FeatureType.None)
    ''' <summary>
    ''' The P suffix keeps PlaneStrain: CPE4P to CPE4RPH carry the same fields as CPE4.
    ''' </summary>
    Public Shared ReadOnly CPE4P As New InpElementType("CPE4P", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4PH As New InpElementType("CPE4PH", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4RP As New InpElementType("CPE4RP", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE4RPH As New InpElementType("CPE4RPH", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly AC2D4 As New InpElementType("AC2D4", 4, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly AC2D4R As New InpElementType("AC2D4R", 4, ShapeType.QUAD4, 2, FeatureType.None)
    ''' <summary>
    ''' CPE4E keeps PlaneStrain while CPS4E keeps None, so the E suffix follows its base keyword's
    ''' Feature.
    ''' </summary>
    Public Shared ReadOnly CPE4E As New InpElementType("CPE4E", 4, ShapeType.QUAD4, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPS4E As New InpElementType("CPS4E", 4, ShapeType.QUAD4, 2, FeatureType.None)
    ''' <summary>
    ''' EMC2D4 carries Feature None with QUAD4 and Dimensions 2.
    ''' </summary>
    Public Shared ReadOnly EMC2D4 As New InpElementType("EMC2D4", 4, ShapeType.QUAD4, 2, FeatureType.None)

    ''' <summary>
    ''' The four-node CAX and CGAX entries use QUAD4 with Dimensions 4. Tracing CAX4R gives 4 nodes,
    ''' QUAD4, Dimensions 4 and Feature None.
    ''' </summary>
    Public Shared ReadOnly CAX4 As New InpElementType("CAX4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4H As New InpElementType("CAX4H", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4I As New InpElementType("CAX4I", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4IH As New InpElementType("CAX4IH", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4R As New InpElementType("CAX4R", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4RH As New InpElementType("CAX4RH", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CGAX4 As New InpElementType("CGAX4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CGAX4H As New InpElementType("CGAX4H", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CGAX4R As New InpElementType("CGAX4R", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CGAX4RH As New InpElementType("CGAX4RH", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly DCAX4 As New InpElementType("DCAX4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    ''' <summary>
    ''' DCCAX4 and DCCAX4D have the same fields as CAX4, so only the keyword separates them.
    ''' </summary>
    Public Shared ReadOnly DCCAX4 As New InpElementType("DCCAX4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly DCCAX4D As New InpElementType("DCCAX4D", 4, ShapeType.QUAD4, 4, FeatureType.None) ' undocumented
    Public Shared ReadOnly DCAX4E As New InpElementType("DCAX4E", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4T As New InpElementType("CAX4T", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4HT As New InpElementType("CAX4HT", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4RT As New InpElementType("CAX4RT", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4RHT As New InpElementType("CAX4RHT", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CGAX4T As New InpElementType("CGAX4T", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CGAX4HT As New InpElementType("CGAX4HT", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CGAX4RT As New InpElementType("CGAX4RT", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CGAX4RHT As New InpElementType("CGAX4RHT", 4, ShapeType.QUAD4, 4, FeatureType.None)
    ''' <summary>
    ''' The P suffix adds no difference here: CAX4P carries the same values as CAX4.
    ''' </summary>
    Public Shared ReadOnly CAX4P As New InpElementType("CAX4P", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4PH As New InpElementType("CAX4PH", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4RP As New InpElementType("CAX4RP", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4RPH As New InpElementType("CAX4RPH", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly ACAX4R As New InpElementType("ACAX4R", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly ACAX4 As New InpElementType("ACAX4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAX4E As New InpElementType("CAX4E", 4, ShapeType.QUAD4, 4, FeatureType.None)
    ''' <summary>
    ''' CAXA41 to CAXA4RH4 form sixteen keywords that all carry 4 nodes, QUAD4, Dimensions 4 and
    ''' Feature None. Looking them up one by one returns sixteen distinct objects with equal fields.
    ''' </summary>
    Public Shared ReadOnly CAXA41 As New InpElementType("CAXA41", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA42 As New InpElementType("CAXA42", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA43 As New InpElementType("CAXA43", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA44 As New InpElementType("CAXA44", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4H1 As New InpElementType("CAXA4H1", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4H2 As New InpElementType("CAXA4H2", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4H3 As New InpElementType("CAXA4H3", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4H4 As New InpElementType("CAXA4H4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4R1 As New InpElementType("CAXA4R1", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4R2 As New InpElementType("CAXA4R2", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4R3 As New InpElementType("CAXA4R3", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4R4 As New InpElementType("CAXA4R4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4RH1 As New InpElementType("CAXA4RH1", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4RH2 As New InpElementType("CAXA4RH2", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4RH3 As New InpElementType("CAXA4RH3", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly CAXA4RH4 As New InpElementType("CAXA4RH4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    ''' <summary>
    ''' COH2D4 has 4 nodes on QUAD4 with Dimensions 2, unlike COHAX4 two lines below, which has
    ''' Dimensions 4.
    ''' </summary>
    Public Shared ReadOnly COH2D4 As New InpElementType("COH2D4", 4, ShapeType.QUAD4, 2, FeatureType.None)
    ''' <summary>
    ''' COH2D4P has 6 nodes with QUAD4, as do the GKPS6, GKPE6 and GKAX6 entries below.
    ''' </summary>
    Public Shared ReadOnly COH2D4P As New InpElementType("COH2D4P", 6, ShapeType.QUAD4, 2, FeatureType.None)
    ''' <summary>
    ''' COHAX4 carries Dimensions 4 with 4 nodes on QUAD4.
    ''' </summary>
    Public Shared ReadOnly COHAX4 As New InpElementType("COHAX4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    ''' <summary>
    ''' COHAX4P also has 6 nodes with QUAD4, the same as COH2D4P but with Dimensions 4.
    ''' </summary>
    Public Shared ReadOnly COHAX4P As New InpElementType("COHAX4P", 6, ShapeType.QUAD4, 4, FeatureType.None)
    ''' <summary>
    ''' The GKPS and GKPE entries carry Dimensions 2, while the GKAX entries below carry 4.
    ''' </summary>
    Public Shared ReadOnly GKPS4 As New InpElementType("GKPS4", 4, ShapeType.QUAD4, 2, FeatureType.None)
    ''' <summary>
    ''' GKPE4 carries Feature None even though PlaneStrain is set on the CPE keywords, so Feature
    ''' can't be inferred from letters inside the keyword.
    ''' </summary>
    Public Shared ReadOnly GKPE4 As New InpElementType("GKPE4", 4, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly GKPS4N As New InpElementType("GKPS4N", 4, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly GKPS6 As New InpElementType("GKPS6", 6, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly GKPE6 As New InpElementType("GKPE6", 6, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly GKPS6N As New InpElementType("GKPS6N", 6, ShapeType.QUAD4, 2, FeatureType.None)
    Public Shared ReadOnly GKAX4 As New InpElementType("GKAX4", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly GKAX4N As New InpElementType("GKAX4N", 4, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly GKAX6 As New InpElementType("GKAX6", 6, ShapeType.QUAD4, 4, FeatureType.None)
    Public Shared ReadOnly GKAX6N As New InpElementType("GKAX6N", 6, ShapeType.QUAD4, 4, FeatureType.None)

    ''' <summary>
    ''' The six-node CPE and CPEG triangles carry PlaneStrain on TRI6 with Dimensions 2. For
    ''' example, CPE6M gives 6 nodes, TRI6, Dimensions 2 and PlaneStrain.
    ''' </summary>
    Public Shared ReadOnly CPE6 As New InpElementType("CPE6", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE6H As New InpElementType("CPE6H", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE6M As New InpElementType("CPE6M", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE6MH As New InpElementType("CPE6MH", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    ''' <summary>
    ''' CPS6 and CPS6M carry Feature None, which is the same CPE/CPS split seen with three and four
    ''' nodes.
    ''' </summary>
    Public Shared ReadOnly CPS6 As New InpElementType("CPS6", 6, ShapeType.TRI6, 2, FeatureType.None)
    Public Shared ReadOnly CPS6M As New InpElementType("CPS6M", 6, ShapeType.TRI6, 2, FeatureType.None)
    Public Shared ReadOnly CPEG6 As New InpElementType("CPEG6", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG6H As New InpElementType("CPEG6H", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG6M As New InpElementType("CPEG6M", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG6MH As New InpElementType("CPEG6MH", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE6MT As New InpElementType("CPE6MT", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPE6MHT As New InpElementType("CPE6MHT", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPS6MT As New InpElementType("CPS6MT", 6, ShapeType.TRI6, 2, FeatureType.None) ' undocumented
    Public Shared ReadOnly CPEG6MT As New InpElementType("CPEG6MT", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPEG6MHT As New InpElementType("CPEG6MHT", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain) ' undocumented
    ''' <summary>
    ''' DC2D6 is a TRI6 entry with Dimensions 2 and no feature, matching CPS6 in every field.
    ''' </summary>
    Public Shared ReadOnly DC2D6 As New InpElementType("DC2D6", 6, ShapeType.TRI6, 2, FeatureType.None)
    Public Shared ReadOnly DC2D6E As New InpElementType("DC2D6E", 6, ShapeType.TRI6, 2, FeatureType.None)
    Public Shared ReadOnly CPE6MP As New InpElementType("CPE6MP", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE6MPH As New InpElementType("CPE6MPH", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    ''' <summary>
    ''' AC2D6 carries Feature None with TRI6 and Dimensions 2.
    ''' </summary>
    Public Shared ReadOnly AC2D6 As New InpElementType("AC2D6", 6, ShapeType.TRI6, 2, FeatureType.None)
    Public Shared ReadOnly CPE6E As New InpElementType("CPE6E", 6, ShapeType.TRI6, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPS6E As New InpElementType("CPS6E", 6, ShapeType.TRI6, 2, FeatureType.None)

    ''' <summary>
    ''' The six-node CAX and CGAX entries use TRI6 with Dimensions 4, so CAX3 and CAX6 differ in
    ''' node count and shape but share Dimensions.
    ''' </summary>
    Public Shared ReadOnly CAX6 As New InpElementType("CAX6", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CAX6H As New InpElementType("CAX6H", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CAX6M As New InpElementType("CAX6M", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CAX6MH As New InpElementType("CAX6MH", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CGAX6 As New InpElementType("CGAX6", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CGAX6H As New InpElementType("CGAX6H", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CGAX6M As New InpElementType("CGAX6M", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CGAX6MH As New InpElementType("CGAX6MH", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly DCAX6 As New InpElementType("DCAX6", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly DCAX6E As New InpElementType("DCAX6E", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CAX6MT As New InpElementType("CAX6MT", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CAX6MHT As New InpElementType("CAX6MHT", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CGAX6MT As New InpElementType("CGAX6MT", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CGAX6MHT As New InpElementType("CGAX6MHT", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CAX6MP As New InpElementType("CAX6MP", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CAX6MPH As New InpElementType("CAX6MPH", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly ACAX6 As New InpElementType("ACAX6", 6, ShapeType.TRI6, 4, FeatureType.None)
    Public Shared ReadOnly CAX6E As New InpElementType("CAX6E", 6, ShapeType.TRI6, 4, FeatureType.None)

    ''' <summary>
    ''' The eight-node CPE and CPEG entries carry PlaneStrain on QUAD8 with Dimensions 2. CPE8R
    ''' gives 8 nodes, QUAD8, Dimensions 2 and PlaneStrain.
    ''' </summary>
    Public Shared ReadOnly CPE8 As New InpElementType("CPE8", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE8H As New InpElementType("CPE8H", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE8R As New InpElementType("CPE8R", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE8RH As New InpElementType("CPE8RH", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    ''' <summary>
    ''' CPS8 and CPS8R carry Feature None, keeping the CPE/CPS split.
    ''' </summary>
    Public Shared ReadOnly CPS8 As New InpElementType("CPS8", 8, ShapeType.QUAD8, 2, FeatureType.None)
    Public Shared ReadOnly CPS8R As New InpElementType("CPS8R", 8, ShapeType.QUAD8, 2, FeatureType.None)
    Public Shared ReadOnly CPEG8 As New InpElementType("CPEG8", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG8H As New InpElementType("CPEG8H", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG8R As New InpElementType("CPEG8R", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPEG8RH As New InpElementType("CPEG8RH", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE8T As New InpElementType("CPE8T", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPE8HT As New InpElementType("CPE8HT", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPE8RT As New InpElementType("CPE8RT", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPE8RHT As New InpElementType("CPE8RHT", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPS8T As New InpElementType("CPS8T", 8, ShapeType.QUAD8, 2, FeatureType.None) ' undocumented
    Public Shared ReadOnly CPS8RT As New InpElementType("CPS8RT", 8, ShapeType.QUAD8, 2, FeatureType.None) ' undocumented
    Public Shared ReadOnly CPEG8T As New InpElementType("CPEG8T", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPEG8HT As New InpElementType("CPEG8HT", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain) ' undocumented
    Public Shared ReadOnly CPEG8RHT As New InpElementType("CPEG8RHT", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain) ' undocumented
    ''' <summary>
    ''' DC2D8 is an eight-node QUAD8 entry with Dimensions 2 and no feature.
    ''' </summary>
    Public Shared ReadOnly DC2D8 As New InpElementType("DC2D8", 8, ShapeType.QUAD8, 2, FeatureType.None)
    Public Shared ReadOnly DC2D8E As New InpElementType("DC2D8E", 8, ShapeType.QUAD8, 2, FeatureType.None) ' undocumented!
    Public Shared ReadOnly CPE8P As New InpElementType("CPE8P", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE8PH As New InpElementType("CPE8PH", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE8RP As New InpElementType("CPE8RP", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPE8RPH As New InpElementType("CPE8RPH", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly AC2D8 As New InpElementType("AC2D8", 8, ShapeType.QUAD8, 2, FeatureType.None)
    Public Shared ReadOnly CPE8E As New InpElementType("CPE8E", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    ''' <summary>
    ''' The RE suffix keeps PlaneStrain on CPE8RE, as E does on CPE8E.
    ''' </summary>
    Public Shared ReadOnly CPE8RE As New InpElementType("CPE8RE", 8, ShapeType.QUAD8, 2, FeatureType.PlaneStrain)
    Public Shared ReadOnly CPS8E As New InpElementType("CPS8E", 8, ShapeType.QUAD8, 2, FeatureType.None)
    Public Shared ReadOnly CPS8RE As New InpElementType("CPS8RE", 8, ShapeType.QUAD8, 2, FeatureType.None) ' undocumented!

    ''' <summary>
    ''' The eight-node CAX and CGAX entries use QUAD8 with Dimensions 4. For example, CAX8R gives 8
    ''' nodes, QUAD8, Dimensions 4 and Feature None.
    ''' </summary>
    Public Shared ReadOnly CAX8 As New InpElementType("CAX8", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8H As New InpElementType("CAX8H", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8R As New InpElementType("CAX8R", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8RH As New InpElementType("CAX8RH", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CGAX8 As New InpElementType("CGAX8", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CGAX8H As New InpElementType("CGAX8H", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CGAX8R As New InpElementType("CGAX8R", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CGAX8RH As New InpElementType("CGAX8RH", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly DCAX8 As New InpElementType("DCAX8", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly DCAX8E As New InpElementType("DCAX8E", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8T As New InpElementType("CAX8T", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8HT As New InpElementType("CAX8HT", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8RT As New InpElementType("CAX8RT", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8RHT As New InpElementType("CAX8RHT", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CGAX8T As New InpElementType("CGAX8T", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CGAX8HT As New InpElementType("CGAX8HT", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CGAX8RT As New InpElementType("CGAX8RT", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CGAX8RHT As New InpElementType("CGAX8RHT", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8P As New InpElementType("CAX8P", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8PH As New InpElementType("CAX8PH", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8RP As New InpElementType("CAX8RP", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8RPH As New InpElementType("CAX8RPH", 8, ShapeType.QUAD8, 4, FeatureType.None)
    ''' <summary>
    ''' ACAX8 and CAX8E have the same values as CAX8.
    ''' </summary>
    Public Shared ReadOnly ACAX8 As New InpElementType("ACAX8", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8E As New InpElementType("CAX8E", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAX8RE As New InpElementType("CAX8RE", 8, ShapeType.QUAD8, 4, FeatureType.None)
    ''' <summary>
    ''' CAXA81 to CAXA8RP4 are twenty-four keywords that all carry 8 nodes, QUAD8, Dimensions 4 and
    ''' Feature None, and only their keywords differ.
    ''' </summary>
    Public Shared ReadOnly CAXA81 As New InpElementType("CAXA81", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA82 As New InpElementType("CAXA82", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA83 As New InpElementType("CAXA83", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA84 As New InpElementType("CAXA84", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8H1 As New InpElementType("CAXA8H1", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8H2 As New InpElementType("CAXA8H2", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8H3 As New InpElementType("CAXA8H3", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8H4 As New InpElementType("CAXA8H4", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8R1 As New InpElementType("CAXA8R1", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8R2 As New InpElementType("CAXA8R2", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8R3 As New InpElementType("CAXA8R3", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8R4 As New InpElementType("CAXA8R4", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8RH1 As New InpElementType("CAXA8RH1", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8RH2 As New InpElementType("CAXA8RH2", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8RH3 As New InpElementType("CAXA8RH3", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8RH4 As New InpElementType("CAXA8RH4", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8P1 As New InpElementType("CAXA8P1", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8P2 As New InpElementType("CAXA8P2", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8P3 As New InpElementType("CAXA8P3", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8P4 As New InpElementType("CAXA8P4", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8RP1 As New InpElementType("CAXA8RP1", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8RP2 As New InpElementType("CAXA8RP2", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8RP3 As New InpElementType("CAXA8RP3", 8, ShapeType.QUAD8, 4, FeatureType.None)
    Public Shared ReadOnly CAXA8RP4 As New InpElementType("CAXA8RP4", 8, ShapeType.QUAD8, 4, FeatureType.None)

    ''' <summary>
    ''' The tetrahedral entries use TET4 with 4 nodes and Dimensions 3. C3D4 and S4 agree on both
    ''' count and Dimensions, so Shape is needed to tell a solid from a quad.
    ''' </summary>
    Public Shared ReadOnly C3D4 As New InpElementType("C3D4", 4, ShapeType.TET4, 3, FeatureType.None)
    Public Shared ReadOnly C3D4H As New InpElementType("C3D4H", 4, ShapeType.TET4, 3, FeatureType.None)
    Public Shared ReadOnly C3D4T As New InpElementType("C3D4T", 4, ShapeType.TET4, 3, FeatureType.None)
    Public Shared ReadOnly C3D4E As New InpElementType("C3D4E", 4, ShapeType.TET4, 3, FeatureType.None)
    Public Shared ReadOnly DC3D4 As New InpElementType("DC3D4", 4, ShapeType.TET4, 3, FeatureType.None)
    Public Shared ReadOnly DC3D4E As New InpElementType("DC3D4E", 4, ShapeType.TET4, 3, FeatureType.None)
    Public Shared ReadOnly AC3D4 As New InpElementType("AC3D4", 4, ShapeType.TET4, 3, FeatureType.None)
    ''' <summary>
    ''' F3D4 and EMC3D4 share the TET4 fields of C3D4.
    ''' </summary>
    Public Shared ReadOnly F3D4 As New InpElementType("F3D4", 4, ShapeType.TET4, 3, FeatureType.None)
    Public Shared ReadOnly EMC3D4 As New InpElementType("EMC3D4", 4, ShapeType.TET4, 3, FeatureType.None)

    ''' <summary>
    ''' C3D5 is the only entry with PYR5, and it carries 5 nodes.
    ''' </summary>
    Public Shared ReadOnly C3D5 As New InpElementType("C3D5", 5, ShapeType.PYR5, 3, FeatureType.None)
    ''' <summary>
    ''' The WEDGE6 entries start here with 6 nodes and Dimensions 3. C3D6 and S6 both have 6 nodes
    ''' but different shapes (WEDGE6 versus TRI6).
    ''' </summary>
    Public Shared ReadOnly C3D6 As New InpElementType("C3D6", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly C3D6H As New InpElementType("C3D6H", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly C3D6T As New InpElementType("C3D6T", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly C3D6E As New InpElementType("C3D6E", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly DC3D6 As New InpElementType("DC3D6", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly DC3D6E As New InpElementType("DC3D6E", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly AC3D6 As New InpElementType("AC3D6", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly F3D6 As New InpElementType("F3D6", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    ''' <summary>
    ''' CCL9 and CCL9H have 9 nodes on WEDGE6. Further down, COH3D6P has 9 and the GK3D12M entries
    ''' 12 on the same shape.
    ''' </summary>
    Public Shared ReadOnly CCL9 As New InpElementType("CCL9", 9, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly CCL9H As New InpElementType("CCL9H", 9, ShapeType.WEDGE6, 3, FeatureType.None)
    ''' <summary>
    ''' SC6R and SC6RT are six-node WEDGE6 entries, the same as C3D6 field for field.
    ''' </summary>
    Public Shared ReadOnly SC6R As New InpElementType("SC6R", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly SC6RT As New InpElementType("SC6RT", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    ''' <summary>
    ''' COH3D6 keeps 6 nodes, while COH3D6P on the next line has 9 on the same shape.
    ''' </summary>
    Public Shared ReadOnly COH3D6 As New InpElementType("COH3D6", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly COH3D6P As New InpElementType("COH3D6P", 9, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly GK3D6 As New InpElementType("GK3D6", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly GK3D6N As New InpElementType("GK3D6N", 6, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly GK3D12M As New InpElementType("GK3D12M", 12, ShapeType.WEDGE6, 3, FeatureType.None)
    Public Shared ReadOnly GK3D12MN As New InpElementType("GK3D12MN", 12, ShapeType.WEDGE6, 3, FeatureType.None)

    ''' <summary>
    ''' The eight-node HEX8 solids carry Dimensions 3 and Feature None. C3D8R gives 8 nodes, HEX8,
    ''' Dimensions 3, which matches S8R in count and Dimensions but not in Shape.
    ''' </summary>
    Public Shared ReadOnly C3D8 As New InpElementType("C3D8", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8H As New InpElementType("C3D8H", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8I As New InpElementType("C3D8I", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8IH As New InpElementType("C3D8IH", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8R As New InpElementType("C3D8R", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8RH As New InpElementType("C3D8RH", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8T As New InpElementType("C3D8T", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8HT As New InpElementType("C3D8HT", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8RT As New InpElementType("C3D8RT", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8RHT As New InpElementType("C3D8RHT", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8P As New InpElementType("C3D8P", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8PH As New InpElementType("C3D8PH", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8RP As New InpElementType("C3D8RP", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8RPH As New InpElementType("C3D8RPH", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly C3D8E As New InpElementType("C3D8E", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly DC3D8 As New InpElementType("DC3D8", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly DCC3D8 As New InpElementType("DCC3D8", 8, ShapeType.HEX8, 3, FeatureType.None)
    ''' <summary>
    ''' DCC3D8D has the same fields as DCC3D8. Unlike the other D-suffixed keywords, it has no
    ''' trailing remark.
    ''' </summary>
    Public Shared ReadOnly DCC3D8D As New InpElementType("DCC3D8D", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly DC3D8E As New InpElementType("DC3D8E", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly AC3D8 As New InpElementType("AC3D8", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly AC3D8R As New InpElementType("AC3D8R", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly F3D8 As New InpElementType("F3D8", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly F3D8R As New InpElementType("F3D8R", 8, ShapeType.HEX8, 3, FeatureType.None)
    ''' <summary>
    ''' On HEX8, NumberOfNodes reaches 12 here and in COH3D8P, and 18 for the GK3D18 entries.
    ''' </summary>
    Public Shared ReadOnly CCL12 As New InpElementType("CCL12", 12, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly CCL12H As New InpElementType("CCL12H", 12, ShapeType.HEX8, 3, FeatureType.None)
    ''' <summary>
    ''' SC8R and SC8RT are eight-node HEX8 entries with the same values as C3D8.
    ''' </summary>
    Public Shared ReadOnly SC8R As New InpElementType("SC8R", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly SC8RT As New InpElementType("SC8RT", 8, ShapeType.HEX8, 3, FeatureType.None)
    ''' <summary>
    ''' COH3D8 has 8 nodes, while COH3D8P has 12, although both use HEX8.
    ''' </summary>
    Public Shared ReadOnly COH3D8 As New InpElementType("COH3D8", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly COH3D8P As New InpElementType("COH3D8P", 12, ShapeType.HEX8, 3, FeatureType.None)
    ''' <summary>
    ''' GK3D8 and GK3D8N have 8 nodes on HEX8, while GK3D18 two lines below has 18.
    ''' </summary>
    Public Shared ReadOnly GK3D8 As New InpElementType("GK3D8", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly GK3D8N As New InpElementType("GK3D8N", 8, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly GK3D18 As New InpElementType("GK3D18", 18, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly GK3D18N As New InpElementType("GK3D18N", 18, ShapeType.HEX8, 3, FeatureType.None)
    Public Shared ReadOnly EMC3D8 As New InpElementType("EMC3D8", 8, ShapeType.HEX8, 3, FeatureType.None)

    ''' <summary>
    ''' The ten-node tetrahedra use TET10 with Dimensions 3. For example, C3D10M gives 10 nodes,
    ''' TET10, Dimensions 3.
    ''' </summary>
    Public Shared ReadOnly C3D10 As New InpElementType("C3D10", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly C3D10H As New InpElementType("C3D10H", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly C3D10I As New InpElementType("C3D10I", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly C3D10M As New InpElementType("C3D10M", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly C3D10MH As New InpElementType("C3D10MH", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly C3D10MT As New InpElementType("C3D10MT", 10, ShapeType.TET10, 3, FeatureType.None) ' undocumented
    Public Shared ReadOnly C3D10MHT As New InpElementType("C3D10MHT", 10, ShapeType.TET10, 3, FeatureType.None) ' undocumented
    Public Shared ReadOnly C3D10MP As New InpElementType("C3D10MP", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly C3D10MPH As New InpElementType("C3D10MPH", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly C3D10E As New InpElementType("C3D10E", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly DC3D10 As New InpElementType("DC3D10", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly DC3D10E As New InpElementType("DC3D10E", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly AC3D10 As New InpElementType("AC3D10", 10, ShapeType.TET10, 3, FeatureType.None)
    Public Shared ReadOnly F3D10 As New InpElementType("F3D10", 10, ShapeType.TET10, 3, FeatureType.None)

    ''' <summary>
    ''' C3D13 is the only entry with PYR13, and it carries 13 nodes.
    ''' </summary>
    Public Shared ReadOnly C3D13 As New InpElementType("C3D13", 13, ShapeType.PYR13, 3, FeatureType.None)
    ''' <summary>
    ''' The fifteen-node wedges use WEDGE15 with Dimensions 3 and Feature None.
    ''' </summary>
    Public Shared ReadOnly C3D15 As New InpElementType("C3D15", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    Public Shared ReadOnly C3D15H As New InpElementType("C3D15H", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    Public Shared ReadOnly C3D15V As New InpElementType("C3D15V", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    Public Shared ReadOnly C3D15VH As New InpElementType("C3D15VH", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    Public Shared ReadOnly C3D15E As New InpElementType("C3D15E", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    Public Shared ReadOnly DC3D15 As New InpElementType("DC3D15", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    Public Shared ReadOnly DC3D15E As New InpElementType("DC3D15E", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    Public Shared ReadOnly AC3D15 As New InpElementType("AC3D15", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    Public Shared ReadOnly F3D15 As New InpElementType("F3D15", 15, ShapeType.WEDGE15, 3, FeatureType.None)
    ''' <summary>
    ''' NumberOfNodes is 18 here while Shape is WEDGE15.
    ''' </summary>
    Public Shared ReadOnly CCL18 As New InpElementType("CCL18", 18, ShapeType.WEDGE15, 3, FeatureType.None)
    ''' <summary>
    ''' CCL18H matches CCL18 with 18 nodes on WEDGE15.
    ''' </summary>
    Public Shared ReadOnly CCL18H As New InpElementType("CCL18H", 18, ShapeType.WEDGE15, 3, FeatureType.None)

    ''' <summary>
    ''' These entries use ShapeType.MaxShape as their Shape. NumberOfNodes is 20 for each C3D20 and
    ''' C3D27 entry and 24 for the CCL24 entries. 24 is the largest count listed, so room for 24
    ''' node ids holds any entry declared here.
    ''' </summary>
    Public Shared ReadOnly C3D20 As New InpElementType("C3D20", 20, ShapeType.MaxShape, 3, FeatureType.None)
    ''' <summary>
    ''' C3D20H and the other entries in this block share MaxShape, so Shape can't separate one of
    ''' them from another.
    ''' </summary>
    Public Shared ReadOnly C3D20H As New InpElementType("C3D20H", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20R As New InpElementType("C3D20R", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20RH As New InpElementType("C3D20RH", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20RI As New InpElementType("C3D20RI", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D27 As New InpElementType("C3D27", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D27H As New InpElementType("C3D27H", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D27R As New InpElementType("C3D27R", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D27RH As New InpElementType("C3D27RH", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20T As New InpElementType("C3D20T", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20HT As New InpElementType("C3D20HT", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20RT As New InpElementType("C3D20RT", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20RHT As New InpElementType("C3D20RHT", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20P As New InpElementType("C3D20P", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20PH As New InpElementType("C3D20PH", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20RP As New InpElementType("C3D20RP", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20RPH As New InpElementType("C3D20RPH", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20E As New InpElementType("C3D20E", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly C3D20RE As New InpElementType("C3D20RE", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly DC3D20 As New InpElementType("DC3D20", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly DC3D20E As New InpElementType("DC3D20E", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly AC3D20 As New InpElementType("AC3D20", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly F3D20 As New InpElementType("F3D20", 20, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly F3D20R As New InpElementType("F3D20R", 20, ShapeType.MaxShape, 3, FeatureType.None)
    ''' <summary>
    ''' The CCL24 entries have the largest node count in the catalog, 24, on MaxShape.
    ''' </summary>
    Public Shared ReadOnly CCL24 As New InpElementType("CCL24", 24, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly CCL24H As New InpElementType("CCL24H", 24, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly CCL24R As New InpElementType("CCL24R", 24, ShapeType.MaxShape, 3, FeatureType.None)
    Public Shared ReadOnly CCL24RH As New InpElementType("CCL24RH", 24, ShapeType.MaxShape, 3, FeatureType.None)

    Public Enum FeatureType
        ''' <summary>
        ''' Zero value of the enum, so a Feature field left unassigned, as by the three-argument
        ''' constructor, reads as None.
        ''' </summary>
        None
        ''' <summary>
        ''' Truss is set only on the T2D and T3D entries. Eight of them have two nodes and eight
        ''' have three, sixteen in all.
        ''' </summary>
        Truss
        ''' <summary>
        ''' Spring is set on SPRING1, SPRINGA, SPRING2, DASHPOTA and DASHPOT2, five entries in all.
        ''' Only SPRING1 has a single node.
        ''' </summary>
        Spring
        ''' <summary>
        ''' In this catalog PlaneStrain is set only on entries with Dimensions 2, and because
        ''' Feature holds one value, no entry can combine it with Truss or Spring.
        ''' </summary>
        PlaneStrain 'This should have probably been an Enum flag, to allow having several features at once. As it is, the plane strain skipping of thickness is only noted once
        'the element isn't conical.
    End Enum

    ''' <summary>
    ''' Returns the keyword. Converting x.ToString() back with CType yields x itself for every entry
    ''' here, as long as no later registration reused the keyword.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' The stored keyword is returned unchanged, so an entry registered through the public
        ' constructor with lowercase letters prints in lowercase, and that exact string is what
        ' CType needs to find it again.
        Return TypeName
    End Function

    ''' <summary>
    ''' Narrowing, so under Option Strict On a string must be converted explicitly with CType. The
    ''' lookup uses the dictionary's default string comparer, which is ordinal and case-sensitive,
    ''' and nothing is trimmed. "C3D8R" returns the C3D8R entry, while "c3d8r" or "C3D8R " throws. A
    ''' given keyword always yields the same shared object, so results can be compared with =.
    ''' </summary>
    Public Shared Narrowing Operator CType(str As String) As InpElementType
        ' TryGetValue assigns val only on a hit. On a miss val stays Nothing, but the Else branch
        ' throws before it could be returned.
        Dim val As InpElementType
        ' Reading Instance makes the class's shared initializers run first, so all catalog fields
        ' are registered before the first lookup, even if no field was touched earlier. A Nothing
        ' argument makes TryGetValue throw ArgumentNullException, so it never reaches the Else
        ' branch.
        If Instance.TryGetValue(str, val) Then
            ' The returned object is the shared instance that the dictionary holds for the
            ' keyword. For example, CType("S4R") is the very object held by the S4R field unless
            ' the keyword has been registered again.
            Return val
        Else
            ' Thrown, with no message, for any keyword not in the catalog. Callers reading input
            ' that may hold unknown types must catch InvalidCastException here.
            Throw New InvalidCastException
        End If
    End Operator

    ''' <summary>
    ''' Equality is object identity, which matches keyword equality only while each keyword is
    ''' registered once. Two Nothing values compare equal, and Nothing never equals an entry.
    ''' Neither side is dereferenced, so Nothing never throws here. Equals and GetHashCode aren't
    ''' overridden and also go by identity, so entries used as dictionary keys agree with this
    ''' operator.
    ''' </summary>
    Public Shared Operator =(oneOfThem As InpElementType, otherOne As InpElementType) As Boolean
        ' Is compares references directly and never calls this operator, so there is no recursion.
        Return CObj(oneOfThem) Is otherOne
    End Operator

    ''' <summary>
    ''' Visual Basic requires = and &lt;&gt; to be declared as a pair, so this operator exists
    ''' alongside = and must stay its exact negation whenever either one changes.
    ''' </summary>
    Public Shared Operator <>(oneOfThem As InpElementType, otherOne As InpElementType) As Boolean
        ' Is binds tighter than Not in Visual Basic, so this negates the whole reference
        ' comparison. It is always the exact opposite of the = operator, including when either
        ' side is Nothing.
        Return Not CObj(oneOfThem) Is otherOne
    End Operator

End Class
