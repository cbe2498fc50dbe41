' Holds the two Rayleigh damping coefficients as unit-aware scalars and writes them out as one
' rayleighdamping element. Alpha is typed as an angular velocity, a per-time quantity, and Beta as
' a time. Both are read from attributes named alpha and beta and written back under the same
' names, so the XML constructor and WriteLimlFile must keep matching names for a file to
' round-trip.
#Region " Imports "

Imports System.Xml

#End Region

Class spRayleighDamping : Inherits SelectionlessPropertyBase
#Region " Fields "

    Dim Alpha As LoadScalar
    Dim Beta As LoadScalar

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        Me.Alpha = New LoadScalar(QuantityType.AngularVelocity)
        Me.Beta = New LoadScalar(QuantityType.Time)
    End Sub
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        MyBase.New()

        Me.Alpha = New LoadScalar(QuantityType.AngularVelocity, xpiter, "alpha")
        Me.Beta = New LoadScalar(QuantityType.Time, xpiter, "beta")
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Copies only the two coefficients through their own DeepCopy; no base-class state is set
    ''' here.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionlessPropertyBase
        Dim newItem As New spRayleighDamping
        newItem.Alpha = Me.Alpha.DeepCopy
        newItem.Beta = Me.Beta.DeepCopy
        Return newItem
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Only the v8 format is handled; any other version writes nothing, not even an empty
        ' element.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Me.Alpha.WriteLimlFile(Writer, "alpha")
            Me.Beta.WriteLimlFile(Writer, "beta")
            Writer.WriteEndElement() 'rayleighdamping
        End If
    End Sub
    Public Overrides Function IsUnique() As Boolean
        Return True ' Only one is allowed of a selectionless property.
    End Function
    ''' <summary>
    ''' Rebuilds both scalars in the new system, converting their numbers only when convertValues is
    ''' True, then flags the manager view as changed; UpdateUnitSystem below instead updates the
    ''' existing scalars in place and raises no flag.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Convert the load
        Me.Alpha = New LoadScalar(Me.Alpha, newSystem, convertValues)
        Me.Beta = New LoadScalar(Me.Beta, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        Me.Alpha.UpdateUnitSystem(system)
        Me.Beta.UpdateUnitSystem(system)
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
            Return "Rayleigh damping"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "rayleighdamping"
        End Get
    End Property

#End Region

End Class
