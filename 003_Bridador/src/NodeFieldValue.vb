''' <summary>
''' Stores one double per node ID in a 1-based array that grows as needed. Any slot never written
''' holds the sentinel 1.0633823966279327E+37, and reads beyond the highest written ID return it
''' too. Each write raises the highest ID, which serves as Count, and passes the value to a
''' MaxAndMinClass tracker. The other methods walk IDs 1 to Count: GetAll copies the values out,
''' FillTable writes them into a table in user units, and ChangeUnits rewrites them in place.
''' CompareSolution measures how far another NodeFieldValue departs from this one, first rescaling
''' it when both hold mode shapes.
''' </summary>
Friend Class NodeFieldValue
    Implements IFieldValueThing

    ''' <summary>
    ''' Index 0 is never filled with the sentinel or read by the loops below. The starting upper
    ''' bound of 100 only grows, inside the Value setter.
    ''' </summary>
    Private Values(100) As Double
    ''' <summary>
    ''' Highest node ID ever written. Count returns it, so gaps below it still hold the sentinel.
    ''' </summary>
    Private MaxNodeID As Integer
    Private _MaxAndMin As MaxAndMinClass

    'Change this when it is time to compute the max and min values
    Public ReadOnly Property MaxAndMin As MaxAndMinClass Implements IFieldValueThing.MaxAndMin
        Get
            Return _MaxAndMin
        End Get
    End Property

    Public Sub New()
        'set everything to "not set" so that Count isn't completely inaccurate
        Dim DUMMY1 As Integer
        For DUMMY1 = 1 To UBound(Values)
            Values(DUMMY1) = 1.0633823966279327E+37
        Next
        _MaxAndMin = New MaxAndMinClass
    End Sub

    Default Property Value(ByVal nodeID As Integer) As Double
        Get
            ' Reads above the highest written ID may also lie past the array's upper bound, so
            ' they return the sentinel instead of indexing.
            If nodeID > MaxNodeID Then
                Return 1.0633823966279327E+37
            Else
                Return Values(nodeID)
            End If
        End Get
        Set(ByVal newValue As Double)
            If CInt(nodeID) > UBound(Values) Then
                Dim OldLimit As Integer = UBound(Values)
                ' The new upper bound is twice (nodeID + 10). Writing node 150 into a bound of 100
                ' gives 320, and slots 101 to 320 are then set to the sentinel so they read as
                ' unset.
                ReDim Preserve Values(CInt(nodeID + 10) * 2)
                Dim DUMMY2 As Integer
                For DUMMY2 = OldLimit + 1 To UBound(Values)
                    Values(DUMMY2) = 1.0633823966279327E+37
                Next
            End If
            Values(nodeID) = newValue
            MaxNodeID = Math.Max(CInt(nodeID), MaxNodeID)

            'needs to happen when value is written, otherwise we can't check if it's a first value
            MaxAndMin.AddingValue(newValue)
        End Set
    End Property
    Public Function GetAll() As Double()
        Dim DUMMY1 As Integer
        ' Node IDs map directly to indexes 1 to Count, and slot 0 of the result stays 0.
        Dim TEMP(Me.Count) As Double
        For DUMMY1 = 1 To Me.Count
            TEMP(DUMMY1) = Values(DUMMY1)
        Next
        Return TEMP
    End Function
    Public Function DeepCopy() As NodeFieldValue
        Dim temp As New NodeFieldValue
        ' Array.Clone gives the copy its own array of doubles, so later writes to either object do
        ' not show in the other.
        temp.Values = Values.Clone
        temp.MaxNodeID = MaxNodeID
        temp._MaxAndMin = Me.MaxAndMin.DeepCopy
        Return temp
    End Function
    Public Function Count() As Integer
        Return MaxNodeID
    End Function
    Public Function ManagerTreeNode(fieldValues As FieldValueCollection, fieldValue As FieldValueType) As TreeNode
        Dim temp As New ManagerCustomTreeNode("Node values", New FieldValueThingOperations(1, Me, fieldValues, fieldValue), "")
        Return temp
    End Function

    Public Function CompareSolution(trialNodeValues As NodeFieldValue,
                                    leadingText As String,
                                    maxAbsVal As Double,
                                    isModeShape As Boolean,
                                    isRotation As Boolean,
                                    noValueIsZero As Boolean) As String

        Dim MaxRelDifference As Double
        Dim message As String = Nothing
        Dim MaxDiffNode As Integer
        Dim TrialScaleFactor, DUMMY2, modeShapeScaleFactor As Double
        ' Mode shapes carry an arbitrary scale. The trial values are multiplied by this object's
        ' largest-magnitude value and divided by the trial value at the same node. For example, if
        ' node 3 holds 2.0 here and -4.0 in the trial, every trial value is scaled by 2.0 / -4.0 =
        ' -0.5, so the trial's node 3 reads 2.0.
        If isModeShape = True Then
            'get the scale factor between the two mode shapes (have scaling factor of 1 if no other mode shape exists.
            TrialScaleFactor = 0
            Dim r As Integer
            For r = 1 To Me.Count
                If Math.Abs(Me.Value(r)) > Math.Abs(TrialScaleFactor) Then
                    TrialScaleFactor = Me.Value(r)
                    MaxDiffNode = r
                End If
            Next
            modeShapeScaleFactor = trialNodeValues(MaxDiffNode)
            ' A zero trial value at that node would divide by zero, so both factors fall back to 1
            ' and the trial is compared unscaled.
            If CommonUtilities.NonZero(modeShapeScaleFactor) = False Then
                TrialScaleFactor = 1
                modeShapeScaleFactor = 1
            End If
        Else
            TrialScaleFactor = 1
            modeShapeScaleFactor = 1
        End If
        MaxRelDifference = 0
        Dim max As Double = 0
        Dim r2 As Integer
        For r2 = 1 To Me.Count
            ' Unset nodes are skipped so the sentinel does not become the local max.
            If Value(r2) <> 1.0633823966279327E+37 Then
                If Math.Abs(Value(r2)) > Math.Abs(max) Then
                    max = Math.Abs(Value(r2))
                End If
            End If
        Next
        Dim DUMMY3 As Integer
        For DUMMY3 = 1 To Me.Count
            'Don't compare translational DOFs which are supposed to be zero, since NaN residuals appear in those.
            If isRotation And Value(DUMMY3) = 0 And trialNodeValues(DUMMY3) = 1.0633823966279327E+37 Then
                Continue For

            End If
            ' Keeps the node with the largest difference measure from CompValuesDifference. The
            ' message reports that node's signed difference, with the trial value scaled.
            DUMMY2 = CommonUtilities.CompValuesDifference(Value(DUMMY3), trialNodeValues(DUMMY3) * TrialScaleFactor / modeShapeScaleFactor, maxAbsVal, noValueIsZero)
            If DUMMY2 > MaxRelDifference Then
                MaxRelDifference = DUMMY2
                MaxDiffNode = DUMMY3
            End If
        Next
        ' When no node differs, message stays Nothing and the method returns Nothing. Nothing
        ' equals "" in the check below, so the max summary is skipped too.
        If MaxRelDifference > 0 Then
            message = message & leadingText
            message = message & " | Diff error: Difference of " & ((trialNodeValues(MaxDiffNode) * TrialScaleFactor / modeShapeScaleFactor) - Value(MaxDiffNode)).ToString(CommonCode.CompactNumberFormat) & " at node " & MaxDiffNode
        End If
        If message <> "" Then
            message = message & " | Local max: " & max.ToString(CommonCode.CompactNumberFormat) & " Group max: " & (maxAbsVal).ToString(CommonCode.CompactNumberFormat)
        End If
        Return message

    End Function

    Public Sub FillTable(table As TableData, columnNo As Integer, startRow As Integer, fieldValueId As FieldValueType)
        Dim row As Integer = startRow
        ' Writes one row per node in the table options' node list, starting at startRow. IDs above
        ' Count read back as the sentinel.
        For Each nodeNo In table.Options.GetNodes()
            ' Unset nodes pass the sentinel straight to the table with no unit conversion.
            If Me(nodeNo) = 1.0633823966279327E+37 Then
                table.ValueAt(row, columnNo) = 1.0633823966279327E+37
            Else
                table.ValueAt(row, columnNo) = table.Options.FieldValueUnit(fieldValueId).ConvertToUser(Me(nodeNo))
            End If
            row += 1
        Next
    End Sub


    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean, ByVal quantityId As QuantityType)
        ' Acts only when convertValues is False. Each set value goes through the new system's
        ' ConvertToNative, sentinels are left as they are, and the max/min tracker gets the same
        ' change.
        If convertValues = False Then
            Dim uc As UnitClass = newSystem(quantityId)
            Dim DUMMY1 As Integer
            For DUMMY1 = 1 To Count()
                If Values(DUMMY1) <> 1.0633823966279327E+37 Then
                    Values(DUMMY1) = uc.ConvertToNative(Values(DUMMY1))
                End If
            Next
            MaxAndMin.ChangeUnits(newSystem, convertValues, quantityId)
        End If
    End Sub

End Class
