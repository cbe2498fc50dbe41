' Holds the reference temperature for thermal-strain calculations, passes it to the equation
' system as a load, and reads and writes it as a thermalstress element. Loading from XML follows
' an old/new layout rule: a nonzero referencetemperature attribute is taken as the number itself,
' and otherwise LoadScalar parses that attribute. ReferenceTemperature and ApplyLoads both use the
' native timeless value.
#Region " Imports "

Imports System.Xml

#End Region

Class spThermalStress : Inherits SelectionlessPropertyBase
#Region " Fields "

    Dim ScalarValue As LoadScalar

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        Me.ScalarValue = New LoadScalar(QuantityType.Temperature)
    End Sub
    Public Sub New(ByVal referenceTemperature As Double)
        MyBase.New()
        Me.ScalarValue = New LoadScalar(QuantityType.Temperature, referenceTemperature)
    End Sub
    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        MyBase.New()
        ' A reference temperature of exactly 0 in the old layout looks the same as the new layout,
        ' so it is re-read through LoadScalar.
        Dim refTemp As Double = ValDbl(xpiter.Current.GetAttribute("referencetemperature", ""))
        If refTemp = 0 Then
            ' Use new style.
            Me.ScalarValue = New LoadScalar(QuantityType.Temperature, xpiter, "referencetemperature")
        Else
            ' Use the old style.
            Me.ScalarValue = New LoadScalar(QuantityType.Temperature, refTemp)
        End If
    End Sub

#End Region

#Region " Methods "
    ''' <summary>
    ''' Applies one ThermalStrainRefTemperature load at index 1 for the given load case, using the
    ''' native timeless value; there is no loop over nodes or elements.
    ''' </summary>
    Public Overrides Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ILoadable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double)
        equations.ApplyLoad(1, PointLoad.PointLoadType.ThermalStrainRefTemperature, Me.ScalarValue.NativeValueTimeless, loadCaseId)
    End Sub
    Public Overrides Function DeepCopyDerived() As SelectionlessPropertyBase
        Dim newItem As New spThermalStress
        newItem.ScalarValue = Me.ScalarValue.DeepCopy
        Return newItem
    End Function
    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Me.Suppressed Then Writer.WriteAttributeString("suppressed", "", BoolToWord(True))
            ' Written under the referencetemperature name so that the new-style path of the XML
            ' constructor reads it back.
            Me.ScalarValue.WriteLimlFile(Writer, "referencetemperature")
            Writer.WriteEndElement() 'thermalStress
        End If
    End Sub
    Public Overrides Function IsUnique() As Boolean
        Return True ' Only one is allowed of a selectionless property.
    End Function

    Public Function ReferenceTemperature() As Double
        Return Me.ScalarValue.NativeValueTimeless
    End Function
    ''' <summary>
    ''' Swaps in a scalar converted to newSystem, with numbers converted only when convertValues is
    ''' True, and flags the manager view for refresh.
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
            Return "thermal stress"
        End Get
    End Property
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "thermalstress"
        End Get
    End Property

#End Region

End Class
