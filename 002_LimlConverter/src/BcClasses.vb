' Holds boundary-condition and element data for a model and moves it to and from LIML XML.
' CoupledDofCollection keeps master/slave degree-of-freedom pairs in a growing 1-based array and
' per-node rotation angles in three dictionaries, all stored in the unit held by AngleUnit and
' converted when the unit system changes. ElementFieldValue stores one value per element and local
' node in a 2D array padded with NoValue, and feeds every assignment into a running maximum and
' minimum. ElementImplementation describes one element: its shape, local-to-global node links,
' orientation, shell offset and rotation releases, and it forwards unit changes to its
' unit-bearing values.
Imports System.Xml
Imports System.Xml.XPath
Friend Class CoupledDofCollection

    ''' <summary>
    ''' Pair storage used from index 1 up to NumberOfPairs; index 0 and slots past NumberOfPairs are
    ''' spare capacity.
    ''' </summary>
    Private AllCoupledDOF() As ACoupledDOF

    ''' <summary>
    ''' Both the number of pairs and the index of the last filled slot in AllCoupledDOF.
    ''' </summary>
    Private NumberOfPairs As Integer
    ''' <summary>
    ''' Node id to rotation angle, held in AngleUnit's current unit rather than native; ReadLimlFile
    ''' and ChangeUnits keep that rule, and NativeAngleX converts on the way out.
    ''' </summary>
    Private RotationX As New Dictionary(Of Integer, Double)
    Private RotationY As New Dictionary(Of Integer, Double)
    Private RotationZ As New Dictionary(Of Integer, Double)
    ''' <summary>
    ''' One unit shared by all three rotation dictionaries, so every stored angle must be expressed
    ''' in it.
    ''' </summary>
    Private AngleUnit As UnitClass

    Private Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure

    ''' <summary>
    ''' Set to True by Add and by AddSafe, even when AddSafe ends up adding nothing.
    ''' </summary>
    Private ViewChanges As ViewNotificationType


    Public Sub New()
        NumberOfPairs = 0
        ' Gives indices 0 to 10, so ten pairs fit before the first growth.
        ReDim AllCoupledDOF(10)
        AngleUnit = New UnitClass(QuantityType.Angle)
    End Sub

    Public Sub Add(ByVal MasterN As Integer, ByVal SlaveN As Integer, ByVal MasterD As PointLoad.PointLoadType, ByVal SlaveD As PointLoad.PointLoadType)

        ViewChanges.Manager = True

        ' Growth doubles on overflow: adding the 11th pair makes NumberOfPairs 11, above UBound
        ' 10, so the array is resized to index 22.
        NumberOfPairs += 1
        If NumberOfPairs > UBound(AllCoupledDOF) Then
            ReDim Preserve AllCoupledDOF(NumberOfPairs * 2)
        End If
        ' Filled through the write-only indexed properties, which write straight into the array
        ' element because ACoupledDOF is a structure.
        MasterNode(NumberOfPairs) = MasterN
        SlaveNode(NumberOfPairs) = SlaveN
        MasterDOF(NumberOfPairs) = MasterD
        SlaveDOF(NumberOfPairs) = SlaveD

    End Sub

    ''' <summary>
    ''' Skips the pair when the same slave node and slave DOF are already coupled, whatever the
    ''' master, so through this path each slave DOF is driven by at most one master.
    ''' </summary>
    Public Sub AddSafe(ByVal MasterN As Integer, ByVal SlaveN As Integer, ByVal MasterD As PointLoad.PointLoadType, ByVal SlaveD As PointLoad.PointLoadType)

        Dim I As Integer

        Dim AlreadyThere As Boolean
        ViewChanges.Manager = True

        For I = 1 To Count()
            If AllCoupledDOF(I).SlaveNode = SlaveN And AllCoupledDOF(I).SlaveDOF = SlaveD Then
                AlreadyThere = True
            End If
        Next

        If Not AlreadyThere Then
            Add(MasterN, SlaveN, MasterD, SlaveD)
        End If

    End Sub
    ''' <summary>
    ''' Converts the stored value to native; the dictionary indexer throws KeyNotFoundException for
    ''' a node with no X rotation.
    ''' </summary>
    Public ReadOnly Property NativeAngleX(ByVal nodeId As Integer) As Double
        Get
            Return AngleUnit.ConvertToNative(RotationX(nodeId))
        End Get
    End Property


    Public ReadOnly Property NativeAngleY(ByVal nodeId As Integer) As Double
        Get
            Return AngleUnit.ConvertToNative(RotationY(nodeId))
        End Get
    End Property

    Public ReadOnly Property NativeAngleZ(ByVal nodeId As Integer) As Double
        Get
            Return AngleUnit.ConvertToNative(RotationZ(nodeId))
        End Get
    End Property

    Public Function Count() As Integer
        Return NumberOfPairs
    End Function

    ''' <summary>
    ''' Write-only; Index must lie within the array's current bounds, which Add ensures before it
    ''' writes.
    ''' </summary>
    Public WriteOnly Property MasterNode(ByVal Index As Integer) As Integer
        Set(ByVal value As Integer)
            AllCoupledDOF(Index).MasterNode = value
        End Set
    End Property

    Public WriteOnly Property SlaveNode(ByVal Index As Integer) As Integer
        Set(ByVal value As Integer)
            AllCoupledDOF(Index).SlaveNode = value
        End Set
    End Property

    Public WriteOnly Property MasterDOF(ByVal Index As Integer) As PointLoad.PointLoadType
        Set(ByVal value As PointLoad.PointLoadType)
            AllCoupledDOF(Index).MasterDOF = value
        End Set
    End Property

    Public WriteOnly Property SlaveDOF(ByVal Index As Integer) As PointLoad.PointLoadType
        Set(ByVal value As PointLoad.PointLoadType)
            AllCoupledDOF(Index).SlaveDOF = value
        End Set
    End Property

    ''' <summary>
    ''' Writes every couple element first, then the X, Y and Z rotation elements, each group in
    ''' dictionary key order.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        Dim I As Integer

        For I = 1 To Count()
            Writer.WriteStartElement("couple")
            Writer.WriteAttributeString("nidmaster", AllCoupledDOF(I).MasterNode.ToString)
            Writer.WriteAttributeString("dofmaster", PointLoad.TypeToTypeName(AllCoupledDOF(I).MasterDOF))
            Writer.WriteAttributeString("nidslave", AllCoupledDOF(I).SlaveNode.ToString)
            Writer.WriteAttributeString("dofslave", PointLoad.TypeToTypeName(AllCoupledDOF(I).SlaveDOF))
            Writer.WriteEndElement()
        Next

        Dim Id As Integer
        For Each Id In RotationX.Keys
            Writer.WriteStartElement("transformrx")
            Writer.WriteAttributeString("nid", Id.ToString())

            ' For v7 the value is the native angle times 180/π, so a native value of π/2 is
            ' written as 90; other versions get AngleUnit's own string for the stored value.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                Writer.WriteAttributeString("value", (NativeAngleX(Id) * 180 / Math.PI).ToString())
            Else
                Writer.WriteAttributeString("value", AngleUnit.MakeString(RotationX(Id)))
            End If

            Writer.WriteEndElement()
        Next
        Dim Id1 As Integer
        For Each Id1 In RotationY.Keys
            Writer.WriteStartElement("transformry")
            Writer.WriteAttributeString("nid", Id1.ToString())
            If fileFormatVersion = LimlFormatVersion.v7 Then
                Writer.WriteAttributeString("value", (NativeAngleY(Id1) * 180 / Math.PI).ToString())
            Else
                Writer.WriteAttributeString("value", AngleUnit.MakeString(RotationY(Id1)))
            End If
            Writer.WriteEndElement()
        Next
        Dim Id2 As Integer
        For Each Id2 In RotationZ.Keys
            Writer.WriteStartElement("transformrz")
            Writer.WriteAttributeString("nid", Id2.ToString())
            If fileFormatVersion = LimlFormatVersion.v7 Then
                Writer.WriteAttributeString("value", (NativeAngleZ(Id2) * 180 / Math.PI).ToString())
            Else
                Writer.WriteAttributeString("value", AngleUnit.MakeString(RotationZ(Id2)))
            End If
            Writer.WriteEndElement()
        Next

    End Sub

    ''' <summary>
    ''' Expects xpiter positioned on the parent element; each group that has children is walked and
    ''' then followed by MoveToParent, so the next MoveToChild starts from the parent again.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator)
        Dim MasterId, SlaveId, NodeId As Integer
        Dim SlaveDof As PointLoad.PointLoadType
        Dim MasterDof As PointLoad.PointLoadType
        Dim native As Double
        Dim firstNode As Boolean
        Dim tempUnit As UnitClass
        If xpiter.Current.MoveToChild("couple", "") Then
            Do
                MasterId = ValInt(xpiter.Current.GetAttribute("nidmaster", ""))
                MasterDof = DOFType(xpiter.Current.GetAttribute("dofmaster", ""))
                SlaveId = ValInt(xpiter.Current.GetAttribute("nidslave", ""))
                SlaveDof = DOFType(xpiter.Current.GetAttribute("dofslave", ""))
                ' AddSafe drops couples whose slave DOF is already present, so a duplicated couple
                ' element is read once.
                AddSafe(MasterId, SlaveId, MasterDof, SlaveDof)
            Loop While xpiter.Current.MoveToNext("couple", "")
            xpiter.Current.MoveToParent()
        End If
        ' Used as a set of every node in any pair, including pairs added before this call; the
        ' value 0 is never read.
        Dim nodes As New Dictionary(Of Integer, Integer)
        For i As Integer = 1 To Count()
            nodes(AllCoupledDOF(i).MasterNode) = 0
            nodes(AllCoupledDOF(i).SlaveNode) = 0
        Next i

        ' The first rotation accepted in any of the three groups also sets AngleUnit's unit from
        ' its string, the return value of that call being ignored, so later values are converted
        ' into that unit.
        firstNode = True
        tempUnit = New UnitClass(QuantityType.Angle)
        If xpiter.Current.MoveToChild("transformrx", "") Then

            Do
                NodeId = ValInt(xpiter.Current.GetAttribute("nid", ""))
                ' Rotations for nodes that belong to no pair are silently skipped.
                If nodes.ContainsKey(NodeId) Then
                    If firstNode Then
                        AngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), True)
                    End If
                    ' Each value is parsed through tempUnit and then converted into AngleUnit, so
                    ' values written in differing units end up in one common unit.
                    native = tempUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), True)
                    RotationX(NodeId) = tempUnit.ConvertToOther(native, AngleUnit)
                    firstNode = False
                End If
            Loop While xpiter.Current.MoveToNext("transformrx", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("transformry", "") Then

            Do
                NodeId = ValInt(xpiter.Current.GetAttribute("nid", ""))
                If nodes.ContainsKey(NodeId) Then
                    If firstNode Then
                        AngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), True)
                    End If
                    native = tempUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), True)

                    RotationY(NodeId) = tempUnit.ConvertToOther(native, AngleUnit)
                    firstNode = False
                End If
            Loop While xpiter.Current.MoveToNext("transformry", "")
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("transformrz", "") Then
            Do
                NodeId = ValInt(xpiter.Current.GetAttribute("nid", ""))
                If nodes.ContainsKey(NodeId) Then
                    If firstNode Then
                        AngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), True)
                    End If
                    native = tempUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), True)

                    RotationZ(NodeId) = tempUnit.ConvertToOther(native, AngleUnit)
                    firstNode = False
                End If
            Loop While xpiter.Current.MoveToNext("transformrz", "")
            xpiter.Current.MoveToParent()
        End If

    End Sub


    ''' <summary>
    ''' For v78 imports nothing changes; otherwise AngleUnit switches to the new system, and the
    ''' stored angles are converted only when convertValues is True, else they keep their numbers
    ''' under the new unit.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal importingV78File As Boolean)
        If importingV78File Then
            Return
        End If
        Dim angleUnitTemp As UnitClass
        Dim newRotX, newRotY, newRotZ As New Dictionary(Of Integer, Double)

        ' The copy keeps the old unit so that values can be converted from old to new after
        ' AngleUnit has changed.
        angleUnitTemp = AngleUnit.DeepCopy()

        AngleUnit.ChangeUnit(newSystem)

        If Not convertValues Then Return

        ' Results go into fresh dictionaries, which replace the old ones only after all three are
        ' converted.
        For Each id As Integer In RotationX.Keys
            newRotX(id) = angleUnitTemp.ConvertToOther(RotationX(id), AngleUnit)
        Next
        For Each id As Integer In RotationY.Keys
            newRotY(id) = angleUnitTemp.ConvertToOther(RotationY(id), AngleUnit)
        Next
        For Each id As Integer In RotationZ.Keys
            newRotZ(id) = angleUnitTemp.ConvertToOther(RotationZ(id), AngleUnit)
        Next
        RotationX = newRotX
        RotationY = newRotY
        RotationZ = newRotZ
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' Leaves AngleUnit untouched while no rotation is stored.
        If RotationX.Count > 0 Or RotationY.Count > 0 Or RotationZ.Count > 0 Then
            AngleUnit.UpdateUnitSystem(system)
        End If
    End Sub


    ''' <summary>
    ''' One coupling: the master node and DOF that drive the slave node and DOF.
    ''' </summary>
    Private Structure ACoupledDOF
        Dim MasterNode, SlaveNode As Integer
        Dim MasterDOF, SlaveDOF As PointLoad.PointLoadType
    End Structure

End Class

Class ElementFieldValue
    Implements IFieldValueThing

    ''' <summary>
    ''' Indexed as local node (1 to 20), then element id; row and column 0 stay unused, and the
    ''' element index comes last because ReDim Preserve may only resize the last dimension.
    ''' </summary>
    Private Values(20, 100) As Double
    ''' <summary>
    ''' Highest element id ever assigned, 0 while empty; Count returns it.
    ''' </summary>
    Private MaxElemID As Integer

    Public ReadOnly Property MaxAndMin() As MaxAndMinClass Implements IFieldValueThing.MaxAndMin
        Get
            Return _MaxAndMin
        End Get
    End Property
    Private _MaxAndMin As New MaxAndMinClass

    Public Sub New()
        Dim elem As Integer
        Dim local As Integer

        ' Prefills elements 1 to 100 with NoValue so unset entries read back as NoValue.
        For elem = 1 To UBound(Values, 2)
            For local = 1 To 20
                Values(local, elem) = NoValue
            Next
        Next

    End Sub

    Default Public Property Value(ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            ' Ids above MaxElemID read as NoValue even when the array has room for them; localNode
            ' is not range-checked.
            If elemID > MaxElemID Then
                Return NoValue
            End If
            Return Values(localNode, elemID)
        End Get
        Set(ByVal value As Double)
            ' Growth example: setting element 150 while UBound is 100 resizes to (150+10)*2 = 320
            ' and fills elements 101 to 320 with NoValue.
            If elemID > UBound(Values, 2) Then
                Dim oldMax As Integer = UBound(Values, 2)
                ReDim Preserve Values(20, (elemID + 10) * 2)
                Dim elem As Integer
                Dim local As Integer

                For elem = oldMax + 1 To UBound(Values, 2)
                    For local = 1 To 20
                        Values(local, elem) = NoValue
                    Next
                Next
            End If
            Values(localNode, elemID) = value
            MaxElemID = Math.Max(elemID, MaxElemID)
            ' Every assignment is passed to _MaxAndMin, whatever value it replaces.
            _MaxAndMin.AddingValue(value)

        End Set
    End Property
    ''' <summary>
    ''' Deep Copy
    ''' </summary>
    Public Function DeepCopy() As ElementFieldValue
        ' The new instance runs the NoValue prefill, which the cloned array then replaces.
        Dim newcopy As New ElementFieldValue
        ' Cloning a Double array copies the numbers, so the copy and the original change
        ' independently.
        newcopy.Values = CType(Me.Values.Clone(), Double(,))
        newcopy.MaxElemID = MaxElemID
        newcopy._MaxAndMin = Me._MaxAndMin.DeepCopy()
        Return newcopy
    End Function

    Public Function Count() As Integer
        Return MaxElemID
    End Function


    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal quantityId As QuantityType)

        ' Entries are rewritten only when convertValues is False; then each non-NoValue entry up
        ' to MaxElemID goes through the new system's unit for quantityId to native, and MaxAndMin
        ' is updated to match.
        If convertValues Then
            Return
        End If
        Dim unit As UnitClass = newSystem(quantityId)
        For I As Integer = 1 To MaxElemID
            For J As Integer = 1 To 20
                If Values(J, I) <> NoValue Then
                    Values(J, I) = unit.ConvertToNative(Values(J, I))
                End If
            Next
        Next I
        _MaxAndMin.ChangeUnits(newSystem, convertValues, quantityId)
    End Sub


End Class

Friend Class ElementImplementation

    Public Clipped As Boolean
    Public Shape As ShapeType

    ''' <summary>
    ''' Link from local node number to global node number
    ''' link[j]=n means that global n was n-th element's node.
    ''' </summary>
    Private _Links(20) As Integer

    Public ComponentId As Integer

    ''' <summary>
    ''' Starts True so a new element is treated as changed.
    ''' </summary>
    Public GeometryChanged As Boolean = True
    Public GeometryError As Boolean = False


    ''' <summary>
    ''' It defines special behavior. For example element is made from nodes, not from surfaces<br/>
    ''' Implemented mostly for preprocessor importer so it has rather locale importance.
    ''' </summary>
    Public Truss As Boolean

    Public Orientation As ElemOrientation
    Public ShellOffset As New ValueWithUnit(QuantityType.First)


    Public ReleaseRotUNode1 As Boolean
    Public ReleaseRotVNode1 As Boolean
    Public ReleaseRotWNode1 As Boolean

    Public ReleaseRotUNode2 As Boolean
    Public ReleaseRotVNode2 As Boolean
    Public ReleaseRotWNode2 As Boolean

    ''' <summary>
    ''' A structure, so Orientation is stored by value, but _Angle is a reference: copies of the
    ''' structure share one ValueWithUnit object.
    ''' </summary>
    Public Structure ElemOrientation
        Private _Way As OrientationType
        Private Ux, Uy, Uz, Vx, Vy, Vz As Double
        Private _Angle As ValueWithUnit
        Public Property Way() As OrientationType
            Get
                Return _Way
            End Get
            Set(ByVal value As OrientationType)
                ' Assigning the current value again leaves the structure untouched.
                If value = _Way Then Return
                _Way = value

            End Set
        End Property
        Public Property AngleWithUnit() As ValueWithUnit
            Get
                Return _Angle
            End Get
            Set(ByVal value As ValueWithUnit)
                _Angle = value
            End Set
        End Property

        ''' <summary>
        ''' Creates _Angle on first use; the native value is read as radians, so π/2 gives 90, and
        ''' setting 90 stores π/2.
        ''' </summary>
        Public Property AngleDegrees() As Double
            Get
                If _Angle Is Nothing Then
                    _Angle = New ValueWithUnit(QuantityType.Angle)
                End If
                Return _Angle.NativeValue * 180 / Math.PI
            End Get
            Set(ByVal value As Double)
                If _Angle Is Nothing Then
                    _Angle = New ValueWithUnit(QuantityType.Angle)
                End If
                _Angle.NativeValue = value * Math.PI / 180
            End Set
        End Property

        Public Property VectorUX() As Double
            Get
                Return Ux
            End Get
            Set(ByVal value As Double)
                Ux = value
            End Set
        End Property
        Public Property VectorUY() As Double
            Get
                Return Uy
            End Get
            Set(ByVal value As Double)
                Uy = value
            End Set
        End Property
        Public Property VectorUZ() As Double
            Get
                Return Uz
            End Get
            Set(ByVal value As Double)
                Uz = value
            End Set
        End Property
        Public Property VectorVX() As Double
            Get
                Return Vx
            End Get
            Set(ByVal value As Double)
                Vx = value
            End Set
        End Property
        Public Property VectorVY() As Double
            Get
                Return Vy
            End Get
            Set(ByVal value As Double)
                Vy = value
            End Set
        End Property
        Public Property VectorVZ() As Double
            Get
                Return Vz
            End Get
            Set(ByVal value As Double)
                Vz = value
            End Set
        End Property
    End Structure


    ''' <summary>
    ''' Node count of this element's shape, taken from the shared overload.
    ''' </summary>
    Public ReadOnly Property EType() As Integer
        Get
            Return ElementImplementation.EType(Shape)
        End Get

    End Property

    ''' <summary>
    ''' Number of nodes for each shape, e.g. LINE3 gives 3 and QUAD9 gives 9; MaxShape gives 20, and
    ''' any shape not listed returns the Integer default 0.
    ''' </summary>
    Public Shared ReadOnly Property EType(ByVal Shape As ShapeType) As Integer
        Get
            Select Case Shape
                Case Is = ShapeType.LINE2
                    Return 2
                Case Is = ShapeType.LINE3
                    Return 3
                Case Is = ShapeType.TRI3
                    Return 3
                Case Is = ShapeType.TRI6
                    Return 6
                Case Is = ShapeType.QUAD4
                    Return 4
                Case Is = ShapeType.QUAD8
                    Return 8
                Case Is = ShapeType.QUAD9
                    Return 9
                Case Is = ShapeType.TET4
                    Return 4
                Case Is = ShapeType.TET10
                    Return 10
                Case Is = ShapeType.PYR5
                    Return 5
                Case Is = ShapeType.PYR13
                    Return 13
                Case Is = ShapeType.WEDGE6
                    Return 6
                Case Is = ShapeType.WEDGE15
                    Return 15
                Case Is = ShapeType.HEX8
                    Return 8
                Case ShapeType.MaxShape
                    Return 20
            End Select
        End Get
    End Property

    ''' <summary>
    ''' ShellOffset is always converted, while the orientation angle is left alone for v78 imports,
    ''' as in CoupledDofCollection.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal importingV78File As Boolean)
        ShellOffset.ChangeUnits(newSystem, convertValues)
        If importingV78File Then Return

        ' AngleWithUnit returns the shared reference, so this changes the stored angle even though
        ' Orientation is a structure; the constructor ensures it is not Nothing.
        Orientation.AngleWithUnit.ChangeUnits(newSystem, convertValues)

    End Sub

    ''' <summary>
    ''' Link from local node number to global node number.<br/>
    ''' link[j]=n means that global n was n-th element's node.
    ''' </summary>
    Public Property Links(ByVal LocalNode As Integer) As Integer
        Get
            Return _Links(LocalNode)
        End Get
        Set(ByVal Value As Integer)
            _Links(LocalNode) = Value
        End Set
    End Property
    ''' <summary>
    ''' Same storage as Links, allowing elem(j) as shorthand.
    ''' </summary>
    Default Public Property Link(ByVal LocalNode As Integer) As Integer
        Get
            Return _Links(LocalNode)
        End Get
        Set(ByVal Value As Integer)
            _Links(LocalNode) = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns a copy, so changing the returned array does not change the element's links.
    ''' </summary>
    Public ReadOnly Property Links() As Integer()
        Get
            Return CType(_Links.Clone, Integer())
        End Get
    End Property
    Public Sub New()
        ' Ensures AngleWithUnit exists before ChangeUnits or UpdateUnitSystem call through it.
        Orientation.AngleWithUnit = New ValueWithUnit(QuantityType.Angle)
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ShellOffset.UpdateUnitSystem(system)
        Orientation.AngleWithUnit.UpdateUnitSystem(system)
    End Sub

End Class
