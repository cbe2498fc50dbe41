''' <summary>
''' Prescribes a voltage at every node of a named selection and stores that load. The number is held
''' in a LoadScalar of the voltage quantity. The XML constructor restores the selection by name and
''' reads the value, and WriteLimlFile writes a voltage element with the same attributes, but only
''' for the v8 format. ApplyConstraints applies the stored value as one constraint per node.
''' </summary>
Friend Class spVoltage
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.ScalarValue = New LoadScalar(QuantityType.Voltage)
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.new()

        Dim NsName As String = xpiter.Current.GetAttribute("selection", "")
        ' The selection name from the file is looked up in namedSelections, which must already be
        ' filled when loads are read.
        Me.NamedSelection = namedSelections.GetByName(NsName)

        Me.ScalarValue = New LoadScalar(QuantityType.Voltage, xpiter, "value")
    End Sub

    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        MyBase.New()
        Me.NamedSelection = namedSelection
        Me.ScalarValue = New LoadScalar(QuantityType.Voltage, value)
    End Sub

    Public Overrides Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ILoadable)
        For Each node As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
            ' All nodes of the selection receive the same voltage constraint, using the native,
            ' time-independent value.
            equations.ApplyConstraint(node, PointLoad.PointLoadType.Voltage, Me.ScalarValue.NativeValueTimeless)
        Next
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' Creates the copy with no selection and copies only this class's state: ScalarValue is
        ' deep-copied and ViewChanges is assigned as is.
        Dim result As New spVoltage(Nothing)
        result.ViewChanges = Me.ViewChanges
        result.ScalarValue = Me.ScalarValue.DeepCopy
        result.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return result
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return spVoltage.DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "voltage"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            ' Here the XML element name is the same as the default display name.
            Return "voltage"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Nothing is written for format versions other than v8.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(spVoltage.TypeName)
            ' The suppressed attribute is written only when the load is suppressed. The selection
            ' attribute follows, and ScalarValue writes its part last.
            If Me.Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", Me.NsName)
            Me.ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ' Replaces the scalar with one built for newSystem, converting its number only when
        ' convertValues is True, and then flags the manager view through ViewChanges.
        Me.ScalarValue = New LoadScalar(Me.ScalarValue, newSystem, convertValues)
        Me.ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ' Changes the unit system of the existing scalar in place, and unlike ChangeUnits it sets
        ' no view flag.
        Me.ScalarValue.UpdateUnitSystem(system)
    End Sub
End Class
