' Represents a stress-stiffening setting that carries no values, so its presence alone is the
' setting. For the v8 format it writes an empty stressstiffening element, adding a suppressed
' attribute only when suppressed, and its unit methods have nothing to convert.
#Region " Imports "

Imports System.Xml

#End Region

Class spStressStiffening : Inherits SelectionlessPropertyBase
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' A fresh instance is enough because the class has no fields of its own to carry over.
    ''' </summary>
    Public Overrides Function DeepCopyDerived() As SelectionlessPropertyBase
        Dim newItem As New spStressStiffening
        Return newItem
    End Function
    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "stress stiffening"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "stressstiffening"
        End Get
    End Property
    Public Overrides Function IsUnique() As Boolean
        Return True  ' Only one is allowed of a selectionless property.
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Any format other than v8 produces no output.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            Writer.WriteEndElement() ' stressStiffening
        End If
    End Sub
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' no values to convert
    End Sub
    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' No values to update
    End Sub
End Class
