' Holds the project's CAD geometry entries keyed by integer id and moves them to and from LIML
' XML. Reading walks every "geometry" child of the iterator's current node and builds one entry
' per element. Writing hands each entry its own key, so ids round-trip, and unit changes are
' forwarded to every entry.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Xml.XPath

Friend Class GeometryCollection
    ''' <summary>
    ''' The key is the id read from each element's "id" attribute, so a repeated id replaces the
    ''' earlier entry.
    ''' </summary>
    Private Items As Dictionary(Of Integer, CadGeometryClass) = _
        New Dictionary(Of Integer, CadGeometryClass)
    Private ManagerNodeExpanded As Boolean = True
    Public Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType
    Private ParentProject As ProjectClass

    Public Sub New(ByVal parent As ProjectClass)
        Me.ParentProject = parent
    End Sub

    Public Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
        Dim cg As CadGeometryClass
        For Each cg In Items.Values
            cg.ChangeUnits(newSystem, convertValues)
        Next
    End Sub

    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal referencePath As String)
        Dim k As Integer
        For Each k In Items.Keys
            Items.Item(k).WriteLimlFile(Writer, k, referencePath)
        Next
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator, ByVal referencePath As String)
        If xpiter.Current.MoveToChild("geometry", "") Then
            'this child node is CAD geometry
            Do
                Dim id As Integer = ValInt(xpiter.Current.GetAttribute("id", ""))
                ' Each constructor receives the shared iterator while it is positioned on the
                ' current geometry element.
                Items(id) = New CadGeometryClass(id, xpiter, referencePath)
            Loop While xpiter.Current.MoveToNext("geometry", "")
            ' Moves the shared navigator back to the node it started on, so the caller can keep
            ' moving from there.
            xpiter.Current.MoveToParent()
        End If
    End Sub
End Class
