''' <summary>
''' Pairs an element id with a local node and sorts by ElemId*20+LocalNode, so element 2 node 3 keys
''' as 43, ordering by element when local nodes stay within 0 to 19.
''' </summary>
Friend Structure ElementNode
	Implements IComparable(Of ElementNode)

	Public ReadOnly ElemId As Integer
	Public ReadOnly LocalNode As Integer

	Public Sub New(elemId As Integer, localNode As Integer)
		Me.ElemId = elemId
		Me.LocalNode = localNode
	End Sub

	Public Function CompareTo(other As ElementNode) As Integer Implements IComparable(Of ElementNode).CompareTo
		Return (ElemId * 20 + LocalNode).CompareTo(other.ElemId * 20 + other.LocalNode)
	End Function
End Structure
