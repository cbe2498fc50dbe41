' Stores an optional orientation for an element, where a Nothing Orientation field stands for the
' default way. SetOrientation is the only place that creates the private ElemOrientationData and
' fills its way, U and V vectors and angle. The read-only properties report that data, or fallback
' values when no data exists. Comparison goes through EqualOrientation into the nested Equals, and
' unit-system changes are passed on to the angle only when data exists.
Option Explicit On
Option Strict On
''' <summary> Element orientation for solids, conventional shells and line elements. </summary>
Friend Class ElemOrientation
    ''' <summary>
    ''' Holds the chosen way with its vectors and angle; only the outer class creates and reads
    ''' instances of it.
    ''' </summary>
    Private Class ElemOrientationData
        Public Way As OrientationType = OrientationType.VectorUV
        Private U, V As VectorDouble
        ''' <summary>
        ''' Starts as an angle quantity with no unit system set here; SetOrientation either gives it
        ''' the default system or replaces it.
        ''' </summary>
        Public AngleWithUnit As New ValueWithUnit(QuantityType.Angle)

        ''' <summary>
        ''' The angle is duplicated through its own DeepCopy, so unit changes on the copy do not
        ''' reach the original; U and V are assigned as they are.
        ''' </summary>
        Public Function DeepCopy() As ElemOrientationData
            Dim other As New ElemOrientationData
            other.Way = Way
            other.U = U
            other.V = V
            other.AngleWithUnit = AngleWithUnit.DeepCopy()
            Return other
        End Function

        Public Property VectorU As VectorDouble
            Get
                Return U
            End Get
            Set(value As VectorDouble)
                U = value
            End Set
        End Property

        Public Property VectorV As VectorDouble
            Get
                Return V
            End Get
            Set(value As VectorDouble)
                V = value
            End Set
        End Property

        ''' <summary> Check if orientations are equivalent in general. A difference in unit system is not always a reason to return False, for example. </summary>
        Public Overrides Function Equals(ByVal other As Object) As Boolean
            ' Only the fields that matter for the way are compared: DefaultWay matches at once,
            ' VectorU checks only U, VectorV checks V and the angle, and VectorUV checks both
            ' vectors and the angle. Angles are compared through NativeValue rather than their
            ' unit-bound form.
            Dim otherData As ElemOrientationData = TryCast(other, ElemOrientationData)
            If otherData Is Nothing Then
                Return False
            End If

            ' Different ways never match, even if the vectors happen to agree.
            If Way <> otherData.Way Then
                Return False
            End If

            Select Case Way
                Case OrientationType.DefaultWay
                    Return True
                Case OrientationType.VectorU
                    Return U.X = otherData.U.X And U.Y = otherData.U.Y And U.Z = otherData.U.Z
                Case OrientationType.VectorV
                    Return V.X = otherData.V.X And V.Y = otherData.V.Y And V.Z = otherData.V.Z And
                        AngleWithUnit.NativeValue = otherData.AngleWithUnit.NativeValue
                Case OrientationType.VectorUV
                    Return U.X = otherData.U.X And U.Y = otherData.U.Y And U.Z = otherData.U.Z And
                        V.X = otherData.V.X And V.Y = otherData.V.Y And V.Z = otherData.V.Z And
                        AngleWithUnit.NativeValue = otherData.AngleWithUnit.NativeValue
            End Select
        End Function

        ''' <summary>
        ''' Only the angle carries units, so the vectors are left untouched.
        ''' </summary>
        Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
            AngleWithUnit.ChangeUnits(newSystem, convertValues)
        End Sub

        Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
            AngleWithUnit.UpdateUnitSystem(system)
        End Sub
    End Class

    ''' <summary>
    ''' Nothing means DefaultWay, and every member below checks for it before use.
    ''' </summary>
    Private Orientation As ElemOrientationData

    Public Function DeepCopy() As ElemOrientation
        Dim other As New ElemOrientation
        ' A default orientation copies as Nothing, so the copy stays default too.
        other.Orientation = Orientation?.DeepCopy()
        Return other
    End Function

    Public Sub SetOrientation(ByVal way As OrientationType,
                              ByVal u As VectorDouble, ByVal v As VectorDouble,
                              Optional angleWithUnit As ValueWithUnit = Nothing)

        ' Choosing DefaultWay discards any vectors and angle passed in, so they cannot be read
        ' back later.
        If way = OrientationType.DefaultWay Then
            Orientation = Nothing
            Return
        End If
        Orientation = New ElemOrientationData
        Orientation.Way = way
        Orientation.VectorU = u
        Orientation.VectorV = v
        ' Without a supplied angle, the new data's angle is set to CommonCode.DefaultUnitSystem
        ' with convertValues False, so no value conversion takes place.
        If angleWithUnit Is Nothing Then
            Orientation.ChangeUnits(CommonCode.DefaultUnitSystem, convertValues:=False)
        Else
            Orientation.AngleWithUnit = angleWithUnit
        End If
    End Sub

    Public ReadOnly Property OrientationWay As OrientationType
        Get
            If Me.Orientation IsNot Nothing Then
                Return Me.Orientation.Way
            Else
                Return OrientationType.DefaultWay
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the orientation is default, so callers should check OrientationWay
    ''' first.
    ''' </summary>
    Public ReadOnly Property VectorU As VectorDouble
        Get
            If Me.Orientation IsNot Nothing Then
                Return Me.Orientation.VectorU
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property VectorV As VectorDouble
        Get
            If Me.Orientation IsNot Nothing Then
                Return Me.Orientation.VectorV
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' In the default case a new angle object is built on every call, so edits made to it are not
    ''' kept by this instance.
    ''' </summary>
    Public ReadOnly Property AngleWithUnit As ValueWithUnit
        Get
            If Me.Orientation IsNot Nothing Then
                Return Me.Orientation.AngleWithUnit
            Else
                Dim valueWithUnit As New ValueWithUnit(QuantityType.Angle)
                valueWithUnit.ChangeUnits(CommonCode.DefaultUnitSystem, convertValues:=False)
                Return valueWithUnit
            End If
        End Get
    End Property

    ''' <summary>
    ''' A null other gives False and two defaults give True. When only one side has data, neither
    ''' branch matches and the function ends with the Boolean default, False.
    ''' </summary>
    Public Function EqualOrientation(ByVal other As ElemOrientation) As Boolean
        If other Is Nothing Then
            Return False
        ElseIf other.Orientation Is Nothing AndAlso Me.Orientation Is Nothing Then
            Return True
        ElseIf other.Orientation IsNot Nothing AndAlso Orientation IsNot Nothing Then
            Return Orientation.Equals(other.Orientation)
        End If
    End Function

    ''' <summary>
    ''' Does nothing for a default orientation, because there is no angle to update.
    ''' </summary>
    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Orientation?.ChangeUnits(newSystem, convertValues)
    End Sub

    Public Sub UpdateUnitSystem(Byval system As unitSystem)
        Orientation?.UpdateUnitSystem(system)
    End Sub
End Class
