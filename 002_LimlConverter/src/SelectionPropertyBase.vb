''' <summary>
''' Base for properties that apply to a named selection. A direct selection is treated as belonging
''' to this property and is created and deleted with it.
''' </summary>
Friend MustInherit Class SelectionPropertyBase
    Implements ISelectionProperty

    Public MustOverride Function DeepCopyDerived() As SelectionPropertyBase
    Protected ViewChanges As ViewNotificationType
    Protected NamedSelection As INamedSelection
    Protected _Suppressed As Boolean
    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

    Public MustOverride ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
    Public MustOverride Sub WriteLimlFile(Writer As Xml.XmlWriter, fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
    Public MustOverride ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
    Public MustOverride Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements ISelectionProperty.ChangeUnits
    Public MustOverride Sub UpdateUnitSystem(system As UnitSystem) Implements ISelectionProperty.UpdateUnitSystem
    Protected Sub New()
    End Sub

    Public Overridable Sub ApplyConstraints(model As ModelData, equations As ILoadable) Implements ISelectionProperty.ApplyConstraints
        'Do nothing, apply it when setting equation values.
    End Sub
    Public Overridable Sub ApplyLoads(model As ModelData, equations As ILoadable, loadCaseId As Integer, nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
        'Do nothing, apply it when setting equation values.
    End Sub
    ''' <summary>
    ''' Only suppression and the named selection are copied. ViewChanges is not copied, unlike
    ''' SelectionlessPropertyBase.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim newCopy = DeepCopyDerived()
        newCopy._Suppressed = Me._Suppressed
        'Make deep copy of named selection.
        If NamedSelection IsNot Nothing Then
            ' The copy holds its own selection object. NamedSelectionWasDeleted compares by
            ' reference, so deleting the original selection leaves the copy's reference in place.
            newCopy.NamedSelection = NamedSelection.CopyOfMe
        End If
        Return newCopy
    End Function
    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function
    Public ReadOnly Property NsName As String
        Get
            ' An empty string when the property has no named selection.
            If NamedSelection Is Nothing Then Return ""
            Return NamedSelection.Name
        End Get
    End Property
    Public Overridable Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        ' Is compares references. An equal but separate selection object is not cleared.
        If Me.NamedSelection Is deletedNamedSelection Then
            'Referenced Named Selection was removed - set to nothing.
            Me.NamedSelection = Nothing
        End If

    End Sub
    Public Function SelectionModifiable() As Boolean Implements ISelectionProperty.SelectionModifiable
        ' A non-direct selection is shared, so adding and removing is allowed only with no
        ' selection or a direct one.
        Return (NamedSelection Is Nothing OrElse NamedSelection.IsDirect)
    End Function
    Public Sub AddCurrentToSelection(namedSelections As NamedSelectionCollection) Implements ISelectionProperty.AddCurrentToSelection
        If SelectionModifiable() Then
            'Add to direct named selection if named selection exists.  Otherwise, create a new named selection.
            If Me.NamedSelection IsNot Nothing Then
            namedSelections.AddCurrentToSelection(Me.NamedSelection)
            Else
                'Insert new named selection.
                Me.NamedSelection = namedSelections.CreateFromCurrent("")
                namedSelections.SetDirect(DefaultName, Me.NamedSelection)
            End If
        End If
    End Sub
    Public Sub RemoveCurrentFromSelection(namedSelections As NamedSelectionCollection) Implements ISelectionProperty.RemoveCurrentFromSelection
        'Remove from direct named selection.
        'Remove direct named selection if empty after deleting a node or element.
        If SelectionModifiable() AndAlso Me.NamedSelection IsNot Nothing Then
            ' Removal comes first, so the following check can find the direct selection empty and
            ' delete it.
            namedSelections.RemoveCurrentFromSelection(Me.NamedSelection)
            'Remove named selection if empty.
            NodesOrElementsWereDeleted(namedSelections)
        End If
    End Sub
    Public Function TypeWordPlural() As String Implements ISelectionProperty.TypeWordPlural
        If NamedSelection IsNot Nothing Then
            Return NamedSelection.TypeWordPlural
        Else
            'No type for empty direct named selection.  Assume "items".
            Return "items"
        End If
    End Function

    Public Sub BeingDeleted(namedSelections As NamedSelectionCollection) Implements ISelectionProperty.BeingDeleted
        'Delete named selection if it exists and is direct.
        If NamedSelection IsNot Nothing AndAlso NamedSelection.IsDirect Then
            namedSelections.Delete(NamedSelection)
        End If
    End Sub
    Public Sub NodesOrElementsWereDeleted(namedSelections As NamedSelectionCollection) Implements ISelectionProperty.NodesOrElementsWereDeleted
        'Delete named selection if it is empty.
        If NamedSelection IsNot Nothing AndAlso NamedSelection.IsDirect AndAlso NamedSelection.IsEmpty Then
            'No nodes or elements in named selection.  Delete it and set named selection reference to Nothing.
            namedSelections.Delete(Me.NamedSelection)
            ' Cleared after deletion so later calls see no selection and SelectionModifiable
            ' returns True.
            Me.NamedSelection = Nothing
        End If
    End Sub
    Public Property Suppressed As Boolean Implements ISelectionProperty.Suppressed
        Get
            Return _Suppressed
        End Get
        Set(value As Boolean)
            If _Suppressed <> value Then
                ViewChanges.Manager = True
            End If
            _Suppressed = value
        End Set
    End Property
End Class
