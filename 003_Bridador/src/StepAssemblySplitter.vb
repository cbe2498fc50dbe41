' Splits a parsed STEP assembly into a tree of AssemblyNode objects, each holding new STEP files
' for its part's bodies. Split parses the file, and BuildTree turns each
' CONTEXT_DEPENDENT_SHAPE_REPRESENTATION into a parent/child edge between product definition
' formations. It then builds the node tree under a root named after the file. GenerateBodyFiles
' walks that tree depth-first and passes each node the path from the root. It gathers the entity
' instances the part needs by following references downward (FindChildren) and upward
' (ParentsByKeyword), and MakeBodyFile copies them into fresh StepFile objects. Every node reports
' through one shared ErrorCollector, and Split skips body generation once an error message has
' been recorded.
Imports System.IO
Imports Bridador.StepFile

Friend NotInheritable Class StepAssemblySplitter
	''' <summary>
	''' Keeps only the latest failure: each Fail writes to the debug log and overwrites Message, and
	''' callers treat a null or empty Message as success.
	''' </summary>
	Private Class ErrorCollector
		Public Message As String = Nothing
		Public Sub Fail(message As String)
			DebugLog.GetInstance().AppendLine("Split step assembly. " + message, DebugLog.LogLevel.Error)
			Me.Message = message
		End Sub
	End Class
	''' <summary>
	''' One part occurrence in the assembly tree; the root node made by the first constructor has no
	''' instance, edge or Key, and its direct children get keys built from an empty parent key.
	''' </summary>
	Public Class AssemblyNode
		Public InstanceName As String
		Public ParentEdgeName As String
		Public Children As List(Of AssemblyNode) = New List(Of AssemblyNode)()
		Public OriginalName As String
		''' <summary>
		''' Stays Nothing until GenerateBodyFiles reaches the point where it creates the list, so an
		''' early error return leaves it Nothing.
		''' </summary>
		Public BodyFiles As List(Of BodyNode)
		''' <summary>
		''' Set only for nodes reached through an edge, by FindOccurrenceSignals.
		''' </summary>
		Public OccurrenceId As String
		Public Placement As Double()
		Public Key As String
		Private ReportError As DelegateStringSub
		''' <summary>
		''' Root constructor: wraps the top-level nodes built by BuildTree and uses the file name as
		''' OriginalName.
		''' </summary>
		Public Sub New(fileName As String, children As List(Of AssemblyNode), reportError As DelegateStringSub)
			Me.InstanceName = Nothing
			Me.ParentEdgeName = Nothing
			Me.OriginalName = fileName
			Me.Children = children
			Me.BodyFiles = Nothing
			Me.ReportError = reportError
		End Sub
		''' <summary>
		''' Recursive constructor: builds this node, then one child per edge listed in subtrees for
		''' this instance; parameter 1 of the instance's only record must be a ParameterString or
		''' the cast fails.
		''' </summary>
		Public Sub New(instanceName As String, parentEdgeName As String, parentKey As String, edges As Dictionary(Of String, Tuple(Of String, String)), subtrees As Dictionary(Of String, List(Of String)), dataSection As DataSection, reportError As DelegateStringSub)
			Me.InstanceName = instanceName
			Me.ParentEdgeName = parentEdgeName
			' The edge name is preferred so two occurrences of one part under the same parent get
			' distinct keys, e.g. a root child "#12" gives "/#12" and its child through edge "#40"
			' gives "/#12/#40".
			Me.Key = parentKey + "/" + If(parentEdgeName, instanceName)
			Me.OriginalName = CType(dataSection.EntityInstances(instanceName).OnlyRecord().Parameters.Parameters(1), ParameterString).Value
			Me.ReportError = reportError
			If parentEdgeName IsNot Nothing Then
				Me.FindOccurrenceSignals(dataSection, parentEdgeName)
			End If
			' subtrees maps a parent instance to its edge names, and edges maps each edge name to
			' (parent, child), so Item2 is the child to descend into.
			If subtrees.ContainsKey(instanceName) Then
				For Each childEdgeName In subtrees(instanceName)
					Dim childInstanceName = edges(childEdgeName).Item2
					Me.Children.Add(New AssemblyNode(childInstanceName, childEdgeName, Me.Key, edges, subtrees, dataSection, reportError))
				Next
			End If
		End Sub
		''' <summary>
		''' The edge's parameter 1 leads to a shape instance whose parameter 2 should be a
		''' NEXT_ASSEMBLY_USAGE_OCCURRENCE, whose first string becomes OccurrenceId; parameter 0
		''' leads to the transformation record that supplies Placement.
		''' </summary>
		Private Sub FindOccurrenceSignals(dataSection As DataSection, edgeName As String)
			Dim edge = dataSection.EntityInstances(edgeName).OnlyRecord()

			Dim nextEntity As EntityInstance = Nothing
			If dataSection.EntityInstances.TryGetValue(edge.Parameters.Parameters(1).ToP21String(), nextEntity) Then
				' If OnlyRecord returns Nothing the comparison yields Nothing, which If treats as
				' False, so the branch is skipped.
				If nextEntity.OnlyRecord()?.Parameters.Parameters.Count > 2 Then
					Dim nauo As EntityInstance = Nothing
					If dataSection.EntityInstances.TryGetValue(nextEntity.OnlyRecord().Parameters.Parameters(2).ToP21String(), nauo) Then
						If nauo.OnlyRecord()?.Keyword = "NEXT_ASSEMBLY_USAGE_OCCURRENCE" Then
							Dim nextAssemblyUsageOccurrence = TryCast(nauo.OnlyRecord().Parameters.Parameters(0), ParameterString)
							If nextAssemblyUsageOccurrence IsNot Nothing Then
								Me.OccurrenceId = nextAssemblyUsageOccurrence.Value
							End If
						End If
					End If
				End If

			End If

			Dim pd1 As EntityInstance = Nothing
			If dataSection.EntityInstances.TryGetValue(edge.Parameters.Parameters(0).ToP21String(), pd1) Then
				' The instance may hold several records; each
				' REPRESENTATION_RELATIONSHIP_WITH_TRANSFORMATION record replaces Placement, so
				' the last one wins.
				For Each record In pd1.Records
					If record.Keyword = "REPRESENTATION_RELATIONSHIP_WITH_TRANSFORMATION" AndAlso record.Parameters.Parameters.Count > 0 Then
						Dim ret = New List(Of Double)()
						CollectNumbers(dataSection, record.Parameters.Parameters(0), ret)
						Me.Placement = ret.ToArray()
					End If
				Next
			End If
		End Sub
		''' <summary>
		''' Flattens a parameter tree depth-first into numbers: plain numeric tokens are parsed,
		''' lists and typed parameters are descended, references are resolved and every record of
		''' the target is walked. String parameters match no branch and add nothing, so a list like
		''' ('p', (1.,2.,3.)) gives [1, 2, 3].
		''' </summary>
		Private Shared Sub CollectNumbers(dataSection As DataSection, parameter As IParameter, numbers As List(Of Double))
			' Uses InvariantCulture.
			If TypeOf parameter Is ParameterDumb Then
				Dim number As Double
				' Tokens that do not parse as numbers are dropped silently rather than failing the
				' whole collection.
				If Double.TryParse(DirectCast(parameter, ParameterDumb).Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then
					numbers.Add(number)
				End If
			ElseIf TypeOf parameter Is ParameterList Then
				For Each subParam In DirectCast(parameter, ParameterList).Parameters
					CollectNumbers(dataSection, subParam, numbers)
				Next
			ElseIf TypeOf parameter Is TypedParameter Then
				CollectNumbers(dataSection, DirectCast(parameter, TypedParameter).Parameter, numbers)
			ElseIf TypeOf parameter Is ParameterOccurrenceName Then
				Dim pd As EntityInstance = Nothing
				If dataSection.EntityInstances.TryGetValue(parameter.ToP21String(), pd) Then
					For Each record In pd.Records
						CollectNumbers(dataSection, record.Parameters, numbers)
					Next
				End If
			End If
		End Sub
		''' <summary>
		''' One output STEP file with summary signals (topology counts and an axis-aligned bounding
		''' box) used to describe the body.
		''' </summary>
		Public Class BodyNode
			Public InstanceName As String

			Public OriginalName As String
			Public Data As StepFile

			Public Key As String

			Public FaceCount As Integer
			Public EdgeCount As Integer
			Public VertexCount As Integer

			Public BoundsMin As Double()
			Public BoundsMax As Double()
		End Class
		''' <summary>
		''' Computes the signals over the set of entities transitively referenced by the given
		''' items; the items themselves are not counted.
		''' </summary>
		Private Shared Sub FindBodySignals(dataSection As DataSection, body As BodyNode, representationItemNames As IEnumerable(Of String))
			Dim faceCount As Integer = 0
			Dim edgeCount As Integer = 0
			Dim vertexCount As Integer = 0
			Dim boundsMin As Double() = Nothing
			Dim boundsMax As Double() = Nothing

			' Used as a set so an entity reached from several items is counted once.
			Dim bodyComponents As New Dictionary(Of String, Integer)()
			For Each name In representationItemNames
				For Each name2 In StepAssemblySplitter.FindChildren(dataSection, name)
					bodyComponents(name2) = 0
				Next
			Next

			For Each name In bodyComponents.Keys
				Dim rec = dataSection.EntityInstances(name).OnlyRecord()
				Select Case If(rec Is Nothing, Nothing, rec.Keyword)

					' Both face keywords count as faces; other keywords are ignored.
					Case "ADVANCED_FACE", "FACE_SURFACE"
						faceCount += 1

					Case "EDGE_CURVE"
						edgeCount += 1

					Case "VERTEX_POINT"
						vertexCount += 1

					Case "CARTESIAN_POINT"
						Dim ret = New List(Of Double)()
						If rec.Parameters.Parameters.Count > 1 Then
							CollectNumbers(dataSection, rec.Parameters.Parameters(1), ret)
						End If
						' Bounds come from every CARTESIAN_POINT reached, e.g. (0,0,0) then
						' (2,-1,5) gives min (0,-1,0) and max (2,0,5).
						If boundsMin Is Nothing Then
							boundsMin = ret.ToArray()
							' Two separate ToArray calls so min and max are distinct arrays;
							' sharing one array would make the in-place updates below overwrite
							' each other.
							boundsMax = ret.ToArray()
						ElseIf ret.Count = boundsMin.Length Then
							For i = 0 To ret.Count - 1
								boundsMin(i) = Math.Min(boundsMin(i), ret(i))
								boundsMax(i) = Math.Max(boundsMax(i), ret(i))
							Next
						End If
				End Select
			Next

			body.FaceCount = faceCount
			body.EdgeCount = edgeCount
			body.VertexCount = vertexCount
			body.BoundsMin = boundsMin
			body.BoundsMax = boundsMax
		End Sub
		''' <summary>
		''' Builds this node's body files from the entities needed by the node and all its
		''' ancestors, then recurses. path runs from the first tree level down to this node and is
		''' empty for the root, so the root gets an empty BodyFiles list.
		''' </summary>
		Public Sub GenerateBodyFiles(path As IList(Of AssemblyNode), data As StepFile, oneItemPerPart As Boolean)
			Dim dataSection As DataSection = Nothing
			If data.DataSections.Count >= 1 Then
				dataSection = data.DataSections(0)
			Else
				Me.ReportError("No data section")
				Return
			End If

			' This flood-fill algorithm enumerates and keeps all the STEP records necessary to re-create
			' this part and its ancestors, but not its children.
			Dim remainingNames = New Dictionary(Of String, Integer)()
			' For each ancestor edge, keep the edge and everything it references. Several
			' referenced keywords also pull in the instances that point back at them, which a
			' downward walk alone cannot reach.
			For Each node In path
				Dim edgeName = node.ParentEdgeName
				If Not String.IsNullOrEmpty(edgeName) Then
					remainingNames(edgeName) = 0
					For Each childName In FindChildren(dataSection, edgeName)
						remainingNames(childName) = 0
						Dim childInstance = dataSection.EntityInstances(childName)
						Select Case If(childInstance.OnlyRecord()?.Keyword, Nothing)
							Case "APPLICATION_CONTEXT"
								' This makes no sense; it'll be keyed to some other application on the same part.  But keep like FreeCAD does.
								For Each protocol In StepAssemblySplitter.ParentsByKeyword(dataSection, childName, "APPLICATION_PROTOCOL_DEFINITION")
									remainingNames(protocol) = 0
								Next
							Case "PRODUCT"
								For Each productDefinitionFormation In StepAssemblySplitter.ParentsByKeyword(dataSection, childName, "PRODUCT_RELATED_PRODUCT_CATEGORY")
									remainingNames(productDefinitionFormation) = 0
								Next
							Case "PRODUCT_DEFINITION"
								For Each productDefinitionShape In StepAssemblySplitter.ParentsByKeyword(dataSection, childName, "PRODUCT_DEFINITION_SHAPE")
									remainingNames(productDefinitionShape) = 0

									For Each shapeRepresentation In StepAssemblySplitter.ParentsByKeyword(dataSection, productDefinitionShape, "SHAPE_DEFINITION_REPRESENTATION")
										remainingNames(shapeRepresentation) = 0
									Next
								Next
						End Select
					Next
				End If
			Next

			' Set of shape representations whose body items belong to this part; each must later
			' appear in bodies.
			Dim representationItemNames = New Dictionary(Of String, Integer)()
			If path.Count > 0 Then
				' The last path entry is this node itself.
				Dim instanceName = path(path.Count - 1).InstanceName
				remainingNames(instanceName) = 0

				' Climbs upward through the instances that reference each level: formation, then
				' PRODUCT_DEFINITION, PRODUCT_DEFINITION_SHAPE and
				' SHAPE_DEFINITION_REPRESENTATION, keeping each one.
				For Each productDefinitionFormation In StepAssemblySplitter.ParentsByKeyword(dataSection, instanceName, "PRODUCT_DEFINITION_FORMATION", "PRODUCT_DEFINITION_FORMATION_WITH_SPECIFIED_SOURCE")
					remainingNames(productDefinitionFormation) = 0

					For Each productDefinition In StepAssemblySplitter.ParentsByKeyword(dataSection, productDefinitionFormation, "PRODUCT_DEFINITION")
						remainingNames(productDefinition) = 0

						For Each productDefinitionShape In StepAssemblySplitter.ParentsByKeyword(dataSection, productDefinition, "PRODUCT_DEFINITION_SHAPE")
							remainingNames(productDefinitionShape) = 0

							For Each shapeDefinitionRepresentation In StepAssemblySplitter.ParentsByKeyword(dataSection, productDefinitionShape, "SHAPE_DEFINITION_REPRESENTATION")
								remainingNames(shapeDefinitionRepresentation) = 0
								' The main shape and transformation.
								Dim shapeRepresentation = StepAssemblySplitter.GetParameter(dataSection, shapeDefinitionRepresentation, New String() {"SHAPE_DEFINITION_REPRESENTATION"}, 1, Me.ReportError)
								If shapeRepresentation Is Nothing Then
									Return
								End If
								representationItemNames(shapeRepresentation) = 0
								remainingNames(shapeRepresentation) = 0

								' Linked objects with additional transformations that may also include bodies.
								For Each shapeRepresentationRelationship In StepAssemblySplitter.ParentsByKeyword(dataSection, shapeRepresentation, "SHAPE_REPRESENTATION_RELATIONSHIP")
									remainingNames(shapeRepresentationRelationship) = 0
									' Both related representations (parameters 2 and 3) are
									' treated as holding this part's items.
									Dim a = StepAssemblySplitter.GetParameter(dataSection, shapeRepresentationRelationship, New String() {"SHAPE_REPRESENTATION_RELATIONSHIP"}, 2, Me.ReportError)
									Dim b = StepAssemblySplitter.GetParameter(dataSection, shapeRepresentationRelationship, New String() {"SHAPE_REPRESENTATION_RELATIONSHIP"}, 3, Me.ReportError)
									If a Is Nothing Or b Is Nothing Then
										Return
									End If
									representationItemNames(a) = 0
									representationItemNames(b) = 0
								Next
							Next
						Next
					Next
				Next

				' Downward closure of this part itself; only these two keywords get reverse
				' lookups here.
				For Each childName In StepAssemblySplitter.FindChildren(dataSection, instanceName)
					remainingNames(childName) = 0
					Dim childInstance = dataSection.EntityInstances(childName)
					Select Case If(childInstance.OnlyRecord()?.Keyword, Nothing)
						Case "APPLICATION_CONTEXT"
							' This makes no sense; it'll be keyed to some other application on the same part.  But keep like FreeCAD does.
							For Each parent In StepAssemblySplitter.ParentsByKeyword(dataSection, childName, "APPLICATION_PROTOCOL_DEFINITION")
								remainingNames(parent) = 0
							Next
						Case "PRODUCT"
							For Each parent In StepAssemblySplitter.ParentsByKeyword(dataSection, childName, "PRODUCT_RELATED_PRODUCT_CATEGORY")
								remainingNames(parent) = 0
							Next
					End Select
				Next
			End If

			' Child-most bodies, for all parents.
			Dim grandChildNames = New Dictionary(Of String, Integer)()
			' Collected into a separate dictionary because adding to remainingNames while
			' enumerating its Keys would throw. The single pass adds the references of the
			' instances found by reverse lookup, but reverse lookups are not repeated for them.
			For Each name In remainingNames.Keys
				For Each grandChildName In StepAssemblySplitter.FindChildren(dataSection, name)
					grandChildNames(grandChildName) = 0
				Next
			Next
			For Each childName In grandChildNames.Keys
				remainingNames(childName) = 0
			Next

			' Maps each kept shape representation to the positions in its item list (parameter 1)
			' that hold bodies. For example, items (#10 placement, #11 MANIFOLD_SOLID_BREP, #12
			' BREP_WITH_VOIDS) give [1, 2].
			Dim bodies = New Dictionary(Of String, List(Of Integer))()
			For Each instanceName In remainingNames.Keys
				Dim instance = dataSection.EntityInstances(instanceName)
				If instance.OnlyRecord()?.Keyword = "SHAPE_REPRESENTATION" Or instance.OnlyRecord()?.Keyword = "ADVANCED_BREP_SHAPE_REPRESENTATION" Or instance.OnlyRecord()?.Keyword = "MANIFOLD_SURFACE_SHAPE_REPRESENTATION" Or instance.OnlyRecord()?.Keyword = "GEOMETRICALLY_BOUNDED_WIREFRAME_SHAPE_REPRESENTATION" Then
					Dim firstParameter As IParameter = instance.OnlyRecord().Parameters.Parameters(1)
					Dim list As ParameterList = Nothing
					Dim bodyPositions = New List(Of Integer)()
					If TypeOf firstParameter Is ParameterList Then
						list = CType(firstParameter, ParameterList)
						For i As Integer = 0 To list.Parameters.Count - 1
							If TypeOf list.Parameters(i) Is ParameterOccurrenceName Then
								Dim name = list.Parameters(i).ToP21String()
								Dim keyword = dataSection.EntityInstances(name).OnlyRecord()?.Keyword
								Select Case keyword
									Case "SHELL_BASED_SURFACE_MODEL", "MANIFOLD_SOLID_BREP", "BREP_WITH_VOIDS", "GEOMETRIC_CURVE_SET"
										bodyPositions.Add(i)
									' Placements are kept in the list but are not bodies; any
									' other referenced keyword aborts the whole node.
									Case "AXIS2_PLACEMENT_3D"
									Case Else
										Me.ReportError("Unrecognized entity " & keyword & " referenced by entity instance " & instanceName & ".")
										Return
								End Select
							End If
						Next
					Else
						Me.ReportError("Unexpected type for parameter 1 in entity instance " & instanceName & ".")
						Return
					End If
					bodies(instanceName) = bodyPositions
				End If
			Next

			' If this instance has bodies, we should have representationItemNames entries for it.
			Me.BodyFiles = New List(Of BodyNode)()

			' Every representation from the product chain must have been classified above;
			' otherwise the node stops with an empty BodyFiles.
			For Each name In representationItemNames.Keys
				If Not bodies.ContainsKey(name) Then
					Me.ReportError("Unexpected entity instance " + vbCrLf + name + " = " + dataSection.EntityInstances(name).ToP21String())
					Return
				End If
			Next
			If oneItemPerPart Then
				Dim representationItemKeys As List(Of String)
				representationItemKeys = New List(Of String)()
				Dim singleStep = MakeBodyFile(data, dataSection, remainingNames, bodies, Function(testShapeRepresentation, itemIndex) representationItemNames.ContainsKey(testShapeRepresentation), representationItemKeys)
				If representationItemKeys.Count > 0 Then
					Dim [single] = New BodyNode() With {
						.InstanceName = Nothing,
						.Key = Key + "/*",
						.OriginalName = Me.OriginalName,
						.Data = singleStep
					}
					FindBodySignals(dataSection, [single], representationItemKeys)
					Me.BodyFiles.Add([single])
				End If
			Else
				For Each instanceName In representationItemNames.Keys
					' Previously needed to use a For Each here instead of something like a For with
					' a Select to get at the variable representationItemName, due to some weird bug in VB with closures.
					For Each index In bodies(instanceName)
						Dim representationItemKeys = New List(Of String)()
						' Keeps only the body at this position of this representation; non-body
						' positions are always kept by MakeBodyFile, so representationItemKeys
						' ends with exactly that one item name.
						Dim [single] = MakeBodyFile(data, dataSection, remainingNames, bodies, Function(testShapeRepresentation, itemIndex) testShapeRepresentation = instanceName And itemIndex = index, representationItemKeys)
						If representationItemKeys.Count > 0 Then
							Dim singleKey As String = representationItemKeys(0)
							' The body's name is parameter 0 of the kept item, which must be a
							' ParameterString.
							Dim body = New BodyNode() With {
								.InstanceName = singleKey,
								.Key = Key + "/" + singleKey,
								.OriginalName = CType(dataSection.EntityInstances(singleKey).OnlyRecord().Parameters.Parameters(0), ParameterString).Value,
								.Data = [single]
							}
							FindBodySignals(dataSection, body, representationItemKeys)
							Me.BodyFiles.Add(body)
						End If
					Next
				Next
			End If
			' Each child gets its own copy of the path so siblings do not share or extend one
			' list.
			For Each child In Me.Children
				Dim childPath = New List(Of AssemblyNode)(path)
				childPath.Add(child)
				child.GenerateBodyFiles(childPath, data, oneItemPerPart)
			Next
		End Sub
		''' <summary>
		''' Copies the kept instances into a new file. For each classified shape representation it
		''' rebuilds the item list, keeping non-body items always and body items only when keepBody
		''' accepts them, and appends each accepted item's name to representationItemNames. The kept
		''' instance set is fixed beforehand, so entities reachable only from dropped items are
		''' still copied.
		''' </summary>
		Private Shared Function MakeBodyFile(data As StepFile, dataSection As DataSection, instanceNamesToKeep As Dictionary(Of String, Integer), bodies As Dictionary(Of String, List(Of Integer)), keepBody As Func(Of String, Integer, Boolean), representationItemNames As List(Of String)) As StepFile
			' Cull the data section to only keep the given entity instances, and only the given shape representation items.
			Dim result As StepFile = data.CopyWithoutData()
			For Each name In instanceNamesToKeep.Keys
				Dim instance = dataSection.EntityInstances(name)
				If bodies.ContainsKey(name) Then
					Dim positions = bodies(name)
					Dim list As ParameterList = DirectCast(instance.OnlyRecord().Parameters.Parameters(1), ParameterList)
					' Copied before editing so the parsed data, which every node and later call
					' reuses, is not changed.
					instance = instance.DeepCopy()
					Dim newList As ParameterList = New ParameterList()
					For i As Integer = 0 To list.Parameters.Count - 1
						Dim parameter As IParameter = list.Parameters(i)
						If Not positions.Contains(i) Then
							newList.Parameters.Add(parameter)
						Else
							If keepBody(name, i) Then
								newList.Parameters.Add(parameter)
								representationItemNames.Add(parameter.ToP21String())
							End If
						End If
					Next
					instance.OnlyRecord().Parameters.Parameters(1) = newList
				End If
				' A second deep copy gives each output file its own instances, separate from the
				' unchanged parsed data.
				result.DataSections(0).EntityInstances(name) = instance.DeepCopy()
			Next

			Return result
		End Function
	End Class
	' Recursively collects the names of all instances referenced by the given instance name.
	' Returns keys, but not value, of result.
	Private Shared Function FindChildren(dataSection As DataSection, instanceName As String) As IEnumerable(Of String)
		' Used as a set; the starting instance is included only if a reference path leads back to
		' it.
		Dim result As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)()
		FindChildrenRecursive(dataSection, instanceName, result)
		Return result.Keys
	End Function
	Private Shared Sub FindChildrenRecursive(dataSection As DataSection, instanceName As String, ByRef result As Dictionary(Of String, Integer))
		Dim instance As EntityInstance = Nothing
		If dataSection.EntityInstances.TryGetValue(instanceName, instance) Then
			For Each childName In instance.ChildInstanceReferences()
				result(childName) = 0
				FindChildrenRecursive(dataSection, childName, result)
			Next
		End If
	End Sub
	''' <summary>
	''' Only shared members are used, so instances are prevented.
	''' </summary>
	Private Sub New()
	End Sub
	''' <summary>
	''' Returns the assembly tree, or Nothing if the file could not be parsed; errorMessage receives
	''' the last recorded failure or Nothing.
	''' </summary>
	Public Shared Function Split(fileName As String, oneItemPerPart As Boolean, ByRef errorMessage As String) As AssemblyNode
		Dim errors = New ErrorCollector()

		Dim result As AssemblyNode = Nothing
		Dim parser As StepParser = Nothing
		Try
			parser = New StepParser(fileName)
		Catch ex As Exception
			errors.Fail(ex.Message)
		End Try
		If parser IsNot Nothing Then
			Dim data = parser.Output
			Dim dataSection As DataSection
			If parser.Output.DataSections.Count >= 1 Then
				dataSection = parser.Output.DataSections(0)
			Else
				' With no data section an empty one is used, so the tree becomes a root with no
				' children.
				dataSection = New DataSection()
			End If
			result = BuildTree(fileName, dataSection, errors)
			' BuildTree returns Nothing only after recording an error, so this check also guards
			' the call on result.
			If String.IsNullOrEmpty(errors.Message) Then
				' The root starts with an empty path because it has no edge or instance of its
				' own.
				result.GenerateBodyFiles(New AssemblyNode(-1) {}, data, oneItemPerPart)
			End If
		End If
		errorMessage = errors.Message
		Return result
	End Function

	''' <summary>
	''' Each single-record CONTEXT_DEPENDENT_SHAPE_REPRESENTATION is resolved by a parameter chain.
	''' Parameter 1 gives the shape, and its parameter 2 gives the usage occurrence. Parameters 3
	''' and 4 of that occurrence give the parent and child definitions, and parameter 2 of each
	''' definition gives its formation. The resulting edge is keyed by the representation's name.
	''' </summary>
	Private Shared Function BuildTree(inputFileName As String, dataSection As DataSection, errors As ErrorCollector) As AssemblyNode
		' Collect all instances that are children in a product-definition relationship.
		Dim allChildren = New Dictionary(Of String, Integer)()
		' Collect PRODUCT_DEFINITION_RELATIONSHIP that relates NEXT_ASSEMBLY_USAGE_OCCURRENCE instances.
		Dim productDefinitionRelationshipToInstances = New Dictionary(Of String, Tuple(Of String, String))()
		For Each instance In dataSection.EntityInstances.Keys
			Dim entity As EntityInstance = dataSection.EntityInstances(instance)
			' Assume the instance is not complex (i.e. one with multiple entities).  Don't know what complex instances look like.
			' Assume the example files I have are not one of the weird ones that has stuff missing.
			If entity.Records.Count = 1 AndAlso entity.OnlyRecord().Keyword = "CONTEXT_DEPENDENT_SHAPE_REPRESENTATION" Then
				Dim representationRelationCarrier As String = entity.OnlyRecord().Parameters.Parameters(1).ToP21String()
				Dim parentId As String = GetParameter(dataSection, representationRelationCarrier, New String() {"PRODUCT_DEFINITION_SHAPE"}, 2, AddressOf errors.Fail)
				Dim parentPdC As String = GetParameter(dataSection, parentId, New String() {"NEXT_ASSEMBLY_USAGE_OCCURRENCE"}, 3, AddressOf errors.Fail)
				Dim parentPdId As String = GetParameter(dataSection, parentPdC, New String() {"PRODUCT_DEFINITION"}, 2, AddressOf errors.Fail)
				Dim parentPdfId As String = GetParameter(dataSection, parentPdId, New String() {"PRODUCT_DEFINITION_FORMATION", "PRODUCT_DEFINITION_FORMATION_WITH_SPECIFIED_SOURCE"}, 2, AddressOf errors.Fail)
				Dim childId As String = GetParameter(dataSection, parentId, New String() {"NEXT_ASSEMBLY_USAGE_OCCURRENCE"}, 4, AddressOf errors.Fail)
				Dim product_definition As String = GetParameter(dataSection, childId, New String() {"PRODUCT_DEFINITION"}, 2, AddressOf errors.Fail)
				Dim childPdfId As String = GetParameter(dataSection, product_definition, New String() {"PRODUCT_DEFINITION_FORMATION", "PRODUCT_DEFINITION_FORMATION_WITH_SPECIFIED_SOURCE"}, 2, AddressOf errors.Fail)

				' GetParameter returns Nothing after any failed step, so a broken chain yields no
				' edge, and the error check after the loop stops the build.
				If parentPdfId IsNot Nothing AndAlso childPdfId IsNot Nothing Then
					productDefinitionRelationshipToInstances(instance) = New Tuple(Of String, String)(parentPdfId, childPdfId)
					allChildren(parentPdfId) = 0
					allChildren(childPdfId) = 0
				End If
			End If
		Next
		If Not String.IsNullOrEmpty(errors.Message) Then
			Return Nothing
		End If
		' Collect all children that aren't parents in a product-definition relationship.
		Dim validRoots As New Dictionary(Of String, Integer)()
		' Holds every formation that appears as a child; parents not in it become roots.
		For Each edge In productDefinitionRelationshipToInstances.Values
			validRoots(edge.Item2) = 0
		Next
		Dim roots As New Dictionary(Of String, Integer)()
		For Each edge In productDefinitionRelationshipToInstances.Values
			If Not validRoots.ContainsKey(edge.Item1) Then
				roots(edge.Item1) = 0
			End If
		Next
		' Create a tree of children.
		Dim subtrees As New Dictionary(Of String, List(Of String))
		For Each edgeInstanceName In productDefinitionRelationshipToInstances.Keys
			Dim parentPdfId As String = productDefinitionRelationshipToInstances(edgeInstanceName).Item1
			If Not subtrees.ContainsKey(parentPdfId) Then
				subtrees(parentPdfId) = New List(Of String)()
			End If
			subtrees(parentPdfId).Add(edgeInstanceName)
		Next
		' Add roots not associated with a parent-child relationship.
		' Each of these roots is associated with a root assembly.
		' (CONTEXT_DEPENDENT_SHAPE_REPRESENTATION doesn't apply-- I guess you only connect to it via a PRODUCT_DEFINITION_SHAPE?)
		For Each instanceName In dataSection.EntityInstances.Keys
			Dim instance = dataSection.EntityInstances(instanceName)
			' PRODUCT instances whose names are not in allChildren are added as roots as well.
			If instance.Records.Count = 1 AndAlso instance.OnlyRecord().Keyword = "PRODUCT" Then
				If Not allChildren.ContainsKey(instanceName) Then
					roots(instanceName) = 0
				End If
			End If
		Next

		Dim nodes As New List(Of AssemblyNode)()
		For Each child In roots.Keys
			nodes.Add(New AssemblyNode(child, Nothing, "", productDefinitionRelationshipToInstances, subtrees, dataSection, AddressOf errors.Fail))
		Next

		Return New AssemblyNode(IO.Path.GetFileNameWithoutExtension(inputFileName), nodes, AddressOf errors.Fail)
	End Function
	''' <summary>
	''' Reverse lookup: returns the instances that reference instanceName and whose only record has
	''' either keyword. When keyword2 is Nothing, VB compares it as an empty string, and the
	''' IsNullOrEmpty guard keeps that from matching.
	''' </summary>
	Private Shared Function ParentsByKeyword(dataSection As DataSection, instanceName As String, keyword As String, Optional keyword2 As String = Nothing) As IEnumerable(Of String)
		Dim result As List(Of String) = New List(Of String)()
		Dim instance As EntityInstance = Nothing
		If dataSection.EntityInstances.TryGetValue(instanceName, instance) Then
			For Each parent In instance.ParentInstanceNames.Keys
				Dim parentInstance As EntityInstance = Nothing
				If dataSection.EntityInstances.TryGetValue(parent, parentInstance) Then
					Dim parentKeyword = If(parentInstance.OnlyRecord()?.Keyword, Nothing)
					If Not String.IsNullOrEmpty(parentKeyword) AndAlso (parentKeyword = keyword Or parentKeyword = keyword2) Then
						result.Add(parent)
					End If
				End If
			Next
		End If
		Return result
	End Function

	''' <summary>
	''' Returns the referenced name at parameterIndex, or Nothing with an error on a keyword
	''' mismatch or too few parameters. For example, index 4 on a record with 4 parameters fails
	''' since 4 &gt; 3. A Nothing input returns Nothing without an error, so a chain of calls stops
	''' after the first failure.
	''' </summary>
	Private Shared Function GetParameter(dataSection As DataSection, instanceName As String, expectedKeywords As IList(Of String), parameterIndex As Integer, reportError As DelegateStringSub) As String
		If instanceName Is Nothing Then
			Return Nothing
		End If
		Dim parent = dataSection.EntityInstances(instanceName)
		If Not expectedKeywords.Contains(parent.OnlyRecord().Keyword) Then
			reportError("Unexpected entity" + instanceName + "=" + parent.OnlyRecord().Keyword + ".")
			Return Nothing
		End If
		If parameterIndex > parent.OnlyRecord().Parameters.Parameters.Count - 1 Then
			reportError("Not enough parameters in " + parent.OnlyRecord().Keyword + ".")
			Return Nothing
		End If
		Return parent.OnlyRecord().Parameters.Parameters(parameterIndex).ToP21String()
	End Function
End Class
