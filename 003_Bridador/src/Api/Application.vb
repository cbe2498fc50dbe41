' Gives scripts one object through which they read and edit the open project: mesh nodes and
' elements, components, materials, loads, named selections, configurations, files and the display.
' Read methods mostly pass straight through to one CommonApiHelpers instance. Edit methods first
' check every id with Common's validity helpers, then change Project.ModelerModel, and end with
' Common.InvalidatePoses so the helper learns that the model has changed. Each public method is
' paired with private shared fields named after it with a suffix such as _Section, _Description,
' _Parameter, _ReturnValue or _ObjectType, and the XML summaries pull those strings in with
' @re{...}. Several parameters arrive as IronPython objects or untyped values and are converted
' here before they reach the model.
Namespace Api
''' <summary>
''' Instances hold no model data of their own; every query or change goes to the global Project and
''' frmMain, or through Common.
''' </summary>
Public Class Application
    ''' <summary>
    ''' Helper used by nearly every member for lookups, id checks, vector and unit conversion, and
    ''' the InvalidatePoses notification. It is built here with False and, being ReadOnly, is never
    ''' replaced, so all calls on one instance reach the same helper.
    ''' </summary>
    Private ReadOnly Common As New CommonApiHelpers(False)
    ''' <summary>
    ''' Friend, so scripts get an instance built inside the application rather than making one
    ''' themselves. The unattended flag is fixed for the object's lifetime, and message is the only
    ''' member that reads it.
    ''' </summary>
    Friend Sub New(unattended As Boolean)
        Me.Unattended = unattended
    End Sub
    Private ReadOnly Unattended As Boolean
    ''' <summary>
    ''' <para>@re{all_nodes_ReturnValue}</para>
    ''' </summary>
    Private Shared all_nodes_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared all_nodes_ReturnValue As String = "All node numbers in the mesh."
    ''' <summary>
    ''' Pure pass-through; the order and contents of the list are decided by Common.node_ids.
    ''' </summary>
    Public Function all_nodes() As List(Of Integer)
        Return Common.node_ids()
    End Function

    ''' <summary>
    ''' <para>@re{all_elements_ReturnValue}</para>
    ''' </summary>
    Private Shared all_elements_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared all_elements_ReturnValue As String = "All element numbers in the mesh."
    Public Function all_elements() As List(Of Integer)
        Return Common.element_ids()
    End Function

    ''' <summary>
    ''' <para>@re{node_ReturnValue}</para>
    ''' </summary>
    Private Shared node_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared node_ReturnValue As String = "Position of the node."
    ''' <summary>
    ''' node, nodes and the other read methods hand the id to Common as given. Unlike the edit
    ''' methods further down, this class adds no NodeValidity or ElementValidity call before
    ''' delegating.
    ''' </summary>
    Public Function node(node_id As Integer) As Vector
        Return Common.node(node_id)
    End Function
    ''' <summary>
    ''' <para>@re{nodes_ReturnValue}</para>
    ''' </summary>
    Private Shared nodes_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared nodes_ReturnValue As String = "Node numbers of the element ordered by element node number."
    Public Function nodes(element_id As Integer) As List(Of Integer)
        Return Common.element_node_ids(element_id)
    End Function
    ''' <summary>
    ''' <para>@re{face_nodes_ReturnValue}</para>
    ''' </summary>
    Private Shared face_nodes_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared face_nodes_ReturnValue As String = "Node numbers of the face."
    ''' <summary>
    ''' The FaceId is forwarded unchanged here, whereas the edit methods turn the same type into an
    ''' AFace through Common.FaceValidity.
    ''' </summary>
    Public Function face_nodes(face_id As FaceId) As List(Of Integer)
        Return Common.face_node_ids(face_id)
    End Function
    ''' <summary>
    ''' <para>@re{selected_nodes_ReturnValue}</para>
    ''' </summary>
    Private Shared selected_nodes_Section As DocGenerator.Section = DocGenerator.Section.Edit
    Private Shared selected_nodes_ReturnValue As String = "Node numbers of the currently selected nodes. If they were selected by mouse picking, the order will be the same as the order they were selected in."
    ''' <summary>
    ''' The three selected_* methods read the interactive selection, not the named selections; the
    ''' mouse-pick ordering described in their return strings comes from Common.
    ''' </summary>
    Public Function selected_nodes() As List(Of Integer)
        Return Common.selected_nodes()
    End Function
    ''' <summary>
    ''' <para>@re{selected_faces_ReturnValue}</para>
    ''' </summary>
    Private Shared selected_faces_Section As DocGenerator.Section = DocGenerator.Section.Edit
    Private Shared selected_faces_ReturnValue As String = "Identifiers of the currently selected faces. If they were selected by mouse picking, the order will be the same as the order they were selected in."
    Public Function selected_faces() As List(Of FaceId)
        Return Common.selected_faces()
    End Function
    ''' <summary>
    ''' <para>@re{selected_elements_ReturnValue}</para>
    ''' </summary>
    Private Shared selected_elements_Section As DocGenerator.Section = DocGenerator.Section.Edit
    Private Shared selected_elements_ReturnValue As String = "Element numbers of the currently selected elements. If they were selected by mouse picking, the order will be the same as the order they were selected in."
    Public Function selected_elements() As List(Of Integer)
        Return Common.selected_elements()
    End Function

    ''' <summary>
    ''' <para>@re{volume_ReturnValue}</para>
    ''' </summary>
    Private Shared volume_Section As DocGenerator.Section = DocGenerator.Section.Tools
    Private Shared volume_ReturnValue As String = "Volume of the specified element."
    ''' <summary>
    ''' volume, surface_area, mass and centroid are computed entirely inside Common; this class
    ''' passes the id or FaceId through without checking it.
    ''' </summary>
    Public Function volume(element_id As Integer) As Double
        Return Common.volume(element_id)
    End Function
    ''' <summary>
    ''' <para>@re{surface_area_ReturnValue}</para>
    ''' </summary>
    Private Shared surface_area_Section As DocGenerator.Section = DocGenerator.Section.Tools
    Private Shared surface_area_ReturnValue As String = "Area of the specified element face."
    Public Function surface_area(face_id As FaceId) As Double
        Return Common.surface_area(face_id)
    End Function
    ''' <summary>
    ''' <para>@re{mass_ReturnValue}</para>
    ''' </summary>
    Private Shared mass_Section As DocGenerator.Section = DocGenerator.Section.Tools
    Private Shared mass_ReturnValue As String = "Mass of the specified element."
    Public Function mass(element_id As Integer) As Double
        Return Common.mass(element_id)
    End Function
    ''' <summary>
    ''' <para>@re{centroid_ReturnValue}</para>
    ''' </summary>
    Private Shared centroid_Section As DocGenerator.Section = DocGenerator.Section.Tools
    Private Shared centroid_ReturnValue As String = "Position of the centroid of the specified element."
    Public Function centroid(element_id As Integer) As Vector
        Return Common.centroid(element_id)
    End Function
    ''' <summary>
    ''' <para>@re{material_property_ReturnValue}</para>
    ''' </summary>
    Private Shared material_property_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared material_property_material_Parameter As String = "Name of the material."
    Private Shared material_property_property_Parameter As String = "Name of the material property. For most material properties, this is the same as the property's attribute name in the child element of the <mat> element in the .liml file. For composite ply data, this is the attribute name in the ""ply"" element, for plastic hardening curve data, this is ""hardeningcurve"", for CCX custom material definition, this is ""materialdefinition"", and for OpenRadioss custom material field contents, this is""fieldcontents""."
    Private Shared material_property_ply_id_Parameter As String = "Number of the ply (1 to number of plies) for composite ply properties or None if it's not a composite ply property."
    Private Shared material_property_ReturnValue As String = "The value of the material property. For tabular data such as temperature dependent properties, this is a List of rows of the table."
    Private Shared material_property_ObjectType As String = "float or List[List[float]] or str or None"
    ''' <summary>
    ''' ply_id is a nullable Integer, so a Python None arrives as Nothing and selects a non-ply
    ''' property. The result is typed Object because, as material_property_ObjectType lists, it may
    ''' be a number, a table, a string or None.
    ''' </summary>
    Public Function material_property(material As String, [property] As String, Optional ply_id As Integer? = Nothing) As Object
        Return Common.material_property(material, [property], ply_id)
    End Function
    ''' <summary>
    ''' <para>@re{material_type_ReturnValue}</para>
    ''' </summary>
    Private Shared material_type_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared material_type_material_Parameter As String = "Name of the material."
    ''' <summary>
    ''' Built from the same MaterialProperties group-name constants that set_material_type switches
    ''' on, so the documented choices follow any change to those constants.
    ''' </summary>
    Private Shared material_type_group_Parameter As String = "Name of the material group. One of: """ & MaterialProperties.GroupNameGeometric & """, """ & MaterialProperties.GroupNameMechanical & """, """ & MaterialProperties.GroupNameDensity & """, """ & MaterialProperties.GroupNamePlastic & """, """ & MaterialProperties.GroupNameThermal & """, """ & MaterialProperties.GroupNameEM & """, """ & MaterialProperties.GroupNameFailure & """, """ & MaterialProperties.GroupNamePiezoelectric & """, """ & MaterialProperties.GroupNameCcx & """." & """" & MaterialProperties.GroupNameRadioss & """."
    Private Shared material_type_ReturnValue As String = "The material's type name in the specified group."
    Public Function material_type(material As String, group As String) As String
        Return Common.material_type(material, group)
    End Function
    ''' <summary>
    ''' <para>@re{material_ReturnValue}</para>
    ''' </summary>
    Private Shared material_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared material_component_Parameter As String = "Name of the component."
    Private Shared material_ReturnValue As String = "Name of the material assigned to the specified component or None if there is none."
    Private Shared material_ObjectType As String = "str or None"
    ''' <summary>
    ''' Returns Object rather than String so that a component without a material can come back to
    ''' the script as None.
    ''' </summary>
    Public Function material(component As String) As Object
        Return Common.material(component)
    End Function
    ''' <summary>
    ''' <para>@re{element_component_ReturnValue}</para>
    ''' </summary>
    Private Shared element_component_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared element_component_ReturnValue As String = "Name of the component that the element belongs to."
    Public Function element_component(element_id As Integer) As String
        Return Common.element_component(element_id)
    End Function
    ''' <summary>
    ''' <para>@re{component_elements_ReturnValue}</para>
    ''' </summary>
    Private Shared component_elements_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared component_elements_component_Parameter As String = "Name of the component."
    Private Shared component_elements_ReturnValue As String = "Element numbers of the elements that belong to the component."
    Public Function component_elements(component As String) As List(Of Integer)
        Return Common.component_elements(component)
    End Function
    ''' <summary>
    ''' <para>@re{components_ReturnValue}</para>
    ''' </summary>
    Private Shared components_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared components_ReturnValue As String = "Names of the components."
    Public Function components() As List(Of String)
        Return Common.components()
    End Function
    ''' <summary>
    ''' <para>@re{named_selections_ReturnValue}</para>
    ''' </summary>
    Private Shared named_selections_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Private Shared named_selections_ReturnValue As String = "Names of the named selections."
    Public Function named_selections() As List(Of String)
        Return Common.named_selections()
    End Function
    ''' <summary>
    ''' <para>@re{named_selection_ReturnValue}</para>
    ''' </summary>
    Private Shared named_selection_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Private Shared named_selection_ReturnValue As String = "Node numbers, element numbers, or face identifiers in the named selection."
    Private Shared named_selection_ObjectType As String = "List[int] or List[FaceId]"
    ''' <summary>
    ''' Typed Object because the element type of the returned list depends on whether the selection
    ''' holds nodes, elements or faces.
    ''' </summary>
    Public Function named_selection(name As String) As Object
        Return Common.named_selection(name)
    End Function
    ''' <summary>
    ''' <para>@re{element_shape_ReturnValue}</para>
    ''' </summary>
    Private Shared element_shape_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared element_shape_ReturnValue As String = "Shape. One of ""line2"", ""line3"", ""tri3"", ""tri6"", ""quad4"", ""quad8"", ""tet4"", ""tet10"", ""pyr5"", ""pyr13"", ""wedge6"", ""wedge15"", ""hex8"", ""hex20""."
    Public Function element_shape(element_id As Integer) As String
        Return Common.element_shape(element_id)
    End Function
    ''' <summary>
    ''' <para>@re{display_Description}</para>
    ''' </summary>
    Private Shared display_Section As DocGenerator.Section = DocGenerator.Section.View
    Private Shared display_Description As String = "Refreshes the display, showing changes since the previous refresh."
    Public Sub display()
        ' Changes made by the edit methods are not drawn until this runs, and set_model_active and
        ' set_solution_active also wait for it to show their effect.
        WindowView.RefreshAll(False, True, Nothing, True)
    End Sub

    ''' <summary>
    ''' <para>@re{solve_Description}</para>
    ''' </summary>
    Private Shared solve_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared solve_Description As String = "Solves the active configuration. The solver runs synchronously, making the application unresponsive until it's finished and shows no progress information."
    Public Sub solve()
        ' The global AutoCloseSolver flag is saved and forced to True for the duration of the
        ' scripted solve. Whatever value was set before is restored in Finally, even when
        ' frmMain.Solve throws.
        Dim a As Boolean = AutoCloseSolver
        AutoCloseSolver = True
        Try
            frmMain.Solve(True)
            ' Reached only when Solve returns normally; an exception skips it and propagates to
            ' the script after the flag has been restored.
            Common.InvalidatePoses()
        Finally
            AutoCloseSolver = a
        End Try
    End Sub

    ''' <summary>
    ''' <para>@re{set_active_configuration_Description}</para>
    ''' </summary>
    Private Shared set_active_configuration_Section As DocGenerator.Section = DocGenerator.Section.View
    Private Shared set_active_configuration_Description As String = "Changes the active configuration."
    Public Sub set_active_configuration(name As String)
        ' GetByName returns Nothing for an unknown name. That case becomes a script-visible
        ' exception rather than silently keeping the current configuration.
        Dim c As ConfigurationClass = Project.Configurations.GetByName(name)
        If c IsNot Nothing Then
            ' Re-activating the configuration that is already active is skipped, but the helper is
            ' invalidated in both cases.
            If c IsNot Project.Configurations.ActiveConfiguration Then
                Project.Configurations.SetActiveConfiguration(c)
            End If
            Common.InvalidatePoses()
        Else
            Throw New Exception("Configuration """ & name & """ does not exist.")
        End If
    End Sub

    ''' <summary>
    ''' <para>@re{set_model_active_Description}</para>
    ''' </summary>
    Private Shared set_model_active_Section As DocGenerator.Section = DocGenerator.Section.View
    Private Shared set_model_active_Description As String = "Makes the modeler model active so it will appear the next time the display is updated."
    Public Sub set_model_active()
        ' Only the flag changes here; nothing is redrawn until display is called.
        Project.PostProActive = False
        Common.InvalidatePoses()
    End Sub
    ''' <summary>
    ''' <para>@re{set_solution_active_Description}</para>
    ''' </summary>
    Private Shared set_solution_active_Section As DocGenerator.Section = DocGenerator.Section.Solution
    Private Shared set_solution_active_Description As String = "Makes the solution active so it will appear the next time the display is updated."
    Public Sub set_solution_active()
        Project.PostProActive = True
        Common.InvalidatePoses()
    End Sub
    ''' <summary>
    ''' <para>@re{message_Description}</para>
    ''' </summary>
    Private Shared message_Section As DocGenerator.Section = DocGenerator.Section.Extra
    Private Shared message_Description As String = "Displays a message in a pop-up box and waits until the user closes it."
    Public Sub message(message As String)
        ' With unattended set, the call returns at once and the text is discarded. Otherwise
        ' MsgBox blocks until the box is closed.
        If Not Unattended Then
            MsgBox(message,, "message")
        End If
    End Sub
    ''' <summary>
    ''' <para>@re{input_Description}</para>
    ''' </summary>
    Private Shared input_Section As DocGenerator.Section = DocGenerator.Section.Extra
    Private Shared input_Description As String = "Displays a pop-up box with a text field and waits until the user closes it."
    Private Shared input_ReturnValue As String = "The text that the user entered."
    Public Function input(prompt As String) As String
        ' InputBox returns an empty string when the user cancels, so a script cannot tell a cancel
        ' from an empty entry.
        Return InputBox(prompt)
    End Function

    ''' <summary>
    ''' <para>@re{save_Description}</para>
    ''' </summary>
    Private Shared save_Section As DocGenerator.Section = DocGenerator.Section.File
    Private Shared save_Description As String = "Saves the model to the same file it was opened from or last saved to."
    Public Sub save()
        ' Delegates to save_as with the project's remembered file name; when that name is Nothing,
        ' save_as throws Invalid path.
        save_as(Project.FileNameForSaving)
    End Sub
    ''' <summary>
    ''' <para>@re{save_as_Description}</para>
    ''' </summary>
    Private Shared save_as_Section As DocGenerator.Section = DocGenerator.Section.File
    Private Shared save_as_Description As String = "Saves the model a specified file."
    Public Sub save_as(path As String)
        If path Is Nothing Then Throw New Exception("Invalid path")
        ' A new SlowThreadBgw is created for each call and handed to SaveToFile; the four Boolean
        ' flags are fixed for scripted saves.
        Project.SaveToFile(path, False, False, False, True, New SlowThreadBgw())
    End Sub

    ''' <summary>
    ''' <para>@re{open_Description}</para>
    ''' <para>@re{open_unit_Parameter}</para>
    ''' </summary>
    Private Shared open_Section As DocGenerator.Section = DocGenerator.Section.File
    Private Shared open_Description As String = "Opens a file. All file types that Bridador can open are supported except scripts (.py extension)."
    Private Shared open_unit_Parameter As String = "Length unit for node coordinates in dimensionless file types."
    Public Sub open(path As String, Optional unit As String = Nothing)
        If path Is Nothing Then Throw New Exception("Invalid path")
        ' Any running solve is stopped and the project reset before loading, so the previous
        ' project is gone even if the file cannot be opened.
        frmMain.StopSolver()
        ResetProjectToDefault()
        ' unit may be Nothing; Common.LengthUnitSystem turns the optional name into the unit
        ' system applied to files whose coordinates carry no unit.
        Dim p As ProjectClass = OpenAFile(path, False, True, Common.LengthUnitSystem(unit), False, True)
        ' If OpenAFile returns Nothing, the reset default project stays in place. NewProject and
        ' invalidation still run, so the main window and the helper match whichever project is
        ' current afterwards.
        If p IsNot Nothing Then
            Project = p
        End If
        frmMain.NewProject()
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{import_file_Description}</para>
    ''' <para>@re{import_file_unit_Parameter}</para>
    ''' </summary>
    Private Shared import_file_Section As DocGenerator.Section = DocGenerator.Section.File
    Private Shared import_file_Description As String = "Imports a file, merging its contents into what is already open. Solution data and tables are excluded. All file types that Bridador can import are supported except scripts (.py extension)."
    Private Shared import_file_unit_Parameter As String = "Length unit for node coordinates in dimensionless file types."
    Public Sub import_file(path As String, Optional unit As String = Nothing)
        If path Is Nothing Then Throw New Exception("Invalid path")
        ' The file is read into a temporary ProjectClass, which the Using block disposes once its
        ' contents have been merged. VB's Using skips Dispose when OpenAFile returned Nothing, and
        ' in that case the current project is left as it was.
        Using p As ProjectClass = OpenAFile(path, False, True, Common.LengthUnitSystem(unit), False, True)
            If p IsNot Nothing Then
                Project.MergeFrom(p)
            End If
        End Using
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{file_name_ReturnValue}</para>
    ''' </summary>
    Private Shared file_name_Section As DocGenerator.Section = DocGenerator.Section.File
    Private Shared file_name_ReturnValue As String = "The absolute path and file name of the currently open .liml file."
    Public Function file_name() As String
        ' The stored name may be Nothing or empty; both come back as Nothing, so scripts only need
        ' to test for None.
        If String.IsNullOrEmpty(Project.FileNameForSaving) Then
            Return Nothing
        Else
            Return Project.FileNameForSaving
        End If
    End Function

    ''' <summary>
    ''' <para>@re{liml_text_Description}</para>
    ''' <para>@re{liml_text_solution_Parameter}</para>
    ''' <para>@re{liml_text_ReturnValue}</para>
    ''' </summary>
    Private Shared liml_text_Section As DocGenerator.Section = DocGenerator.Section.File
    Private Shared liml_text_Description As String = "Gets the contents that saving the model as a .liml file would write. Uses LF line endings."
    Private Shared liml_text_solution_Parameter As String = "Include any solutions."
    Private Shared liml_text_ReturnValue As String = "The .liml file contents."
    Public Function liml_text(Optional solution As Boolean = True) As String
        ' The licence check is given the largest node count the text would contain: the modeler
        ' mesh, plus each configuration's solution mesh when solutions are included. For example,
        ' 1200 modeler nodes and solutions of 1500 and 900 nodes give n = 1500; with solution
        ' False, n stays 1200.
        Dim n As Integer = Project.ModelerModel.NumNodes
        If solution Then
            For Each c As ConfigurationClass In Project.Configurations.Configurations
                n = Math.Max(n, c.SolutionModel.NumNodes)
            Next
        End If
        Dim s As String = Nothing
        ' s receives the refusal text from SaveSolveOrScriptAllowed, and it is thrown unchanged,
        ' so the script sees exactly the message the check produced.
        If Not (New ALicense).SaveSolveOrScriptAllowed(n, s) Then
            Throw New Exception(s)
        End If
        Return Project.LimlText(solution)
    End Function

    ''' <summary>
    ''' <para>@re{version_ReturnValue}</para>
    ''' </summary>
    Private Shared version_Section As DocGenerator.Section = DocGenerator.Section.Help
    Private Shared version_ReturnValue As String = "The major version number of this instance of Bridador."
    Public Function version() As Integer
        ' A literal rather than a value read from assembly metadata; it changes only when this
        ' line is edited.
        Return 37
    End Function

    ''' <summary>
    ''' <para>@re{set_element_component_Description}</para>
    ''' <para>@re{set_element_component_component_Parameter}</para>
    ''' </summary>
    Private Shared set_element_component_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared set_element_component_Description As String = "Assigns an element to a component."
    Private Shared set_element_component_component_Parameter As String = "Name of the component."
    Public Sub set_element_component(element_id As Integer, component As String)
        ' The element is checked before the component is looked up, so a bad element id is
        ' reported even when the component name is also wrong. The element stores the id that
        ' GetComponentId resolves, not the name.
        Common.ElementValidity(element_id)
        Dim cid As Integer = Common.GetComponentId(component)
        Project.ModelerModel.Element(element_id).ComponentId = cid
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{new_component_ReturnValue}</para>
    ''' </summary>
    Private Shared new_component_Description As String = "Creates a new component."
    Private Shared new_component_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared new_component_name_Parameter As String = "Preferred name for the new component. If it already exists or contains invalid characters, it will be modified. Set this to None for an automatically generated name."
    Private Shared new_component_ReturnValue As String = "The name of the component that was created. This might be different from the preferred name."
    Private Shared new_component_ObjectType As String = "str or None"
    Public Function new_component(Optional name As Object = Nothing) As String
        ' A missing name becomes an empty string before Components.Add. The component's actual
        ' name is then read back by id, because Add may alter or generate it, and that name is
        ' what the caller receives.
        name = If(name, "")
        Dim id As Integer = Project.ModelerModel.Components.Add(CStr(name))
        Dim n As String = Project.ModelerModel.Components.Item(id).Name
        Common.InvalidatePoses()
        Return n
    End Function

    ''' <summary>
    ''' <para>@re{delete_component_Description}</para>
    ''' <para>@re{delete_component_name_Parameter}</para>
    ''' </summary>
    Private Shared delete_component_Description As String = "Deletes a component."
    Private Shared delete_component_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared delete_component_name_Parameter As String = "Name of the component."
    Public Sub delete_component(name As String)
        ' GetIdByName returns -1 for an unknown name, which is ignored, so deleting a missing
        ' component changes nothing apart from the invalidation.
        Dim id As Integer = Project.ModelerModel.Components.GetIdByName(name)
        If id <> -1 Then
            Project.ModelerModel.DeleteComponent(id)
        End If
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{set_node_x_Description}</para>
    ''' </summary>
    Private Shared set_node_x_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared set_node_x_Description As String = "Sets the X coordinate of a node."
    Public Sub set_node_x(node_id As Integer, value As Double)
        ' set_node_x, set_node_y and set_node_z each check the node and then write one coordinate
        ' into the mesh, indexed by node number. Moving a node along all three axes therefore
        ' takes three calls and three invalidations.
        Common.NodeValidity(node_id)
        Project.ModelerModel.Mesh.X(node_id) = value
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{set_node_y_Description}</para>
    ''' </summary>
    Private Shared set_node_y_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared set_node_y_Description As String = "Sets the Y coordinate of a node."
    Public Sub set_node_y(node_id As Integer, value As Double)
        Common.NodeValidity(node_id)
        Project.ModelerModel.Mesh.Y(node_id) = value
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{set_node_z_Description}</para>
    ''' </summary>
    Private Shared set_node_z_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared set_node_z_Description As String = "Sets the Z coordinate of a node."
    Public Sub set_node_z(node_id As Integer, value As Double)
        Common.NodeValidity(node_id)
        Project.ModelerModel.Mesh.Z(node_id) = value
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{new_node_Description}</para>
    ''' <para>@re{new_node_ReturnValue}</para>
    ''' </summary>
    Private Shared new_node_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared new_node_Description As String = "Creates a new node."
    Private Shared new_node_ReturnValue As String = "The node number of the newly created node."
    Public Function new_node(position As Vector) As Integer
        ' Invalidation is issued before AddNode rather than after. The script Vector is converted
        ' to the model's vector type by Common, and the number returned is the one AddNode
        ' assigns.
        Common.InvalidatePoses()
        Return Project.ModelerModel.AddNode(Common.VectorToVectorDouble(position))
    End Function

    ''' <summary>
    ''' <para>@re{new_element_Description}</para>
    ''' <para>@re{new_element_shape_Parameter}</para>
    ''' <para>@re{new_element_ReturnValue}</para>
    ''' </summary>
    Private Shared new_element_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared new_element_Description As String = "Creates a new element."
    Private Shared new_element_shape_Parameter As String = "Shape. One of ""line2"", ""line3"", ""tri3"", ""tri6"", ""quad4"", ""quad8"", ""tet4"", ""tet10"", ""pyr5"", ""pyr13"", ""wedge6"", ""wedge15"", ""hex8"", ""hex20""."
    Private Shared new_element_ReturnValue As String = "The element number of the newly created element."
    Public Function new_element(shape As String, node_ids As IList(Of Integer), Optional component As String = Nothing) As Integer
        ' Every node id is validated before the shape name is looked up, so an unknown node is
        ' reported ahead of a bad shape name or a wrong node count.
        For Each n As Integer In node_ids
            Common.NodeValidity(n)
        Next
        Dim st As ShapeType = ElementWrapper.ShapeByName(shape)
        ' EType gives the number of nodes the shape needs. For example, if it is 4 and three ids
        ' are passed, the message reads "Is 3. Should be 4." and nothing is added.
        Dim c As Integer = ElementImplementation.EType(st)
        If node_ids.Count <> c Then
            Throw New Exception("Incorrect number of nodes. Is " & node_ids.Count & ". Should be " & c & ".")
        End If
        ' The script's IList is copied into a fixed array of exactly c entries, ids(0) to ids(c -
        ' 1), which is the form AddElement takes.
        Dim ids(c - 1) As Integer
        For i As Integer = 0 To node_ids.Count - 1
            ids(i) = node_ids(i)
        Next
        Dim id As Integer = Project.ModelerModel.AddElement(st, ids)
        ' component is optional; without it, the element keeps whatever component AddElement gave
        ' it.
        If component IsNot Nothing Then
            Dim cid As Integer = Common.GetComponentId(component)
            Project.ModelerModel.Element(id).ComponentId = cid
        End If
        Common.InvalidatePoses()
        Return id
    End Function

    ''' <summary>
    ''' <para>@re{delete_nodes_Description}</para>
    ''' </summary>
    Private Shared delete_nodes_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared delete_nodes_Description As String = "Deletes the specified nodes and any elements using them. This method may renumber the remaining nodes and if it deletes any elements, it may renumber the remaining elements."
    Public Sub delete_nodes(node_ids As IList(Of Integer))
        For Each n As Integer In node_ids
            Common.NodeValidity(n)
        Next
        ' MeshTools.DeleteNodes takes a List, so the script's IList is copied first. Elements that
        ' use any of these nodes are deleted too, and numbering may shift, so node or element ids
        ' the script still holds may not refer to the same items afterwards.
        Dim l As New List(Of Integer)(node_ids)
        MeshTools.DeleteNodes(Project.ModelerModel, l)
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{delete_elements_Description}</para>
    ''' </summary>
    Private Shared delete_elements_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared delete_elements_Description As String = "Deletes the specified elements. This method may renumber the remaining elements."
    Public Sub delete_elements(element_ids As IList(Of Integer))
        For Each e As Integer In element_ids
            Common.ElementValidity(e)
        Next
        ' Once every id has passed ElementValidity, the list goes to DeleteElements as received;
        ' the second argument is fixed at False here.
        Project.ModelerModel.DeleteElements(element_ids, False)
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{refine_x2_Description}</para>
    ''' <para>@re{refine_x2_node_ids_Parameter}</para>
    ''' <para>@re{refine_x2_face_ids_Parameter}</para>
    ''' <para>@re{refine_x2_element_ids_Parameter}</para>
    ''' </summary>
    Private Shared refine_x2_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared refine_x2_Description As String = "Local refinement. One of the arguments must be supplied and the others None."
    Private Shared refine_x2_node_ids_Parameter As String = "Node numbers to refine at."
    Private Shared refine_x2_face_ids_Parameter As String = "FaceId objects to refine at."
    Private Shared refine_x2_element_ids_Parameter As String = "Element numbers to refine at."
    Public Sub refine_x2(Optional node_ids As IList(Of Integer) = Nothing, Optional face_ids As IList(Of FaceId) = Nothing, Optional element_ids As IList(Of Integer) = Nothing)
        Dim n As SelectionType
        ' Exactly one of the three lists may be non-Nothing, and this decides which one. An empty
        ' list still counts as supplied: node_ids = [] with the others None selects node mode,
        ' while node and face lists given together fall through to the exception.
        If node_ids IsNot Nothing And face_ids Is Nothing And element_ids Is Nothing Then
            n = SelectionType.Nodes
        ElseIf face_ids IsNot Nothing And element_ids Is Nothing And node_ids Is Nothing Then
            n = SelectionType.Faces
        ElseIf element_ids IsNot Nothing And node_ids Is Nothing And face_ids Is Nothing Then
            n = SelectionType.Elements
        Else
            Throw New Exception("Incorrect number of arguments are not None.")
        End If
        ' The first pass validates everything before any selection is built, so one bad id aborts
        ' the call without touching the mesh. Faces are converted to AFace during this pass and
        ' kept in fcs, so the second pass does not look them up again.
        Dim fcs As New List(Of AFace)
        Select Case n
            Case SelectionType.Nodes
                For Each id As Integer In node_ids
                    Common.NodeValidity(id)
                Next
            Case SelectionType.Faces
                For Each f As FaceId In face_ids
                    fcs.Add(Common.FaceValidity(f))
                Next
            Case SelectionType.Elements
                For Each id As Integer In element_ids
                    Common.ElementValidity(id)
                Next
        End Select
        ' The second pass builds a temporary selection of the chosen kind and marks each item in
        ' it. This selection is handed only to RefineX2Smart; it is not added to the model's named
        ' selections.
        Dim s As INamedSelection
        Select Case n
            Case SelectionType.Nodes
                s = New NodeSelection(True)
                For Each id As Integer In node_ids
                    s(id) = True
                Next
            Case SelectionType.Faces
                s = New FaceSelection(True, False, False)
                For Each f As AFace In fcs
                    s.ContainsFace(f) = True
                Next
            Case SelectionType.Elements
                s = New ElementSelection(True)
                For Each id As Integer In element_ids
                    s.ContainsElement(id) = True
                Next
        End Select
        MeshTools.RefineX2Smart(Project.ModelerModel, s, New SlowThreadBgw(), True)
        Common.InvalidatePoses()
    End Sub

    Private Shared refine_x3_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    ''' <summary>
    ''' Unlike refine_x2, this takes only node numbers. They are validated and then copied into a
    ''' List, the type RefineX3Local takes.
    ''' </summary>
    Public Sub refine_x3(node_ids As IList(Of Integer))
        For Each n As Integer In node_ids
            Common.NodeValidity(n)
        Next
        Dim l As New List(Of Integer)(node_ids)
        MeshTools.RefineX3Local(Project.ModelerModel, l)
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{refine_custom_r_Parameter}</para>
    ''' <para>@re{refine_custom_s_Parameter}</para>
    ''' <para>@re{refine_custom_t_Parameter}</para>
    ''' </summary>
    Private Shared refine_custom_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared refine_custom_r_Parameter As String = "Number of subdivisions in each element's R direction."
    Private Shared refine_custom_s_Parameter As String = "Number of subdivisions in each element's S direction."
    Private Shared refine_custom_t_Parameter As String = "Number of subdivisions in each element's T direction."
    ''' <summary>
    ''' r, s and t go to RefineCustom unchecked; only the element ids are validated here. For
    ''' example, r = 2, s = 3, t = 1 requests 2, 3 and 1 subdivisions along each element's R, S and
    ''' T directions.
    ''' </summary>
    Public Sub refine_custom(element_ids As IList(Of Integer), r As Integer, s As Integer, t As Integer)
        For Each e As Integer In element_ids
            Common.ElementValidity(e)
        Next
        MeshTools.RefineCustom(Project.ModelerModel, element_ids, r, s, t)
        Common.InvalidatePoses()
    End Sub

    Private Shared unrefine_x2_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    ''' <summary>
    ''' Validates each element id, then hands the original list to UnrefineX2 with a new
    ''' SlowThreadBgw and True, the same pattern refine_x2 uses with RefineX2Smart.
    ''' </summary>
    Public Sub unrefine_x2(element_ids As IList(Of Integer))
        For Each e As Integer In element_ids
            Common.ElementValidity(e)
        Next
        MeshTools.UnrefineX2(Project.ModelerModel, element_ids, New SlowThreadBgw(), True)
        Common.InvalidatePoses()
    End Sub

    Private Shared smooth_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    ''' <summary>
    ''' Only the listed elements are smoothed; the ids are checked first, so an invalid one aborts
    ''' before MeshSmooth runs.
    ''' </summary>
    Public Sub smooth(element_ids As IList(Of Integer))
        For Each e As Integer In element_ids
            Common.ElementValidity(e)
        Next
        MeshSmooth.SmoothElements(Project.ModelerModel, element_ids, New SlowThreadBgw())
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{automesh_2d_max_element_size_Parameter}</para>
    ''' <para>@re{automesh_2d_grading_Parameter}</para>
    ''' <para>@re{automesh_2d_refinements_Parameter}</para>
    ''' <para>@re{automesh_2d_quadratic_Parameter}</para>
    ''' </summary>
    Private Shared automesh_2d_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared automesh_2d_max_element_size_Parameter As String = "0 means no maximum."
    Private Shared automesh_2d_grading_Parameter As String = "Size grading. Values from 0.1 (gradual) to 1.0 (aggressive)."
    Private Shared automesh_2d_TupleListType As String = "List[tuple[int, float]] or None"
    Private Shared automesh_2d_refinements_Parameter As String = "Node refinements. Each refinement in the list is a 2-tuple containing the boundary node number followed by the refinement factor."
    Private Shared automesh_2d_quadratic_Parameter As String = "True to generate quadratic elements (tri6/quad8). False to generate linear elements (tri3/quad4)."
    Public Sub automesh_2d(element_ids As IList(Of Integer), Optional max_element_size As Double = 0, Optional grading As Double = 0.3, Optional refinements As IList(Of IronPython.Runtime.PythonTuple) = Nothing, Optional quadratic As Boolean = True)
        For Each ei As Integer In element_ids
            Common.ElementValidity(ei)
        Next
        ' Mesher parameters are created for the predefined SI system, and the maximum size is
        ' stored through ValueWithUnit.NativeValue. Per its parameter text, the default of 0 means
        ' there is no maximum.
        Dim p As New MesherParameters(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True))
        Dim mx As New ValueWithUnit(QuantityType.First)
        mx.NativeValue = max_element_size
        p.MaxElementSize = mx
        p.Grading = grading
        If refinements IsNot Nothing Then
            ' Each refinement is a Python tuple read by position: item 0 goes through CInt to a
            ' node number, which is validated, and item 1 through CDbl to the factor. For example,
            ' (12, 0.5) adds a RefinementNode with NodeId 12 and Factor 0.5. A bad node in a later
            ' tuple throws after earlier ones were added to p, but p is then dropped and Remesh2D
            ' never runs.
            For Each t As IronPython.Runtime.PythonTuple In refinements
                Dim ni As Integer = CInt(t(0))
                Common.NodeValidity(ni)
                Dim r As Double = CDbl(t(1))
                Dim rn As New RefinementNode
                rn.NodeId = ni
                rn.Factor = r
                p.AddRefinement(rn)
            Next
        End If
        ' SecondOrder is set last, and Remesh2D then runs on the listed elements with the
        ' completed parameters.
        p.SecondOrder = quadratic
        AutoMesh.Remesh2D(Project.ModelerModel, element_ids, p)
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{automesh_3d_volume_mesh_Parameter}</para>
    ''' <para>@re{automesh_3d_max_element_size_Parameter}</para>
    ''' <para>@re{automesh_3d_TupleListType}</para>
    ''' <para>@re{automesh_3d_refinements_Parameter}</para>
    ''' <para>@re{automesh_3d_quadratic_Parameter}</para>
    ''' </summary>
    Private Shared automesh_3d_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared automesh_3d_volume_mesh_Parameter As String = "True for volume mesh. False for surface mesh."
    Private Shared automesh_3d_max_element_size_Parameter As String = "0 means no maximum."
    Private Shared automesh_3d_TupleListType As String = "List[tuple[Vector, float, float]] or None"
    Private Shared automesh_3d_refinements_Parameter As String = "Point refinements. Each refinement in the list is a 3-tuple containing the location, radius, then maximum element size."
    Private Shared automesh_3d_quadratic_Parameter As String = "True to generate quadratic elements (tri6/quad8/tet10). False to generate linear elements (tri3/quad4/tet4)."
    ''' <summary>
    ''' Unlike the 2D version, grading is not set here, so p keeps whatever MesherParameters starts
    ''' with. A minimum size is added, and volume_mesh chooses between volume and surface output.
    ''' </summary>
    Public Sub automesh_3d(element_ids As IList(Of Integer), Optional volume_mesh As Boolean = True, Optional max_element_size As Double = 0, Optional min_element_size As Double = 0, Optional refinements As IList(Of IronPython.Runtime.PythonTuple) = Nothing, Optional quadratic As Boolean = True)
        For Each e As Integer In element_ids
            Common.ElementValidity(e)
        Next
        Dim p As New MesherParameters(UnitClass.PredefinedSystem(PredefinedSystemType.SI, True))
        p.VolumeMesh = volume_mesh
        Dim mx As New ValueWithUnit(QuantityType.First)
        mx.NativeValue = max_element_size
        p.MaxElementSize = mx
        Dim mn As New ValueWithUnit(QuantityType.First)
        mn.NativeValue = min_element_size
        p.MinElementSize = mn
        If refinements IsNot Nothing Then
            For Each t As IronPython.Runtime.PythonTuple In refinements
                ' Each tuple is read by position as location, radius and maximum size: item 0 is
                ' cast to the script Vector type and converted, and items 1 and 2 go through CDbl.
                ' For example, a tuple holding the origin, 5.0 and 0.5 adds a sphere of radius 5.0
                ' around the origin with 0.5 as its size.
                Dim r As New RefinementSphere(Common.VectorToVectorDouble(CType(t(0), Vector)), CDbl(t(1)), CDbl(t(2)))
                p.AddRefinement(r)
            Next
        End If
        p.SecondOrder = quadratic
        AutoMesh.Remesh3D(Project.ModelerModel, element_ids, p)
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{set_nodes_Description}</para>
    ''' <para>@re{set_nodes_node_ids_Parameter}</para>
    ''' </summary>
    Private Shared set_nodes_Section As DocGenerator.Section = DocGenerator.Section.MeshTools
    Private Shared set_nodes_Description As String = "Changes the nodes of an element."
    Private Shared set_nodes_node_ids_Parameter As String = "Node numbers of the element ordered by element node number."
    Public Sub set_nodes(element_id As Integer, node_ids As IList(Of Integer))
        Common.ElementValidity(element_id)
        For Each n As Integer In node_ids
            Common.NodeValidity(n)
        Next
        ' The required count comes from the element's existing EType, so set_nodes can rewire an
        ' element's nodes but cannot change its shape.
        Dim c As Integer = Project.ModelerModel.Element(element_id).EType
        If node_ids.Count <> c Then
            Throw New Exception("Number of nodes is " & node_ids.Count & ". Should be " & c & ".")
        End If
        ' ElementNode positions are one-based while node_ids is zero-based, hence node_ids(i - 1):
        ' with [7, 8, 9], position 1 gets 7 and position 3 gets 9. All ids are validated and the
        ' count checked before the first write, so a failed call leaves the element unchanged.
        For i As Integer = 1 To node_ids.Count
            Project.ModelerModel.ElementNode(element_id, i) = node_ids(i - 1)
        Next
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{set_material_property_material_Parameter}</para>
    ''' <para>@re{set_material_property_property_Parameter}</para>
    ''' <para>@re{set_material_property_value_Parameter}</para>
    ''' <para>@re{set_material_property_ply_id_Parameter}</para>
    ''' </summary>
    Private Shared set_material_property_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared set_material_property_material_Parameter As String = "Name of the material."
    Private Shared set_material_property_property_Parameter As String = "Name of the material property. For most material properties, this is the same as the property's attribute name in the child element of the <mat> element in the .liml file. For composite ply data, this is the attribute name in the ""ply"" element, for plastic hardening curve data, this is ""hardeningcurve"", for CCX custom material definition, this is ""materialdefinition"", and for OpenRadioss custom material field contents, this is""fieldcontents""."
    Private Shared set_material_property_value_Parameter As String = "The value of the material property. For tabular data such as temperature dependent properties, this is a list of rows of the table and each row is a list of values. For composite ply material, None means no material."
    Private Shared set_material_property_ply_id_Parameter As String = "Number of the ply (1-based) for composite ply properties or None if it's not a composite ply property. If ply_id is greater than the number of plies, new plies will be added to reach it."
    Private Shared set_material_property_ObjectType As String = "float or list or str or None"
    Public Sub set_material_property(material As String, [property] As String, value As Object, Optional ply_id As Integer? = Nothing)
        ' The property name is first resolved to a MaterialProp id. If there is one, the property
        ' is an ordinary scalar and is written with CDbl in the Else branch. If not, the name must
        ' match one of the special cases below by exact string, and any other name throws.
        Dim m As MaterialProperties = Common.GetMaterial(material, False)
        Dim mp As MaterialProp? = Common.GetMaterialPropertyId(m, [property], ply_id, True)
        If Not mp.HasValue Then
            If [property] = "material" Then
                ' Ply properties are indexed by ply_id.Value. The ply's material is looked up by
                ' name with True as GetMaterial's second argument, the same form set_material
                ' uses.
                m.PlyMaterial(ply_id.Value) = Common.GetMaterial(CStr(value), True)
            ElseIf [property] = "thickness" Then
                m.PlyThickness(ply_id.Value) = CDbl(value)
            ElseIf [property] = "angle" Then
                m.PlyAngle(ply_id.Value) = CDbl(value)
            ElseIf [property] = StressStrainCurve.limlName Then
                ' The value must convert to rows of two numbers, which are split into two columns.
                ' For example, [[0.002, 250], [0.01, 300]] gives x = [0.002, 0.01] and y = [250,
                ' 300] before SetValues.
                Dim p As List(Of List(Of Double)) = Common.InputListOfLists(value, 2)
                Dim x As New List(Of Double)
                Dim y As New List(Of Double)
                For Each w As List(Of Double) In p
                    x.Add(w(0))
                    y.Add(w(1))
                Next
                m.PlasticHardeningCurve.SetValues(x, y)
            ElseIf [property] = MaterialProperties.PropName(MaterialProp.FirstThermal) Or [property] = MaterialProperties.PropName(MaterialProp.SpecificHeat) Or [property] = MaterialProperties.PropName(MaterialProp.Conductivity) Then
                Dim p As List(Of List(Of Double)) = Common.InputListOfLists(value, 2)
                Dim x As New List(Of Double)
                Dim y As New List(Of Double)
                For Each w As List(Of Double) In p
                    x.Add(w(0))
                    y.Add(w(1))
                Next
                m.SetTempDependentValues(CType(m.PropertyIdFromName([property]).Value, MaterialProp), x, y)
            ElseIf [property] = MaterialProperties.PropNameCcxCustomMaterial Then
                ' Text and integer settings are converted with CStr or CInt and stored directly.
                m.CcxCustomText = CStr(value)
            ElseIf [property] = MaterialProperties.PropNameRadiossLawName Then
                m.RadiossLawName = CStr(value)
            ElseIf [property] = MaterialProperties.PropNameRadiossUnitId Then
                m.RadiossUnitId = CInt(value)
            ElseIf [property] = MaterialProperties.PropNameRadiossCustomMaterial Then
                m.RadiossCustomText = CStr(value)
            Else
                Throw New Exception("E274564")
            End If
        Else
            ' Scalar path: CDbl fails for non-numeric values, so a list passed for a plain
            ' property raises an exception before anything is written.
            m.Prop(mp.Value) = CDbl(value)
        End If
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{set_material_type_material_Parameter}</para>
    ''' <para>@re{set_material_type_group_Parameter}</para>
    ''' <para>@re{set_material_type_type_Parameter}</para>
    ''' </summary>
    Private Shared set_material_type_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared set_material_type_material_Parameter As String = "Name of the material."
    Private Shared set_material_type_group_Parameter As String = "Name of the material group. One of: """ & MaterialProperties.GroupNameGeometric & """, """ & MaterialProperties.GroupNameMechanical & """, """ & MaterialProperties.GroupNameDensity & """, """ & MaterialProperties.GroupNamePlastic & """, """ & MaterialProperties.GroupNameThermal & """, """ & MaterialProperties.GroupNameEM & """, """ & MaterialProperties.GroupNameFailure & """, """ & MaterialProperties.GroupNamePiezoelectric & """, """ & MaterialProperties.GroupNameCcx & """." & """" & MaterialProperties.GroupNameRadioss & """."
    Private Shared set_material_type_type_Parameter As String = "The material's type name in the specified group. This is the same as the value of the ""type"" attribute in the child element of the <mat> element in the .liml file."
    Public Sub set_material_type(material As String, group As String, type As String)
        Dim m As MaterialProperties = Common.GetMaterial(material, False)
        Dim t As MaterialTypeType
        Dim err As Boolean
        err = False
        ' UCase makes this check case-insensitive, so "laminate" and "LAMINATE" are both refused
        ' with a pointer to Composite.
        If UCase(type) = "LAMINATE" Then
            Throw New Exception("Material type ""Laminate"" is not available since Bridador version 34. Use ""Composite"" instead.")
        End If
        ' The first Select only converts the name to a MaterialTypeType within the chosen group,
        ' reporting failure through err, and an unknown group throws here. The material is not
        ' changed until the second Select, so an invalid group or type leaves it untouched.
        Select Case group
            Case MaterialProperties.GroupNameGeometric
                t = MaterialProperties.TypeFromNameGeo(type, err)
            Case MaterialProperties.GroupNameMechanical
                t = MaterialProperties.TypeFromNameMech(type, err)
            Case MaterialProperties.GroupNameDensity
                t = MaterialProperties.TypeFromNameDensity(type, err)
            Case MaterialProperties.GroupNamePlastic
                t = MaterialProperties.TypeFromNamePlastic(type, err)
            Case MaterialProperties.GroupNameThermal
                t = MaterialProperties.TypeFromNameTherm(type, err)
            Case MaterialProperties.GroupNameEM
                t = MaterialProperties.TypeFromNameEM(type, err)
            Case MaterialProperties.GroupNameFailure
                t = MaterialProperties.TypeFromNameFailure(type, err)
            Case MaterialProperties.GroupNamePiezoelectric
                t = MaterialProperties.TypeFromNamePiezoelectric(type, err)
            Case MaterialProperties.GroupNameCcx
                t = MaterialProperties.TypeFromNameCcx(type, err)
            Case MaterialProperties.GroupNameRadioss
                t = MaterialProperties.TypeFromNameRadioss(type, err)
            Case Else
                Throw New Exception("Invalid material group """ & group & """.")
        End Select
        If err Then
            Throw New Exception("Invalid material type """ & type & """.")
        End If
        Select Case group
            Case MaterialProperties.GroupNameGeometric
                ' Composite is the one geometric type that is not assigned directly;
                ' SetCompositeType is given the model's material collection instead.
                If t = MaterialTypeType.Composite Then
                    m.SetCompositeType(Project.ModelerModel.Materials)
                Else
                    m.GeometricType = t
                End If
            Case MaterialProperties.GroupNameMechanical
                m.MechanicalType = t
            Case MaterialProperties.GroupNameDensity
                m.DensityType = t
            Case MaterialProperties.GroupNamePlastic
                m.PlasticType = t
            Case MaterialProperties.GroupNameThermal
                m.ThermalType = t
            Case MaterialProperties.GroupNameEM
                m.EMType = t
            Case MaterialProperties.GroupNameFailure
                m.FailureType = t
            Case MaterialProperties.GroupNamePiezoelectric
                m.PiezoElectricType = t
            Case MaterialProperties.GroupNameCcx
                m.CcxType = t
            Case MaterialProperties.GroupNameRadioss
                m.RadiossType = t
        End Select
        Common.InvalidatePoses()
    End Sub
    ''' <summary>
    ''' <para>@re{set_material_Description}</para>
    ''' <para>@re{set_material_component_Parameter}</para>
    ''' <para>@re{set_material_material_Parameter}</para>
    ''' </summary>
    Private Shared set_material_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared set_material_Description As String = "Assigns an existing material to a component."
    Private Shared set_material_component_Parameter As String = "Name of the component."
    Private Shared set_material_material_Parameter As String = "Name of the material. Set this to None to remove the material from the component without deleting it."
    Private Shared set_material_ObjectType As String = "str or None"
    Public Sub set_material(component As String, material As Object)
        ' The component is resolved before the material, so an unknown component is reported
        ' first. CStr lets a Python None through to GetMaterial, and the material parameter text
        ' says None removes the assignment.
        Dim cid As Integer = Common.GetComponentId(component)
        Project.ModelerModel.Components.Item(cid).Material = Common.GetMaterial(CStr(material), True)
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{new_material_Description}</para>
    ''' <para>@re{new_material_name_Parameter}</para>
    ''' <para>@re{new_material_ReturnValue}</para>
    ''' </summary>
    Private Shared new_material_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared new_material_Description As String = "Creates a new material."
    Private Shared new_material_name_Parameter As String = "Preferred name for the new material. If it already exists or contains invalid characters, it will be modified. Set this to None for an automatically generated name."
    Private Shared new_material_ReturnValue As String = "The name of the material that was created. This might be different from the preferred name."
    Private Shared new_material_ObjectType As String = "str or None"
    Public Function new_material(Optional name As Object = Nothing) As String
        ' After Add, the material's values are converted into DefaultUnitSystem. The name returned
        ' is read from the new object, because Add may change the preferred one.
        Dim m As MaterialProperties = Project.ModelerModel.Materials.Add(CStr(name))
        m.ChangeUnits(DefaultUnitSystem, False)
        Common.InvalidatePoses()
        Return m.Name
    End Function

    ''' <summary>
    ''' <para>@re{delete_material_Description}</para>
    ''' <para>@re{delete_material_material_Parameter}</para>
    ''' </summary>
    Private Shared delete_material_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared delete_material_Description As String = "Deletes a material."
    Private Shared delete_material_material_Parameter As String = "Name of the material."
    Public Sub delete_material(material As String)
        Dim m As MaterialProperties = Common.GetMaterial(material, False)
        ' Looked up with the same GetMaterial(name, False) call as the other material edits, then
        ' removed through ModelerModel.DeleteMaterial rather than through the collection directly.
        Project.ModelerModel.DeleteMaterial(m)
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{rename_material_Description}</para>
    ''' <para>@re{rename_material_material_Parameter}</para>
    ''' <para>@re{rename_material_name_Parameter}</para>
    ''' <para>@re{rename_material_ReturnValue}</para>
    ''' </summary>
    Private Shared rename_material_Section As DocGenerator.Section = DocGenerator.Section.ComponentsAndMaterials
    Private Shared rename_material_Description As String = "Changes the name of a material."
    Private Shared rename_material_material_Parameter As String = "Existing name of the material."
    Private Shared rename_material_name_Parameter As String = "Preferred new name. If another material already has this name or it contains invalid characters, it will be modified."
    Private Shared rename_material_ReturnValue As String = "The new name. This might be different from the preferred name."
    Public Function rename_material(material As String, name As String) As String
        Dim m As MaterialProperties = Common.GetMaterial(material, False)
        ' Rename receives the material collection, against which the preferred name is resolved.
        ' m.Name is read afterwards because the name actually applied may differ from name.
        m.Rename(name, Project.ModelerModel.Materials)
        Common.InvalidatePoses()
        Return m.Name
    End Function

    ''' <summary>
    ''' Loads and constraints are both looked up by name among SelectionProperties, and Nothing
    ''' becomes an exception that names the load.
    ''' </summary>
    Private Function GetLoad(loadName As String) As ISelectionProperty
        Dim s As ISelectionProperty = Project.ModelerModel.SelectionProperties.GetByName(loadName)
        If s Is Nothing Then
            Throw New Exception("Load """ & loadName & """ does not exist.")
        End If
        Return s
    End Function
    ''' <summary>
    ''' Linear scan over the load's component labels, returning at the first equal label and
    ''' throwing if the loop finishes without one.
    ''' </summary>
    Private Sub LoadPropertyValidity(s As ISelectionProperty, [property] As String)
        For Each p As String In s.ComponentsByName.Labels
            If p = [property] Then Return
        Next
        Throw New Exception("Property """ & [property] & """ does not exist in load """ & s.Name & """.")
    End Sub

    ''' <summary>
    ''' <para>@re{load_property_Description}</para>
    ''' <para>@re{load_property_load_Parameter}</para>
    ''' <para>@re{load_property_property_Parameter}</para>
    ''' <para>@re{load_property_ReturnValue}</para>
    ''' </summary>
    Private Shared load_property_Section As DocGenerator.Section = DocGenerator.Section.LoadsAndConstraints
    Private Shared load_property_Description As String = "Gets the value of a numeric property of a named load or constraint. Excludes constraint equation, cyclic symmetry, node temperature, and node internal heat generation."
    Private Shared load_property_load_Parameter As String = "Name of the load or constraint."
    Private Shared load_property_property_Parameter As String = "Name of the property. This is the same as the property's element name in the .liml file."
    Private Shared load_property_ReturnValue As String = "The value of the property. It can be a number or table but not a formula. For a table, it is a list of rows of the table and each row is a list of 2 values."
    Private Shared load_property_ObjectType As String = "float or List[List[float]]"
    Public Function load_property(load As String, [property] As String) As Object
        Dim s As ISelectionProperty = GetLoad(load)
        LoadPropertyValidity(s, [property])
        Dim l As ILoadComponent = s.ComponentsByName.Item([property])
        ' A formula component is returned only when it is a plain number. A table comes back as a
        ' list of two-value lists; for example, pairs (0, 0) and (1, 100) become [[0.0, 0.0],
        ' [1.0, 100.0]]. Any other component type throws.
        If TypeOf l Is LoadComponentFormula Then
            Dim f As LoadComponentFormula = CType(l, LoadComponentFormula)
            If f.IsSimpleNumber Then
                Return f.NativeValue
            Else
                Throw New Exception("The value of property """ & [property] & """ in """ & load & """ is a formula. Only a constant value or table is allowed.")
            End If
        ElseIf TypeOf l Is LoadComponentTimeList Then
            Dim o As New List(Of List(Of Double))
            Dim t As LoadComponentTimeList = CType(l, LoadComponentTimeList)
            For Each p As Double() In t.NativePairs
                o.Add(New List(Of Double)({p(0), p(1)}))
            Next
            Return o
        Else
            Throw New Exception("E173452")
        End If
    End Function

    ''' <summary>
    ''' <para>@re{set_load_property_Description}</para>
    ''' <para>@re{set_load_property_load_Parameter}</para>
    ''' <para>@re{set_load_property_property_Parameter}</para>
    ''' <para>@re{set_load_property_value_Parameter}</para>
    ''' </summary>
    Private Shared set_load_property_Section As DocGenerator.Section = DocGenerator.Section.LoadsAndConstraints
    Private Shared set_load_property_Description As String = "Sets the value of a numeric property of a named load or constraint. Excludes constraint equation, cyclic symmetry, node temperature, and node internal heat generation."
    Private Shared set_load_property_load_Parameter As String = "Name of the load or constraint."
    Private Shared set_load_property_property_Parameter As String = "Name of the property. This is the same as the property's element name in the .liml file."
    Private Shared set_load_property_value_Parameter As String = "The value of the property. It can be a number or table but not a formula. For a table, it is a list of rows of the table and each row is a list of 2 values."
    Private Shared set_load_property_ObjectType As String = "float or list"
    Public Sub set_load_property(load As String, [property] As String, value As Object)
        ' Strings are rejected before IsNumeric, because IsNumeric also accepts numeric text such
        ' as "3.5", which would otherwise be stored as a number.
        If TypeOf value Is String Then
            Throw New Exception("Value for property """ & [property] & """ of load """ & load & """ is a string (""" & value & """). It must be a number or list.")
        End If
        If IsNumeric(value) Then
            Dim s As ISelectionProperty = GetLoad(load)
            LoadPropertyValidity(s, [property])
            ' The new component is built with the existing one passed to its constructor, and then
            ' it replaces that component under the same label.
            s.ComponentsByName.Item([property]) = New LoadComponentFormula(s.ComponentsByName.Item([property]), CDbl(value))
        Else
            Dim s As ISelectionProperty = GetLoad(load)
            LoadPropertyValidity(s, [property])
            ' Any non-numeric value is treated as a table and must convert to rows of two values.
            ' A formula may be replaced by a table, or a table by a formula, because the component
            ' is rebuilt either way.
            Dim p As List(Of List(Of Double)) = Common.InputListOfLists(value, 2)
            s.ComponentsByName.Item([property]) = New LoadComponentTimeList(s.ComponentsByName.Item([property]), p)
        End If
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{add_to_named_selection_item_Parameter}</para>
    ''' </summary>
    Private Shared add_to_named_selection_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Private Shared add_to_named_selection_item_Parameter As String = "Node number, face identifier, or element number depending on the type of the named selection."
    Private Shared add_to_named_selection_ObjectType As String = "int or FaceId"
    Public Sub add_to_named_selection(name As String, item As Object)
        Dim s As INamedSelection = Common.GetNamedSelection(name)
        ' The item is read according to the selection's type: CInt for node or element numbers, a
        ' FaceId cast for faces, each validated before it is added. A selection matching none of
        ' the three types adds nothing but is still followed by invalidation.
        If s.MatchesType(SelectionType.Nodes) Then
            Dim n As Integer = CInt(item)
            Common.NodeValidity(n)
            Project.ModelerModel.NamedSelections.AddNode(Project.ModelerModel, s, n)
        ElseIf s.MatchesType(SelectionType.Faces) Then
            Dim f As AFace = Common.FaceValidity(CType(item, FaceId))
            Project.ModelerModel.NamedSelections.AddFace(s, f)
        ElseIf s.MatchesType(SelectionType.Elements) Then
            Dim e As Integer = CInt(item)
            Common.ElementValidity(e)
            Project.ModelerModel.NamedSelections.AddElement(Project.ModelerModel, s, e)
        End If
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{remove_from_named_selection_item_Parameter}</para>
    ''' </summary>
    Private Shared remove_from_named_selection_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Private Shared remove_from_named_selection_item_Parameter As String = "Node number, face identifier, or element number depending on the type of the named selection."
    Private Shared remove_from_named_selection_ObjectType As String = "int or FaceId"
    Public Sub remove_from_named_selection(name As String, item As Object)
        Dim s As INamedSelection = Common.GetNamedSelection(name)
        ' Mirrors add_to_named_selection, except that the node and element removals take only the
        ' selection and the id, not the model.
        If s.MatchesType(SelectionType.Nodes) Then
            Dim n As Integer = CInt(item)
            Common.NodeValidity(n)
            Project.ModelerModel.NamedSelections.RemoveNode(s, n)
        ElseIf s.MatchesType(SelectionType.Faces) Then
            Dim f As AFace = Common.FaceValidity(CType(item, FaceId))
            Project.ModelerModel.NamedSelections.RemoveFace(s, f)
        ElseIf s.MatchesType(SelectionType.Elements) Then
            Dim e As Integer = CInt(item)
            Common.ElementValidity(e)
            Project.ModelerModel.NamedSelections.RemoveElement(s, e)
        End If
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{new_node_selection_name_Parameter}</para>
    ''' <para>@re{new_node_selection_ReturnValue}</para>
    ''' </summary>
    Private Shared new_node_selection_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Private Shared new_node_selection_name_Parameter As String = "Preferred name for the named selection. This will be changed if needed to prevent a conflict or remove invalid characters."
    Private Shared new_node_selection_ReturnValue As String = "The actual name of the named selection."
    Public Function new_node_selection(Optional name As String = Nothing) As String
        ' name may be Nothing; AddNodeSelection decides the final name, which is read back from
        ' the returned selection.
        Dim s As INamedSelection = Project.ModelerModel.NamedSelections.AddNodeSelection(name, False)
        Common.InvalidatePoses()
        Return s.Name
    End Function

    ''' <summary>
    ''' <para>@re{new_face_selection_name_Parameter}</para>
    ''' <para>@re{new_face_selection_ReturnValue}</para>
    ''' </summary>
    Private Shared new_face_selection_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Private Shared new_face_selection_name_Parameter As String = "Preferred name for the named selection. This will be changed if needed to prevent a conflict or remove invalid characters."
    Private Shared new_face_selection_ReturnValue As String = "The actual name of the named selection."
    Public Function new_face_selection(Optional name As String = Nothing) As String
        Dim s As FaceSelection = Project.ModelerModel.NamedSelections.AddFaceSelection(name, False)
        Common.InvalidatePoses()
        ' Name is read through INamedSelection, the interface all three selection kinds are used
        ' through in this class.
        Return DirectCast(s, INamedSelection).Name
    End Function

    ''' <summary>
    ''' <para>@re{new_element_selection_name_Parameter}</para>
    ''' <para>@re{new_element_selection_ReturnValue}</para>
    ''' </summary>
    Private Shared new_element_selection_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Private Shared new_element_selection_name_Parameter As String = "Preferred name for the named selection. This will be changed if needed to prevent a conflict or remove invalid characters."
    Private Shared new_element_selection_ReturnValue As String = "The actual name of the named selection."
    Public Function new_element_selection(Optional name As String = Nothing) As String
        Dim s As ElementSelection = Project.ModelerModel.NamedSelections.AddElementSelection(name, False)
        Common.InvalidatePoses()
        Return DirectCast(s, INamedSelection).Name
    End Function

    ''' <summary>
    ''' <para>@re{rename_named_selection_name_Parameter}</para>
    ''' <para>@re{rename_named_selection_new_name_Parameter}</para>
    ''' <para>@re{rename_named_selection_ReturnValue}</para>
    ''' </summary>
    Private Shared rename_named_selection_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Private Shared rename_named_selection_name_Parameter As String = "Name of the named selection."
    Private Shared rename_named_selection_new_name_Parameter As String = "Preferred new name for the named selection. This will be changed if needed to prevent a conflict or remove invalid characters."
    Private Shared rename_named_selection_ReturnValue As String = "The actual new name of the named selection."
    Public Function rename_named_selection(name As String, new_name As String) As String
        Dim s As INamedSelection = Common.GetNamedSelection(name)
        ' RenameInPlace changes the existing object, so s.Name afterwards is the name actually
        ' applied.
        Project.ModelerModel.NamedSelections.RenameInPlace(s, new_name)
        Common.InvalidatePoses()
        Return s.Name
    End Function

    Private Shared delete_named_selection_Section As DocGenerator.Section = DocGenerator.Section.NamedSelections
    Public Sub delete_named_selection(name As String)
        Dim s As INamedSelection = Common.GetNamedSelection(name)
        Project.ModelerModel.DeleteNamedSelection(s)
        Common.InvalidatePoses()
    End Sub

    ''' <summary>
    ''' <para>@re{generate_mesh_Description}</para>
    ''' </summary>
    Private Shared generate_mesh_Description As String = "Generates all meshes from STEP files."
    Private Shared generate_mesh_Section As DocGenerator.Section = DocGenerator.Section.Geometry
    Public Sub generate_mesh()
        ' Meshing is driven by Project.Geometry, with the modeler model passed in as the target,
        ' and the helper is invalidated afterwards like every other mesh edit.
        Project.Geometry.GenerateAllMeshes(Project.ModelerModel)
        Common.InvalidatePoses()
    End Sub
End Class
End Namespace
