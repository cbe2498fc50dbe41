''' <summary>
''' One linear multi-point constraint between nodal dofs:
''' CondensedTerm.Value·u_c + Σ RetainedTerms(i).Value·u_i = Constant.
''' The solver eliminates u_c and keeps the retained dofs.
''' </summary>
Friend Class MpcLowLevel

    Public Property CondensedTerm As NodeDofValue
    Public Property Constant As Double

    Private ReadOnly _RetainedTerms As New List(Of NodeDofValue)

    ''' <summary>
    ''' A yielding constraint (e.g. a contact tie that interpolates a slave node from a master face)
    ''' gives way to the others: MpcCombiner applies it after all non-yielding ones, drops it when
    ''' its condensed dof is already constrained, and drops it instead of reporting a conflict.
    ''' </summary>
    Public ReadOnly YieldsToOtherConstraints As Boolean

    Public Sub New(ByVal yieldsToOtherConstraints As Boolean)
        Me.YieldsToOtherConstraints = yieldsToOtherConstraints
    End Sub

    ''' <summary>
    ''' A prescribed value on one dof: 1·u = value.
    ''' </summary>
    Public Sub New(ByVal nodeId As Integer, ByVal dof As PointLoad.PointLoadType, ByVal value As Double)
        Me.New(False)
        CondensedTerm = New NodeDofValue(nodeId, dof, 1.0)
        Constant = value
    End Sub

    Public Sub AddRetainedTerm(ByVal term As NodeDofValue)
        _RetainedTerms.Add(term)
    End Sub

    Public ReadOnly Property RetainedTerms As IList(Of NodeDofValue)
        Get
            Return _RetainedTerms
        End Get
    End Property

    Public ReadOnly Property NumberOfRetainedTerms As Integer
        Get
            Return _RetainedTerms.Count
        End Get
    End Property

    Public Function DeepCopy() As MpcLowLevel
        Dim copy As New MpcLowLevel(YieldsToOtherConstraints)
        copy.CondensedTerm = CondensedTerm
        copy.Constant = Constant
        copy._RetainedTerms.AddRange(_RetainedTerms)
        Return copy
    End Function

    ''' <summary>
    ''' For logs, e.g. "1*ux_3 + -1*ux_7 = 0".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append(CStr(CondensedTerm.Value) & "*" & PointLoad.TypeToShortTypeName(CondensedTerm.Dof) & "_" & CStr(CondensedTerm.NodeId))
        For Each t In _RetainedTerms
            sb.Append(" + " & CStr(t.Value) & "*" & PointLoad.TypeToShortTypeName(t.Dof) & "_" & CStr(t.NodeId))
        Next
        sb.Append(" = " & CStr(Constant))
        Return sb.ToString()
    End Function

End Class
