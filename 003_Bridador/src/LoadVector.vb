' Holds a three-axis load as separate X, Y and Z ILoadComponent objects, each a formula or a time
' list that may depend on time or position. Vectors are built from XML, with any axis
' ReadLoadComponent cannot supply replaced by a default formula. They can also come from three UI
' editors in X, Y, Z order, from constant native values, or from a copy into another unit system.
' Evaluation returns single axes or a VectorDouble, while the summary and graph code take their
' display unit from the component with the largest magnitude. A refresh flag starts True and is
' set by the indexer setter until the manager clears it.
Imports System.Xml.XPath

Friend Class LoadVector

    Private XComponent As ILoadComponent
    Private YComponent As ILoadComponent
    Private ZComponent As ILoadComponent

    ''' <summary>
    ''' Leaves all three components Nothing; they must be assigned through the default property, as
    ''' DeepCopy does, before any other member is used.
    ''' </summary>
    Sub New()
    End Sub
    Sub New(sourceVector As LoadVector, newSystem As UnitSystem, convertValues As Boolean)
        ' Each axis is deep-copied into newSystem, so the source must have all three components
        ' set.
        XComponent = sourceVector.XComponent.DeepCopy(newSystem, convertValues)
        YComponent = sourceVector.YComponent.DeepCopy(newSystem, convertValues)
        ZComponent = sourceVector.ZComponent.DeepCopy(newSystem, convertValues)
    End Sub

    'This constructor takes arguments that are similar to the geometric types, but slightly
    'different to allow overloads.
    Sub New(quantity As QuantityType, xpiter As XPathNodeIterator, dummy1 As Double, dummy2 As Double, dummy3 As Double)
        ' Whenever ReadLoadComponent returns Nothing for an axis name, a default
        ' LoadComponentFormula(quantity) takes its place, so all three fields are set afterwards.
        XComponent = CommonCode.ReadLoadComponent(quantity, xpiter, "x")
        If XComponent Is Nothing Then XComponent = New LoadComponentFormula(quantity)
        YComponent = CommonCode.ReadLoadComponent(quantity, xpiter, "y")
        If YComponent Is Nothing Then YComponent = New LoadComponentFormula(quantity)
        ZComponent = CommonCode.ReadLoadComponent(quantity, xpiter, "z")
        If ZComponent Is Nothing Then ZComponent = New LoadComponentFormula(quantity)
    End Sub
    Sub New(quantity As QuantityType, UiEditData As IList(Of ILoadComponentEditor))
        ' Indexes 0, 1 and 2 map to X, Y and Z, the order UiEditControls produces, so the list
        ' needs at least three editors.
        XComponent = ComponentFromUI(quantity, UiEditData(0))
        YComponent = ComponentFromUI(quantity, UiEditData(1))
        ZComponent = ComponentFromUI(quantity, UiEditData(2))
    End Sub

    Sub New(quantity As QuantityType, UiEditData As IList(Of LoadComponentEditorSimple), otherPositionUnitControl As UnitChooserControl)
        ' Same X, Y, Z index order; the single otherPositionUnitControl is shared by all three
        ' components.
        XComponent = ComponentFromUI(quantity, UiEditData(0), otherPositionUnitControl)
        YComponent = ComponentFromUI(quantity, UiEditData(1), otherPositionUnitControl)
        ZComponent = ComponentFromUI(quantity, UiEditData(2), otherPositionUnitControl)
    End Sub

    Sub New(quantity As QuantityType, nativeTimelessValueX As Double, nativeTimelessValueY As Double, nativeTimelessValueZ As Double)
        XComponent = New LoadComponentFormula(quantity, nativeTimelessValueX)
        YComponent = New LoadComponentFormula(quantity, nativeTimelessValueY)
        ZComponent = New LoadComponentFormula(quantity, nativeTimelessValueZ)
    End Sub

    Public Shared Function ComponentFromUI(quantity As QuantityType, UiEditData As ILoadComponentEditor, Optional otherPositionUnitControl As UnitChooserControl = Nothing) As ILoadComponent
        ' A time list is built only when the editor is a full LoadComponentEditor with its
        ' time-list option checked; AndAlso keeps the DirectCast from running on any other editor
        ' type.
        If TypeOf UiEditData Is LoadComponentEditor AndAlso DirectCast(UiEditData, LoadComponentEditor).optTimeList.Checked Then
            Return New LoadComponentTimeList(quantity, UiEditData)
        Else
            'The else includes the non-time-dependent case, but LoadComponentFormula handles that too.
            Return New LoadComponentFormula(quantity, UiEditData, otherPositionUnitControl)
        End If
    End Function

    'Make a copy
    Public Function DeepCopy() As LoadVector
        Dim TheCopy As New LoadVector
        ' Assigns through the default property, which also raises the copy's refresh flag.
        TheCopy(AxisType.X) = XComponent.DeepCopy
        TheCopy(AxisType.Y) = YComponent.DeepCopy
        TheCopy(AxisType.Z) = ZComponent.DeepCopy
        Return TheCopy
    End Function

    Public Function NativeXatTime(nativeTime As Double) As Double
        Return XComponent.NativeValue(nativeTime)
    End Function
    Public Function NativeYatTime(nativeTime As Double) As Double
        Return YComponent.NativeValue(nativeTime)
    End Function
    Public Function NativeZatTime(nativeTime As Double) As Double
        Return ZComponent.NativeValue(nativeTime)
    End Function
    Public Function NativeXtimeless() As Double
        Return XComponent.NativeValue()
    End Function
    Public Function NativeYtimeless() As Double
        Return YComponent.NativeValue()
    End Function
    Public Function NativeZtimeless() As Double
        Return ZComponent.NativeValue()
    End Function

    Public Function NativeTimeless() As VectorDouble
        ' Each axis is evaluated with no time argument, giving the same values as the three
        ' Native*timeless functions.
        Return New VectorDouble(XComponent.NativeValue, YComponent.NativeValue, ZComponent.NativeValue)
    End Function

    Public Function NativeAtTime(nativeTime As Double) As VectorDouble
        Return New VectorDouble(XComponent.NativeValue(nativeTime), YComponent.NativeValue(nativeTime), ZComponent.NativeValue(nativeTime))
    End Function

    Public Function DependsOnPosition() As Boolean
        ' Returns True as soon as any axis depends on position, so the vector is position-free
        ' only when no axis is.
        For Each axis As AxisType In CommonCode.AllAxes
            If Me(axis).DependsOnPosition Then Return True
        Next
        Return False
    End Function

    Public Function EffectiveAxis() As AxisType
        If Not DependsOnPosition() Then
            ' An axis is reported only for a position-independent vector with exactly one nonzero
            ' timeless value: (0, 5, 0) gives Y, while (1, 1, 0) or (0, 0, 0) falls through to
            ' None.
            If NativeXtimeless <> 0 And NativeYtimeless = 0 And NativeZtimeless = 0 Then
                Return AxisType.X
            ElseIf NativeXtimeless = 0 And NativeYtimeless <> 0 And NativeZtimeless = 0 Then
                Return AxisType.Y
            ElseIf NativeXtimeless = 0 And NativeYtimeless = 0 And NativeZtimeless <> 0 Then
                Return AxisType.Z
            End If
        End If
        Return AxisType.None
    End Function

    Public Function SummaryForManager(Optional uvw As Boolean = False) As String
        ' Only when every axis is constant and uniform is there one value per axis to combine;
        ' otherwise no summary text is added.
        If XComponent.IsConstantUniform() And YComponent.IsConstantUniform() And ZComponent.IsConstantUniform() Then

            ' The shown magnitude is the Euclidean length, and CombinedUnit supplies the component
            ' it is built from; for (3, -4, 0) the length is 5 and the Y component is used.
            Dim AllComponent As ILoadComponent = New LoadComponentFormula(CombinedUnit(), Math.Sqrt(XComponent.NativeValue ^ 2 + YComponent.NativeValue ^ 2 + ZComponent.NativeValue ^ 2))
            Dim AxisLabel As String = ""
            ' A sign-and-axis label is added only when exactly one component is nonzero: (0, -2,
            ' 0) gives "-Y", or "-V" when uvw is True, while (3, -4, 0) gets no label.
            If XComponent.NativeValue() > 0 And YComponent.NativeValue() = 0 And ZComponent.NativeValue() = 0 Then
                AxisLabel = If(uvw, "+U", "+X")
            ElseIf XComponent.NativeValue() < 0 And YComponent.NativeValue() = 0 And ZComponent.NativeValue() = 0 Then
                AxisLabel = If(uvw, "-U", "-X")
            ElseIf YComponent.NativeValue() > 0 And ZComponent.NativeValue() = 0 And XComponent.NativeValue() = 0 Then
                AxisLabel = If(uvw, "+V", "+Y")
            ElseIf YComponent.NativeValue() < 0 And ZComponent.NativeValue() = 0 And XComponent.NativeValue() = 0 Then
                AxisLabel = If(uvw, "-V", "-Y")
            ElseIf ZComponent.NativeValue() > 0 And XComponent.NativeValue() = 0 And YComponent.NativeValue() = 0 Then
                AxisLabel = If(uvw, "+W", "+Z")
            ElseIf ZComponent.NativeValue() < 0 And XComponent.NativeValue() = 0 And YComponent.NativeValue() = 0 Then
                AxisLabel = If(uvw, "-W", "-Z")
            End If
            ' The space separates the label from the value; with no label the value follows "<"
            ' directly.
            If AxisLabel.Length > 0 Then AxisLabel += " "

            Return " <" + AxisLabel + AllComponent.Unit.PrettyString(AllComponent.Unit.ConvertToUser(AllComponent.NativeValue()), 4) + ">"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns a deep copy of the component whose timeless value is largest in absolute size, with
    ''' ties going to Y over X and to the X/Y winner over Z. For (3, -4, 0), |3| is not above |-4|
    ''' and |0| is not above |-4|, so Y is returned; (2, 2, 2) also returns Y.
    ''' </summary>
    Private Function CombinedUnit() As ILoadComponent
        If Math.Abs(XComponent.NativeValue) > Math.Abs(YComponent.NativeValue) Then
            If Math.Abs(ZComponent.NativeValue) > Math.Abs(XComponent.NativeValue) Then
                Return ZComponent.DeepCopy
            Else
                Return XComponent.DeepCopy
            End If
        Else
            If Math.Abs(ZComponent.NativeValue) > Math.Abs(YComponent.NativeValue) Then
                Return ZComponent.DeepCopy
            Else
                Return YComponent.DeepCopy
            End If
        End If
    End Function

    Public Function UiEditControls(allowTimeDependence As Boolean, Optional allowPositionDependence As Boolean = False, Optional linePressureUvw As Boolean = False) As List(Of ILoadComponentEditor)
        Dim result As New List(Of ILoadComponentEditor)
        Dim XLabel, YLabel, ZLabel As String

        ' With linePressureUvw only the labels change to U, V, W; the editors are still built from
        ' the X, Y, Z components in that order, matching the list constructors.
        If linePressureUvw Then
            XLabel = "U (internal solver only)"
            YLabel = "V"
            ZLabel = "W"
        Else
            XLabel = "X"
            YLabel = "Y"
            ZLabel = "Z"
        End If

        result.Add(XComponent.UiEditControl(XLabel, allowTimeDependence, allowPositionDependence))
        result.Add(YComponent.UiEditControl(YLabel, allowTimeDependence, allowPositionDependence))
        result.Add(ZComponent.UiEditControl(ZLabel, allowTimeDependence, allowPositionDependence))
        Return result
    End Function

    Public Sub ShowGraph(owner As ISelectionProperty, label As String, minNativeTime As Double, maxNativeTime As Double, Optional uvw As Boolean = False)
        ' Curves are drawn only when no axis depends on position.
        If Not (XComponent.DependsOnPosition() Or YComponent.DependsOnPosition() Or ZComponent.DependsOnPosition()) Then
            ' The requested end time is capped at WindowView.GraphMaxTime before any points are
            ' generated.
            maxNativeTime = Math.Min(maxNativeTime, WindowView.GraphMaxTime())
            Dim XLabel, YLabel, ZLabel As String
            If uvw Then
                XLabel = "U"
                YLabel = "V"
                ZLabel = "W"
            Else
                XLabel = "X"
                YLabel = "Y"
                ZLabel = "Z"
            End If
            ' All three curves are generated in the dominant component's unit, so they are plotted
            ' against one unit, and each is labelled with the caller's label plus its axis letter.
            WindowView.AddTimeGraphCurve(owner, Nothing, CombinedUnit().Unit,
                        label + " " + XLabel, XComponent.GraphPoints(minNativeTime, maxNativeTime, CombinedUnit().Unit),
                        label + " " + YLabel, YComponent.GraphPoints(minNativeTime, maxNativeTime, CombinedUnit().Unit),
                        label + " " + ZLabel, ZComponent.GraphPoints(minNativeTime, maxNativeTime, CombinedUnit().Unit))
        End If
    End Sub

    Public Sub UpdateUnitSystem(system As Bridador.UnitSystem)
        ' The refresh flag is not touched here; only the indexer setter sets it.
        XComponent.UpdateUnitSystem(system)
        YComponent.UpdateUnitSystem(system)
        ZComponent.UpdateUnitSystem(system)
    End Sub

    Default Public Property Component(axis As AxisType) As ILoadComponent
        Get
            Select Case axis
                Case AxisType.X : Return XComponent
                Case AxisType.Y : Return YComponent
                Case AxisType.Z : Return ZComponent
                ' Any axis other than X, Y or Z throws, including AxisType.None as returned by
                ' EffectiveAxis.
                Case Else : Throw New Exception("E153423")
            End Select
        End Get
        Set(value As ILoadComponent)
            ' The flag is raised before the axis is checked, so even a call that throws marks the
            ' vector as needing a refresh.
            ViewChanges_Manager = True
            Select Case axis
                Case AxisType.X : XComponent = value
                Case AxisType.Y : YComponent = value
                Case AxisType.Z : ZComponent = value
                Case Else : Throw New Exception("E153425")
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Starts True, so a new vector reports that the manager needs refreshing until
    ''' ClearViewChanges_Manager resets it.
    ''' </summary>
    Private ViewChanges_Manager As Boolean = True
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges_Manager
    End Function
    Public Sub ClearViewChanges_Manager()
        ViewChanges_Manager = False
    End Sub
End Class
