''' <summary>
''' Pairs one field variable id with a name, and the macro's output is that single variable under
''' that name. It reports no dependencies for any solver, accepts all element types and every
''' analysis type, returns False from IsUnique and writes nothing in WriteLimlFile. The shared
''' IncludesFieldVariable check delegates to FieldVariableNames.IsUserDefined.
''' </summary>
Friend Class FieldMacroUserDefined
    Inherits FieldMacroBase

    Private ReadOnly m_FieldVariableId As FieldVariableType
    Private ReadOnly m_Name As String

    Public Sub New(fieldVariableId As FieldVariableType, name As String)
        m_FieldVariableId = fieldVariableId
        m_Name = name
    End Sub

    Public Overrides Function DeepCopyDerived() As FieldMacroBase
        ' Rebuilds from the same id and name, so the copy reports the same macro name and
        ' variable.
        Return New FieldMacroUserDefined(m_FieldVariableId, m_Name)
    End Function

    Public Overrides Function MacroNameForFile() As String
        Return m_Name
    End Function

    Public Overrides Function IncludedFieldVariables() As IList(Of FieldVariableType)
        ' A one-element array satisfies IList but is fixed-size, so calling Add on the result
        ' throws.
        Return {m_FieldVariableId}
    End Function

    Public Shared Function IncludesFieldVariable(fieldVariableId As FieldVariableType) As Boolean
        Return FieldVariableNames.IsUserDefined(fieldVariableId)
    End Function

    Public Overrides Function IsUnique() As Boolean
        Return False
    End Function

    Public Overrides Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
    End Sub

    Public Overrides ReadOnly Property MacroId As FieldVariableType
        Get
            Return m_FieldVariableId
        End Get
    End Property

    Public Overrides Function Dependencies(solver As SolverType) As IList(Of FieldVariableType)
        ' A new empty list on each call, so a caller that changes it affects no later call.
        Return New List(Of FieldVariableType)
    End Function

    Public Overrides Function ValidElementTypes(Solver As SolverType) As ElementType
        Return ElementType.All
    End Function

    Public Overrides Function ValidityAnalysisType(analysisType As AnalysisTypeType, solver As SolverType) As Boolean
        Return True
    End Function

    Public Overrides Function UnitQuantity() As QuantityType
        Return QuantityType.Multiple
    End Function

End Class
