''' <summary>
''' Holds one load quantity as a single ILoadComponent. The component is built in one of three ways:
''' copied into a new unit system, read from a UI editor through LoadVector.ComponentFromUI, or made
''' as a fixed timeless formula value. Evaluation, unit text, editor controls, graphing and the
''' manager summary all pass through to that one component. A refresh flag starts True and is set
''' again whenever Component is replaced. Callers poll DoesItNeedToRefreshManager and call
''' ClearViewChanges_Manager once the manager has been updated.
''' </summary>
Friend Class LoadScalar

    Private Value As ILoadComponent
    ''' <summary>
    ''' Leaves Value as Nothing, so Component must be assigned before any other member is used, as
    ''' DeepCopy does.
    ''' </summary>
    Sub New()
    End Sub
    Sub New(source As LoadScalar, newSystem As UnitSystem, convertValues As Boolean)
        ' The source must already hold a component, because its DeepCopy is called without a
        ' check.
        Value = source.Value.DeepCopy(newSystem, convertValues)
    End Sub
    Sub New(quantity As QuantityType, UiEditData As ILoadComponentEditor, Optional otherPositionUnitControl As UnitChooserControl = Nothing)
        Value = LoadVector.ComponentFromUI(quantity, UiEditData, otherPositionUnitControl)
    End Sub
    Sub New(quantity As QuantityType, timelessValue As Double)
        Value = New LoadComponentFormula(quantity, timelessValue)
    End Sub

    Public Function DeepCopy() As LoadScalar
        Dim TheCopy As New LoadScalar
        TheCopy.Value = Value.DeepCopy
        Return TheCopy
    End Function

    Public Function NativeValueAtTime(nativeTime As Double) As Double
        Return Value.NativeValue(nativeTime)
    End Function

    Public Function NativeValueTimeless() As Double
        Return Value.NativeValue()
    End Function

    Public Function UnitString() As String
        Return Value.Unit.ToString()
    End Function

    Public Function UiEditControls(allowTimeDependence As Boolean, Optional label As String = "", Optional allowPositionDependence As Boolean = False) As List(Of ILoadComponentEditor)
        Dim result As New List(Of ILoadComponentEditor)
        ' Wrapped in a one-item list so scalar and vector loads (LoadVector returns three) can be
        ' handled through the same list of editors.
        Dim editor As LoadComponentEditor = Value.UiEditControl(label, allowTimeDependence, allowPositionDependence)
        result.Add(editor)
        Return result
    End Function

    Public Sub ShowGraph(owner As ISelectionProperty, label As String, minNativeTime As Double, maxNativeTime As Double)
        If Not Component.DependsOnPosition Then
            ' Nothing is drawn for a position-dependent value, and the end time is capped at
            ' WindowView.GraphMaxTime.
            WindowView.AddTimeGraphCurve(owner, Nothing, Value.Unit, label, Value.GraphPoints(minNativeTime, Math.Min(maxNativeTime, WindowView.GraphMaxTime), Value.Unit))
        End If
    End Sub

    Public Function SummaryForManager() As String
        If Component.IsConstantUniform Then
            ' Only a constant uniform value has a single number to show; it is converted from
            ' native to user units before formatting, and other values add no text.
            Return " <" + Value.Unit.PrettyString(Value.Unit.ConvertToUser(Value.NativeValue()), 4) + ">"
        Else
            Return ""
        End If
    End Function


    Public Sub UpdateUnitSystem(system As Bridador.UnitSystem)
        Value.UpdateUnitSystem(system)
    End Sub






    Public Property Component As ILoadComponent
        Get
            Return Value
        End Get
        Set(ByVal value As ILoadComponent)
            ' Marks the manager as needing a refresh; UpdateUnitSystem leaves this flag alone.
            ViewChanges_Manager = True
            Me.Value = value
        End Set
    End Property

    Private ViewChanges_Manager As Boolean = True
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges_Manager
    End Function
    Public Sub ClearViewChanges_Manager()
        ViewChanges_Manager = False
    End Sub

End Class
