' Finds which faces of one element match a set of global node ids. The constructor gives each
' distinct global node a small internal number and stores each face as a bitmask of its internal
' nodes, grouping face ids by mask. It also stores a winding value for each face.
' FaceIdsFromGlobalNodes builds the same mask for a query and can also filter by winding.
Option Strict On

Imports System.Linq
Imports System.Collections.Generic

Partial Class MeshTools

  Partial Private Class FaceGlobalNodeLookup

    Private GlobalToInternalNode As New Dictionary(Of Int32, Int32)
    Private InternalNodesToFaceIds As New Dictionary(Of Int32, List(Of Int32))
    Private FaceOrientations As New Dictionary(Of Int32, Int32)

    Sub New(ByVal element As ElementImplementation)
      ' Internal ids are given as 0, 1, 2 in order of first appearance, so a global node repeated
      ' in the element keeps its first id.
      Dim nextInternalNodeId = 0

      For i = 1 To ElementImplementation.EType(element.Shape)
        If Not GlobalToInternalNode.ContainsKey(element.Node(i)) Then
          GlobalToInternalNode(element.Node(i)) = nextInternalNodeId
          nextInternalNodeId += 1
        End If
      Next

      For Each faceId In ElementImplementation.FaceIDs(element.Shape)
        Dim internalNodes(element.NumFaceNodes(faceId) - 1) As Int32
        For j = 1 To element.NumFaceNodes(faceId)
          internalNodes(j - 1) = GlobalToInternalNode(element.Node(element.FaceAnyNode(j, faceId)))
        Next
        Dim rep As New FaceRepresentation(internalNodes)
        If Not InternalNodesToFaceIds.ContainsKey(rep.CondensedValue) Then
          InternalNodesToFaceIds(rep.CondensedValue) = New List(Of Int32)()
        End If
        InternalNodesToFaceIds(rep.CondensedValue).Add(faceId)
        FaceOrientations(faceId) = Orientation(internalNodes)
      Next
    End Sub

    ''' <summary>
    ''' Returns the node just before the smallest node, treating the list as a cycle. For [2,0,1]
    ''' the minimum 0 follows 2, giving 2, while the reversed winding [1,0,2] gives 1.
    ''' </summary>
    Private Function Orientation(ByVal internalNodes As IList(Of Int32)) As Int32
      Dim prev = internalNodes(internalNodes.Count - 1)
      Dim min As Int32 = Int32.MaxValue
      Dim minNext As Int32
      For Each i In internalNodes
        If i < min Then
          min = i
          minNext = prev
        End If
        prev = i
      Next
      Return minNext
    End Function

    Public Function FaceIdsFromGlobalNodes(globalNodeIds As IEnumerable(Of Int32), ByVal matchOrientation As Boolean) As List(Of Int32)
      Dim internalNodes As New List(Of Int32)
      For Each n In globalNodeIds
        ' A global node that is not in this element throws KeyNotFoundException.
        internalNodes.Add(GlobalToInternalNode(n))
      Next

      Dim rep As New FaceRepresentation(internalNodes)
      Dim faceIds As List(Of Int32)
      If InternalNodesToFaceIds.TryGetValue(rep.CondensedValue, faceIds) Then
        If matchOrientation Then
          Dim oriented As New List(Of Int32)
          For Each faceId In faceIds
            If FaceOrientations(faceId) = Orientation(internalNodes) Then
              oriented.Add(faceId)
            End If
          Next
          Return oriented
        Else
          ' The stored list itself is returned, not a copy.
          Return faceIds
        End If
      Else
        Return New List(Of Integer)
      End If
    End Function

    Private Structure FaceRepresentation

      Public ReadOnly CondensedValue As Int32

      ''' <summary>
      ''' Bit i is set for internal node i, so node order and repeats do not change the value; nodes
      ''' {0,2,3} give 1+4+8=13.
      ''' </summary>
      Sub New(ByVal internalNodes As IList(Of Int32))
        For Each i In internalNodes
          CondensedValue = CInt(CondensedValue Or CLng(2.0 ^ i))
        Next
      End Sub

    End Structure

  End Class

End Class
