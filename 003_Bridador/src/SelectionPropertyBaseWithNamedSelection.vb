' Lets a selection property hold at most one named selection and passes its add, remove, activate
' and delete requests on to a NamedSelectionCollection. Every write goes through the
' NamedSelection property, whose setter bumps ChangeCountNamedSelection, so clearing or replacing
' the reference is counted too. Deep copies are built in two stages: the subclass creates a bare
' object through DeepCopyDerived, then DeepCopyDerivedOnce adds a copy of the named selection.
' When no named selection is held, members fall back: NsName gives "", TypeWordPlural Nothing,
' NamedSelections an empty list and SelectionModifiable True.
Imports System.Windows.Forms
Imports System.Xml.XPath

Friend MustInherit Class SelectionPropertyBaseWithNamedSelection : Inherits SelectionPropertyBase0

    Private _NamedSelection As INamedSelection
    ''' <summary>
    ''' Incremented on every assignment to NamedSelection, including assigning Nothing or the same
    ''' instance again.
    ''' </summary>
    Protected ChangeCountNamedSelection As New ChangeCounter

    Public MustOverride Function DeepCopyDerived() As SelectionPropertyBaseWithNamedSelection

    Protected Property NamedSelection() As INamedSelection
        Get
            Return _NamedSelection
        End Get
        Set(value As INamedSelection)
            ChangeCountNamedSelection.Increment()
            _NamedSelection = value
        End Set
    End Property

    Public Sub New(configurations As IConfigurationCollection)
        MyBase.new(configurations)
    End Sub

    ''' <summary>
    ''' Sealed so every subclass copy gets the named selection step; the new object receives the
    ''' result of CopyOfMe, not this object's reference, and the assignment bumps the copy's own
    ''' counter.
    ''' </summary>
    Public NotOverridable Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
        Dim newObject = DeepCopyDerived()
        If NamedSelection IsNot Nothing Then newObject.NamedSelection = NamedSelection.CopyOfMe
        Return newObject
    End Function

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then Return ""
            Return NamedSelection.Name
        End Get
    End Property

    Public Overrides Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection)
        ' Compares with Is, so only this exact instance clears the reference; clearing goes
        ' through the setter and is counted.
        If NamedSelection Is deletedNamedSelection Then NamedSelection = Nothing
    End Sub

    Public Overrides Sub Activate(namedSelections As NamedSelectionCollection, numNodes As Integer)
        ' Passes the reference even when it is Nothing.
        namedSelections.CopyToCurrent(NamedSelection)
    End Sub

    Public Overrides Function SelectionModifiable() As Boolean
        ' With no named selection held, the first add creates one, so modification is allowed;
        ' otherwise it must be direct and not linked.
        If NamedSelection IsNot Nothing Then Return NamedSelection.IsDirect And Not NamedSelection.IsLinked()
        Return True
    End Function

    Public Overrides Sub AddCurrentToSelection(namedSelections As NamedSelectionCollection)
        If Not SelectionModifiable() Then Exit Sub 'Shouldn't happen, since button should be unavailable
        If NamedSelection IsNot Nothing Then
            namedSelections.AddCurrentToSelection(NamedSelection)
        Else
            ' The new selection is created from the current one with an empty name, then
            ' registered through SetDirect under DefaultName; SetDirect needs the reference
            ' already stored.
            NamedSelection = namedSelections.CreateFromCurrent("")
            namedSelections.SetDirect(DefaultName, NamedSelection)
        End If
    End Sub

    Public Overrides Sub RemoveCurrentFromSelection(namedSelections As NamedSelectionCollection)
        If Not SelectionModifiable() Then Exit Sub 'Shouldn't happen, since button should be unavailable
        If NamedSelection IsNot Nothing Then
            namedSelections.RemoveCurrentFromSelection(NamedSelection)
            ' After the removal, a selection that now reports ToBeDeleted is deleted from the
            ' collection and the reference cleared.
            NodesOrElementsWereDeleted(namedSelections)
        End If
    End Sub

    Public Overrides Function TypeWordPlural() As String
        If NamedSelection IsNot Nothing Then Return NamedSelection.TypeWordPlural()
        Return Nothing
    End Function

    Public Overrides Sub BeingDeleted(namedSelections As NamedSelectionCollection)
        If NamedSelection IsNot Nothing Then
            ' Only a direct named selection is deleted along with the property; others stay in the
            ' collection, and the reference is not cleared here.
            If NamedSelection.IsDirect Then
                namedSelections.Delete(NamedSelection)
            End If
        End If
    End Sub

    Public Overrides Sub NodesOrElementsWereDeleted(namedSelections As NamedSelectionCollection)
        If NamedSelection IsNot Nothing Then
            If NamedSelection.ToBeDeleted() Then
                namedSelections.Delete(NamedSelection)
                NamedSelection = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Public read-only access to the protected NamedSelection property.
    ''' </summary>
    ReadOnly Property GetNamedSelection As INamedSelection
        Get
            Return NamedSelection
        End Get
    End Property

    ''' <summary>
    ''' The list has zero or one element.
    ''' </summary>
    Public Overrides Function NamedSelections() As List(Of INamedSelection)
        Dim namedSelectionsList As New List(Of INamedSelection)
        If NamedSelection IsNot Nothing Then namedSelectionsList.Add(NamedSelection)
        Return namedSelectionsList
    End Function

End Class
