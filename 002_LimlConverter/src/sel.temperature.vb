' Prescribes temperature on the nodes of a named selection, either for all times or over a
' start/end time window. Only the all-times case acts on the solver: ApplyConstraints fixes each
' selected node to the native timeless value, and ApplyLoads applies the same value as a
' Temperature load for a load case. Both do nothing unless the scalar has a timeless value. The
' time window is saved as starttime and endtime attributes, and their presence when reading is
' what turns ApplyToAllTimes off.
#Region " Imports "

Imports System.Xml

#End Region

Class spTemperature : Inherits SelectionPropertyBase
#Region " Fields "

    Dim StartTime As ValueWithUnit = New ValueWithUnit(QuantityType.Time)
    Dim EndTime As ValueWithUnit = New ValueWithUnit(QuantityType.Time)
    Dim ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' True means the load has no time window; setting either StartTimeNative or EndTimeNative
    ''' turns it off.
    ''' </summary>
    Dim ApplyToAllTimes As Boolean

#End Region

#Region " Constructors "

    Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.ApplyToAllTimes = True
        Me.ScalarValue = New LoadScalar(QuantityType.Temperature)
        Me.NamedSelection = namedSelection
    End Sub
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()

        Dim sel As String
        sel = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(sel)

        ' A missing or empty starttime attribute means all times; otherwise endtime is read as
        ' well, so the two are expected together.
        If xpiter.Current.GetAttribute("starttime", "") = "" Then
            Me.ApplyToAllTimes = True
        Else
            Me.StartTime.FromLimlFileString(xpiter.Current.GetAttribute("starttime", ""), False)
            Me.EndTime.FromLimlFileString(xpiter.Current.GetAttribute("endtime", ""), False)
            Me.ApplyToAllTimes = False
        End If

        Me.ScalarValue = New LoadScalar(QuantityType.Temperature, xpiter, "value")
    End Sub
    Sub New(ByVal timeStepList As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.NamedSelection = namedSelection

        Dim lastStep, firstStep As Integer
        ' Scans the step keys for the smallest and largest step. An empty dictionary leaves
        ' firstStep at Integer.MaxValue and lastStep at 0, which leads to the multi-step branch.
        firstStep = Integer.MaxValue : lastStep = 0
        For Each step_number As Integer In timeStepList.Keys
            firstStep = Math.Min(firstStep, step_number)
            lastStep = Math.Max(lastStep, step_number)
        Next

        ' A single nonzero step gets a window one step wide, centred on it and clamped at time 0:
        ' step 3 with size 0.5 gives 1.25 to 1.75. Otherwise the window runs from the first step
        ' time to the last, so steps 2 and 5 give 1.0 to 2.5, and a lone step 0 gives 0 to 0.
        If firstStep = lastStep And lastStep <> 0 Then
            ' There's only one load step forced by the user.
            Me.StartTimeNative = Math.Max(firstStep * timeStepSize - timeStepSize / 2, 0)
            Me.EndTimeNative = firstStep * timeStepSize + timeStepSize / 2
        Else
            ' There are multiple load steps forced by the user.
            Me.StartTimeNative = firstStep * timeStepSize
            Me.EndTimeNative = lastStep * timeStepSize
        End If

        Me.ScalarValue = New LoadScalar(QuantityType.Temperature, timeStepList, timeStepSize, True)
    End Sub
    Sub New(ByVal initialTemperature As Double, ByVal ongoingTemperature As Double, ByVal startTimeNative As Double, ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.ApplyToAllTimes = True
        Me.NamedSelection = namedSelection

        Dim stepsDict As New Dictionary(Of Integer, Double)
        ' Steps 0 and 1 hold the initial and the ongoing temperature, and startTimeNative is
        ' passed as the step-size argument of the step-based LoadScalar constructor, while
        ' ApplyToAllTimes stays True.
        stepsDict(0) = initialTemperature
        stepsDict(1) = ongoingTemperature

        Me.ScalarValue = New LoadScalar(QuantityType.Temperature, stepsDict, startTimeNative, True)
    End Sub
    Sub New(ByVal temperature As Double, ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.ApplyToAllTimes = True
        Me.ScalarValue = New LoadScalar(QuantityType.Temperature, temperature)
        Me.NamedSelection = namedSelection
    End Sub

#End Region

#Region " Methods "

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' Builds the copy with no named selection; the scalar, both times, both flags and
        ' ViewChanges are the state set here.
        Dim newItem As New spTemperature(CType(Nothing, INamedSelection))
        newItem.ViewChanges = Me.ViewChanges

        newItem.ScalarValue = Me.ScalarValue.DeepCopy
        newItem.StartTime = Me.StartTime.DeepCopy
        newItem.EndTime = Me.EndTime.DeepCopy
        newItem.ApplyToAllTimes = Me.ApplyToAllTimes
        newItem.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return newItem
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Writer.WriteAttributeString("selection", "", NsName)
            ' Times are written only for a windowed load, and this is exactly what the XML
            ' constructor checks to restore ApplyToAllTimes.
            If Not Me.ApplyToAllTimes Then
                Writer.WriteAttributeString("starttime", "", Me.StartTime.ToString)
                Writer.WriteAttributeString("endtime", "", Me.EndTime.ToString)
            End If
            Me.ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement() 'temperature2
        End If
    End Sub
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        ' Both conditions are needed, so a windowed load, or one with no timeless value, applies
        ' nothing here.
        If Me.ApplyToAllTimes And Me.ScalarValue.HasValueTimeless Then
            For Each node As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
                equations.ApplyLoad(node, PointLoad.PointLoadType.Temperature, Me.ScalarValue.NativeValueTimeless, loadCaseId)
            Next
        End If
    End Sub
    Public Overrides Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ILoadable)
        ' Applies a load that applies to all time as a constraint.

        If Me.ApplyToAllTimes And Me.ScalarValue.HasValueTimeless Then
            ApplyIt(model, equations, Me.ScalarValue.NativeValueTimeless)
        End If
    End Sub
    ''' <summary>
    ''' Called by ApplyConstraints, it walks the same node set as ApplyLoads, using the same
    ''' NodesInSelection arguments.
    ''' </summary>
    Private Sub ApplyIt(ByVal model As ModelData, ByVal equations As ILoadable, ByVal value As Double)
        For Each node As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
            equations.ApplyConstraint(node, PointLoad.PointLoadType.Temperature, value)
        Next
    End Sub
    ''' <summary>
    ''' Only the scalar is rebuilt in newSystem; the start and end times stay as they are, and the
    ''' manager view is flagged as changed.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Convert the load
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' Start and end times are moved into the new system only when they are in use.
        If Not Me.ApplyToAllTimes Then
            Me.StartTime.UpdateUnitSystem(system)
            Me.EndTime.UpdateUnitSystem(system)
        End If
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub

#End Region

#Region " Properties "

    Private WriteOnly Property StartTimeNative() As Double
        Set(ByVal value As Double)
            Me.StartTime.NativeValue = value
            Me.ApplyToAllTimes = False
        End Set
    End Property
    Private WriteOnly Property EndTimeNative() As Double
        Set(ByVal value As Double)
            Me.EndTime.NativeValue = value
            Me.ApplyToAllTimes = False
        End Set
    End Property
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "temperature"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "temperature2"
        End Get
    End Property
    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

End Class
