''' <summary>
''' Ordered list of background pictures that passes rendering, bounding-point, unit and file calls
''' on to each item. The tree-refresh state is split: the collection flags its own adds, deletes and
''' merges, and each picture flags its own changes. DoesItNeedToRefreshManager ORs these together,
''' and ManagerTreeNodes clears both kinds.
''' </summary>
Class BackgroundPictureCollection
  Private Items As New Generic.List(Of BackgroundPicture)
  Private ViewChanges As ViewNotificationType

  Private Structure ViewNotificationType
    Public Manager As Boolean
    Public Graphics As Boolean
  End Structure

  ''' <summary>
  ''' Deep copies mean the two collections share no picture objects afterward.
  ''' </summary>
  Public Sub MergeFrom(ByVal incomingBackgroundPictures As BackgroundPictureCollection)
    For Each incomingBackgroundPicture In incomingBackgroundPictures.Items
      Me.Items.Add(incomingBackgroundPicture.DeepCopy())
    Next

    ViewChanges.Manager = True
  End Sub

  Public Function DeepCopy() As BackgroundPictureCollection
    Dim copy As New BackgroundPictureCollection()
    copy.MergeFrom(Me)
    Return copy
  End Function

  Public Function DoesItNeedToRefreshManager() As Boolean
    For Each item In Items
      If item.DoesItNeedToRefreshManager() Then Return True
    Next
    Return ViewChanges.Manager
  End Function

  Public Function ManagerTreeNodes() As Generic.List(Of TreeNode)
    Dim tree As New Generic.List(Of TreeNode)
    For Each item In Items
      tree.Add(item.ManagerTreeNode(Me))
    Next
    ViewChanges.Manager = False
    Return tree
  End Function

  ''' <summary>
  ''' The new picture is moved to the default unit system without converting its values. In silent
  ''' mode it is added with no dialog. A cancelled dialog leaves it out of the list, and Delete then
  ''' only sets the refresh flag.
  ''' </summary>
  Public Sub AddPicture(ByVal fileName As String, ByVal silent As Boolean)
    Dim newPicture As New BackgroundPicture(fileName)
    newPicture.ChangeUnits(CommonCode.DefaultUnitSystem, False)
    If Not silent Then
      If newPicture.EditUI Then
        Items.Add(newPicture)
        ViewChanges.Manager = True
      Else
        Delete(newPicture)
      End If
    Else
      Items.Add(newPicture)
      ViewChanges.Manager = True
    End If
  End Sub

  Public Sub RenderGraphics(ByVal slimDXDevice As SlimDX.Direct3D9.Device)
    For Each item In Items
      item.RenderGraphics(slimDXDevice)
    Next
    ViewChanges.Graphics = False
  End Sub

  Public Function BoundingPoints(ByVal includeInvisible As Boolean) As System.Collections.Generic.IEnumerable(Of VectorDouble)
    Dim points As New Generic.List(Of VectorDouble)
    For Each item As BackgroundPicture In Items
      points.AddRange(item.BoundingPoints(includeInvisible))
    Next
    Return points
  End Function

  Public Sub Delete(ByVal picture As BackgroundPicture)
    ViewChanges.Manager = True
    Items.Remove(picture)
  End Sub

  Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal referencePath As String)
    For Each item In Items
      item.WriteLimlFile(Writer, referencePath)
    Next
  End Sub

  ''' <summary>
  ''' The caller's navigator is moved onto each "image" child in turn and is read in place by the
  ''' picture constructor. Then it is returned to the parent so the caller keeps its position; with
  ''' no image children it is never moved.
  ''' </summary>
  Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal referencePath As String)
    If xpiter.Current.MoveToChild("image", "") = False Then Exit Sub
    Do
      Items.Add(New BackgroundPicture(xpiter, referencePath))
    Loop Until xpiter.Current.MoveToNext("image", "") = False
    xpiter.Current.MoveToParent() ' move from image back to parent
  End Sub

  Public Sub UpdateUnitSystem(ByVal system As UnitSystem)
    For Each picture In Items
      picture.UpdateUnitSystem(system)
    Next
  End Sub
End Class
