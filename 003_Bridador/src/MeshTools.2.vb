' Converts one element in a ModelData to its lower-order shape by appending a reduced copy and
' removing the original. The copy is appended at index N + 1, where N is the element count before
' the call. The element's named-selection membership is then moved to the copy, and the original
' is deleted. The node IDs dropped by the reduction are handed to DeleteUnusedNodes as candidates
' for removal.
Option Strict On
Option Explicit On
Option Infer Off

Imports Mecview.FEMath
Imports System.Drawing.Imaging

Partial Class MeshTools

    ''' <summary>
    ''' Shapes not listed in the Select Case add no element, so the count check below leaves the
    ''' model unchanged for them.
    ''' </summary>
    Public Shared Sub ReduceElementOrder(ByRef model As ModelData, elemID As Integer)
        ' N is captured before AddDuplicateElement runs, so N + 1 is the index the copy is
        ' expected to receive.
        Dim N As Integer = model.NumElements
        ' Only the keys are used, as a set of dropped node IDs. Assigning a key twice collapses
        ' duplicates.
        Dim mDict As New Dictionary(Of Integer, Integer)()
        Select Case model.Element(elemID).Shape
            Case ShapeType.LINE3
                ' In LINE3, TRI6 and QUAD8, the kept nodes sit at odd positions and the dropped
                ' ones at even positions. For example, TRI6 keeps positions 1, 3 and 5 and
                ' compacts them into positions 1, 2 and 3 of the TRI3 copy.
                mDict(model.Element(elemID)(2)) = 0
                model.AddDuplicateElement(elemID)
                model.ElementShape(N + 1) = ShapeType.LINE2
                model.ElementNode(N + 1, 2) = model.Element(elemID)(3)
            Case ShapeType.TRI6
                mDict(model.Element(elemID)(2)) = 0
                mDict(model.Element(elemID)(4)) = 0
                mDict(model.Element(elemID)(6)) = 0
                model.AddDuplicateElement(elemID)
                model.ElementShape(N + 1) = ShapeType.TRI3
                model.ElementNode(N + 1, 2) = model.Element(elemID)(3)
                model.ElementNode(N + 1, 3) = model.Element(elemID)(5)
            Case ShapeType.QUAD8
                mDict(model.Element(elemID)(2)) = 0
                mDict(model.Element(elemID)(4)) = 0
                mDict(model.Element(elemID)(6)) = 0
                mDict(model.Element(elemID)(8)) = 0
                model.AddDuplicateElement(elemID)
                model.ElementShape(N + 1) = ShapeType.QUAD4
                model.ElementNode(N + 1, 2) = model.Element(elemID)(3)
                model.ElementNode(N + 1, 3) = model.Element(elemID)(5)
                model.ElementNode(N + 1, 4) = model.Element(elemID)(7)
            ' For the solid shapes, the kept nodes come first in the node list. Changing the shape
            ' alone is therefore enough, and positions past the new node count are collected as
            ' dropped.
            Case ShapeType.TET10
                mDict(model.Element(elemID)(5)) = 0
                mDict(model.Element(elemID)(6)) = 0
                mDict(model.Element(elemID)(7)) = 0
                mDict(model.Element(elemID)(8)) = 0
                mDict(model.Element(elemID)(9)) = 0
                mDict(model.Element(elemID)(10)) = 0
                model.AddDuplicateElement(elemID)
                model.ElementShape(N + 1) = ShapeType.TET4
            Case ShapeType.PYR13
                mDict(model.Element(elemID)(6)) = 0
                mDict(model.Element(elemID)(7)) = 0
                mDict(model.Element(elemID)(8)) = 0
                mDict(model.Element(elemID)(9)) = 0
                mDict(model.Element(elemID)(10)) = 0
                mDict(model.Element(elemID)(11)) = 0
                mDict(model.Element(elemID)(12)) = 0
                mDict(model.Element(elemID)(13)) = 0
                model.AddDuplicateElement(elemID)
                model.ElementShape(N + 1) = ShapeType.PYR5
            Case ShapeType.WEDGE15
                mDict(model.Element(elemID)(7)) = 0
                mDict(model.Element(elemID)(8)) = 0
                mDict(model.Element(elemID)(9)) = 0
                mDict(model.Element(elemID)(10)) = 0
                mDict(model.Element(elemID)(11)) = 0
                mDict(model.Element(elemID)(12)) = 0
                mDict(model.Element(elemID)(13)) = 0
                mDict(model.Element(elemID)(14)) = 0
                mDict(model.Element(elemID)(15)) = 0
                model.AddDuplicateElement(elemID)
                model.ElementShape(N + 1) = ShapeType.WEDGE6
            Case ShapeType.HEX20
                mDict(model.Element(elemID)(9)) = 0
                mDict(model.Element(elemID)(10)) = 0
                mDict(model.Element(elemID)(11)) = 0
                mDict(model.Element(elemID)(12)) = 0
                mDict(model.Element(elemID)(13)) = 0
                mDict(model.Element(elemID)(14)) = 0
                mDict(model.Element(elemID)(15)) = 0
                mDict(model.Element(elemID)(16)) = 0
                mDict(model.Element(elemID)(17)) = 0
                mDict(model.Element(elemID)(18)) = 0
                mDict(model.Element(elemID)(19)) = 0
                mDict(model.Element(elemID)(20)) = 0
                model.AddDuplicateElement(elemID)
                model.ElementShape(N + 1) = ShapeType.HEX8
        End Select
        ' This is true only when a copy was appended, which rules out unhandled shapes.
        If model.NumElements = N + 1 Then
            ' Selections are moved to the copy before the original is deleted, so they keep their
            ' membership.
            model.NamedSelections.ChangeEID(elemID, N + 1)
            model.DeleteElement(elemID)
            DeleteUnusedNodes(model, New List(Of Integer)(mDict.Keys))
        End If
    End Sub

End Class
