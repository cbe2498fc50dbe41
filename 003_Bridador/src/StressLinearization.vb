' Splits the stress along a straight line into membrane, membrane-plus-bending and peak parts,
' with principal, von Mises and Tresca values for each part. Point stresses come either from a
' caller's array or from sampling a model along the line. In the model case, FitLineToMesh first
' trims the ends to the meshed region and orders them. InitializeAxes then builds local axes with
' x along the line, and LinearizeStress rotates each point's stress into those axes and integrates
' along the line. Any error or missing value marks the object invalid, and the result properties
' then throw.
Option Strict On
Option Explicit On

Friend Class StressLinearization

    ' This takes a straight line through the model and applies the standard ASME Section VIII Division 2
    ' stress linearization to it. See article 5-200 in the code.

    Private _ErrorMessage As String

    ''' <summary>
    ''' Index 0 holds the Nothing placeholder added by InitializeAxes, so real points start at index
    ''' 1, matching the 1-based point numbers of FieldVariablesAtPoints; each entry holds a single
    ''' point.
    ''' </summary>
    Private InputData As New List(Of FieldVariablesAtPoints)

    ''' <summary>
    ''' Stress rotated into the local axes at every point; the membrane, membrane-plus-bending and
    ''' peak sets below are all derived from it and use the same point numbering.
    ''' </summary>
    Private _transformedTotalStress As FieldVariablesAtPoints
    Private _membraneStress As FieldVariablesAtPoints
    Private _membranePlusBendingStress As FieldVariablesAtPoints
    Private _peakStress As FieldVariablesAtPoints

    ''' <summary>
    ''' Set by LinearizeStress to the InputData count minus the placeholder; it stays 0 if
    ''' linearization never ran.
    ''' </summary>
    Private NumPoints As Integer
    Private LineLength As Double
    ''' <summary>
    ''' Set by the ErrorMessage setter or by AddPoint on a missing value, and never cleared, so
    ''' every result property throws from then on.
    ''' </summary>
    Private Invalid As Boolean

    Public AdjustedEndPoint1 As VectorDouble
    Public AdjustedEndPoint2 As VectorDouble

    Private ElementPointFinder As GlobalToElementCoordinates

    Public TimeValue As Double?

    ''' <summary>
    ''' True when no local y direction was given, so localY and localZ are arbitrary and only
    ''' rotation-independent results are served.
    ''' </summary>
    Private HasAutomaticLocalY As Boolean
    Private localX As VectorDouble
    Private localY As VectorDouble
    Private localZ As VectorDouble

    ''' <summary>
    ''' Positions t/MaxPoint for t = 0 to 100 give 101 sample points and 100 segments along the
    ''' line.
    ''' </summary>
    Private ReadOnly MaxPoint As Integer = 100

    ''' <summary>
    ''' Each row of stresses is one point, with columns XX, YY, ZZ, XY, YZ, ZX, and the rows are
    ''' taken as evenly spaced from endPoint1 to endPoint2; these ends are used as given, without
    ''' trimming or swapping.
    ''' </summary>
    Sub New(endPoint1 As VectorDouble, endPoint2 As VectorDouble, ignoreThroughThicknessBending As Boolean, stresses(,) As Double,
            Optional localYDirection As VectorDouble? = Nothing)

        AdjustedEndPoint1 = endPoint1
        AdjustedEndPoint2 = endPoint2
        LineLength = AdjustedEndPoint2.DistanceFrom(AdjustedEndPoint1)

        ' Must run before AddPoint, because it adds the placeholder at InputData(0) that
        ' LinearizeStress skips.
        InitializeAxes(localYDirection)
        For i As Integer = 0 To stresses.GetUpperBound(0)
            AddPoint(stresses(i, 0), stresses(i, 1), stresses(i, 2), stresses(i, 3), stresses(i, 4), stresses(i, 5))
        Next
        LinearizeStress(ignoreThroughThicknessBending)

    End Sub

    Sub New(model As ModelData, endPoint1 As VectorDouble, endPoint2 As VectorDouble, ignoreThroughThicknessBending As Boolean,
            Optional localYDirection As VectorDouble? = Nothing, Optional doLinearization As Boolean = True)

        ' This version collects the stresses on the provided line.

        ElementPointFinder = New GlobalToElementCoordinates(model.Mesh, model.AABBs)
        ' Runs before InitializeAxes because the local x axis comes from the adjusted and possibly
        ' swapped end points; with doLinearization False only these ends, the axes and any error
        ' are available.
        FitLineToMesh(endPoint1, endPoint2)

        InitializeAxes(localYDirection)

        If doLinearization Then
            CollectStressFromModel(model)
            LinearizeStress(ignoreThroughThicknessBending)
        End If

    End Sub

    Private Sub CollectStressFromModel(model As ModelData)

        ' The flag clears as soon as any one tensor component exists, so the error is raised only
        ' when none is present.
        Dim AllStressComponentsAreNotPresent As Boolean = True
        For Each FieldVariable As FieldVariableType In FieldMacroCommon.StressTensorComponents
            If model.FieldVariableGroup.HasVariable(FieldVariable) Then
                AllStressComponentsAreNotPresent = False
            End If
        Next
        If AllStressComponentsAreNotPresent Then
            ErrorMessage = "Stress with all 6 components is not present in the solution."
        End If

        If Not Invalid Then

            ' Collect the stresses at the result time, or the only available time if there is no time.
            If model.HasTime Then
                TimeValue = model.TimeSteps.GetActiveTimeValue
            Else
                TimeValue = Nothing
            End If

            For t As Integer = 0 To MaxPoint

                Dim GlobalCoordinates As VectorDouble =
                        AdjustedEndPoint1.Times(1.0 - CDbl(t) / MaxPoint).Plus(AdjustedEndPoint2.Times(CDbl(t) / MaxPoint))

                ' Find stores the containing element and the element coordinates in
                ' ElementPointFinder, and they are read back before the next Find overwrites them.
                If ElementPointFinder.Find(GlobalCoordinates) Then

                    Dim elem As Integer = ElementPointFinder.ElemId
                    Dim ElementCoordinates As VectorDouble = ElementPointFinder.ElementCoordinates

                    Dim LocalStressInGlobalAxes As New List(Of Double)

                    Dim e As ElementWrapper = model.Element(elem)

                    ' Get the stress from the solution, using the shape functions.
                    Dim ShapeFunctions(e.Etype) As Double
                    ' Fills the node weights in slots 1 to e.Etype; slot 0 stays unused to match
                    ' the 1-based node access e(i) below.
                    e.ShapeFunctions(ElementCoordinates.X, ElementCoordinates.Y, ElementCoordinates.Z, ShapeFunctions)
                    For Each StressComponent As FieldVariableType In FieldMacroCommon.StressTensorComponents
                        Dim stress As Double = 0.0
                        ' The point stress is the sum of each nodal stress times its weight; one
                        ' missing nodal value abandons the sum and stores NoValue for that
                        ' component.
                        For i As Integer = 1 To e.Etype
                            Dim StressAtNode As Double =
                                model.FieldVariableGroup.ActiveFieldVariables.NodeValue(StressComponent, e(i))
                            If StressAtNode = NoValue Then
                                ErrorMessage = "Stress data is missing from element " & CStr(elem) & "."
                                stress = NoValue
                                Exit For
                            End If
                            stress += StressAtNode * ShapeFunctions(i)
                        Next
                        LocalStressInGlobalAxes.Add(stress)
                    Next

                    ' The six values are passed by position, so StressTensorComponents must list
                    ' XX, YY, ZZ, XY, YZ, ZX in that order.
                    AddPoint(LocalStressInGlobalAxes(0), LocalStressInGlobalAxes(1), LocalStressInGlobalAxes(2),
                        LocalStressInGlobalAxes(3), LocalStressInGlobalAxes(4), LocalStressInGlobalAxes(5))

                Else
                    ' A NoValue point is still added so the point count stays 101, and AddPoint
                    ' then marks the object invalid.
                    ErrorMessage = "Part of the line has no elements on it."
                    AddPoint(NoValue, NoValue, NoValue,
                        NoValue, NoValue, NoValue)
                End If

            Next

        End If

    End Sub

    Sub FitLineToMesh(endPoint1 As VectorDouble, endPoint2 As VectorDouble)

        Dim FirstPointFound As Integer = -1
        Dim NoPointsInBetween As Boolean = False
        ' Stops at the second sample that lies inside the mesh. FirstPointFound then holds that
        ' second index, and NoPointsInBetween is True only when two samples hit elements. A single
        ' hit is reported as the line being too long, and no hits as no elements.
        For t As Integer = 0 To MaxPoint
            If ElementPointFinder.Find(endPoint1.Times(1.0 - CDbl(t) / MaxPoint).Plus(endPoint2.Times(CDbl(t) / MaxPoint))) Then
                NoPointsInBetween = FirstPointFound > -1
                FirstPointFound = t
                If NoPointsInBetween Then
                    Exit For
                End If
            End If
        Next
        Dim EndPointsAreInIt As Boolean = ElementPointFinder.Find(endPoint1)
        Dim OtherEndPointsAreInIt As Boolean = ElementPointFinder.Find(endPoint2)

        AdjustedEndPoint1 = endPoint1
        AdjustedEndPoint2 = endPoint2

        If NoPointsInBetween Then
            ' Need to find the limits since the linearization should be done on the largest line segment within the mesh.
            If Not EndPointsAreInIt Then
                ' Bisection works between the outer end and the interior sample; for example,
                ' sample 40 searches [0, 0.4] for the first end and [0.4, 1] for the second.
                AdjustedEndPoint1 = BinarySearch(endPoint1, endPoint2, CDbl(FirstPointFound) / MaxPoint, False)
            End If
            If Not OtherEndPointsAreInIt Then
                AdjustedEndPoint2 = BinarySearch(endPoint1, endPoint2, CDbl(FirstPointFound) / MaxPoint, True)
            End If
        ElseIf FirstPointFound > -1 Then
            ErrorMessage = "The line is too long compared to the thickness of the mesh."
        Else
            ErrorMessage = "No solid elements found on the line. If it does pass through an element, it may be too long."
        End If

        LineLength = AdjustedEndPoint2.DistanceFrom(AdjustedEndPoint1)
        ' A zero length would divide by zero in the membrane average and in the point spacing.
        If Not CommonUtilities.NonZero(LineLength) Then
            ErrorMessage = "Line length is zero."
        End If

        ' Swap the end points so the first is nearer the origin.
        If AdjustedEndPoint1.Magnitude >= AdjustedEndPoint2.Magnitude Then
            ' Ties swap too; this fixes which end is point 1 and so the sign of the bending
            ' results.
            Dim t As VectorDouble = AdjustedEndPoint1
            AdjustedEndPoint1 = AdjustedEndPoint2
            AdjustedEndPoint2 = t
        End If

    End Sub

    ''' <summary>
    ''' Bisects the line parameter between the interior sample and end 0 or end 1 to find where the
    ''' line leaves the mesh, then returns a point just inside that boundary.
    ''' </summary>
    Private Function BinarySearch(endPoint1 As VectorDouble, endPoint2 As VectorDouble, startPosition As Double,
            upperBoundary As Boolean) As VectorDouble

        Dim a As Double = 0.0
        Dim b As Double = 1.0

        If upperBoundary Then
            a = startPosition
        Else
            b = startPosition
        End If

        Dim t As Double
        Dim range As VectorDouble
        ' Twenty halvings shrink the bracket by a factor of about a million; from startPosition
        ' 0.5 the final width is 0.5 / 2^20, roughly 4.8E-7 of the line.
        For i As Integer = 1 To 20 ' Iterate a fixed number of times

            t = (b + a) / 2.0
            range = endPoint1.Times(1.0 - t).Plus(endPoint2.Times(t))

            ' For the first end, a point inside moves b toward 0, leaving a outside and b inside;
            ' Xor reverses the test for the second end, leaving a inside and b outside.
            If ElementPointFinder.Find(range) Xor upperBoundary Then
                b = t
            Else
                a = t
            End If

        Next
        If upperBoundary Then
            ' Stepping 1.1 bracket widths toward the interior sample puts t past the inside edge
            ' of the bracket, even if t ended on the outside edge.
            t -= (b - a) * 1.1
        Else
            t += (b - a) * 1.1
        End If
        Return endPoint1.Times(1.0 - t).Plus(endPoint2.Times(t))

    End Function

    ''' <summary>
    ''' Returns the message only while invalid; setting any value marks the object invalid, and
    ''' invalidity set by AddPoint alone leaves no message.
    ''' </summary>
    Public Property ErrorMessage As String
        Get
            If Invalid Then
                Return _ErrorMessage
            Else
                Return Nothing
            End If
        End Get
        Private Set(value As String)
            _ErrorMessage = value
            Invalid = True
        End Set
    End Property

    ''' <summary>
    ''' Builds a right-handed unit frame with x along the line. The work is skipped when the object
    ''' is already invalid, but the placeholder is still added.
    ''' </summary>
    Private Sub InitializeAxes(localYDirection As VectorDouble?)

        If Not Invalid Then

            HasAutomaticLocalY = Not localYDirection.HasValue

            With AdjustedEndPoint2.Minus(AdjustedEndPoint1)
                localX = .Normalized
            End With
            If localYDirection.HasValue Then
                ' Rejects directions within 1 degree of the line in either sense, because their
                ' cross product with x would be nearly zero.
                If Math.Abs(localYDirection.Value.Normalized.Dot(localX.Normalized)) > Math.Cos(Math.PI / 180.0) Then
                    ErrorMessage = "Direction of local y axis is too close to the local x axis."
                Else
                    localZ = localX.Cross(localYDirection.Value)
                End If
            Else
                localZ = CommonUtilities.ArbitraryOrthogonalVector(localX)
            End If
            ' z × x gives y for a right-handed set, keeping only the part of the requested y that
            ' is perpendicular to x; both are normalized because the given direction need not be
            ' unit length.
            localY = localZ.Cross(localX)
            localY.Normalize()
            localZ.Normalize()

        End If

        InputData.Add(Nothing)

    End Sub

    Public ReadOnly Property IsInvalid As Boolean
        Get
            Return Invalid
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return NumPoints
        End Get
    End Property

    ''' <summary>
    ''' Appends one point in global axes; it does not rerun the linearization, so points added after
    ''' construction change neither Count nor the results.
    ''' </summary>
    Public Sub AddPoint(stressXX As Double, stressYY As Double, stressZZ As Double,
                            stressXY As Double, stressYZ As Double, stressZX As Double)

        Dim pointStresses As New FieldVariablesAtPoints(1)

        pointStresses(FieldVariableType.StressXX, 1) = stressXX
        pointStresses(FieldVariableType.StressYY, 1) = stressYY
        pointStresses(FieldVariableType.StressZZ, 1) = stressZZ
        pointStresses(FieldVariableType.StressXY, 1) = stressXY
        pointStresses(FieldVariableType.StressYZ, 1) = stressYZ
        pointStresses(FieldVariableType.StressZX, 1) = stressZX

        For Each StressComponent As FieldVariableType In FieldMacroCommon.StressTensorComponents
            If pointStresses(StressComponent, 1) = NoValue Then
                Invalid = True
            End If
        Next

        InputData.Add(pointStresses)

    End Sub

    Default Public ReadOnly Property MembraneStress(fieldVariableId As FieldVariableType, pointId As Integer) As Double
        Get
            Return GeneralStress(fieldVariableId, StressLinearizationForModel.LinearizationType.Membrane, pointId)
        End Get
    End Property

    Public ReadOnly Property MembranePlusBendingStress(fieldVariableId As FieldVariableType, pointId As Integer) As Double
        Get
            Return GeneralStress(fieldVariableId, StressLinearizationForModel.LinearizationType.MembranePlusBending, pointId)
        End Get
    End Property

    Public ReadOnly Property PeakStress(fieldVariableId As FieldVariableType, pointId As Integer) As Double
        Get
            Return GeneralStress(fieldVariableId, StressLinearizationForModel.LinearizationType.Peak, pointId)
        End Get
    End Property

    Public ReadOnly Property GeneralStress(fieldVariableId As FieldVariableType,
                        linearization As StressLinearizationForModel.LinearizationType, pointId As Integer) As Double
        Get

            If Invalid Then
                Throw New Exception("E146222") ' Stress linearization result has been asked for but it is invalid.
            End If

            ' With arbitrary y and z axes only the along-line normal stress and the
            ' rotation-independent principal, von Mises and Tresca values are meaningful, so the
            ' other tensor components are refused.
            If HasAutomaticLocalY And
                    (fieldVariableId = FieldVariableType.StressYY Or fieldVariableId = FieldVariableType.StressZZ Or
                     fieldVariableId = FieldVariableType.StressXY Or fieldVariableId = FieldVariableType.StressYZ Or
                     fieldVariableId = FieldVariableType.StressZX) Then
                Throw New Exception("E148722") ' Cannot supply partial stress without a local y axis.
            End If

            Select Case linearization
                Case StressLinearizationForModel.LinearizationType.Membrane
                    Return _membraneStress(fieldVariableId, pointId)
                Case StressLinearizationForModel.LinearizationType.MembranePlusBending
                    Return _membranePlusBendingStress(fieldVariableId, pointId)
                Case StressLinearizationForModel.LinearizationType.Peak
                    Return _peakStress(fieldVariableId, pointId)
                Case StressLinearizationForModel.LinearizationType.Total
                    Return _transformedTotalStress(fieldVariableId, pointId)
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Point 1 is at 0 and the last point at LineLength, scaled by 1000 as for metres to
    ''' millimetres; for example, 101 points on a length of 0.02 give 10 for point 51.
    ''' </summary>
    Public Function DistanceFromEndMm(pointId As Integer) As Double
        Return CDbl(pointId - 1) / (NumPoints - 1) * LineLength * 1000
    End Function

    ''' <summary>
    ''' Signed distance from the middle of the line, running from -L/2 to +L/2; for example, 101
    ''' points over 0.02 give -0.01, 0 and 0.01 for points 1, 51 and 101.
    ''' </summary>
    Private ReadOnly Property DistanceFromCenter(pointId As Integer) As Double
        Get
            Return CDbl(pointId - 1) / (NumPoints - 1) * LineLength - LineLength / 2
        End Get
    End Property

    ''' <summary>
    ''' Rotates each point's tensor as T^T·σ·T, where the columns of T are localX, localY and
    ''' localZ, then fills in the principal and equivalent values.
    ''' </summary>
    Private Function TransformStress(globalStress As FieldVariablesAtPoints) As FieldVariablesAtPoints

        Dim TransformationMatrix As New LittleMatrix(3, 3)
        TransformationMatrix(1, 1) = localX.X
        TransformationMatrix(1, 2) = localY.X
        TransformationMatrix(1, 3) = localZ.X
        TransformationMatrix(2, 1) = localX.Y
        TransformationMatrix(2, 2) = localY.Y
        TransformationMatrix(2, 3) = localZ.Y
        TransformationMatrix(3, 1) = localX.Z
        TransformationMatrix(3, 2) = localY.Z
        TransformationMatrix(3, 3) = localZ.Z
        Dim globalStressMatrix As New LittleMatrix(3, 3)
        Dim temp As New LittleMatrix(3, 3)
        Dim sigma_prime As New LittleMatrix(3, 3)

        Dim transformedStress As New FieldVariablesAtPoints(NumPoints)

        For i As Integer = 1 To NumPoints

            globalStressMatrix(1, 1) = globalStress(FieldVariableType.StressXX, i)
            globalStressMatrix(2, 2) = globalStress(FieldVariableType.StressYY, i)
            globalStressMatrix(3, 3) = globalStress(FieldVariableType.StressZZ, i)
            globalStressMatrix(1, 2) = globalStress(FieldVariableType.StressXY, i)
            globalStressMatrix(2, 3) = globalStress(FieldVariableType.StressYZ, i)
            globalStressMatrix(1, 3) = globalStress(FieldVariableType.StressZX, i)
            globalStressMatrix(2, 1) = globalStressMatrix(1, 2)
            globalStressMatrix(3, 1) = globalStressMatrix(1, 3)
            globalStressMatrix(3, 2) = globalStressMatrix(2, 3)

            temp.Clear()
            temp.MatrixMatrixMultiply(TransformationMatrix, globalStressMatrix, 1, True, False)
            sigma_prime.Clear()
            sigma_prime.MatrixMatrixMultiply(temp, TransformationMatrix, 1, False, False)

            transformedStress(FieldVariableType.StressXX, i) = sigma_prime(1, 1)
            transformedStress(FieldVariableType.StressYY, i) = sigma_prime(2, 2)
            transformedStress(FieldVariableType.StressZZ, i) = sigma_prime(3, 3)

            transformedStress(FieldVariableType.StressXY, i) = sigma_prime(1, 2)
            transformedStress(FieldVariableType.StressYZ, i) = sigma_prime(2, 3)
            transformedStress(FieldVariableType.StressZX, i) = sigma_prime(1, 3)

        Next
        DerivedStress(transformedStress)

        Return transformedStress

    End Function

    ''' <summary>
    ''' Uses trapezoidal integration over the signed distance s from the middle of the line.
    ''' Membrane is each component's average, bending varies linearly in s, and peak is the
    ''' remainder.
    ''' </summary>
    Private Sub LinearizeStress(ignoreThroughThicknessBending As Boolean)

        NumPoints = InputData.Count - 1

        If Not Invalid Then

            ' Just contains stress at points in global axes
            Dim globalStress As New FieldVariablesAtPoints(NumPoints)
            For i As Integer = 1 To NumPoints
                For Each StressComponent As FieldVariableType In FieldMacroCommon.StressTensorComponents
                    globalStress(StressComponent, i) = InputData(i)(StressComponent, 1)
                Next
            Next

            ' Transform the stress so all stress components are in terms of the local axes.
            _transformedTotalStress = TransformStress(globalStress)
            DerivedStress(_transformedTotalStress)

            _membraneStress = New FieldVariablesAtPoints(NumPoints)
            _membranePlusBendingStress = New FieldVariablesAtPoints(NumPoints)
            _peakStress = New FieldVariablesAtPoints(NumPoints)

            ' The integration is just adding in a trapezoid per line segment.
            Dim intMem As Double
            ' Membrane is ∫σ ds / L, the same at every point; a constant stress c gives intMem =
            ' c·L and so exactly c.
            For Each StressComponent As FieldVariableType In FieldMacroCommon.StressTensorComponents
                intMem = 0.0
                For i As Integer = 1 To NumPoints - 1 ' The following pattern is a trapezoid
                    ' Trapezoid between points is (y_{i+1} + y_{i}) * (x_{i+1} - x_{i}) / 2
                    intMem += (_transformedTotalStress(StressComponent, i) + _transformedTotalStress(StressComponent, i + 1)) *
                        (DistanceFromCenter(i + 1) - DistanceFromCenter(i)) / 2
                Next
                Dim avgMem As Double = intMem / LineLength
                For i As Integer = 1 To NumPoints
                    _membraneStress(StressComponent, i) = avgMem
                Next
            Next

            DerivedStress(_membraneStress)

            Dim Bending As New FieldVariablesAtPoints(NumPoints)

            ' Find the "local" bending at each sample point
            Dim intBend As Double
            For Each StressComponent As FieldVariableType In FieldMacroCommon.StressTensorComponents
                intBend = 0.0
                ' Components that involve the local x axis, which runs along the line, get no
                ' bending when through-thickness bending is ignored.
                If ignoreThroughThicknessBending And (StressComponent = FieldVariableType.StressXX Or
                        StressComponent = FieldVariableType.StressXY Or StressComponent = FieldVariableType.StressZX) Then
                    intBend = 0.0
                Else
                    For i As Integer = 1 To NumPoints - 1 ' The following pattern is a trapezoid
                        ' Trapezoid between points is (y_{i+1} + y_{i}) * (x_{i+1} - x_{i}) / 2
                        intBend += (_transformedTotalStress(StressComponent, i + 0) * DistanceFromCenter(i + 0) +
                                    _transformedTotalStress(StressComponent, i + 1) * DistanceFromCenter(i + 1)) *
                            (DistanceFromCenter(i + 1) - DistanceFromCenter(i)) / 2
                    Next
                End If
                ' This is -6/L² ∫σ s ds, the bending at point 1. For σ = k·s with k = 10000 and L
                ' = 0.02, the integral is k·L³/12, so avgBend = -k·L/2 = -100, which is σ at s =
                ' -0.01.
                Dim avgBend As Double = intBend * -6.0 / LineLength ^ 2

                ' Scaling by s/s1 gives avgBend at point 1, zero at the middle and -avgBend at the
                ' last point.
                For i As Integer = 1 To NumPoints
                    Bending(StressComponent, i) = avgBend * DistanceFromCenter(i) / DistanceFromCenter(1)
                Next
            Next

            For Each StressComponent As FieldVariableType In FieldMacroCommon.StressTensorComponents
                For i As Integer = 1 To NumPoints
                    _membranePlusBendingStress(StressComponent, i) = _membraneStress(StressComponent, i) + Bending(StressComponent, i)
                Next
            Next

            ' Principal and equivalent values are recomputed from the summed tensor, not added
            ' from the membrane and bending sets.
            DerivedStress(_membranePlusBendingStress)

            For Each StressComponent As FieldVariableType In FieldMacroCommon.StressTensorComponents
                For i As Integer = 1 To NumPoints
                    ' Peak is the total minus the linear part, so the sets add back to the total
                    ' component by component.
                    _peakStress(StressComponent, i) = _transformedTotalStress(StressComponent, i) - _membranePlusBendingStress(StressComponent, i)
                Next
            Next

            DerivedStress(_peakStress)

        End If

    End Sub

    ''' <summary>
    ''' Overwrites each point's three principal stresses and its von Mises and Tresca values using
    ''' that point's six tensor components.
    ''' </summary>
    Private Sub DerivedStress(fieldVariables As FieldVariablesAtPoints)

        Dim Stress As Vector6
        With fieldVariables
            For i As Integer = 1 To .NumberOfPoints
                Stress.XX = .Value(FieldVariableType.StressXX, i)
                Stress.YY = .Value(FieldVariableType.StressYY, i)
                Stress.ZZ = .Value(FieldVariableType.StressZZ, i)
                Stress.XY = .Value(FieldVariableType.StressXY, i)
                Stress.YZ = .Value(FieldVariableType.StressYZ, i)
                Stress.ZX = .Value(FieldVariableType.StressZX, i)
                Dim s1, s2, s3 As Double
                SolutionVariableCollection.PrincipalStress3D(Stress, s1, s2, s3)
                .Value(FieldVariableType.StressPrincipal1, i) = s1
                .Value(FieldVariableType.StressPrincipal2, i) = s2
                .Value(FieldVariableType.StressPrincipal3, i) = s3
                .Value(FieldVariableType.StressVonMises, i) = SolutionVariableCollection.VonMisesEquivalentStress(Stress)
                .Value(FieldVariableType.StressTresca, i) = SolutionVariableCollection.TrescaStress(s1, s2, s3)
            Next
        End With

    End Sub

    Public Sub GetLocalAxes(ByRef localX As VectorDouble, ByRef localY As VectorDouble?, ByRef localZ As VectorDouble?)

        localX = Me.localX
        ' Automatic y and z axes are returned as Nothing because they are arbitrary.
        If HasAutomaticLocalY Then
            localY = Nothing
            localZ = Nothing
        Else
            localY = Me.localY
            localZ = Me.localZ
        End If

    End Sub

End Class
