Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.XPath


''' <summary>
''' Stores an Interpolation Table of one Limit Load Parameter
''' </summary>
''' <remarks>
''' A LoadComponent can have 3 forms:
''' Invalid or undefined.
''' Valid value, not dependent on time.
''' Valid list, with values depending on time.
''' It is used in Materials and Loads</remarks>
Friend Class LoadComponent

    Private ReadOnly DataType As SpDataType

    Private ReadOnly _UserConstantValue As Double
    Private ReadOnly UserTimeData As InterpolationTable

    '__________________________________________________________________________________________
    '
    '       Units and unit conversion
    '__________________________________________________________________________________________
    Private ReadOnly Unit As UnitClass
    Private ReadOnly TimeUnit As UnitClass


    Public Function DeepCopy() As LoadComponent
        Return New LoadComponent(Me)
    End Function

    Private Sub New(ByVal copyFrom As LoadComponent)
        DataType = copyFrom.DataType

        _UserConstantValue = copyFrom.UserConstantValue
        If copyFrom.UserTimeData IsNot Nothing Then
            UserTimeData = copyFrom.UserTimeData.DeepCopy()
        End If

        Unit = copyFrom.Unit.DeepCopy()
        TimeUnit = copyFrom.TimeUnit.DeepCopy()
    End Sub

    ''' <summary>
    ''' Copy constructor with unit system conversion
    ''' </summary>
    Public Sub New(ByVal copyFrom As LoadComponent, ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Me.New(copyFrom)
        Dim OldUnit As UnitClass = Unit.DeepCopy()
        Unit.ChangeUnit(newSystem)

        Dim OldTimeUnit As UnitClass = TimeUnit.DeepCopy()
        TimeUnit.ChangeUnit(newSystem)

        If convertValues Then
            If copyFrom.DataType = SpDataType.TimeList Then
                UserTimeData.ChangeUnits(OldTimeUnit, TimeUnit, OldUnit, Unit)
            Else
                _UserConstantValue = OldUnit.ConvertToOther(_UserConstantValue, Unit)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Generate a LoadComponent supplied by user input in native units
    ''' </summary>
    Public Sub New(ByVal copyUnitFrom As LoadComponent, ByVal nativeValue As Double)
        DataType = SpDataType.Constant

        Unit = copyUnitFrom.Unit.DeepCopy
        _UserConstantValue = Unit.ConvertToUser(nativeValue)
        TimeUnit = copyUnitFrom.TimeUnit.DeepCopy
    End Sub

    ''' <summary>
    ''' An invalid LoadComponent to be filled on user input of the given Quantity type
    ''' </summary>
    ''' <param name="quantity">Type of quantity (MIS unit) used in the LoadComponent</param>
    Public Sub New(ByVal quantity As QuantityType)

        DataType = SpDataType.Constant

        Unit = New UnitClass(quantity)
        TimeUnit = New UnitClass(QuantityType.Time)

    End Sub

    ''' <summary>
    ''' A LoadComponent that can either be Timeless or have a TimeList (but 
    ''' not both at the same time, or incompatible)
    ''' </summary>
    Public Sub New(ByVal quantity As QuantityType, ByVal nativeConstantValue As Double, ByVal nativeData As InterpolationTable)

        UserTimeData = nativeData
        _UserConstantValue = nativeConstantValue
        If (UserTimeData IsNot Nothing) Then
            DataType = SpDataType.TimeList
        Else
            DataType = SpDataType.Constant
        End If

        Unit = New UnitClass(quantity)
        TimeUnit = New UnitClass(QuantityType.Time)

    End Sub
    ''' <summary>
    ''' Loads component from a LIML file
    ''' </summary> 
    Public Sub New(ByVal quantity As QuantityType, ByVal xpiter As XPathNodeIterator, ByVal componentName As String)

        Dim nativeValueTime As Double
        Dim nativeValue As Double

        Dim nativeSortedData As New SortedDictionary(Of Double, Double)

        Unit = New UnitClass(quantity)
        TimeUnit = New UnitClass(QuantityType.Time)

        If xpiter.Current.MoveToChild(componentName, "") Then
            If xpiter.Current.GetAttribute("time", "") <> "" Then
                ' The LoadComponent is time-dependent.

                ' Create temporaly (local) units to do unit conversion
                Dim localUnit As New UnitClass(quantity)
                Dim localTimeUnit As New UnitClass(QuantityType.Time)

                TimeUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("time", ""), False)
                Unit.ParseStringFromLimlFile(xpiter.Current.Value, False)

                Dim valueTime As Double, value2 As Double

                Do
                    ' Get the values as they are in the LimlFile
                    valueTime = localTimeUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("time", ""), False)
                    value2 = localUnit.ParseStringFromLimlFile(xpiter.Current.Value, False)

                    ' Convert to Native with the units loaded from the file
                    nativeValueTime = localTimeUnit.ConvertToOther(valueTime, TimeUnit)
                    nativeValue = localUnit.ConvertToOther(value2, Unit)

                    ' Store in Dictionary
                    nativeSortedData.Add(nativeValueTime, nativeValue)

                Loop While xpiter.Current.MoveToNext(componentName, "")

                ' Create InterpolationTable
                UserTimeData = New InterpolationTable(nativeSortedData.Count)
                For Each value As Double In nativeSortedData.Keys
                    UserTimeData.AddNextPair(value, nativeSortedData.Item(value))
                Next

                DataType = SpDataType.TimeList


            Else
                'The LoadComponent is constant in time.
                _UserConstantValue = Unit.ParseStringFromLimlFile(xpiter.Current.Value, False)
                DataType = SpDataType.Constant
            End If
            xpiter.Current.MoveToParent()
        Else
            'The Load is not present, create a non-valid component.
            DataType = SpDataType.Constant
        End If
    End Sub

    Public Sub New(ByVal quantity As QuantityType, ByVal nativeTimeStepList As Dictionary(Of Integer, Double), ByVal nativeTimeStepSize As Double, ByVal constraint As Boolean)

        Dim highOld As Integer
        Dim lowNew As Integer

        Unit = New UnitClass(quantity)
        TimeUnit = New UnitClass(QuantityType.Time)

        If nativeTimeStepList IsNot Nothing Then
            'Get a sorted Listing
            Dim sortedTimeSteps As New SortedDictionary(Of Integer, Double)

            For Each nat As Integer In nativeTimeStepList.Keys
                sortedTimeSteps.Add(nat, nativeTimeStepList.Item(nat))
            Next
            'populate sortedTimeList.
            If sortedTimeSteps.Count > 0 Then
                ' Transform into Interpolation Table.
                'highOld
                For Each StepIndex As Integer In sortedTimeSteps.Keys
                    highOld = StepIndex

                Next
                'lowNew
                For Each StepIndex As Integer In sortedTimeSteps.Keys
                    lowNew = StepIndex - 1
                    Exit For
                Next

                Dim numberOfValues As Integer = highOld - lowNew 'Native index. No need to translate.

                If Not constraint Then
                    numberOfValues += 1

                    If lowNew >= 0 Then numberOfValues += 1
                End If

                UserTimeData = New InterpolationTable(numberOfValues)


                If Not constraint And lowNew >= 0 Then
                    UserTimeData.AddNextPair(lowNew * nativeTimeStepSize, 0)
                End If

                For Each StepIndex As Integer In sortedTimeSteps.Keys
                    For startTime As Integer = (lowNew + 1) To StepIndex - 1
                        UserTimeData.AddNextPair(startTime * nativeTimeStepSize, 0)
                    Next
                    UserTimeData.AddNextPair(StepIndex * nativeTimeStepSize, sortedTimeSteps.Item(StepIndex))
                    lowNew = StepIndex
                Next

                If Not constraint Then
                    UserTimeData.AddNextPair((lowNew + 1) * nativeTimeStepSize, 0)
                End If

                DataType = SpDataType.TimeList
            End If

        End If
    End Sub

    '__________________________________________________________________________________________
    '
    '       Data Access
    '__________________________________________________________________________________________
    ''' <summary>
    ''' Returns True if the load has a value that doesn't depend on the time
    ''' </summary>
    Public Function HasValueTimeless() As Boolean
        Return (DataType = SpDataType.Constant)
    End Function

    ''' <summary>
    ''' Returns the native value of the LoadComponent at <paramref name="nativeTime"/> 
    ''' </summary>
    Public Function NativeValueByTime(ByVal nativeTime As Double) As Double

        If (DataType = SpDataType.Constant) Then
            Return Unit.ConvertToNative(UserConstantValue)
        ElseIf DataType = SpDataType.TimeList Then
            If nativeTime = NoValue Then
                Return 0 ' no effect.
            End If
            Return Unit.ConvertToNative(UserTimeData.InterpolateLinear(TimeUnit.ConvertToUser(nativeTime)))
        End If

    End Function

    '__________________________________________________________________________________________
    '
    '       Data View (ToString calls)
    '__________________________________________________________________________________________
    ''' <summary>
    ''' Returns the timeless value of the lead component. 
    ''' </summary>
    Public ReadOnly Property NativeConstantValue() As Double
        Get
            If (DataType = SpDataType.Constant) Then
                Return Unit.ConvertToNative(UserConstantValue)
            Else
                Return 0
            End If
        End Get
    End Property


    ''' <summary>
    ''' Gets the constant value in user units, not dependent on time.
    ''' </summary>
    Private ReadOnly Property UserConstantValue() As Double
        Get
            If (DataType = SpDataType.Constant) Then
                Return _UserConstantValue
            Else
                Return 0
            End If
        End Get
    End Property

    Public Function ToString(ByVal format As String) As String

        If (DataType = SpDataType.Constant) Then
            Return Unit.MakeString(_UserConstantValue, format)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Writes the LoadComponet into a LIML file
    ''' </summary> 
    Public Sub WriteLimlFile(ByVal Writer As XmlWriter, ByVal componentName As String)
        Dim item() As Double
        Select Case DataType
            Case SpDataType.Constant
                Writer.WriteStartElement(componentName)
                Writer.WriteString(Unit.MakeString(_UserConstantValue, ""))
                Writer.WriteEndElement()

            Case SpDataType.TimeList
                For Each item In UserTimeData
                    Writer.WriteStartElement(componentName)
                    Writer.WriteAttributeString("time", "", TimeUnit.MakeString(item(0), ""))
                    Writer.WriteString(Unit.MakeString(item(1), ""))
                    Writer.WriteEndElement()
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Updates the unit system.
    ''' </summary>
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Unit.UpdateUnitSystem(system)
        If DataType = SpDataType.TimeList Then
            TimeUnit.UpdateUnitSystem(system)
        End If
    End Sub

    Public Enum SpDataType
        Constant = 0
        TimeList = 1
    End Enum
End Class
