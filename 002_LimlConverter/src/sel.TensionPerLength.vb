' Stores a single force-per-unit-length value and writes it as a tensionperlength element. The XML
' constructor accepts two layouts: an older one with the plain number in the tensionperlength
' attribute, and a newer one that LoadScalar parses itself from that same attribute name.
' WriteLimlFile writes through LoadScalar, and Value exposes the native timeless number.
#Region " Imports "

Imports System.Xml

#End Region

Class spTensionPerLength : Inherits SelectionlessPropertyBase
#Region " Fields "

    Dim ScalarValue As LoadScalar

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        Me.ScalarValue = New LoadScalar(QuantityType.ForcePerUnitLength)
    End Sub
    Public Sub New(ByVal tensionperlength As Double)
        MyBase.New()
        Me.ScalarValue = New LoadScalar(QuantityType.ForcePerUnitLength, tensionperlength)
    End Sub
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        MyBase.New()
        ' A nonzero parsed number marks the old layout. A stored value of exactly 0 cannot be told
        ' apart from the new layout, so it takes the new-style path, which re-reads the same
        ' attribute through LoadScalar.
        Dim tensionperlength As Double = ValDbl(xpiter.Current.GetAttribute("tensionperlength", ""))
        If tensionperlength = 0 Then
            ' Use new style.
            Me.ScalarValue = New LoadScalar(QuantityType.ForcePerUnitLength, xpiter, "tensionperlength")
        Else
            ' Use the old style.
            Me.ScalarValue = New LoadScalar(QuantityType.ForcePerUnitLength, tensionperlength)
        End If

    End Sub

#End Region

#Region " Methods "

    Public Overrides Function DeepCopyDerived() As SelectionlessPropertyBase
        Dim newItem As New spTensionPerLength
        newItem.ScalarValue = Me.ScalarValue.DeepCopy
        Return newItem
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            ' The attribute name must stay tensionperlength so that the XML constructor can read
            ' the file back.
            Me.ScalarValue.WriteLimlFile(Writer, "tensionperlength")
            Writer.WriteEndElement() 'tensionPerLength
        End If
    End Sub
    Public Overrides Function IsUnique() As Boolean
        Return True ' Only one is allowed of a selectionless property.
    End Function


    ''' <summary>
    ''' Reads the scalar's NativeValueTimeless, the same form the other properties in these files
    ''' pass on as numeric values.
    ''' </summary>
    Public Function Value() As Double
        Return Me.ScalarValue.NativeValueTimeless
    End Function
    ''' <summary>
    ''' Replaces the scalar with one built for newSystem, converting its number only when
    ''' convertValues is True, and marks the manager view as changed.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Convert the load
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub

#End Region

#Region " Properties "

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "tension per length"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "tensionperlength"
        End Get
    End Property

#End Region

End Class
