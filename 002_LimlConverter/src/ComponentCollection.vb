' Keeps the model's components in a list whose zero-based index is the id that elements store in
' ComponentId, so adding, reading and writing all rely on that position staying fixed. Add creates
' a component with a random colour and passes the name through UniqueName, and the file reader
' builds components through Add before assigning element ids to them. ReadLimlFile rebuilds the
' whole list from elset nodes, one component per elset for format 8 and one per distinct material
' id within an elset otherwise. WriteLimlFile does the reverse, writing one elset per component
' and nesting each element whose ComponentId equals that component's index.
Imports System.Xml
Imports System.Xml.XPath
Imports LimlConverter.ElementImplementation

'' <summary>
'' Components act as subdivisions within the model. They are analogous to Nastran Q4GG components.
'' They take part in Live Image, HideComponent, and ShowComponent functionality.
'' </summary>
'' <remarks></remarks>
Friend Class ComponentCollection

    Private ViewChanges As ViewInvalidation
    Private ManagerNodeExpanded As Boolean = True

    Private Items As New List(Of Component)

    ''' <summary>
    ''' With createDefault True the collection starts with a single component named "Default" at
    ''' index 0; with False it starts empty.
    ''' </summary>
    Public Sub New(ByVal createDefault As Boolean)
        ViewChanges.Manager = True
        If createDefault = True Then
            Me.Add("Default")
            ' FromArgb(&H999999) has alpha 0, but the Color setter rebuilds it with alpha 255,
            ' giving an opaque grey.
            Me.Items(0).Color = Drawing.Color.FromArgb(&H999999)
        End If
    End Sub

    ''' <summary>
    ''' 1 Create the new component.
    ''' 2 No checking is done. Supply the calling method with a unique name.
    ''' 3 We return the index in the array which stores the component.
    ''' </summary>
    ''' <param name="newName"></param>
    ''' <returns>Index of new component.</returns>
    Public Function Add(ByVal newName As String) As Integer
        ViewChanges.Manager = True
        Dim NewComponent As New Component(True)
        Me.Items.Add(NewComponent)

        ' A blank name becomes "Component"; if that already exists UniqueName yields
        ' "Component(2)", and if that exists too it reads the 2 inside the parentheses and yields
        ' "Component(3)".
        If newName.Trim = "" Then newName = "Component"
        ' The new component is already in Items, but the name check skips its own Name, which
        ' is still unset. The index returned is the value elements store in ComponentId.
        Me.Rename(NewComponent, newName)

        Return Me.Items.Count - 1
    End Function

    ''' <summary>
    ''' The new component gets a unique name through Add, then its random colour is replaced by the
    ''' source component's colour and it is given the same Material value. An invalid
    ''' existingComponentId throws only after the new component has already been added.
    ''' </summary>
    Public Function AddDuplicate(ByVal existingComponentId As Integer, _
                                 ByVal newName As String) As Integer
        Dim n As Integer = Me.Add(newName)
        Me.Items(n).Material = Me.Items(existingComponentId).Material
        Me.Items(n).Color = Me.Items(existingComponentId).Color
        Return n
    End Function

    Public Sub Rename(ByVal theComponent As Component, _
                      ByVal newName As String)
        ViewChanges.Manager = True
        ' Names of every other component are gathered so UniqueName can append or increment a
        ' "(n)" suffix on a clash.
        Dim AllNames As New List(Of String)
        Dim c As Component
        For Each c In Me.Items
            If c IsNot theComponent Then AllNames.Add(c.Name)
        Next
        ' The component's own current name is not in the list, so renaming "Beam" to "Beam" keeps
        ' "Beam".
        theComponent.Name = UniqueName(newName, AllNames)
    End Sub

    ''' <summary>
    ''' componentId is a zero-based list index; an out-of-range id throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function Name(ByVal componentId As Integer) As String
        Return Me.Items(componentId).Name
    End Function

    ''' <summary></summary>
    ''' <param name="isExpanded">Whether the Models | Sets manager node is expanded in the graphics view</param>
    ''' <remarks></remarks>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        Me.ManagerNodeExpanded = isExpanded
    End Sub

#Region "Limpet-compatible file format"
    ''' <summary>
    ''' Expects xpiter positioned on the parent of the elset nodes and returns it to that parent
    ''' afterwards. Items is cleared only when at least one elset exists, so a file with none leaves
    ''' the current components, such as "Default", in place. Component ids follow file order, so
    ''' element ComponentId values point into the rebuilt list.
    ''' </summary>
    Public Sub ReadLimlFile(xpiter As XPathNodeIterator, _
                            model As ModelData, _
                            matIdToName As Dictionary(Of Integer, String), _
                            fileFormatVersion As Integer)

        Dim colorArgb, componentId As Integer
        Dim matName As String
        Dim elemId, matId As Integer
        Dim elemsHaveComp As Boolean
        Dim idMat As New Dictionary(Of Integer, Integer)

        Dim elesetName As String
        ' Format 8 stores material and geomid on the elset itself; any other version stores a
        ' material id on each elem instead.
        Dim olderFormatDidNotHaveElementSetZero As Boolean = (fileFormatVersion = 8)
        If xpiter.Current.MoveToChild("elset", "") Then
            Me.Items.Clear()
            Do
                ' Cleared per elset, so the same mid appearing in two elsets still produces two
                ' separate components.
                idMat.Clear()
                elesetName = xpiter.Current.GetAttribute("name", "")
                ' ValInt returns 0 for a missing or unparseable attribute, and FromArgb(0) then
                ' becomes opaque black once the Color setter forces alpha to 255.
                colorArgb = ValInt(xpiter.Current.GetAttribute("color", ""))

                If olderFormatDidNotHaveElementSetZero = True Then
                    matName = xpiter.Current.GetAttribute("material", "")
                    componentId = Me.Add(elesetName)
                    Me.Items(componentId).Color = Drawing.Color.FromArgb(colorArgb)
                    Me.Items(componentId).Material = model.Materials.GetByName(matName)
                    ' A missing geomid reads as 0, matching the writer, which omits geomid unless
                    ' it is greater than 0.
                    Me.Items(componentId).LinkedGeomId = ValInt(xpiter.Current.GetAttribute("geomid", ""))
                End If

                elemsHaveComp = False
                If xpiter.Current.MoveToChild("elem", "") Then
                    elemsHaveComp = True
                    Do
                        elemId = ValInt(xpiter.Current.GetAttribute("eid", ""))
                        If olderFormatDidNotHaveElementSetZero = True Then
                            model.Element(elemId).ComponentId = componentId
                        Else ' the file contains Element Set Zero 
                            ' Each new mid in this elset creates another component named after the
                            ' elset; for example elems with mids 1, 2, 1 in elset "Plate" create
                            ' "Plate" and "Plate(2)", and the third elem reuses "Plate". A mid of
                            ' 0, including a missing one, gives a component with no material, and
                            ' a positive mid absent from matIdToName throws KeyNotFoundException.
                            matId = ValInt(xpiter.Current.GetAttribute("mid", ""))
                            If idMat.ContainsKey(matId) = False Then
                                componentId = Me.Add(elesetName)
                                Me.Items(componentId).Color = Drawing.Color.FromArgb(colorArgb)
                                If matId > 0 Then Me.Items(componentId).Material = model.Materials.GetByName(matIdToName(matId))
                                idMat.Add(matId, componentId)
                            End If
                            model.Element(elemId).ComponentId = idMat(matId)
                        End If
                    Loop While xpiter.Current.MoveToNext("elem", "")
                    ' Returning to the elset node is needed so the outer MoveToNext can find the
                    ' next sibling elset.
                    xpiter.Current.MoveToParent()
                End If

                ' An elset without elem children still yields one empty component in the
                ' per-element material format, so the set is not lost; in format 8 it was already
                ' created above.
                If olderFormatDidNotHaveElementSetZero = False AndAlso elemsHaveComp = False Then
                    componentId = Me.Add(elesetName)
                    Me.Items(componentId).Color = Drawing.Color.FromArgb(colorArgb)
                End If

            Loop While xpiter.Current.MoveToNext("elset", "")
            xpiter.Current.MoveToParent()
        End If

    End Sub

    ''' <summary>
    ''' Components are written in list order, so index c is the component id every element is
    ''' matched against; for each component all elements from 1 to NEGESGlobal are scanned, and an
    ''' element whose ComponentId matches no index is never written.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, _
                             ByVal model As ModelData, _
                             materialNameToId As Dictionary(Of String, Integer), _
                             fileFormatVersion As LimlFormatVersion)
        If fileFormatVersion = LimlFormatVersion.v7 Then
            'Release any release items into their 6 release DOF fields.
            'This makes the code below a lot simpler!
            model.SelectionProperties.ApplyReleasedDof(model)
        End If
        For c As Integer = 0 To Me.Items.Count - 1
            Dim theQ4GGComponent As Component = Me.Items(c)
            Writer.WriteStartElement("elset")
            Writer.WriteAttributeString("name", "", theQ4GGComponent.Name)
            ' The colour is written as a signed decimal ARGB integer; opaque grey (153,153,153) is
            ' &HFF999999, written as -6710887, which ReadLimlFile parses back with ValInt.
            Writer.WriteAttributeString("color", "", CStr(theQ4GGComponent.Color.ToArgb))
            ' In v8 the material name goes on the elset, while v7 writes a numeric mid on each
            ' elem, which is the form the reader expects outside format 8.
            If fileFormatVersion = LimlFormatVersion.v8 Then
                If theQ4GGComponent.Material IsNot Nothing Then
                    Writer.WriteAttributeString("material", "", theQ4GGComponent.Material.Name)
                End If
                If theQ4GGComponent.LinkedGeomId > 0 Then
                    Writer.WriteAttributeString("geomid", "", CStr(theQ4GGComponent.LinkedGeomId))
                End If
            End If
            For e As Integer = 1 To model.NEGESGlobal
                Dim anElement As ElementWrapper = model.Element(e)
                If anElement.ComponentId = c Then
                    Writer.WriteStartElement("elem")
                    Writer.WriteAttributeString("eid", CStr(e))
                    Writer.WriteAttributeString("shape", ElementWrapper.ShapeName(anElement.Shape))
                    ' EType is used as the node count, so an element with EType 4 and nodes 10,
                    ' 11, 12 and 13 is written as "10 11 12 13".
                    Dim nodeIds As String = CStr(anElement(1))
                    Dim i As Integer
                    For i = 2 To anElement.EType
                        nodeIds &= " " & CStr(anElement(i))
                    Next
                    Writer.WriteAttributeString("nodes", nodeIds)
                    If fileFormatVersion = LimlFormatVersion.v7 AndAlso _
                       theQ4GGComponent.Material IsNot Nothing Then
                        ' materialNameToId must contain every material name in use; a missing name
                        ' throws KeyNotFoundException.
                        Writer.WriteAttributeString("mid", CStr(materialNameToId(theQ4GGComponent.Material.Name)))
                    End If

                    If anElement.Truss = True Then Writer.WriteAttributeString("truss", BoolToWord(True))
                    ' The shell offset is written only when its magnitude exceeds the NonZero
                    ' tolerance of 1E-300.
                    If NonZero(anElement.ShellOffset) = True Then Writer.WriteAttributeString("shelloffset", anElement.ShellOffsetWithUnit.ToString)
                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        Select Case anElement.Orientation.Way
                            Case OrientationType.DefaultWay
                                'The component already has the material, so nothing is to be written here.
                            Case OrientationType.OtherOrientation
                                Writer.WriteAttributeString("rotated", BoolToWord(True))
                            Case OrientationType.VectorU
                                Writer.WriteAttributeString("orientationx", CStr(anElement.Orientation.VectorUX))
                                Writer.WriteAttributeString("orientationy", CStr(anElement.Orientation.VectorUY))
                                Writer.WriteAttributeString("orientationz", CStr(anElement.Orientation.VectorUZ))
                            ' In v7 a VectorV orientation is written as row 2 of the element's
                            ' direction cosine matrix, under the same orientationx/y/z names that
                            ' VectorU uses.
                            Case OrientationType.VectorV
                                Dim DirectionCosines As LittleMatrix = ElementMatrices.OrientationTransformMatrixLine2(anElement, True)
                                Writer.WriteAttributeString("orientationx", CStr(DirectionCosines(2, 1)))
                                Writer.WriteAttributeString("orientationy", CStr(DirectionCosines(2, 2)))
                                Writer.WriteAttributeString("orientationz", CStr(DirectionCosines(2, 3)))
                        End Select
                        ' The six release flags are written only when True, and only in v7, after
                        ' ApplyReleasedDof has moved release items into these fields.
                        If anElement.ReleaseRotUNode1 = True Then Writer.WriteAttributeString("releaserotu1", BoolToWord(True))
                        If anElement.ReleaseRotVNode1 = True Then Writer.WriteAttributeString("releaserotv1", BoolToWord(True))
                        If anElement.ReleaseRotWNode1 = True Then Writer.WriteAttributeString("releaserotw1", BoolToWord(True))
                        If anElement.ReleaseRotUNode2 = True Then Writer.WriteAttributeString("releaserotu2", BoolToWord(True))
                        If anElement.ReleaseRotVNode2 = True Then Writer.WriteAttributeString("releaserotv2", BoolToWord(True))
                        If anElement.ReleaseRotWNode2 = True Then Writer.WriteAttributeString("releaserotw2", BoolToWord(True))
                    Else 'version 8+
                        Select Case anElement.Orientation.Way
                            Case OrientationType.DefaultWay
                                'nothing here
                            Case OrientationType.OtherOrientation
                                Writer.WriteAttributeString("rotated", BoolToWord(True))
                            ' In v8 each zero vector component is omitted, so a reader must treat
                            ' a missing orientationu or orientationv attribute as 0.
                            Case OrientationType.VectorU
                                If NonZero(anElement.Orientation.VectorUX) Then Writer.WriteAttributeString("orientationux", CStr(anElement.Orientation.VectorUX))
                                If NonZero(anElement.Orientation.VectorUY) Then Writer.WriteAttributeString("orientationuy", CStr(anElement.Orientation.VectorUY))
                                If NonZero(anElement.Orientation.VectorUZ) Then Writer.WriteAttributeString("orientationuz", CStr(anElement.Orientation.VectorUZ))
                            Case OrientationType.VectorV
                                If NonZero(anElement.Orientation.VectorVX) Then Writer.WriteAttributeString("orientationvx", CStr(anElement.Orientation.VectorVX))
                                If NonZero(anElement.Orientation.VectorVY) Then Writer.WriteAttributeString("orientationvy", CStr(anElement.Orientation.VectorVY))
                                If NonZero(anElement.Orientation.VectorVZ) Then Writer.WriteAttributeString("orientationvz", CStr(anElement.Orientation.VectorVZ))
                                Writer.WriteAttributeString("angle", anElement.Orientation.AngleWithUnit.ToString())
                            Case OrientationType.VectorUV
                                If NonZero(anElement.Orientation.VectorUX) Then Writer.WriteAttributeString("orientationux", CStr(anElement.Orientation.VectorUX))
                                If NonZero(anElement.Orientation.VectorUY) Then Writer.WriteAttributeString("orientationuy", CStr(anElement.Orientation.VectorUY))
                                If NonZero(anElement.Orientation.VectorUZ) Then Writer.WriteAttributeString("orientationuz", CStr(anElement.Orientation.VectorUZ))
                                If NonZero(anElement.Orientation.VectorVX) Then Writer.WriteAttributeString("orientationvx", CStr(anElement.Orientation.VectorVX))
                                If NonZero(anElement.Orientation.VectorVY) Then Writer.WriteAttributeString("orientationvy", CStr(anElement.Orientation.VectorVY))
                                If NonZero(anElement.Orientation.VectorVZ) Then Writer.WriteAttributeString("orientationvz", CStr(anElement.Orientation.VectorVZ))
                                Writer.WriteAttributeString("angle", anElement.Orientation.AngleWithUnit.ToString())
                        End Select
                    End If
                    ' Closes the elem; the WriteEndElement after the element loop closes the
                    ' component's elset.
                    Writer.WriteEndElement()
                End If
            Next e
            Writer.WriteEndElement()
        Next c
    End Sub
#End Region

    ''' <summary>
    ''' As the default property, an assignment such as collection(id) = mat goes through the
    ''' Component setter and so also flags both views for refresh.
    ''' </summary>
    Default Public WriteOnly Property Material(ByVal componentId As Integer) As MaterialProperties
        Set(value As MaterialProperties)
            Me.Items(componentId).Material = value
        End Set
    End Property

    ''' <summary>
    ''' A new MaterialWrapper is created on every read, around whatever Material the component holds
    ''' at that moment.
    ''' </summary>
    Public ReadOnly Property MaterialWrapper(componentId As Integer) As MaterialWrapper
        Get
            Return New MaterialWrapper(Me.Items(componentId).Material)
        End Get
    End Property

    Public ReadOnly Property Visible(ByVal componentId As Integer) As Boolean
        Get
            Return Me.Items(componentId).Visible
        End Get
    End Property

End Class
