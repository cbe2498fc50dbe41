''' <summary>
''' Holds a spherical refinement zone: a centre (X, Y, Z), a radius and a maximum size, each a value
''' with a unit. An instance starts with default values, comes from a deep copy, or is read from the
''' attributes of an XML element. WriteLimlFile writes the same attribute names back, and the unit
''' methods pass each call on to all five values.
''' </summary>
Friend Class RefinementSphere
    Implements IRefinement

    Public ReadOnly X As ValueWithUnit
    Public ReadOnly Y As ValueWithUnit
    Public ReadOnly Z As ValueWithUnit
    Public ReadOnly Radius As ValueWithUnit
    Public ReadOnly MaxSize As ValueWithUnit

    Public Sub New()
        'New for refine sphere.
        X = New ValueWithUnit(QuantityType.First)
        Y = New ValueWithUnit(QuantityType.First)
        Z = New ValueWithUnit(QuantityType.First)
        Radius = New ValueWithUnit(QuantityType.First)
        MaxSize = New ValueWithUnit(QuantityType.First)
    End Sub

    ''' <summary>
    ''' DeepCopy uses this to copy every value, so the copy shares no value objects with its source.
    ''' </summary>
    Private Sub New(source As RefinementSphere)
        X = source.X.DeepCopy
        Y = source.Y.DeepCopy
        Z = source.Z.DeepCopy
        Radius = source.Radius.DeepCopy
        MaxSize = source.MaxSize.DeepCopy
    End Sub

    ''' <summary>
    ''' Me.New() creates all five values before parsing. Attributes are read from the element the
    ''' iterator is positioned on.
    ''' </summary>
    Public Sub New(xpiter As System.Xml.XPath.XPathNodeIterator)
        Me.New()
        'Read in a refine sphere parameters.
        MaxSize.FromLimlFileString(xpiter.Current.GetAttribute("maxsize", ""), True)
        X.FromLimlFileString(xpiter.Current.GetAttribute("x", ""), True)
        Y.FromLimlFileString(xpiter.Current.GetAttribute("y", ""), True)
        Z.FromLimlFileString(xpiter.Current.GetAttribute("z", ""), True)
        Radius.FromLimlFileString(xpiter.Current.GetAttribute("radius", ""), True)
    End Sub

    Public Function DeepCopy() As IRefinement Implements IRefinement.DeepCopy
        Return New RefinementSphere(Me)
    End Function

    ''' <summary>
    ''' Writes a "refinesphere" element with the attribute names the XPath constructor reads, so the
    ''' output can be read back.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter) Implements IRefinement.WriteLimlFile
        Writer.WriteStartElement("refinesphere")

        Writer.WriteAttributeString("maxsize", "", MaxSize.ToString)
        Writer.WriteAttributeString("x", "", X.ToString)
        Writer.WriteAttributeString("y", "", Y.ToString)
        Writer.WriteAttributeString("z", "", Z.ToString)
        Writer.WriteAttributeString("radius", "", Radius.ToString)

        Writer.WriteEndElement()
    End Sub
    Public Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements IRefinement.ChangeUnits
        Me.X.ChangeUnits(newSystem, convertValues)
        Me.Y.ChangeUnits(newSystem, convertValues)
        Me.Z.ChangeUnits(newSystem, convertValues)
        Me.Radius.ChangeUnits(newSystem, convertValues)
        Me.MaxSize.ChangeUnits(newSystem, convertValues)
    End Sub
    Public Sub UpdateUnitSystem(system As UnitSystem) Implements IRefinement.UpdateUnitSystem
        Me.X.UpdateUnitSystem(system)
        Me.Y.UpdateUnitSystem(system)
        Me.Z.UpdateUnitSystem(system)
        Me.Radius.UpdateUnitSystem(system)
        Me.MaxSize.UpdateUnitSystem(system)
    End Sub
End Class
