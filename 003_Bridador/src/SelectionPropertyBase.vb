#Region " Imports "

Imports System.Xml.XPath


#End Region

''' <summary>
''' Base for properties tied to an optional named selection. NamedSelection may be Nothing, and
''' every member here allows for that.
''' </summary>
Friend MustInherit Class SelectionPropertyBase
    Inherits SelectionPropertyBase0
    Protected NamedSelection As INamedSelection
    Public Sub New(ByVal configurations As IConfigurationCollection)
        MyBase.New(configurations)
    End Sub
    Public MustOverride Function DeepCopyDerived() As SelectionPropertyBase
    ''' <summary>
    ''' NotOverridable so every clone also carries the named selection. Subclasses copy only their
    ''' own fields in DeepCopyDerived.
    ''' </summary>
    Public NotOverridable Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim a As SelectionPropertyBase = DeepCopyDerived()
        If Not NamedSelection Is Nothing Then
            a.NamedSelection = NamedSelection.CopyOfMe
        End If
        Return a
    End Function
    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function
    Public ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then
                ' Never returns Nothing. No selection gives an empty name.
                Return ""
            End If
            Return NamedSelection.Name
        End Get
    End Property


    ' Lose any reference to a deleted named selection
    Public Overrides Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection)
        ' Compares by reference, so only that exact instance is dropped.
        If NamedSelection Is deletedNamedSelection Then
            NamedSelection = Nothing
        End If
    End Sub

#Region " Named Selection Interface Functions "
    ' Migrate any relevant named selection to the current one.
    Public Overrides Sub Activate(ByVal namedSelections As NamedSelectionCollection, ByVal numNodes As Integer)
        namedSelections.CopyToCurrent(NamedSelection)
    End Sub
    ' check if the selection is modifiable
    Public Overrides Function SelectionModifiable() As Boolean
        If Not NamedSelection Is Nothing Then
            ' An item with no selection counts as modifiable, so the first add can create one. An
            ' existing selection must be direct and not linked.
            Return NamedSelection.IsDirect And Not NamedSelection.IsLinked
        End If
        Return True
    End Function

    Public Overrides Sub AddCurrentToSelection(ByVal namedSelections As NamedSelectionCollection)
        If SelectionModifiable() Then
            If Not NamedSelection Is Nothing Then
                namedSelections.AddCurrentToSelection(NamedSelection)
            Else
                ' The first add creates a selection from the current one and registers it as
                ' direct under DefaultName.
                NamedSelection = namedSelections.CreateFromCurrent("")
                namedSelections.SetDirect(DefaultName, NamedSelection)
            End If
        End If
    End Sub
    Public Overrides Sub RemoveCurrentFromSelection(ByVal namedSelections As NamedSelectionCollection)
        If SelectionModifiable() Then
            If Not NamedSelection Is Nothing Then
                namedSelections.RemoveCurrentFromSelection(NamedSelection)
                ' select nodes so that:
                ' (a) user understands the current selection is being modified
                ' (b) we can ensure that the named selection will be deleted only if all the selected nodes are removed
                ' now resident in TreeDrawer if you are curious as to why the named selection won't be deleted until the
                ' mouse is released
                NodesOrElementsWereDeleted(namedSelections)
            End If
        End If
    End Sub
    Public Overrides Function TypeWordPlural() As String
        If Not NamedSelection Is Nothing Then
            Return NamedSelection.TypeWordPlural
        Else
            Return "items" ' this is not possible at the moment
        End If
    End Function

    Public Overrides Sub BeingDeleted(ByVal namedSelections As NamedSelectionCollection)
        ' Only a direct selection is deleted along with this item. Other selections stay in the
        ' collection.
        If Not NamedSelection Is Nothing AndAlso NamedSelection.IsDirect Then
            namedSelections.Delete(NamedSelection)
        End If
    End Sub
    Public Overrides Sub NodesOrElementsWereDeleted(ByVal namedSelections As NamedSelectionCollection)
        If Not NamedSelection Is Nothing AndAlso NamedSelection.ToBeDeleted Then
            namedSelections.Delete(NamedSelection)
            ' Drop the reference as well, so later calls see no selection rather than a deleted
            ' one.
            NamedSelection = Nothing
        End If
    End Sub
#End Region
    Public ReadOnly Property GetNamedSelection() As INamedSelection
        Get
            Return NamedSelection
        End Get
    End Property
    Public Overrides Function NamedSelections() As System.Collections.Generic.List(Of INamedSelection)
        Dim theNs As New Generic.List(Of INamedSelection)
        ' Returns an empty list, never Nothing, when there is no selection.
        If NamedSelection IsNot Nothing Then
            theNs.Add(NamedSelection)
        End If
        Return theNs
    End Function
End Class
