''' <summary>
''' Evaluates the volume mean of a field variable over a set of elements, chosen from component
''' names and named selection names. The evaluation passes those elements to the model's volume
''' integral. Its result keeps the quantity of the input field variable, or is dimensionless when no
''' field variable is set. Activate places the same element set into the model's current element
''' selection, so the highlighted elements match what is averaged.
''' </summary>
Friend Class SolutionMean
    Inherits SolutionSingleValueFunction
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return _DisplayName
        End Get
    End Property
    Private ReadOnly _DisplayName As String = "Volume mean"
    Protected Overrides ReadOnly Property IconIndex As Integer
        Get
            Return 77
        End Get
    End Property
    Protected Overrides ReadOnly Property functionId As frmIntegral.FunctionType
        Get
            Return frmIntegral.FunctionType.Mean
        End Get
    End Property
    Public Shared ReadOnly Property TypeNameShared As String = "volumemean"
    Public Sub New(singleValueId As Integer)
        MyBase.New(singleValueId)
    End Sub
    Public Sub New(xpiter As Xml.XPath.XPathNodeIterator, fieldVarInfo As Dictionary(Of FieldVariableType, FieldVariableTitles), v33Strain As V33StrainConverter.Meaning)
        MyBase.New(xpiter, fieldVarInfo, AddressOf ConvertToResultQuantity, v33Strain)
    End Sub
    Protected Overrides Function DeepCopyDerived(newSingleValueId As Integer) As SolutionSingleValueFunction
        Return New SolutionMean(newSingleValueId)
    End Function
    ''' <summary>
    ''' A mean has the same quantity as its input, so the quantity is returned unchanged. For
    ''' example, a stress field gives a stress result.
    ''' </summary>
    Private Shared Function ConvertToResultQuantity(inputQuantityId As QuantityType) As QuantityType
        Return inputQuantityId
    End Function
    Public Overloads Shared Function QuantityIdShared(fieldVariableId As FieldVariableType) As QuantityType
        ' FieldVariableType.None is handled before the lookup in the project's field variable
        ' info.
        If fieldVariableId = FieldVariableType.None Then
            Return QuantityType.Dimensionless
        End If
        Return ConvertToResultQuantity(CommonCode.Project.SolutionObjects.PossibleFieldVariableInfo.Item(fieldVariableId).Unit.Quantity)
    End Function
    Public Overrides Function QuantityId() As QuantityType
        Return QuantityIdShared(FieldVariableId)
    End Function

    Public Overloads Shared Function EvaluateNativeShared(model As ModelData, fieldVariables As SolutionVariableCollection, fieldvariableId As FieldVariableType, componentNames As IEnumerable(Of String), namedSelectionNames As IEnumerable(Of String), ByRef errorMessage As String) As Double?
        Dim selectedElements As IEnumerable(Of Integer) = Elements(model, componentNames, namedSelectionNames)
        Return model.VolumeIntegral(selectedElements, fieldVariables, fieldvariableId, True, errorMessage)
    End Function

    Public Overloads Overrides Sub Activate(model As ModelData)
        model.NamedSelections.ClearCurrent() 'Must be called before setting the type.
        model.NamedSelections.CurrentType(model) = SelectionType.Elements
        ' Uses the same Elements call as EvaluateNativeShared, so the selection shown equals the
        ' elements that are averaged.
        For Each eltid As Integer In Elements(model, ComponentNames, NamedSelectionNames)
            model.NamedSelections.CurrentSelectionHasElement(eltid) = True
        Next
    End Sub

    Public Overrides Function EvaluateNative(model As ModelData, fieldVariables As SolutionVariableCollection, ByRef errorMessage As String) As Double?
        Return EvaluateNativeShared(model, fieldVariables, FieldVariableId, ComponentNames, NamedSelectionNames, errorMessage)
    End Function

    Protected Overrides ReadOnly Property TypeName As String
        Get
            Return TypeNameShared
        End Get
    End Property
End Class
