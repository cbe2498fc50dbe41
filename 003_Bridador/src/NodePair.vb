''' <summary>
''' Encodes a pair of node IDs as a single number, so that equality can be tested quickly. Does so by
''' packing both node IDs into half of a Int64.
''' </summary>
''' <remarks></remarks>
Friend Structure NodePair
    ''' <summary>
    ''' The smaller ID goes in the high part, so (a,b) and (b,a) encode the same. Both IDs must be
    ''' below 2^29 = 536,870,912. For example, (7,3) gives 3*536870912+7 = 1,610,612,743.
    ''' </summary>
    Public ReadOnly CombinedValue As Int64  ' of form [NodeId1*2^29+NodeId2] - NodeId2 must be above node 1 for this to work.

    Public Sub New(nodeId1 As Integer, nodeId2 As Integer)
        If nodeId1 < nodeId2 Then
            CombinedValue = nodeId1 * (2 ^ 29) + nodeId2
        Else
            CombinedValue = nodeId2 * (2 ^ 29) + nodeId1
        End If
    End Sub


    ''' <summary>
    ''' Equality compares the pair without regard to the order the IDs were given.
    ''' </summary>
    Public Shared Operator =(pair1 As NodePair, pair2 As NodePair) As Boolean
        Return (pair1.CombinedValue = pair2.CombinedValue)
    End Operator

    Public Shared Operator <>(pair1 As NodePair, pair2 As NodePair) As Boolean
        Return Not (pair1 = pair2)
    End Operator

    Public Function NodeId1() As Integer
        ' Returns the smaller ID, whichever argument it was passed as.
        Return CombinedValue \ (2L ^ 29)
    End Function

    Public Function NodeId2() As Integer
        ' Returns the larger ID.
        Return CombinedValue Mod (2L ^ 29)
    End Function
End Structure
