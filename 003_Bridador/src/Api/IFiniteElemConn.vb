' Validates ids and names that API callers pass in against the current model, then reads mesh,
' geometry, material, component and named-selection data back as plain lists, vectors and strings.
' Each CommonApiHelpers instance is bound at construction to either the active solution model or
' the modeler model. Every lookup goes through GetModel, so all checks and reads in one instance
' use the same model. Query methods first run a validity check that throws a descriptive exception
' and then read from the model, and geometric queries share a pose list that is built on demand
' and kept until InvalidatePoses. Material reads pass property names through
' GetMaterialPropertyId, whose Nothing result sends material_property to name-specific readers,
' while FaceId carries element and face numbers between callers and these methods.
Namespace Api

    ''' <summary>Common API methods.</summary>
    ''' <remarks>@Bridador_IncludeInApiDocs</remarks>
    Friend Class CommonApiHelpers

        Private UseSolutionModel As Boolean ' if true use solution model, if false use modeler model

        ''' <summary>
        ''' The model choice is fixed here for the instance's lifetime, because the field is private
        ''' and is only assigned in this constructor.
        ''' </summary>
        Public Sub New(ByVal solution As Boolean)
            Me.UseSolutionModel = solution
        End Sub


        ''' <summary>
        ''' Counts NodeCountValidity calls since the last license check and is reset to zero
        ''' whenever a check runs.
        ''' </summary>
        Private LicenseCheckCounter As Integer = 0

        ''' <summary>
        ''' Poses for all elements, indexed directly by element id, fetched in one call on first
        ''' use.
        ''' </summary>
        Private PosesCache As List(Of ElementPose) = Nothing
        ''' <summary>Returns ElementPose for an active element.</summary>
        ''' <remarks>Caches poses to increase performance when this pose function is called repeatedly.</remarks>
        Public Function Pose(ByVal elemId As Integer) As ElementPose
            ' The list comes from whichever model GetModel returns at the first call, and later
            ' calls keep using it even after the model changes, until InvalidatePoses clears it.
            If PosesCache Is Nothing Then PosesCache = GetModel().ElementPoses(Nothing, Nothing)
            ' The element id is used directly as the list index. volume, mass and centroid call
            ' ElementValidity before Pose, and surface_area calls FaceValidity first, so ids
            ' reaching here have already been checked.
            Return PosesCache(elemId)
        End Function


        Public Sub InvalidatePoses()
            ' The next Pose call rebuilds the whole list from the current model.
            PosesCache = Nothing
        End Sub


        Private Function GetModel() As ModelData
            If UseSolutionModel Then
                Return CommonCode.Project.ActiveSolutionModel
            Else
                Return CommonCode.Project.ModelerModel
            End If
        End Function

        Public Sub NodeValidity(ByVal nodeId As Integer)
            ' Every node check also advances the periodic license counter, so even rejected node
            ' ids count toward it.
            NodeCountValidity()
            ' Node ids are treated as the contiguous range 1..NumNodes. For example, with 500
            ' nodes, 0 and 501 both throw.
            If nodeId < 1 OrElse nodeId > GetModel.NumNodes Then
                Throw New Exception("Node " & nodeId & " does not exist.")
            End If
        End Sub

        Public Function FaceValidity(ByVal face_id As FaceId) As AFace
            ElementValidity(face_id.element_id)

            ' The face number is checked for membership in the element's FaceIDs rather than
            ' against a range, so only face numbers the element actually lists are accepted.
            If Not GetModel.Element(face_id.element_id).FaceIDs.Contains(face_id.face_number) Then
                Throw New Exception("Face " & face_id.face_number & " does not exist on element " & face_id.element_id & ".")
            End If

            Return New AFace(face_id.element_id, face_id.face_number)
        End Function


        Public Sub ElementValidity(elemId As Integer)
            If Not GetModel().RealElement(elemId) Then Throw New Exception("Element " & elemId & " does not exist.")
        End Sub


        Public Sub ElementNodeValidity(ByVal elemId As Integer, ByVal localNodeId As Integer)
            ElementValidity(elemId)
            ' Etype serves as the element's node count, so an element whose Etype is 4 accepts
            ' local ids 1 to 4.
            If localNodeId < 1 Or localNodeId > GetModel.Element(elemId).Etype Then
                Throw New Exception("Local node " & localNodeId & " does not exist on element " & elemId)
            End If
        End Sub

        Public Sub NodeCountValidity()
            Dim nnodes = GetModel.NumNodes
            LicenseCheckCounter += 1
            Dim msg As String                   'throw If too many nodes And license Not OK
            ' The counter reaches 10001 on the call that triggers the check and then drops to 0.
            ' The first 10000 calls run no check, and after that one check runs every 10001 calls.
            If LicenseCheckCounter > 10000 Then ' only do license check every 10,000 calls because its checksum calculation is time consuming
                LicenseCheckCounter = 0
                If Not (New ALicense).SaveSolveOrScriptAllowed(nnodes, msg) Then Throw New Exception(msg)
            End If
        End Sub


        Public Function GetComponentId(componentName As String) As Integer
            Dim componentId = GetModel.Components.GetIdByName(componentName)
            ' A negative id from GetIdByName means no component has that name.
            If componentId < 0 Then Throw New Exception("Component """ & componentName & """ does not exist.")
            Return componentId
        End Function


        Public Function GetMaterial(materialName As String, allowNone As Boolean) As MaterialProperties
            ' A Nothing name returns Nothing only when allowNone is set. Otherwise it goes to
            ' GetByName like any name, and a Nothing result there throws.
            If allowNone AndAlso materialName Is Nothing Then Return Nothing
            Dim mat = GetModel.Materials.GetByName(materialName)
            If mat Is Nothing Then Throw New Exception("Material """ & materialName & """ does not exist.")
            Return mat
        End Function

        ''' <param name="forSetting">If true, ply_id too large is not error (can be used to extended number of plies).</param>
        Public Function GetMaterialPropertyId(thisMaterial As MaterialProperties, propertyName As String, ply_id As Integer?, forSetting As Boolean) As MaterialProp?
            ' valid is tri-state. Nothing means no special case claimed the name and the generic
            ' lookup below decides. True or False means a special case decided, and propId stays
            ' Nothing so material_property reads the value by name.
            Dim valid As Boolean? = Nothing
            Dim propId As MaterialProp? = Nothing

            Select Case propertyName
                Case "material"
                    ' The ply names are special only with a ply_id on a composite material.
                    ' Without both conditions they fall through to the generic name lookup, which
                    ' either resolves them or throws "Invalid material property".
                    If ply_id IsNot Nothing AndAlso thisMaterial.GeometricType = MaterialTypeType.Composite Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If
                Case "thickness"
                    If ply_id IsNot Nothing AndAlso thisMaterial.GeometricType = MaterialTypeType.Composite Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If
                Case "angle"
                    If ply_id IsNot Nothing AndAlso thisMaterial.GeometricType = MaterialTypeType.Composite Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If

                Case "layer"
                    Throw New Exception("Material property ""layer"" is no longer available in Bridador since version 34. Use a ply property name and the ply_id parameter instead.")

                Case StressStrainCurve.limlName
                    ' This case always sets valid, so a hardening-curve name never reaches the
                    ' generic lookup. A material with another plastic type gets the "not
                    ' compatible" exception.
                    valid = (thisMaterial.PlasticType = MaterialTypeType.IsotropicHardeningCurve Or thisMaterial.PlasticType = MaterialTypeType.KinematicHardeningCurve)
                    propId = Nothing ' use special code below

                Case MaterialProperties.PropName(MaterialProp.FirstThermal), MaterialProperties.PropName(MaterialProp.SpecificHeat)
                    If thisMaterial.ThermalType = MaterialTypeType.TempDependentThermal Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If

                Case MaterialProperties.PropName(MaterialProp.Conductivity)
                    If thisMaterial.EMType = MaterialTypeType.TempDependentEM Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If

                Case MaterialProperties.PropNameCcxCustomMaterial
                    If thisMaterial.CcxType = MaterialTypeType.CcxCustom Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If

                Case MaterialProperties.PropNameRadiossLawName
                    If thisMaterial.RadiossType = MaterialTypeType.RadiossCustom Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If
                Case MaterialProperties.PropNameRadiossUnitId
                    If thisMaterial.RadiossType = MaterialTypeType.RadiossCustom Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If
                Case MaterialProperties.PropNameRadiossCustomMaterial
                    If thisMaterial.RadiossType = MaterialTypeType.RadiossCustom Then
                        valid = True
                        propId = Nothing ' use special code below
                    End If
            End Select

            If Not valid.HasValue Then
                ' PropertyIdFromName returns Nothing for unknown names, and PropertyValidForType
                ' then decides whether a known property applies to this material's type settings.
                propId = thisMaterial.PropertyIdFromName(propertyName)
                If propId Is Nothing Then Throw New Exception("Invalid material property """ & propertyName & """.")
                valid = thisMaterial.PropertyValidForType(propId.Value)
            End If

            If Not valid Then Throw New Exception("Material property """ & propertyName & """ is not compatible with material type for material """ & thisMaterial.Name & """.")

            ' A ply_id is accepted only together with a special-case name, since any resolved
            ' propId rejects it. For example, "thickness" with ply_id 3 on a 2-ply composite
            ' throws when reading but returns Nothing when forSetting is True.
            If ply_id IsNot Nothing Then
                If propId IsNot Nothing Then Throw New Exception("Material property """ & propertyName & """ is not compatible with ply_id.")
                If ply_id <= 0 Then Throw New Exception("Invalid ply_id " & ply_id.ToString & ". Must be at least 1.")
                If ply_id > thisMaterial.NumberOfPlies AndAlso Not forSetting Then Throw New Exception("Invalid ply_id " & ply_id.ToString & ". Must be no greater than the number of plies, " & thisMaterial.NumberOfPlies.ToString & ".")
            End If

            Return propId
        End Function


        Public Function node_ids() As List(Of Integer)
            ' Copying into a new list means callers can change the result without touching the
            ' model's own collection.
            Return New List(Of Integer)(GetModel().AllNodeIds)
        End Function


        Public Function element_ids() As List(Of Integer)
            Return New List(Of Integer)(GetModel().AllRealElementIds)
        End Function


        Public Function node(node_id As Integer) As Vector
            NodeValidity(node_id)
            ' NodeValidity runs first, so Coordinates is only read for ids in 1..NumNodes.
            Return VectorDoubleToVector(GetModel.Mesh.Coordinates(node_id))
        End Function

        Public Function element_node_ids(element_id As Integer) As List(Of Integer)
            ElementValidity(element_id)
            Dim nodes As New List(Of Integer)
            Dim links = GetModel().Element(element_id).Links
            ' Links is read from index 1 through Etype, so the result holds exactly Etype node ids
            ' in the element's own order.
            For i = 1 To GetModel().Element(element_id).Etype
                nodes.Add(links(i))
            Next
            Return nodes
        End Function


        Public Function face_node_ids(face_id As FaceId) As List(Of Integer)
            FaceValidity(face_id)
            Dim nodes As New List(Of Integer)
            ' doesn't need the 2D combining as users shouldn't see internal faces
            For Each node_id In GetModel().Element(face_id.element_id).Face(face_id.face_number).NodeIds0
                nodes.Add(node_id)
            Next
            Return nodes
        End Function

        Public Function selected_nodes() As List(Of Integer)
            Return GetModel().NamedSelections.Current.NodesOrdered
        End Function

        Public Function selected_faces() As List(Of FaceId)
            Dim faces As New List(Of FaceId)
            ' Selection faces are converted to FaceId so callers get the same element and face
            ' pair that FaceValidity and the face queries accept.
            For Each face In GetModel().NamedSelections.Current.FacesOrdered
                faces.Add(New FaceId(face.ElemID, face.FaceID))
            Next
            Return faces
        End Function

        Public Function selected_elements() As List(Of Integer)
            Return GetModel().NamedSelections.Current.ElementsOrdered
        End Function

        Public Function VectorDoubleToVector(vector As VectorDouble) As Vector
            Return New Vector(vector.X, vector.Y, vector.Z)
        End Function

        Public Function VectorToVectorDouble(vector As Vector) As VectorDouble
            Return New VectorDouble(vector.x, vector.y, vector.z)
        End Function

        Public Function element_shape(element_id As Integer) As String
            ElementValidity(element_id)
            Return ElementWrapper.ShapeName(GetModel.Element(element_id).Shape)
        End Function

        Public Function volume(element_id As Integer) As Double
            ElementValidity(element_id)
            ' The pose comes from the shared cache, so results reflect the model as it was when
            ' the cache was last built.
            Return GetModel.ElementVolume(element_id, Pose(element_id), False)
        End Function

        Public Function surface_area(face_id As FaceId) As Double
            Dim face = FaceValidity(face_id)
            Return GetModel.FaceArea(face, False, Pose(face.ElemID))
        End Function


        Public Function mass(element_id As Integer) As Double
            ElementValidity(element_id)
            Return GetModel.ElementMass(element_id, Pose(element_id))
        End Function


        Public Function centroid(element_id As Integer) As Vector
            ElementValidity(element_id)
            ' The centroid is computed on the element fetched from the same model that supplied
            ' the pose.
            Return VectorDoubleToVector(CenterOfMass.Centroid(GetModel(), GetModel.Element(element_id), False, Pose(element_id), Nothing))
        End Function


        Public Function material_property(material As String, [property] As String, ply_id As Integer?) As Object
            Dim thisMaterial = GetMaterial(material, False)
            Dim propId = GetMaterialPropertyId(thisMaterial, [property], ply_id, False)
            Dim value As Object

            ' Nothing here means GetMaterialPropertyId routed the name to a special case, so the
            ' value is read by property name instead of through Prop.
            If propId Is Nothing Then
                If [property] = "material" Then
                    ' The null-conditional returns Nothing when the ply has no material, rather
                    ' than throwing.
                    value = thisMaterial.PlyMaterial(ply_id.Value)?.Name
                ElseIf [property] = "thickness" Then
                    value = thisMaterial.PlyThickness(ply_id.Value)
                ElseIf [property] = "angle" Then
                    value = thisMaterial.PlyAnglePlyOrNot(ply_id.Value)

                ElseIf [property] = StressStrainCurve.limlName Then
                    Dim lst As New List(Of List(Of Double))
                    For Each row In thisMaterial.PlasticHardeningCurve.NativeValues
                        ' Only the first two columns of each curve row are kept, so every returned
                        ' row has exactly two numbers.
                        Dim rowlist As New List(Of Double)(New Double() {row(0), row(1)})
                        lst.Add(rowlist)
                    Next
                    value = lst
                ElseIf [property] = MaterialProperties.PropName(MaterialProp.FirstThermal) _
                Or [property] = MaterialProperties.PropName(MaterialProp.SpecificHeat) _
                Or [property] = MaterialProperties.PropName(MaterialProp.Conductivity) Then
                    Dim lst As New List(Of List(Of Double))
                    ' Each returned row is the pair [temperature, value], taken in the
                    ' dictionary's key order.
                    Dim dict = thisMaterial.GetTempDependentValues(thisMaterial.PropertyIdFromName([property]).Value)
                    For Each temp In dict.Keys
                        Dim rowlist As New List(Of Double)(New Double() {temp, dict(temp)})
                        lst.Add(rowlist)
                    Next
                    value = lst
                ElseIf [property] = MaterialProperties.PropNameCcxCustomMaterial Then
                    value = thisMaterial.CcxCustomText
                ElseIf [property] = MaterialProperties.PropNameRadiossLawName Then
                    value = thisMaterial.RadiossLawName
                ElseIf [property] = MaterialProperties.PropNameRadiossUnitId Then
                    value = thisMaterial.RadiossUnitId
                ElseIf [property] = MaterialProperties.PropNameRadiossCustomMaterial Then
                    value = thisMaterial.RadiossCustomText
                Else
                    Throw New Exception("E274563")
                End If
            Else
                ' Properties resolved to an id are all read through the generic Prop accessor.
                value = thisMaterial.Prop(propId.Value)
            End If

            Return value
        End Function


        Public Function material_type(material As String, group As String) As String
            Dim thisMaterial = GetMaterial(material, False)
            ' The group name selects which type category's name is returned, and an unknown group
            ' throws instead of returning Nothing.
            Select Case group
                Case MaterialProperties.GroupNameGeometric
                    Return thisMaterial.GetTypeNameGeo
                Case MaterialProperties.GroupNameMechanical
                    Return thisMaterial.GetTypeNameMech
                Case MaterialProperties.GroupNameDensity
                    Return thisMaterial.GetTypeNameDensity
                Case MaterialProperties.GroupNamePlastic
                    Return thisMaterial.GetTypeNamePlastic
                Case MaterialProperties.GroupNameThermal
                    Return thisMaterial.GetTypeNameTherm
                Case MaterialProperties.GroupNameEM
                    Return thisMaterial.GetTypeNameEM
                Case MaterialProperties.GroupNameFailure
                    Return thisMaterial.GetTypeNameFailure
                Case MaterialProperties.GroupNamePiezoelectric
                    Return thisMaterial.GetTypeNamePiezoelectric
                Case MaterialProperties.GroupNameCcx
                    Return thisMaterial.GetTypeNameCcx
                Case MaterialProperties.GroupNameRadioss
                    Return thisMaterial.GetTypeNameRadioss
                Case Else
                    Throw New Exception("Invalid material group """ & group & """.")
            End Select
        End Function


        Public Function material(component As String) As String
            Dim componentId = GetComponentId(component)
            Dim matid = GetModel.Components.Item(componentId).Material
            ' Returns Nothing when the component has no material assigned, instead of throwing.
            If matid IsNot Nothing Then Return matid.Name
            Return Nothing
        End Function


        Public Function element_component(element_id As Integer) As String
            ElementValidity(element_id)
            Dim compid = GetModel.Element(element_id).ComponentId
            ' The component id stored on the element is turned back into the name callers use
            ' elsewhere in this class.
            Return GetModel.Components.Name(compid)
        End Function


        Public Function component_elements(component As String) As List(Of Integer)
            Dim compId As Integer = GetComponentId(component)
            ' A fresh MaterialToElement is built from the current model on every call, so the
            ' result follows the model's present element assignments.
            Dim mtoe As New MaterialToElement(GetModel())
            Return mtoe.ElemIdsOfComponent(compId)
        End Function


        Public Function components() As List(Of String)
            Return GetModel.Components.Names
        End Function


        Public Function named_selections() As List(Of String)
            Dim allNSs = New List(Of String)
            For Each ns In GetModel.NamedSelections.Items
                ' A selection is listed when it is not hidden or when it is direct, so hidden
                ' direct selections are still returned.
                If Not ns.Hidden Or ns.IsDirect Then allNSs.Add(ns.Name)
            Next
            Return allNSs
        End Function


        Public Function named_selection(name As String) As Object
            Dim ns = GetNamedSelection(name)

            ' Node and element selections enumerate as integer ids, while face selections
            ' enumerate as AFace objects that are converted to FaceId.
            If ns.MatchesType(SelectionType.Nodes) Or ns.MatchesType(SelectionType.Elements) Then
                Dim ids = New List(Of Integer)
                ids.AddRange(ns)
                Return ids
            ElseIf ns.MatchesType(SelectionType.Faces) Then
                Dim ids = New List(Of FaceId)
                For Each face As AFace In ns
                    ids.Add(New FaceId(face.ElemID, face.FaceID))
                Next
                Return ids
            End If

            Throw New Exception("E293245") ' should never happen
        End Function


        Public Function GetNamedSelection(name As String) As INamedSelection
            Dim ns = GetModel.NamedSelections.GetByName(name)
            If ns Is Nothing Then Throw New Exception("Named selection """ & name & """ does not exist.")
            Return ns
        End Function


        Public Function InputListOfNullableDoubles(valuelist As Object) As List(Of Double?)
            Dim lst = New List(Of Double?)
            ' valuelist is enumerated late-bound, so any enumerable works. A null entry stays
            ' Nothing, and every other entry goes through CDbl, which throws on values it cannot
            ' convert.
            For Each v In valuelist
                If v Is Nothing Then
                    lst.Add(Nothing)
                Else
                    lst.Add(CDbl(v))
                End If
            Next
            Return lst
        End Function


        Public Function InputListOfLists(valuelist As Object, rowLength As Integer) As List(Of List(Of Double))
            Dim lst = New List(Of List(Of Double))
            For Each row In valuelist
                Dim rowList = New List(Of Double)
                ' Each value is converted to Double as it is enumerated, so a non-numeric entry
                ' throws before the row length is checked.
                For Each value As Double In row
                    rowList.Add(value)
                Next
                lst.Add(rowList)
                Dim numcols = rowList.Count
                ' The row is measured after it is filled, and the first row of the wrong length
                ' aborts the whole conversion. An empty outer list returns an empty result.
                If numcols <> rowLength Then Throw New Exception("Invalid number of values in row of tabular property. Is " & numcols & " but must be " & rowLength & ".")
            Next
            Return lst
        End Function


        Public Function LengthUnitSystem(unit As String) As UnitSystem
            Dim us As UnitSystem = Nothing
            ' A null, empty or unparsable unit string returns Nothing. Otherwise the UnitSystem
            ' has only its QuantityType.First slot set from the string.
            If Not String.IsNullOrEmpty(unit) Then
                Dim uc = New UnitClass(QuantityType.First)
                If uc.SetFromString(unit) Then
                    us = New UnitSystem
                    us(QuantityType.First) = uc
                End If
            End If
            Return us
        End Function


    End Class


    ''' <summary>
    ''' An immutable element-and-face-number pair used to pass face references in and out of the API
    ''' methods.
    ''' </summary>
    Public Class FaceId
        Public ReadOnly element_id, face_number As Integer
        Public Sub New(ByVal element_id As Integer, ByVal face_number As Integer)
            Me.element_id = element_id
            Me.face_number = face_number
        End Sub

        ''' <summary>For debugging.</summary>
        Public Function __repr__() As String
            ' For element 12, face 3, this gives "FaceId(12, 3)".
            Return "FaceId(" & element_id & ", " & face_number & ")"
        End Function
    End Class

End Namespace
