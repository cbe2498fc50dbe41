' Two single-value solution functions that integrate one field variable over a region of the
' solved model: over element volume, or over face area. Each class turns the field variable's
' quantity into its result quantity with its own ConvertToResultQuantity. The XML-reading
' constructor hands that function to the base class as well. EvaluateNative runs the model's
' volume or surface integral over the same elements or faces that Activate marks as the current
' selection. The shared versions let callers evaluate or find the result quantity without an
' instance.
Imports System.Collections.Generic

Class SolutionVolumeIntegral
    Inherits SolutionSingleValueFunction

    Public Overrides ReadOnly Property DisplayName As String = "Volume integral"
    Protected Overrides ReadOnly Property IconIndex As Integer = 78
    Protected Overrides ReadOnly Property functionId As frmIntegral.FunctionType = frmIntegral.FunctionType.VolumeIntegral

    ''' <summary>
    ''' Shared so the type name can be read without an instance; TypeName returns this same value.
    ''' </summary>
    Public Shared ReadOnly Property TypeNameShared As String = "volumeintegral"
    Protected Overrides ReadOnly Property TypeName As String = TypeNameShared

    Public Sub New(singleValueId As Integer)
        MyBase.New(singleValueId)
    End Sub

    Public Sub New(
            xpiter As System.Xml.XPath.XPathNodeIterator,
            fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles),
            v33Strain As V33StrainConverter.Meaning)
        MyBase.New(xpiter, fieldVarInfo, AddressOf ConvertToResultQuantity, v33Strain)
    End Sub

    ''' <summary>
    ''' Builds an empty object of the same type under the new id; nothing else is set here.
    ''' </summary>
    Protected Overrides Function DeepCopyDerived(newSingleValueId As Integer) As SolutionSingleValueFunction
        Return New SolutionVolumeIntegral(newSingleValueId)
    End Function

    ''' <summary>
    ''' Multiplies the field's quantity by volume, so a field in quantity Q gives a result in Q
    ''' times volume.
    ''' </summary>
    Private Shared Function ConvertToResultQuantity(inputQuantityId As QuantityType) _
            As QuantityType
        Return UnitClass.MultiplyByVolume(inputQuantityId)
    End Function

    Public Shared Function QuantityIdShared(fieldVariableId As FieldVariableType) _
            As QuantityType
        ' With no field variable chosen, the result is Dimensionless and no field-variable lookup
        ' is done.
        If fieldVariableId = FieldVariableType.None Then
            Return QuantityType.Dimensionless
        Else
            Return ConvertToResultQuantity(CommonCode.Project.SolutionObjects.
                PossibleFieldVariableInfo(fieldVariableId).Unit.Quantity)
        End If
    End Function

    Public Overrides Function QuantityId() As QuantityType
        Return QuantityIdShared(FieldVariableId)
    End Function

    ''' <summary>
    ''' Elements come from both the named components and the named selections; the integral's error
    ''' text is passed back through errorMessage.
    ''' </summary>
    Public Shared Function EvaluateNativeShared(
            model As ModelData,
            fieldVariables As SolutionVariableCollection,
            fieldvariableId As FieldVariableType, componentNames As IEnumerable(Of String),
            namedSelectionNames As IEnumerable(Of String),
            ByRef errorMessage As String) As Double?
        Return model.VolumeIntegral(
            Elements(model, componentNames, namedSelectionNames),
            fieldVariables, fieldvariableId, False, errorMessage)
    End Function

    Public Overrides Function EvaluateNative(
            model As ModelData, fieldVariables As SolutionVariableCollection,
            ByRef errorMessage As String) As Double?
        Return EvaluateNativeShared(
            model, fieldVariables, FieldVariableId, ComponentNames, NamedSelectionNames, errorMessage)
    End Function

    ''' <summary>
    ''' The selection is cleared and set to element type before elements are added, so the result
    ''' holds only this integral's elements.
    ''' </summary>
    Public Overrides Sub Activate(model As ModelData)
        model.NamedSelections.ClearCurrent()
        model.NamedSelections.CurrentType(model) = SelectionType.Elements

        For Each elemId As Integer In Elements(model, ComponentNames, NamedSelectionNames)
            model.NamedSelections.CurrentSelectionHasElement(elemId) = True
        Next
    End Sub

