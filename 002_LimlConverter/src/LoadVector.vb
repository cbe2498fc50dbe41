Imports System.Xml
Imports System.Xml.XPath

''' <summary>
''' Represents a three-axis load quantity as three LoadComponent objects plus a tag saying whether
''' the axes are x/y/z or u/v/w. The constructors fill all three components from one source: an
''' empty quantity, XPath data, per-axis time-step dictionaries, constant values, or another vector
''' converted to a new unit system. Accessors and the unit update hand each call to the matching
''' component. The coordinate tag sets the element names both when reading through XPath and when
''' writing with XmlWriter, so a written vector reads back with the same axes.
''' </summary>
Friend Class LoadVector
    Private ReadOnly XComponent As LoadComponent
    Private ReadOnly YComponent As LoadComponent
    Private ReadOnly ZComponent As LoadComponent

    ''' <summary>
    ''' Set by every constructor except the one taking three components, which leaves it at the enum
    ''' default Xyz; DeepCopy sets it after calling that constructor.
    ''' </summary>
    Private coordinateSystem As coordinateType


    ''' <summary>
    ''' Creates an empty vector.
    ''' </summary>
    ''' <param name="quantity">The type of quantity (MIS unit).</param>
    Public Sub New(ByVal quantity As QuantityType, Optional ByVal uvw As Boolean = False)
        XComponent = New LoadComponent(quantity)
        YComponent = New LoadComponent(quantity)
        ZComponent = New LoadComponent(quantity)

        ' The optional uvw flag is the only way to pick the u/v/w system; omitting it gives x/y/z.
        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If

    End Sub

    ''' <summary>
    ''' Builds each component from the matching source component for newSystem, and passes
    ''' convertValues to each of the three.
    ''' </summary>
    Public Sub New(ByVal sourceVector As LoadVector, ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        XComponent = New LoadComponent(sourceVector.XComponent, newSystem, convertValues)
        YComponent = New LoadComponent(sourceVector.YComponent, newSystem, convertValues)
        ZComponent = New LoadComponent(sourceVector.ZComponent, newSystem, convertValues)

        ' Copying the tag keeps the new vector writing the same element names as the source.
        coordinateSystem = sourceVector.coordinateSystem

    End Sub

    ''' <summary>
    ''' Creates a LoadVector filled with the data from a LimlFile
    ''' </summary>
    ''' <param name="quantity">The type of quantity (MIS unit).</param>
    Public Sub New(ByVal quantity As QuantityType, ByVal xpiter As XPathNodeIterator, Optional ByVal uvw As Boolean = False)

        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If

        ' These names are passed to each component to find its data in xpiter, and they match the
        ' names WriteLimlFile writes, so a file read in Uvw mode must use u, v and w.
        Dim xTag As String, yTag As String, zTag As String
        Select Case coordinateSystem
            Case coordinateType.Xyz
                xTag = "x"
                yTag = "y"
                zTag = "z"
            Case coordinateType.Uvw
                xTag = "u"
                yTag = "v"
                zTag = "w"
        End Select


        ' All three components read from the same iterator and differ only in the tag they look
        ' for.
        XComponent = New LoadComponent(quantity, xpiter, xTag)
        YComponent = New LoadComponent(quantity, xpiter, yTag)
        ZComponent = New LoadComponent(quantity, xpiter, zTag)

    End Sub


    Public Sub New(ByVal quantity As QuantityType, ByVal nativeTimeStepListX As Dictionary(Of Integer, Double), ByVal nativeTimeStepListY As Dictionary(Of Integer, Double), ByVal nativeTimeStepListZ As Dictionary(Of Integer, Double), ByVal nativeTimeStepSize As Double, ByVal constraint As Boolean, Optional ByVal uvw As Boolean = False)

        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If

        ' Each axis has its own time-step dictionary, but all three share the step size and the
        ' constraint flag.
        XComponent = New LoadComponent(quantity, nativeTimeStepListX, nativeTimeStepSize, constraint)
        YComponent = New LoadComponent(quantity, nativeTimeStepListY, nativeTimeStepSize, constraint)
        ZComponent = New LoadComponent(quantity, nativeTimeStepListZ, nativeTimeStepSize, constraint)

    End Sub

    '__________________________________________________________________________________________
    '
    '       Functions that update the load value after different user actions
    '__________________________________________________________________________________________
    Public Sub New(ByVal quantity As QuantityType, ByVal nativeTimelessValueX As Double, ByVal nativeTimelessValueY As Double, ByVal nativeTimelessValueZ As Double, Optional ByVal uvw As Boolean = False)

        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If

        ' Each axis gets a constant value with Nothing as the third argument, unlike the time-step
        ' constructor above.
        XComponent = New LoadComponent(quantity, nativeTimelessValueX, Nothing)
        YComponent = New LoadComponent(quantity, nativeTimelessValueY, Nothing)
        ZComponent = New LoadComponent(quantity, nativeTimelessValueZ, Nothing)

    End Sub

    ''' <summary>
    ''' Deep copies keep the new vector from sharing component objects with the caller, so later
    ''' unit updates on one do not change the other.
    ''' </summary>
    Public Sub New(ByVal xComponent As LoadComponent, ByVal yComponent As LoadComponent, ByVal zComponent As LoadComponent)
        Me.XComponent = xComponent.DeepCopy
        Me.YComponent = yComponent.DeepCopy
        Me.ZComponent = zComponent.DeepCopy
    End Sub

    Public Function DeepCopy() As LoadVector
        ' The constructor cannot take the coordinate tag, so it is copied on the next line;
        ' without it a Uvw vector would copy as Xyz.
        Dim NewVectorLoad As New LoadVector(XComponent, YComponent, ZComponent)
        NewVectorLoad.coordinateSystem = Me.coordinateSystem
        Return NewVectorLoad
    End Function

    '__________________________________________________________________________________________
    '
    '       Data Access
    '__________________________________________________________________________________________
    ''' <summary>
    ''' Gets the value of X component at the given time.
    ''' </summary>
    Public Function nativeXatTime(ByVal nativeTime As Double) As Double
        Return XComponent.NativeValueByTime(nativeTime)
    End Function

    ''' <summary>
    ''' Gets the value of Y component at the given time.
    ''' </summary>
    Public Function nativeYatTime(ByVal nativeTime As Double) As Double
        Return YComponent.NativeValueByTime(nativeTime)
    End Function

    ''' <summary>
    ''' Gets the value of Z component at the given time.
    ''' </summary>
    Public Function nativeZatTime(ByVal nativeTime As Double) As Double
        Return ZComponent.NativeValueByTime(nativeTime)
    End Function

    ''' <summary>
    ''' Gets the value of X component (if valid), no matter the time.
    ''' </summary>
    Public Function nativeXtimeless() As Double
        Return XComponent.NativeConstantValue()
    End Function

    ''' <summary>
    ''' Gets the value of Y component (if valid), no matter the time.
    ''' </summary>
    Public Function nativeYtimeless() As Double
        Return YComponent.NativeConstantValue()
    End Function

    ''' <summary>
    ''' Gets the value of Z component (if valid), no matter the time.
    ''' </summary>
    Public Function nativeZtimeless() As Double
        Return ZComponent.NativeConstantValue()
    End Function

    '__________________________________________________________________________________________
    '
    '       Data View (ToString calls)
    '__________________________________________________________________________________________
    Public Function SummaryForManager() As String
        ' A summary appears only when all three components have timeless values; otherwise an
        ' empty string is returned. And evaluates all three checks. The value is the Euclidean
        ' magnitude: components 3, 4 and 0 give sqrt(9 + 16 + 0) = 5. It is shown with three
        ' significant digits in the unit of the largest component.
        If XComponent.HasValueTimeless And YComponent.HasValueTimeless And ZComponent.HasValueTimeless Then
            Dim combinedLC As New LoadComponent(CombinedUnit, Math.Sqrt(Math.Pow(XComponent.NativeConstantValue, 2) + Math.Pow(YComponent.NativeConstantValue, 2) + Math.Pow(ZComponent.NativeConstantValue, 2)))
            Return " <" & combinedLC.ToString("G3") & ">"
        Else
            Return ""
        End If
    End Function

    ' The unit of the largest component
    Private Function CombinedUnit() As LoadComponent
        ' Picks the copy of the component with the largest absolute constant value. Ties go to the
        ' earlier branch: |x| = 5, |y| = 1 and |z| = 5 gives X, because z is not strictly greater.
        ' |x| = |y| = 2 with |z| = 1 gives Y.
        Dim myComponent As LoadComponent
        If (Math.Abs(XComponent.NativeConstantValue) > Math.Abs(YComponent.NativeConstantValue)) Then
            If Math.Abs(ZComponent.NativeConstantValue) > Math.Abs(XComponent.NativeConstantValue) Then
                myComponent = ZComponent.DeepCopy
            Else
                myComponent = XComponent.DeepCopy
            End If
        ElseIf Math.Abs(ZComponent.NativeConstantValue) > Math.Abs(YComponent.NativeConstantValue) Then
            myComponent = ZComponent.DeepCopy
        Else
            myComponent = YComponent.DeepCopy
        End If
        Return myComponent
    End Function

    ''' <summary>
    ''' Updates the unit system.
    ''' </summary>
    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' Changes the three components in place; any deep copy made earlier keeps its old unit
        ' system.
        XComponent.UpdateUnitSystem(system)
        YComponent.UpdateUnitSystem(system)
        ZComponent.UpdateUnitSystem(system)
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As XmlWriter)

        ' The element names here mirror those the XPath constructor looks for, so the written file
        ' reads back with the same coordinate system.
        Select Case coordinateSystem

            Case coordinateType.Xyz

                XComponent.WriteLimlFile(Writer, "x")
                YComponent.WriteLimlFile(Writer, "y")
                ZComponent.WriteLimlFile(Writer, "z")


            Case coordinateType.Uvw

                XComponent.WriteLimlFile(Writer, "u")
                YComponent.WriteLimlFile(Writer, "v")
                ZComponent.WriteLimlFile(Writer, "w")


        End Select
    End Sub

    ''' <summary>
    ''' Xyz is listed first, so it is the value 0 that any field not set explicitly defaults to.
    ''' </summary>
    Private Enum coordinateType
        Xyz
        Uvw

    End Enum

End Class
