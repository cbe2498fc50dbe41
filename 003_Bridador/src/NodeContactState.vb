''' <summary>
''' Records an open or closed contact state per node id, and a Closed state sticks: SetState never
''' turns a closed node back to open, and only RemoveState clears it. Nodes without an entry read as
''' Nothing, which FinalState reports as NoValue; Open reports as 0 and Closed as 1.
''' </summary>
Public Class NodeContactState
	Private ReadOnly NodeStates As New Dictionary(Of Integer, OpenClosedType)

	Public Enum OpenClosedType
		Open = 0
		Closed = 1
	End Enum

	Public Sub SetState(nodeId As Integer, newState As OpenClosedType?)
		If newState Is Nothing Then
			Return
		End If
		Dim alreadyClosed As Boolean = False
		If NodeStates.ContainsKey(nodeId) Then
			alreadyClosed = NodeStates(nodeId) = OpenClosedType.Closed
		End If
		If Not alreadyClosed Then
			NodeStates(nodeId) = newState.Value
		End If
	End Sub

	Public Sub RemoveState(nodeId As Integer)
		If NodeStates.ContainsKey(nodeId) Then
			NodeStates.Remove(nodeId)
		End If
	End Sub

	Public Function GetState(nodeId As Integer) As OpenClosedType?
		If NodeStates.ContainsKey(nodeId) Then
			Return NodeStates(nodeId)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Gives Open to every id from 1 to numNodes that has no state; existing states are kept.
	''' </summary>
	Public Sub SetUnknownToOpen(numNodes As Integer)
		For nodeId = 1 To numNodes
			SetState(nodeId, OpenClosedType.Open)
		Next
	End Sub

	Public Function FinalState(nodeId As Integer) As Double
		Dim value = GetState(nodeId)
		If value IsNot Nothing Then
			Return CInt(value.Value)
		End If
		Return NoValue
	End Function

	Public Function NodeIds() As List(Of Integer)
		Return New List(Of Integer)(NodeStates.Keys)
	End Function
End Class