End Class

''' <summary>
''' Surface counterpart of the volume integral: faces come from named selections only, and the
''' result quantity is multiplied by area.
''' </summary>
Class SolutionSurfaceNormalIntegral
    Inherits SolutionSingleValueFunction

    Public Overrides ReadOnly Property DisplayName As String = "Surface normal integral"
    Protected Overrides ReadOnly Property IconIndex As Integer = 80
    Protected Overrides ReadOnly Property functionId As frmIntegral.FunctionType = frmIntegral.FunctionType.SurfaceNormalIntegral

    Public Shared ReadOnly Property TypeNameShared As String = "surfacenormalintegral"
    Protected Overrides ReadOnly Property TypeName As String = TypeNameShared

    Public Sub New(singleValueId As Integer)
        MyBase.New(singleValueId)
    End Sub

    Public Sub New(
            xpiter As System.Xml.XPath.XPathNodeIterator,
            fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles),
            v33Strain As V33StrainConverter.Meaning)
        MyBase.New(xpiter, fieldVarInfo, AddressOf ConvertToResultQuantity, v33Strain)
    End Sub

    Protected Overrides Function DeepCopyDerived(newSingleValueId As Integer) As SolutionSingleValueFunction
        Return New SolutionSurfaceNormalIntegral(newSingleValueId)
    End Function

    ''' <summary>
    ''' Multiplies the field's quantity by area instead of volume.
    ''' </summary>
    Private Shared Function ConvertToResultQuantity(inputQuantityId As QuantityType) _
            As QuantityType
        Return UnitClass.MultiplyByArea(inputQuantityId)
    End Function

    Public Shared Function QuantityIdShared(fieldVariableId As FieldVariableType) _
            As QuantityType
        If fieldVariableId = FieldVariableType.None Then
            Return QuantityType.Dimensionless
        Else
            Return ConvertToResultQuantity(CommonCode.Project.SolutionObjects.
                PossibleFieldVariableInfo(fieldVariableId).Unit.Quantity)
        End If
    End Function

    Public Overrides Function QuantityId() As QuantityType
        Return QuantityIdShared(FieldVariableId)
    End Function

    ''' <summary>
    ''' Unlike the volume version, this takes no component names, because faces are found only from
    ''' named selections.
    ''' </summary>
    Public Shared Function EvaluateNativeShared(
            model As ModelData, fieldVariables As SolutionVariableCollection,
            fieldvariableId As FieldVariableType, namedSelectionNames As IEnumerable(Of String),
            ByRef errorMessage As String) As Double?
        Return model.SurfaceIntegral(
            Faces(model, namedSelectionNames), fieldVariables, fieldvariableId, True, errorMessage)
    End Function

    Public Overrides Function EvaluateNative(
            model As ModelData, fieldVariables As SolutionVariableCollection,
            ByRef errorMessage As String) As Double?
        Return EvaluateNativeShared(
            model, fieldVariables, FieldVariableId, NamedSelectionNames, errorMessage)
    End Function

    ''' <summary>
    ''' Switches the current selection to face type before marking each face, so the selection
    ''' matches the faces that are integrated.
    ''' </summary>
    Public Overrides Sub Activate(model As ModelData)
        model.NamedSelections.ClearCurrent()
        model.NamedSelections.CurrentType(model) = SelectionType.Faces

        For Each fc As AFace In Faces(model, NamedSelectionNames)
            model.NamedSelections.CurrentSelectionHasFace(fc) = True
        Next
    End Sub

End Class
