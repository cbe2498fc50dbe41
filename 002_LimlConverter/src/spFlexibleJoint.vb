''' <summary>
''' Releases chosen rotational degrees of freedom, named U, V and W, at element ends picked out by a
''' face selection. In LIML the three flags appear as empty child elements rotu, rotv and rotw,
''' present only when the flag is set, so a v8 round trip keeps them. ApplyReleasedDof turns the
''' flags into release switches on the model's elements.
''' </summary>
Friend Class spFlexibleJoint
    Inherits SelectionPropertyBase

    ''' <summary>
    ''' Set when the matching child element is present in XML, or set by the flag constructor. The
    ''' default False means that rotation is not released.
    ''' </summary>
    Private rotU As Boolean
    Private rotV As Boolean
    Private rotW As Boolean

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

        ' After a child is found, MoveToParent returns the navigator to the property element, so
        ' the next MoveToChild still searches that element's children. When the child is missing,
        ' MoveToChild leaves the position unchanged.
        If xpiter.Current.MoveToChild("rotu", "") Then
            rotU = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotv", "") Then
            rotV = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotw", "") Then
            rotW = True
            xpiter.Current.MoveToParent()
        End If

        ViewChanges.Manager = True
    End Sub

    Public Sub New(ByVal selection As INamedSelection, ByVal rotU As Boolean, ByVal rotV As Boolean, ByVal rotW As Boolean)
        NamedSelection = selection
        Me.rotU = rotU
        Me.rotV = rotV
        Me.rotW = rotW

        ViewChanges.Manager = True
    End Sub

    Public Overrides Function DeepCopyDerived() As SelectionPropertyBase
        ' The copy is built with a Nothing selection; the three flags, view state and expansion
        ' flag are copied.
        Dim copy As New spFlexibleJoint(Nothing)

        copy.ViewChanges = ViewChanges
        copy.rotU = rotU
        copy.rotV = rotV
        copy.rotW = rotW
        copy.ManagerNodeExpanded = ManagerNodeExpanded
        Return copy
    End Function

    Public Overrides ReadOnly Property DefaultName() As String
        Get
            Return DefaultNameShared()
        End Get
    End Property
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "flexible joint"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "flexiblejoint"
        End Get
    End Property


    Public Overrides Sub WriteLimlFile( _
            ByVal Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)
            If Suppressed Then
                Writer.WriteAttributeString("suppressed", "", CommonUtilities.BoolToWord(True))
            End If
            Writer.WriteAttributeString("selection", "", NsName)
            ' Each set flag becomes an empty child element with the same name the XML constructor
            ' looks for.
            If rotU Then
                Writer.WriteElementString("rotu", "")
            End If
            If rotV Then
                Writer.WriteElementString("rotv", "")
            End If
            If rotW Then
                Writer.WriteElementString("rotw", "")
            End If
            Writer.WriteEndElement()
        End If
    End Sub

    Public Overrides ReadOnly Property CanWriteLimlLoads() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Face id 2 releases rotations at an element's node 1, and face id 3 at its node 2; faces with
    ''' other ids are skipped. Flags only switch releases on, so a False flag leaves any existing
    ''' release in place. Example: with rotU and rotW set, a face with id 3 on element 7 sets
    ''' ReleaseRotUNode2 and ReleaseRotWNode2 of element 7.
    ''' </summary>
    Public Sub ApplyReleasedDof(ByVal model As ModelData)
        If NamedSelection IsNot Nothing Then
            For Each face As AFace In NamedSelection.Faces
                If face.FaceID = 2 Then
                    If rotU Then model.element(face.ElemID).ReleaseRotUNode1 = True
                    If rotV Then model.element(face.ElemID).ReleaseRotVNode1 = True
                    If rotW Then model.element(face.ElemID).ReleaseRotWNode1 = True
                ElseIf face.FaceID = 3 Then
                    If rotU Then model.element(face.ElemID).ReleaseRotUNode2 = True
                    If rotV Then model.element(face.ElemID).ReleaseRotVNode2 = True
                    If rotW Then model.element(face.ElemID).ReleaseRotWNode2 = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' No-op: the release flags carry no units.
    ''' </summary>
    Public Overrides Sub ChangeUnits(ByVal newSystem As UnitSystem, ByVal convertValues As Boolean)
    End Sub

    Public Overrides Sub UpdateUnitSystem(ByVal system As UnitSystem)
    End Sub
End Class
