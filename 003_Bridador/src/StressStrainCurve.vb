Option Strict Off
Option Explicit On

Imports System.Xml

''' <summary>
''' This class stores the stress-strain curve
''' </summary>
Friend Class StressStrainCurve

    ''' <summary>
    ''' Strain-stress curve, mapping the strain to the stress. The stress are represented
    ''' in a unit tied to the unit object (stressUnit); the strains are unitless.
    ''' </summary>
    Private Curve As SortedList(Of Double, Double)

    ''' <summary>
    ''' The unit of the "stress" values in the curve.
    ''' </summary>
    Private stressUnit As UnitClass

    Public Sub New()
        Me.Clear(True)
    End Sub

    Public Sub New(ByVal xpiter As XPath.XPathNodeIterator)
        Me.Clear(True)

        ' With no curve element, the default curve of a single (0, 0) point in a pressure unit is
        ' kept.
        If xpiter.Current.MoveToChild(StressStrainCurve.limlName, "") = False Then Exit Sub

        Dim prevUnits As New UnitClass(stressUnit.Quantity)
        Me.stressUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("stress", ""))

        Do
            Dim strain As Double = CommonUtilities.ValDbl(xpiter.Current.GetAttribute("strain", ""))
            Dim stressInPVUnits As Double
            stressInPVUnits = prevUnits.ParseStringFromLimlFile(xpiter.Current.GetAttribute("stress", ""))
            Dim stress As Double
            stress = prevUnits.ConvertToOther(stressInPVUnits, Me.stressUnit)

            ' A repeated strain overwrites the earlier stress for it.
            Curve.Item(strain) = stress
        Loop While xpiter.Current.MoveToNext(StressStrainCurve.limlName, "")
        ' Returns the navigator to the parent so the caller continues from where it started.
        xpiter.Current.MoveToParent()
    End Sub

    Public Function DeepCopy() As StressStrainCurve
        Dim newO As New StressStrainCurve()
        newO.stressUnit = Me.stressUnit.DeepCopy()

        For Each d As Double In Me.Curve.Keys
            newO.Curve(d) = Me.Curve(d)
        Next
        Return newO
    End Function

    Private Sub Clear(ByVal clearUnits As Boolean)
        If clearUnits Then
            Me.stressUnit = New UnitClass(QuantityType.Pressure)
        End If

        Me.Curve = New SortedList(Of Double, Double)
        ' The curve always starts with an origin point (0, 0).
        If Not Curve.ContainsKey(0) Then Me.Curve(0) = 0
    End Sub

    ''' <summary>
    ''' Returns the curve points as pairs of strain and stress, the stress in native units.
    ''' </summary>
    Public Function NativeValues() As List(Of Double())
        Dim result As New List(Of Double())
        For Each d As Double In Me.Curve.Keys
            result.Add(New Double() {d, Me.stressUnit.ConvertToNative(Me.Curve(d))})
        Next
        Return result
    End Function

    Public Function StressAtZero() As ValueWithUnit
        Return New ValueWithUnit(Me.stressUnit, Me.Curve(0))
    End Function

    Public Function CalcYoungsModulus() As Nullable(Of Double)
        ' Returns Nothing if there are fewer than two points or the modulus is not a finite number

        Dim nvals As List(Of Double()) = Me.NativeValues()
        If nvals.Count < 2 Then Return Nothing
        ' The curve is sorted by strain, so this is the slope from the first point to the next point,
        ' e.g. from (0, 0) to strain 0.002 with native stress 400 gives 200000.
        Dim nstr As Double = nvals(1)(0) - nvals(0)(0)
        Dim nativeModulus As Double = (nvals(1)(1) - nvals(0)(1)) / nstr  ' The native modulus (that is, the unitless modulus showing how many native stress units are needed for each strain unit)
        If CommonUtilities.IsNaNOrInfinity(nativeModulus) Then Return Nothing
        Return nativeModulus
    End Function

    Public Shared ReadOnly limlName As String = "hardeningcurve"
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter)
        For Each k As Double In Me.Curve.Keys
            Writer.WriteStartElement(limlName)
            Writer.WriteAttributeString("strain", k.ToString(Globalization.CultureInfo.InvariantCulture))
            Writer.WriteAttributeString("stress", Me.stressUnit.MakeString(Me.Curve(k), ""))
            Writer.WriteEndElement()
        Next
    End Sub

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Me.stressUnit.ChangeUnit(newSystem)
        If convertValues Then
            Throw New Exception("E213445")
        End If
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        If IsEmpty() Then Exit Sub
        Me.stressUnit.UpdateUnitSystem(system)
    End Sub

    Private Function IsEmpty() As Boolean
        ' Only the default origin point is present.
        Return Me.Curve.Count = 1 AndAlso Me.Curve(0) = 0
    End Function

    Public Function UIEditControl() As ListEditorControl
        Dim ctrl As New ListEditorControl()

        For Each k As Double In Me.Curve.Keys
            ctrl.txtList.Text &= k.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.Curve(k).ToString(Globalization.CultureInfo.InvariantCulture) & vbCrLf
        Next
        ctrl.AddUnitControl(Me.stressUnit.UIEditControl)
        Return ctrl
    End Function

    Public Sub UpdateFromUI(ByVal editingControl As ListEditorControl)
        Dim sarr() As String
        For n As Integer = 0 To editingControl.txtList.Lines.Length - 1
            sarr = Split(editingControl.txtList.Lines(n), ",")
            ' Only lines with exactly one comma are read; values are taken in the current stress
            ' unit, and existing points are kept.
            If UBound(sarr) = 1 Then
                Me.Curve.Item(CommonUtilities.ValDbl(sarr(0))) = (CommonUtilities.ValDbl(sarr(1)))
            End If
        Next
        Me.stressUnit.UpdateFromControl(editingControl.GetUnitControl(0))
    End Sub

    ''' <summary>
    ''' Assigns internal values as given (in native units). The inputs are matching lists of strain and stress values.
    ''' </summary>
    Public Sub SetValues(ByVal strains As IList(Of Double), ByVal nativeStresses As IList(Of Double))
        ' The unit is kept; nativeStresses must have at least as many items as strains, matched by
        ' index.
        Me.Clear(False)
        For n As Integer = 0 To strains.Count - 1
            Me.Curve(strains(n)) = Me.stressUnit.ConvertToUser(nativeStresses(n))
        Next
    End Sub
End Class
