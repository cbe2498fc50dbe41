' Stores one temperature per node ID, held in the user unit described by TemperatureUnit, with
' NativeValue converting on each read and write. Reading accepts the unit-tagged element named by
' PointLoad for any format, and for format version 7 it also accepts plain "temperature" and
' "temperaturets" elements holding native values. Writing follows the same split by format
' version. ChangeUnits can re-express the stored numbers in a new unit, and every setter raises
' the view-change flags.
Imports LimlConverter.CommonCode

Friend Class NodeTemperatureCollection

    Private Structure ViewNotificationType
        Public Manager As Boolean
        Public Graphics As Boolean
    End Structure

    ''' <summary>
    ''' Both flags start True and are set again by each setter; ChangeUnits sets only Graphics.
    ''' </summary>
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' The values are in TemperatureUnit's user unit, and a node without an entry reads as 0.
    ''' </summary>
    Private TemperaturesByNodes As Dictionary(Of Int32, Double) = New Dictionary(Of Int32, Double)
    Private ActiveProperty As PointLoad.PointLoadType
    Private TemperatureUnit As UnitClass

    Public Sub New()
        ViewChanges.Manager = True
        ViewChanges.Graphics = True
        TemperatureUnit = New UnitClass(QuantityType.Temperature)
    End Sub

    Default Public Property UserValue(ByVal nodeID As Int32) As Double
        Get
            ' A missing node and a stored 0 look the same here, so use Exists to tell them apart.
            If TemperaturesByNodes.ContainsKey(nodeID) Then
                Return TemperaturesByNodes(nodeID)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            ViewChanges.Graphics = True
            ViewChanges.Manager = True

            TemperaturesByNodes(nodeID) = Value
        End Set
    End Property

    Public Property NativeValue(ByVal nodeID As Int32) As Double
        Get
            If TemperaturesByNodes.ContainsKey(nodeID) Then
                Return TemperatureUnit.ConvertToNative(TemperaturesByNodes(nodeID))
            Else
                Return 0.0#
            End If
        End Get
        Set(ByVal value As Double)
            ViewChanges.Graphics = True
            ViewChanges.Manager = True

            ' The value arrives in native units and is converted to the user unit before storing,
            ' mirroring the getter.
            TemperaturesByNodes(nodeID) = TemperatureUnit.ConvertToUser(value)
        End Set
    End Property

    Public Function Exists(ByVal NID As Int32) As Boolean
        Return TemperaturesByNodes.ContainsKey(NID)
    End Function

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal thermalTransient As Boolean, ByVal convertTemperatures As Boolean, ByVal fileFormatVersion As Int32, ByVal TemperatureOnly As Boolean)
        Dim ReadUnit As UnitClass = New UnitClass(QuantityType.Temperature)
        Dim UnitValue As Double
        Dim NID As Int32

        If xpiter.Current.MoveToChild(PointLoad.TypeToTypeName(PointLoad.PointLoadType.Temperature), "") Then
            NID = ValInt(xpiter.Current.GetAttribute("nid", ""))
            ' The first unit-tagged element is parsed with TemperatureUnit directly.
            Me(NID) = TemperatureUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), False)
            ' Each later sibling is parsed with the separate ReadUnit and then converted into
            ' TemperatureUnit before it is stored.
            Do While xpiter.Current.MoveToNext(PointLoad.TypeToTypeName(PointLoad.PointLoadType.Temperature), "")
                NID = ValInt(xpiter.Current.GetAttribute("nid", ""))
                UnitValue = ReadUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""), False)
                Me(NID) = ReadUnit.ConvertToOther(UnitValue, TemperatureUnit)
            Loop
            ' MoveToParent returns the cursor to the parent, so the version 7 MoveToChild calls
            ' below search from the same place.
            xpiter.Current.MoveToParent()
        End If

        If fileFormatVersion = 7 Then
            Dim TempValue As Double

            If thermalTransient = False Then    'Otherwise, it's a little different than our other point loads
                If xpiter.Current.MoveToChild("temperature", "") Then
                    Do
                        NID = ValInt(xpiter.Current.GetAttribute("nid", ""))
                        TempValue = ValDbl(xpiter.Current.GetAttribute("value", ""))

                        ' Adding CelsiusOffset here undoes the subtraction in WriteLimlFile, so a
                        ' value v written as v - CelsiusOffset reads back as v.
                        If convertTemperatures Then TempValue += CelsiusOffset

                        NativeValue(NID) = TempValue
                    Loop While xpiter.Current.MoveToNext("temperature", "")
                    xpiter.Current.MoveToParent()
                End If
            End If

            If xpiter.Current.MoveToChild("temperaturets", "") Then
                Do
                    NID = ValInt(xpiter.Current.GetAttribute("nid", ""))
                    TempValue = ValDbl(xpiter.Current.GetAttribute("value", ""))

                    ' The first value for a node wins, including one already set by the elements
                    ' read earlier; each later duplicate is reported through FileReadError and
                    ' dropped.
                    If Exists(NID) Then
                        FileReadError("More than one temperature is defined on node " & NID & ". Only one value will be retained. ")
                    Else
                        NativeValue(NID) = TempValue
                    End If
                Loop While xpiter.Current.MoveToNext("temperaturets", "")
                xpiter.Current.MoveToParent()
            End If
        End If
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion, ByVal mightHaveThermalStrain As Boolean, ByVal convertTemperatures As Boolean)
        Dim tempValue As Double
        Dim nodeString As String

        For Each nid As Int32 In Me.TemperaturesByNodes.Keys
            ' Version 7 writes the raw native number, using "temperaturets" when thermal strain
            ' may apply and "temperature" otherwise. Any other version writes the unit-tagged
            ' element with the user value.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                tempValue = NativeValue(nid)

                If mightHaveThermalStrain Then
                    nodeString = "temperaturets"
                Else
                    nodeString = "temperature"

                    If convertTemperatures Then tempValue = NativeValue(nid) - CelsiusOffset
                End If

                Writer.WriteStartElement(nodeString)
                Writer.WriteAttributeString("nid", "", nid)
                Writer.WriteAttributeString("value", "", tempValue)
                Writer.WriteEndElement()
            Else
                Writer.WriteStartElement(PointLoad.TypeToTypeName(PointLoad.PointLoadType.Temperature))
                Writer.WriteAttributeString("nid", "", nid)
                Writer.WriteAttributeString("value", "", TemperatureUnit.MakeString(Me.UserValue(nid), ""))
                Writer.WriteEndElement()
            End If
        Next
    End Sub

    Public Function Count() As Int32
        Return Me.TemperaturesByNodes.Count
    End Function

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Dim oldUnit As UnitClass
        ' The old unit is captured through DeepCopy before ChangeUnit alters TemperatureUnit, so
        ' the conversion below starts from the previous unit.
        oldUnit = TemperatureUnit.DeepCopy()

        TemperatureUnit.ChangeUnit(newSystem)

        ' With convertValues False the stored numbers stay the same and are simply read in the new
        ' unit. Otherwise a converted dictionary is built separately and then swapped in.
        If convertValues Then
            Dim convertedDictionary As Dictionary(Of Int32, Double) = New Dictionary(Of Int32, Double)

            For Each ID As Int32 In TemperaturesByNodes.Keys
                convertedDictionary(ID) = oldUnit.ConvertToOther(TemperaturesByNodes(ID), TemperatureUnit)
            Next

            TemperaturesByNodes = convertedDictionary
        End If

        ViewChanges.Graphics = True
    End Sub

    Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' The unit system is updated only while at least one temperature is stored.
        If Count() > 0 Then
            TemperatureUnit.UpdateUnitSystem(system)
        End If
    End Sub

End Class
