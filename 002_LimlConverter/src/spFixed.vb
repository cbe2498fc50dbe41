''' <summary>
''' Marks a named selection as fully fixed. For v8 it writes only a fix element naming the
''' selection. For v7 it expands the selection to nodes and writes zero values for three
''' displacements and three rotations per node. It holds no values, so copying carries only view
''' state and the unit methods do nothing.
''' </summary>
Friend Class spFixed
    Inherits SelectionPropertyBase

    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal selection As INamedSelection)
        NamedSelection = selection
    End Sub

    Public Sub New( _
    ByVal xpiter As Xml.XPath.XPathNodeIterator, _
    ByVal namedSelections As NamedSelectionCollection _
    )
        Dim TempString As String

        TempString = xpiter.Current.GetAttribute("selection", "")
        NamedSelection = namedSelections.GetByName(TempString)

        ' The Manager flag is raised when loading from XML; the selection-only constructor does
        ' not raise it.
        ViewChanges.Manager = True
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' The copy is built with a Nothing selection; only the view state and expansion flag are
        ' copied here.
        Dim copy As New spFixed(Nothing)

        copy.ViewChanges = ViewChanges
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        Return copy
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "fixed support"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "fix"
        End Get
    End Property

    Public Overrides Sub WriteLimlFile( _
            ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        ' Any version other than v8 writes nothing here; v7 output comes from WriteLimlFileV7.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)

            Writer.WriteEndElement()
        End If
    End Sub

    Public Sub WriteLimlFileV7(ByVal Writer As Xml.XmlWriter, ByVal model As ModelData)
        Dim Node As Integer
        If NamedSelection IsNot Nothing Then
            ' Each node of the expanded selection gets six zero-valued elements: three
            ' translations, then three rotations. A Nothing selection writes nothing.
            For Each Node In NamedSelection.ToNodeSelection(model)

                Writer.WriteStartElement("displx")
                Writer.WriteAttributeString("nid", "", Node)
                Writer.WriteAttributeString("value", "", 0)
                Writer.WriteEndElement()

                Writer.WriteStartElement("disply")
                Writer.WriteAttributeString("nid", "", Node)
                Writer.WriteAttributeString("value", "", 0)
                Writer.WriteEndElement()

                Writer.WriteStartElement("displz")
                Writer.WriteAttributeString("nid", "", Node)
                Writer.WriteAttributeString("value", "", 0)
                Writer.WriteEndElement()

                Writer.WriteStartElement("rotx")
                Writer.WriteAttributeString("nid", "", Node)
                Writer.WriteAttributeString("value", "", 0)
                Writer.WriteEndElement()

                Writer.WriteStartElement("roty")
                Writer.WriteAttributeString("nid", "", Node)
                Writer.WriteAttributeString("value", "", 0)
                Writer.WriteEndElement()

                Writer.WriteStartElement("rotz")
                Writer.WriteAttributeString("nid", "", Node)
                Writer.WriteAttributeString("value", "", 0)
                Writer.WriteEndElement()
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' No-op: a fixed support holds no quantities to convert.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)

    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)

    End Sub
End Class
