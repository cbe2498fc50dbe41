''' <summary>
''' Holds a total mass for a named selection and writes it to LIML in one of two shapes, depending
''' on the format version. In v8 it writes a single mass2 element carrying the total. In v7 it
''' writes one mass element per selected node, with the total split evenly among them. It adds no
''' loads itself, and CanWriteLimlLoads reports False.
''' </summary>
Friend Class spMass
    Inherits SelectionPropertyBase

    Private ScalarValue As LoadScalar
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        MyBase.New()
        ScalarValue = New LoadScalar(QuantityType.Mass)
        Me.NamedSelection = namedSelection
    End Sub

    Public Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        MyBase.New()
        Dim nsName As String = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(nsName)
        ' The total is read from the value attribute, the same name the v8 writer uses.
        ScalarValue = New LoadScalar(QuantityType.Mass, xpiter, "value")
    End Sub

    Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        ScalarValue = New LoadScalar(QuantityType.Mass, value)
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        Dim newB As New spMass(Nothing)
        newB.ViewChanges = ViewChanges

        newB.ScalarValue = ScalarValue.DeepCopy

        newB.ManagerNodeExpanded = ManagerNodeExpanded

        Return newB
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "mass"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            ' This element name differs from the default name and from mass, the per-node element
            ' written for v7.
            Return "mass2"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        ElseIf fileFormatVersion = LimlFormatVersion.v7 Then
            ' v7 output enumerates the selection itself, so nothing is written when there is none.
            If NamedSelection Is Nothing Then Exit Sub

            ' The selection is enumerated twice, first to count its members and then to write
            ' them. Example: a total of 10 over 4 nodes writes 2.5 at each node. An empty
            ' selection skips the second loop, so the division by a zero count never runs.
            Dim count As Integer = 0
            For Each nid As Integer In Me.NamedSelection
                count += 1
            Next
            For Each nid As Integer In Me.NamedSelection
                Writer.WriteStartElement("mass")
                Writer.WriteAttributeString("nid", "", nid)
                Writer.WriteAttributeString("value", "", ScalarValue.NativeValueTimeless / count)
                Writer.WriteEndElement()
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        ScalarValue = New LoadScalar(ScalarValue, newSystem, convertValues)

        ViewChanges.Manager = True
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
        ScalarValue.UpdateUnitSystem(system)
    End Sub

End Class
