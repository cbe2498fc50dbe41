''' <summary>
''' Gives a base to properties that use no named selection. Every selection-related
''' ISelectionProperty member here does nothing or returns a fixed value. Derived classes supply the
''' default name, uniqueness, file writing, unit handling and a copy of themselves. DeepCopy builds
''' on DeepCopyDerived and then copies the state this base owns.
''' </summary>
Friend MustInherit Class SelectionlessPropertyBase
    Implements ISelectionProperty

    ''' <summary>
    ''' Must return a new instance of the derived type; DeepCopy then fills in the suppressed flag
    ''' and the view flags on that instance.
    ''' </summary>
    Public MustOverride Function DeepCopyDerived() As SelectionlessPropertyBase
    ''' <summary>
    ''' The Suppressed setter raises Manager only when the value actually changes.
    ''' </summary>
    Protected ViewChanges As ViewNotificationType
    Protected _Suppressed As Boolean
    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

    Public MustOverride ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
    Public MustOverride Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
    Public MustOverride Sub WriteLimlFile(Writer As Xml.XmlWriter, fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
    Public MustOverride Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean) Implements ISelectionProperty.ChangeUnits
    Public MustOverride Sub UpdateUnitSystem(system As UnitSystem) Implements ISelectionProperty.UpdateUnitSystem
#Region "ISelectionProperty implementation"


    Protected Sub New()
    End Sub
    Public Sub AddCurrentToSelection(namedSelections As NamedSelectionCollection) Implements ISelectionProperty.AddCurrentToSelection
        'No selection.
    End Sub
    Public Overridable Sub ApplyConstraints(model As ModelData, equations As ILoadable) Implements ISelectionProperty.ApplyConstraints
        'Nothing to apply.
    End Sub
    Public Overridable Sub ApplyLoads(model As ModelData, equations As ILoadable, loadCaseId As Integer, nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
        'Nothing to apply.
    End Sub
    Public Sub BeingDeleted(namedSelections As NamedSelectionCollection) Implements ISelectionProperty.BeingDeleted
        'Do nothing.  Doesn't reference a named selection.
    End Sub
    ''' <summary>
    ''' Always False, so these properties never add loads to a written file.
    ''' </summary>
    Public ReadOnly Property CanWriteLimlLoads As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' ViewChanges is a structure, so assigning it copies the flags; later changes to either object
    ''' do not affect the other.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim newCopy = DeepCopyDerived()
        newCopy._Suppressed = Me._Suppressed
        newCopy.ViewChanges = Me.ViewChanges
        Return newCopy
    End Function
    Public Sub NamedSelectionWasDeleted(deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        'Nothing to delete.
    End Sub
    Public Sub NodesOrElementsWereDeleted(namedSelections As NamedSelectionCollection) Implements ISelectionProperty.NodesOrElementsWereDeleted
        'No selection.
    End Sub
    Public Sub RemoveCurrentFromSelection(namedSelections As NamedSelectionCollection) Implements ISelectionProperty.RemoveCurrentFromSelection
        'No selection.
    End Sub
    ''' <summary>
    ''' Always False, so callers never treat the selection as editable.
    ''' </summary>
    Public Function SelectionModifiable() As Boolean Implements ISelectionProperty.SelectionModifiable
        Return False
    End Function
    ''' <summary>
    ''' Setting the same value again leaves any flag that is already raised unchanged.
    ''' </summary>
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
    ''' <summary>
    ''' Returns an empty string, since there are no selected items to name.
    ''' </summary>
    Public Function TypeWordPlural() As String Implements ISelectionProperty.TypeWordPlural
        Return ""
    End Function
#End Region

End Class
