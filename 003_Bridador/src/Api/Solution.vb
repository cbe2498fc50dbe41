Namespace Api
''' <summary>
''' The "solution" object of scripts: read-only queries on the active solution model (its mesh,
''' selections and result values). The same queries on the modeler model are on Application (mw).
''' Every public lower-case method needs a matching _Section field for the API reference.
''' </summary>
Public Class Solution
    Private ReadOnly Common As New CommonApiHelpers(True)

    Friend Sub New()
    End Sub

    Private Shared all_nodes_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared all_nodes_ReturnValue As String = "All node numbers in the solution mesh."
    Public Function all_nodes() As List(Of Integer)
        Return Common.node_ids()
    End Function

    Private Shared all_elements_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared all_elements_ReturnValue As String = "All element numbers in the solution mesh."
    Public Function all_elements() As List(Of Integer)
        Return Common.element_ids()
    End Function

    Private Shared node_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared node_ReturnValue As String = "Position of the node in the solution mesh."
    Public Function node(node_id As Integer) As Vector
        Return Common.node(node_id)
    End Function

    Private Shared nodes_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared nodes_ReturnValue As String = "Node numbers of the element ordered by element node number."
    Public Function nodes(element_id As Integer) As List(Of Integer)
        Return Common.element_node_ids(element_id)
    End Function

    Private Shared face_nodes_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared face_nodes_ReturnValue As String = "Node numbers of the face."
    Public Function face_nodes(face_id As FaceId) As List(Of Integer)
        Return Common.face_node_ids(face_id)
    End Function

    Private Shared selected_nodes_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared selected_nodes_ReturnValue As String = "Node numbers selected in the solution."
    Public Function selected_nodes() As List(Of Integer)
        Return Common.selected_nodes()
    End Function

    Private Shared selected_faces_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared selected_faces_ReturnValue As String = "Faces selected in the solution."
    Public Function selected_faces() As List(Of FaceId)
        Return Common.selected_faces()
    End Function

    Private Shared selected_elements_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared selected_elements_ReturnValue As String = "Element numbers selected in the solution."
    Public Function selected_elements() As List(Of Integer)
        Return Common.selected_elements()
    End Function

    Private Shared element_shape_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared element_shape_ReturnValue As String = "Shape of the element, for example hex8."
    Public Function element_shape(element_id As Integer) As String
        Return Common.element_shape(element_id)
    End Function

    Private Shared node_value_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared node_value_Description As String = "Value of a result at a node, for the active time step or mode, in SI units."
    Private Shared node_value_variable_Parameter As String = "Short name of the result, as in the .liml file, for example displz or vonmises."
    Private Shared node_value_ReturnValue As String = "The value, or None where the result has no value at that node."
    Public Function node_value(variable As String, node_id As Integer) As Double?
        Common.NodeValidity(node_id)
        Return ActiveResults().NodeValueNullable(ResultId(variable), node_id)
    End Function

    Private Shared element_value_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared element_value_Description As String = "Value of a result at a node of an element, for the active time step or mode, in SI units."
    Private Shared element_value_variable_Parameter As String = "Short name of the result, as in the .liml file, for example vonmises."
    Private Shared element_value_local_node_Parameter As String = "Element node number, from 1."
    Private Shared element_value_ReturnValue As String = "The value, or None where the result has no value there."
    Public Function element_value(variable As String, element_id As Integer, local_node As Integer) As Double?
        Common.ElementNodeValidity(element_id, local_node)
        Return ActiveResults().ElementValueNullable(ResultId(variable), element_id, local_node)
    End Function

    Private Shared Function ResultId(variable As String) As FieldVariableType
        Dim id = FieldVariableNames.GetInstance.FieldVariableFromShortName(variable)
        If id = FieldVariableType.None Then Throw New Exception("Result """ & variable & """ does not exist.")
        Return id
    End Function

    Private Shared Function ActiveResults() As SolutionVariableCollection
        Dim model = CommonCode.Project.ActiveSolutionModel
        If model Is Nothing OrElse model.FieldVariableGroup Is Nothing Then Throw New Exception("There is no solution.")
        Return model.FieldVariableGroup.ActiveFieldVariables()
    End Function
End Class
End Namespace
