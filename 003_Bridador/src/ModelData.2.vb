' Extends ModelData with file reading and writing, selection queries and user actions.
' ConvertShellOffsetsToSelectionProperties turns per-element shell offsets into element offset
' load properties. WriteLimlFile writes analysis settings, nodes, model collections and any
' results to an XML writer in a fixed order. ReadXYZFile and ReadNetGenVolFile add nodes and
' elements to a model; the volume reader can also build face selections and then call
' TransferFaceSelectionsToVolumeElements. The remaining methods read or act on the current named
' selection and on mesh coordinates, and several of them refresh the window view afterwards.
Option Explicit On

Imports Bridador.Commands
Imports UnitClass
Imports sdFEMesherInterface
Imports sdFEMaster

Partial Class ModelData
    Inherits ModelDataBase
#Region "File input output"
    ''' <summary>
    ''' Groups elements by unit and then by offset value, so each distinct offset becomes one new
    ''' element selection. For example, flat elements with offsets 2, 2 and 5 in the same unit give
    ''' two selections with two elements and one element. Each selection gets one spElementOffset
    ''' with its value on component "w". Every real element's offset is then zeroed, including
    ''' offsets that were only counted on non-flat elements.
    ''' </summary>
    Private Sub ConvertShellOffsetsToSelectionProperties()
        'The shell offset was used for flat shells with different offsets for each element. It makes sense to convert this to use an element offset spLoad.
        Dim shellOffsetsOnNonShells As Integer = 0
        ' Counts only flat elements that received a nonzero offset; it decides whether the
        ' conversion message is shown.
        Dim shellOffsetConverted As Integer = 0
        'This is intended to be used for the minimum number of elements
        Dim dict As New Dictionary(Of UnitClass.LoneUnit, Dictionary(Of Double, List(Of Integer)))
        ' Elements whose offset is exactly 0 are skipped, so they join no group and are not
        ' counted.
        For Each guiElementId As Integer In AllRealElementIds()
            Dim elem As ElementWrapper = [Element](guiElementId)
            Dim unit As New UnitClass.LoneUnit(elem.ShellOffsetWithUnit.Unit)
            Dim nativeValue = elem.ShellOffsetWithUnit.UserValue
            If nativeValue <> 0 Then
                'Do not convert if the shell offset was only defined on a nonshell element, just delete it.
                If elem.IsFlat Then
                    If dict.ContainsKey(unit) = False Then
                        dict(unit) = New Dictionary(Of Double, List(Of Integer))
                    End If
                    If dict(unit).ContainsKey(nativeValue) = False Then
                        dict(unit)(nativeValue) = New List(Of Integer)
                    End If
                    dict(unit)(nativeValue).Add(guiElementId)
                    shellOffsetConverted += 1
                Else
                    shellOffsetsOnNonShells += 1
                End If
            End If
        Next
        'put defined shell offsets into spLoad selection property.
        For Each unit In dict.Keys
            For Each shellOffsetNativeValue In dict(unit).Keys
                ' Creates one fresh selection for each unit and value pair, and fills it before
                ' the property that refers to it is built.
                Dim newElementSelection As ElementSelection = NamedSelections.AddElementSelection("", False)
                NamedSelections.SetDirect(spElementOffset.DefaultNameShared, newElementSelection)
                For Each elementID As Integer In dict(unit)(shellOffsetNativeValue)
                    NamedSelections.AddElement(Me, newElementSelection, elementID)
                Next
                Dim shellOffsetProperty As New spElementOffset(newElementSelection, Configurations)
                shellOffsetProperty.CoordSystem = spElementOffset.CoordinatesType.Element
                ' Stores the value in the unit it was entered in, read from the first quantity of
                ' the grouping unit.
                shellOffsetProperty.ComponentsByName()("w") = New LoadComponentFormula(shellOffsetNativeValue, unit.Unit(QuantityType.First))
                SelectionProperties.Add(shellOffsetProperty)
            Next shellOffsetNativeValue
        Next unit

        'delete shell offset on elements.
        For Each elementID As Integer In AllRealElementIds()
            ' Runs over all real elements after the properties exist, so a non-flat element's
            ' offset is dropped and not carried into any selection.
            [Element](elementID).PerElementShellOffset = 0
        Next

        ' Messages are raised only outside solution runs. Both counters still reflect the work
        ' above in either case.
        If IsSolution = False Then  'File read error produces extra forms which cause unneeded problems during parallel discretization.
            If shellOffsetConverted > 0 Then
                FileReadError("Shell offset in Element properties is no longer available. It will be converted to " & spElementOffset.DefaultNameShared & " in Loads & Constraints which behaves the same.")
            End If
            If shellOffsetsOnNonShells > 0 Then
                FileReadError(shellOffsetsOnNonShells.ToString & " shell offset on non-shell elements will be deleted.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for non-shell elements. For shells it measures the spread z0 of node distances
    ''' along the left face's normal, then forms y_max = L/2*z0, x_max = sqrt((L/2)^2 + z0^2) and
    ''' returns 4*y_max/(L*x_max^2). Example: L = 2 and z0 = 1 give y_max = 1 and x_max^2 = 2, so
    ''' the result is 4/(2*2) = 1. A flat shell has z0 = 0 and gives 0.
    ''' </summary>
    Private Function InverseRadiusOfCurvatureApprox(thisElement As ElementWrapper) As Double
        'R_hat=	4*y_max*x_max/(L2*(x_max^2+y_max^2))

        InverseRadiusOfCurvatureApprox = 0
        If thisElement.IsShell Then
            Dim L As Double = thisElement.LinearSize
            Dim n1 As VectorDouble = thisElement.Face(ElementFace_5to6.Left).NormalApprox(Nothing)

            ' Starting at the extreme doubles means the first node always replaces both bounds.
            Dim dMin As Double = Double.MaxValue
            Dim dMax As Double = Double.MinValue
            'Find distance to plane for each element node.
            For localNodeId = 1 To thisElement.EType
                ' Projects each undeformed node position onto the normal, so only the spread
                ' matters and the plane's absolute position does not.
                Dim d = thisElement.GetCoordinatesNonDeformed(localNodeId, Nothing).Dot(n1)
                dMin = Math.Min(d, dMin)
                dMax = Math.Max(d, dMax)
            Next
            Dim z0 As Double = dMax - dMin
            Dim y_max As Double = L / 2 * z0
            Dim x_max As Double = Math.Sqrt((L / 2) ^ 2 + z0 ^ 2)
            InverseRadiusOfCurvatureApprox = 4 * y_max / (L * x_max * x_max)
            ' A zero linear size can make the division NaN or infinite, and such results are
            ' reported as 0.
            If IsNaNOrInfinity(InverseRadiusOfCurvatureApprox) Then InverseRadiusOfCurvatureApprox = 0
        End If
    End Function

    ''' <summary>
    ''' Writes the analysis header, the shell normal preset and time step settings, the nodes, then
    ''' components, selection properties, initial conditions, materials and named selections. A
    ''' results block follows only if any result data exists. Progress is reported at 0, 0.1, 0.2
    ''' and 1 when a worker is given.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, bgw As SlowThreadBgw)
        If bgw IsNot Nothing Then bgw.ReportProgress(0)
        Writer.WriteStartElement("analysis")
        Writer.WriteAttributeString("type", AnalysisTypeCode(AnalysisType))
        ' The internal solver writes no solver attribute. The first solver type writes one of two
        ' names depending on the Femaster flag.
        Select Case Solver
            Case SolverType.CCX
                If Femaster Then
                    Writer.WriteAttributeString("solver", "femaster")
                Else
                    Writer.WriteAttributeString("solver", "ccx")
                End If
            Case SolverType.Radioss
                Writer.WriteAttributeString("solver", "radioss")
            Case SolverType.Mystran
                Writer.WriteAttributeString("solver", "mystran")
            Case SolverType.CodeAster
                Writer.WriteAttributeString("solver", "code_aster")
            Case SolverType.Internal
        End Select
        ' Optional attributes are written only when they differ from their defaults, so a reader
        ' must treat a missing attribute as the default.
        If IsToleranceDefault() = False Then Writer.WriteAttributeString("tol", ConvergenceTolerance)
        If ModalResponse Then Writer.WriteAttributeString("modesuperposition", BoolToWord(True))
        If NumberOfModes <> 0 Then Writer.WriteAttributeString("maxmode", NumberOfModes)
        If NonZero(EigenShiftPoint) Then Writer.WriteAttributeString("shift", EigenShiftPoint)
        Writer.WriteEndElement()
        If ShellNormalPreset <> ShellNormalPresetType.None Then
            Writer.WriteElementString("x_shellnormalpreset", ShellNormalPreset.ToString)
        End If
        TimeStepSettings.WriteLimlFileSettings(Writer)

        ' Node ids are written as the sequence 1 to NumNodes with their mesh coordinates.
        For nodeId As Integer = 1 To NumNodes
            Writer.WriteStartElement("node")
            Writer.WriteAttributeString("nid", "", CStr(nodeId))
            Writer.WriteAttributeString("x", "", Mesh.X(nodeId))
            Writer.WriteAttributeString("y", "", Mesh.Y(nodeId))
            Writer.WriteAttributeString("z", "", Mesh.Z(nodeId))
            Writer.WriteEndElement()
        Next
        If bgw IsNot Nothing Then bgw.ReportProgress(0.1R)


        Components.WriteLimlFile(Writer, Me) 'Components
        If bgw IsNot Nothing Then bgw.ReportProgress(0.2R)
        SelectionProperties.WriteLimlFile(Writer)
        InitialConditions.WriteLimlFile(Writer)
        Materials.WriteLimlFile(Writer, AnalysisType, Me)
        NamedSelections.WriteLimlFile(Writer)


        ' A results element is opened if there are field variables, modes, time steps or solver
        ' messages.
        If Not FieldVariables.IsEmpty() Or Modes.Count > 0 Or TimeSteps.Count > 0 Or SolverMessages IsNot Nothing Then
            Writer.WriteStartElement("results")
            Writer.WriteAttributeString("precision", "", If(ThisSolutionDoublePrecision, "double", "single"))
            For Each message As String In SolutionWarnings
                Writer.WriteElementString("warning", message)
            Next

            If SolverMessages IsNot Nothing Then SolverMessages.WriteLimlFile(Writer)

            ' The id lists are computed once and passed both to the id writer and to the field
            ' variable writer, so the two sections list the same nodes and elements.
            Dim nodeIdsWithValues As Dictionary(Of FieldVariableType, List(Of Integer)) = FieldVariables.NodesWithValues()
            Dim elementIdsWithValues As Dictionary(Of FieldVariableType, List(Of Integer)) = FieldVariables.ElementsWithValues()
            SolutionVariableCollection.WriteNodeAndElementIds(Writer, nodeIdsWithValues, elementIdsWithValues)

            FieldVariables.WriteLimlFile(Writer, Me, nodeIdsWithValues, elementIdsWithValues) 'Step level field variable results are contained here. Step level field variables are not optional because they may contain data for additional TimeStopSelections.
            Modes.WriteLimlFile(Writer, Me, bgw)
            TimeSteps.WriteLimlFile(Writer, Me, bgw)
            Writer.WriteEndElement()
        End If
        If bgw IsNot Nothing Then bgw.ReportProgress(1R)
    End Sub


#Region "primative input"
    ''' <summary>
    ''' Reads one point per line. Whitespace runs are collapsed, spaces next to commas are removed,
    ''' and the line is split on spaces, commas and tabs. For example, "  1.0 ,2.0   3.0" becomes
    ''' "1.0,2.0 3.0" and splits into three numbers. Lines that do not give exactly three numbers
    ''' are skipped silently. The function's value is never set to anything but True, while file
    ''' read exceptions propagate to the caller.
    ''' </summary>
    Shared Function ReadXYZFile(FileName As String, model As ModelData) As Boolean
        ReadXYZFile = True
        For Each line As String In System.IO.File.ReadAllLines(FileName)
            Dim node As String() = System.Text.RegularExpressions.Regex.Replace(System.Text.RegularExpressions.Regex.Replace(System.Text.RegularExpressions.Regex.Replace(line.Trim(), "\s+", " "), ",\s", ","), "\s,", ",").Split(" "c, ","c, vbTab)
            Dim f As Double
            ' With four fields and a non-numeric first field, the first field is dropped and the
            ' other three are shifted down before the three-field test.
            If node.Length = 4 AndAlso Double.TryParse(node(0), f) = False Then 'Exporting from openFoam created a space optional first column.
                node(0) = node(1)
                node(1) = node(2)
                node(2) = node(3)
                ReDim Preserve node(2)
            End If

            Dim p As VectorDouble
            ' The non-short-circuit And means all three TryParse calls run before the node is
            ' added.
            If node.Length = 3 AndAlso (ReadXYZFile And Double.TryParse(node(0), p.X) And Double.TryParse(node(1), p.Y) And Double.TryParse(node(2), p.Z)) Then
                model.AddNode(p.X, p.Y, p.Z)
            End If
        Next
    End Function

    ''' <summary>
    ''' Adds every point as a node, then every volume element as TET4 or TET10. If there are no
    ''' volume elements, or face selections are requested, surface elements are also added. Any
    ''' unknown node count returns False after a message. Any exception, including the one thrown by
    ''' the link converter, is caught and returns False. Nodes and elements added before a failure
    ''' stay in the model.
    ''' </summary>
    Shared Function ReadNetGenVolFile(FileName As String, ByRef SubDomains As Integer(), makeFaceSelections As Boolean, linkToGeometry As Boolean, model As ModelData) As Boolean
        Dim volFile As NetgenVolFile
        Try
            volFile = New NetgenVolFile(FileName)
            'Read in the nodes
            For i = 1 To volFile.NumberOfPoints
                model.AddNode(volFile(i).X, volFile(i).Y, volFile(i).Z)
            Next
            'Read in the volume elements
            For i = 1 To volFile.NumberOfVolumeElements
                If volFile.VolumeElementNumLinks(i) = 4 Then
                    'Read and make sure correct congruency for netgen. Netgen requires the same element orientation as ccx and mecwayf. Netgen uses right handed but ccx, mecwayf and Iron python script specifies left handed.
                    Dim elementLinks() As Integer = ConvertVolLinkOrderToInternal(ShapeType.TET4, volFile.VolumeElementLinks(i))
                    ' A negative signed volume means the opposite orientation, and swapping links
                    ' 0 and 2 reverses it before the element is added.
                    If model.SignedVolumeTet(elementLinks(0), elementLinks(1), elementLinks(2), elementLinks(3)) < 0 Then
                        Dim link2 As Integer = elementLinks(2)
                        elementLinks(2) = elementLinks(0)
                        elementLinks(0) = link2
                    End If
                    model.AddElement(ShapeType.TET4, elementLinks)
                ElseIf volFile.VolumeElementNumLinks(i) = 10 Then
                    model.AddElement(ShapeType.TET10, ConvertVolLinkOrderToInternal(ShapeType.TET10, volFile.VolumeElementLinks(i)))
                Else
                    MsgBox("Volume element " & CStr(i) & " has an unknown shape with " & volFile.VolumeElementNumLinks(i) & " nodes")
                    Return False
                End If
            Next

            If volFile.NumberOfVolumeElements = 0 Or makeFaceSelections Then
                'Create face selections and add surface elements to the element list.
                'Elements that are not in a face selection are given a boundary condition of 0 in the dat file so they are not analyzed at all by ccx.
                'The BC on elements that are in multiple face selections is undefined.
                Dim facesFromNetgenMapping As New Dictionary(Of ASurfaceId, INamedSelection)
                Dim surfaceNumber As Integer
                ' Sized after the volume elements are added, so the array can be indexed by the id
                ' of every surface element added below.
                If SubDomains IsNot Nothing Then ReDim SubDomains(model.NumElements() + volFile.NumberOfSurfaceElements)
                For i = 1 To volFile.NumberOfSurfaceElements
                    If volFile.SurfaceElementNumLinks(i) = 3 Then
                        model.AddElement(ShapeType.TRI3, ConvertVolLinkOrderToInternal(ShapeType.TRI3, volFile.SurfaceElementLinks(i)))
                    ElseIf volFile.SurfaceElementNumLinks(i) = 6 Then
                        model.AddElement(ShapeType.TRI6, ConvertVolLinkOrderToInternal(ShapeType.TRI6, volFile.SurfaceElementLinks(i)))
                    ElseIf volFile.SurfaceElementNumLinks(i) = 4 Then
                        model.AddElement(ShapeType.QUAD4, ConvertVolLinkOrderToInternal(ShapeType.QUAD4, volFile.SurfaceElementLinks(i)))
                    ElseIf volFile.SurfaceElementNumLinks(i) = 8 Then
                        model.AddElement(ShapeType.QUAD8, ConvertVolLinkOrderToInternal(ShapeType.QUAD8, volFile.SurfaceElementLinks(i)))
                    Else
                        MsgBox("Surface element " & CStr(i) & " has an unknown shape with " & volFile.SurfaceElementNumLinks(i) & " nodes")
                        Return False
                    End If

                    If makeFaceSelections Then
                        surfaceNumber = volFile.SurfaceNumber(i)
                        ' Each surface number gets two selections, one for each side, and both
                        ' receive the same element, as face 5 for the front side and face 6 for
                        ' the back.
                        For Each frontFace In {True, False}
                            Dim netgenFaceId As New ASurfaceId(surfaceNumber, frontFace)
                            ' The mapping makes each surface side create its selection only once,
                            ' whether it is a geometry-linked selection or one named "Surface n".
                            If facesFromNetgenMapping.ContainsKey(netgenFaceId) = False Then
                                If linkToGeometry Then
                                    facesFromNetgenMapping.Add(netgenFaceId, model.NamedSelections.MasterLinkedFaceSelection(New GeometrySurfaceId(-1, netgenFaceId)))
                                Else
                                    facesFromNetgenMapping.Add(netgenFaceId, model.NamedSelections.AddFaceSelection("Surface " & CStr(netgenFaceId.SurfaceNumber), False))
                                End If
                            End If
                            Dim faceNum As Integer
                            If netgenFaceId.FrontFace Then faceNum = 5 Else faceNum = 6 'Compared with FEMesherV2 GMsh they are flipped. This was tested from a simple extrusion of a square surface. They appear to agree with Salome but this needs to be tested again.
                            ' NumElements is the id of the surface element just added, because
                            ' that element was added at the top of this loop pass.
                            model.NamedSelections.AddFace(facesFromNetgenMapping(netgenFaceId), New AFace(model.NumElements, faceNum))
                        Next frontFace
                    End If
                    ' Stores the surface element's boundary condition under its new element id.
                    If SubDomains IsNot Nothing Then SubDomains(model.NumElements()) = volFile.BoundaryCondition(i)
                Next
                If makeFaceSelections Then
                    model.TransferFaceSelectionsToVolumeElements()
                End If
            End If
        Catch
            MsgBox("Error reading Netgen file " & FileName)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reorders one element's links from file order to internal order. TRI3, QUAD4 and TET4 are
    ''' copied in place. TRI6 and QUAD8 place file positions 0 to 2 or 0 to 3 at alternate internal
    ''' slots and fill the slots between them from the later positions. TET10 swaps the first two
    ''' links and rotates file positions 6 to 8. Any other shape throws.
    ''' </summary>
    Private Shared Function ConvertVolLinkOrderToInternal(shape As ShapeType, volLinks() As Integer) As Integer()
        Dim elementLinks(ElementImplementation.EType(shape)) As Integer
        Select Case shape
            Case ShapeType.TRI3
                elementLinks(0) = volLinks(0)
                elementLinks(1) = volLinks(1)
                elementLinks(2) = volLinks(2)
            Case ShapeType.TRI6
                elementLinks(0) = volLinks(0)
                elementLinks(1) = volLinks(5)
                elementLinks(2) = volLinks(1)
                elementLinks(3) = volLinks(3)
                elementLinks(4) = volLinks(2)
                elementLinks(5) = volLinks(4)
            Case ShapeType.QUAD4
                elementLinks(0) = volLinks(0)
                elementLinks(1) = volLinks(1)
                elementLinks(2) = volLinks(2)
                elementLinks(3) = volLinks(3)
            Case ShapeType.QUAD8
                elementLinks(0) = volLinks(0)
                elementLinks(1) = volLinks(4)
                elementLinks(2) = volLinks(1)
                elementLinks(3) = volLinks(7)
                elementLinks(4) = volLinks(2)
                elementLinks(5) = volLinks(5)
                elementLinks(6) = volLinks(3)
                elementLinks(7) = volLinks(6)
            Case ShapeType.TET4
                elementLinks(0) = volLinks(0)
                elementLinks(1) = volLinks(1)
                elementLinks(2) = volLinks(2)
                elementLinks(3) = volLinks(3)
            Case ShapeType.TET10
                elementLinks(0) = volLinks(1)
                elementLinks(1) = volLinks(0)
                elementLinks(2) = volLinks(2)
                elementLinks(3) = volLinks(3)
                elementLinks(4) = volLinks(4)
                elementLinks(5) = volLinks(5)
                elementLinks(6) = volLinks(7)
                elementLinks(7) = volLinks(8)
                elementLinks(8) = volLinks(6)
                elementLinks(9) = volLinks(9)
            Case Else
                Throw New Exception("E133432")
        End Select
        Return elementLinks
    End Function

    ''' <summary>
    ''' Copies face selections from planar elements onto volume elements, then removes the flat
    ''' elements. If every element is flat, the flat elements are kept, so a mesh made only of
    ''' surface elements is not emptied.
    ''' </summary>
    Public Sub TransferFaceSelectionsToVolumeElements()
        NamedSelections.CopyFaceSelectionsFromPlaneToVolume(Me)
        Dim newFaceSelectionsToShell As New List(Of Integer)
        For i = 1 To NumElements()
            If [Element](i).IsFlat Then
                newFaceSelectionsToShell.Add(i)
            End If
        Next
        If newFaceSelectionsToShell.Count < NumElements() Then
            'All elements in face selections are surface elements.
            DeleteElements(newFaceSelectionsToShell, False)
        End If

        'Delete empty face selections that were created for other thickness offsets.
        Dim emptyNamedSelections As New List(Of INamedSelection)
        ' Empty selections are collected first and deleted in a second loop, so the Items
        ' collection is not changed while it is being enumerated.
        For Each ns In NamedSelections.Items()
            If ns.Count = 0 Then
                emptyNamedSelections.Add(ns)
            End If
        Next
        For Each ns In emptyNamedSelections
            DeleteNamedSelection(ns)
        Next
    End Sub

#End Region 'primative input
#End Region 'File input output

    ''' <summary>
    ''' With emptySelectionIsFull set and nothing selected, returns every node id from 1 to
    ''' NumNodes. Otherwise it returns the current selection's nodes, which are converted from other
    ''' selection types when convertToNodes is set.
    ''' </summary>
    Public Function SelectedNodes(emptySelectionIsFull As Boolean, convertToNodes As Boolean) As List(Of Integer)
        SelectedNodes = New List(Of Integer)
        If emptySelectionIsFull And NamedSelections.CurrentSelectionIsEmpty Then
            'All
            For i = 1 To NumNodes()
                SelectedNodes.Add(i)
            Next i
        Else
            SelectedNodes.AddRange(NamedSelections.NodesInCurrentSelection(Me, convertToNodes))
        End If
    End Function

    Public Function SelectedFaces() As List(Of AFace)
        SelectedFaces = New List(Of AFace)
        SelectedFaces.AddRange(NamedSelections.FacesInCurrentSelection)
    End Function

    ''' <summary>
    ''' The full case uses the real element ids, so element slots with no shape are left out, unlike
    ''' AllElementIds.
    ''' </summary>
    Public Function SelectedElements(emptySelectionIsFull As Boolean, convertToElements As Boolean) As List(Of Integer)
        If emptySelectionIsFull And NamedSelections.CurrentSelectionIsEmpty Then
            'All
            SelectedElements = New List(Of Integer)(AllRealElementIds)
        Else
            SelectedElements = New List(Of Integer)(NamedSelections.ElementsInCurrentSelection(Me, convertToElements))
        End If
    End Function

    Public Sub RenameNamedSelectionUI(namedSelection As INamedSelection)
        Dim newName = InputBox("New Name", "Rename", namedSelection.Name)
        ' An empty name, which is also what a cancelled InputBox returns, or an unchanged name
        ' leaves the selection as it is.
        If newName <> "" And newName <> namedSelection.Name Then
            NamedSelections.RenameInPlace(namedSelection, newName)
        End If
    End Sub

    Public Sub ClearSelection()
        NamedSelections.ClearCurrent()
    End Sub

    ''' <summary>
    ''' Returns ids 1 to N at indexes 0 to N-1. With no nodes, the bound -1 gives an empty array.
    ''' </summary>
    Public Function AllNodeIds() As Integer()
        AllNodeIds = New Integer(NumNodes() - 1) {}
        For NodeID = 1 To NumNodes()
            AllNodeIds.SetValue(NodeID, NodeID - 1)
        Next
    End Function

    Public Function AllElementIds() As Integer()
        AllElementIds = New Integer(NumElements() - 1) {}
        For ElemID = 1 To NumElements()
            AllElementIds.SetValue(ElemID, ElemID - 1)
        Next
    End Function

    Public Function AllRealElementIds() As List(Of Integer)
        AllRealElementIds = Mesh.RealElementIds
    End Function

    ''' <summary>
    ''' AndAlso stops after the range checks, so Mesh.Element is only read for ids inside 1 to
    ''' NumElements.
    ''' </summary>
    Public Function RealElement(elemId As Integer) As Boolean
        'Test if an ElementID is valid and the element really exists.
        RealElement = elemId >= 1 AndAlso elemId <= NumElements() AndAlso Mesh.Element(elemId).Shape <> ShapeType.NONE 'This test will fail if a different mesh hypothesis was previously used.
    End Function

#Region "Workflow actions"
    Public Sub FitScaleToSelection_Click(sender As Object, e As EventArgs)
        If FitScaleToSelection(CommonCode.Project.SolutionObjects, NamedSelections.Current) Then CommonCode.WindowView.RefreshAll(False)
    End Sub

    ''' <summary>
    ''' Sets the user display range of the active field to the minimum and maximum found over the
    ''' selection, and returns True only when values were added. The enum value of the active field
    ''' type is used as a Boolean, so a zero type skips everything. The non-short-circuit Or makes
    ''' AddingValue run for every value even after one has succeeded. Values found only by
    ''' ExtremaFinder do not set foundValues.
    ''' </summary>
    Private Function FitScaleToSelection(solutionObjects As SolutionObjectCollection, ns As INamedSelection) As Boolean
        Dim macro As ISolutionVariableMacro = solutionObjects.ActiveFieldMacro
        Dim activeType As FieldVariableType = macro(FieldVariableGroup.ActiveFieldVariables)
        If activeType Then
            Dim fieldVariable As IFieldVariableClass = FieldVariableGroup.ActiveFieldVariables.Item(activeType, macro.ActiveThing)
            Dim minAndMax As New MaxAndMinClass
            Dim foundValues As Boolean
            If ns.MatchesType(SelectionType.Nodes) Then
                'Nodes
                Dim elements As New Dictionary(Of Integer, Integer)
                For Each nodeId As Integer In ns
                    If fieldVariable.ThingType = SolutionVariableCollection.FieldVariableThingType.NodeValues Then
                        foundValues = foundValues Or minAndMax.AddingValue(CType(fieldVariable, NodeFieldVariable)(nodeId), MaxAndMinClass.NoComponent)
                    End If
                    For Each elementId In Mesh.ElementsConnectedToNode(nodeId)
                        elements(elementId) = 0 '(must set some value) this allows assignment.
                    Next
                Next nodeId
                For Each elementId In elements.Keys
                    For nodeLocalId = 1 To Mesh.Element(elementId).EType
                        If ns(Mesh.Element(elementId)(nodeLocalId)) Then
                            foundValues = foundValues Or minAndMax.AddingValue(fieldVariable(Mesh, elementId, nodeLocalId), Mesh.Element(elementId).ComponentId)
                        End If
                    Next
                Next
            ElseIf ns.MatchesType(SelectionType.Faces) Then
                'Faces
                For Each aFace As AFace In ns.FacesOrdered
                    Dim face As FaceWrapper = [Element](aFace.ElemID).Face(aFace.FaceID)
                    For faceNodeId = 1 To face.NumFaceNodes
                        foundValues = foundValues Or minAndMax.AddingValue(fieldVariable(Mesh, aFace.ElemID, face.LocalNode(faceNodeId)), Mesh.Element(aFace.ElemID).ComponentId)
                    Next
                Next
                Dim finder As New ExtremaFinder(Me, ns.FacesOrdered)
                finder.FindInFaces(fieldVariable, minAndMax, Me)
            ElseIf ns.MatchesType(SelectionType.Elements) Then
                'Elements
                For Each elementId As Integer In ns
                    For nodeLocalId = 1 To Mesh.Element(elementId).EType
                        foundValues = foundValues Or minAndMax.AddingValue(fieldVariable(Mesh, elementId, nodeLocalId), Mesh.Element(elementId).ComponentId)
                    Next
                Next
                Dim finder As New ExtremaFinder(Me, CType(ns, ElementSelection))
                finder.FindInFaces(fieldVariable, minAndMax, Me)
            End If
            If foundValues Then
                ' Keeps the current cap on the maximum before the new user range is applied.
                minAndMax.CapMax = solutionObjects.ActiveMaxAndMin(Me).CapMax
                solutionObjects.ActiveMaxAndMin(Me).SetUserRange(minAndMax.DisplayRangeMax, minAndMax.DisplayRangeMin)
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Moves every selected element, converted from other selection types, into a new component
    ''' after saving an undo point. The first non-null material becomes the shared one. An element
    ''' with any other material, including Nothing once a material is shared, marks the selection as
    ''' mixed. Elements with no material before the first material are ignored. Only an unmixed
    ''' selection gives the component a duplicated material.
    ''' </summary>
    Public Sub AddSelectedElementsToNewComponent_Click(sender As Object, e As EventArgs)
        CommonCode.Project.SaveForUndo()
        Dim newComponentId As Integer = Components.Add("")
        Dim sharedMaterial As MaterialProperties
        Dim selectionIsMixed As Boolean = False
        For Each elementId In SelectedElements(False, True)
            If selectionIsMixed Then
            ElseIf sharedMaterial Is Nothing Then
                If [Element](elementId).MaterialCanBeNone IsNot Nothing Then sharedMaterial = [Element](elementId).MaterialCanBeNone
            ElseIf sharedMaterial IsNot [Element](elementId).MaterialCanBeNone() Then
                sharedMaterial = Nothing 'Selection is mixed.
                selectionIsMixed = True
            End If
            SetElementComponent(elementId, newComponentId)
        Next
        If sharedMaterial IsNot Nothing Then 'Selection is all one material.
            ' Each ply material is mapped to itself and passed to AddDuplicate together with the
            ' shared material.
            Dim copiedMaterials As New ObjectDictionary(Of MaterialProperties, MaterialProperties)
            For plyId = 1 To sharedMaterial.NumberOfPlies
                Dim originalMat = sharedMaterial.PlyMaterial(plyId)
                If originalMat IsNot Nothing Then copiedMaterials(originalMat) = originalMat
            Next
            Components.Material(newComponentId) = Materials.AddDuplicate(sharedMaterial, copiedMaterials)
        End If
        CommonCode.WindowView.RefreshAll(False)
        frmMain.ManagerSingleSelect(Components.Item(newComponentId).LastTreeNode)
    End Sub

    Public Function StressStiffnessApply() As Boolean
        Return StressStiffening Or AnalysisType = AnalysisTypeType.Buckling3D
    End Function

    ''' <summary>
    ''' Returns True for thermal analyses with a temperature-dependent thermal material or a
    ''' radiation property, and for static analyses with a compression-only support or a
    ''' tension-only or gap material. When none of these checks succeeds, the function falls through
    ''' with the default False.
    ''' </summary>
    Public Function RequiresIterations() As Boolean
        If AnalysisType = AnalysisTypeType.ThermalSteady3D Or AnalysisType = AnalysisTypeType.ThermalTransient3D Then
            For elementId = 1 To NumElements
                If [Element](elementId).MaterialNeverNone.ThermalType = MaterialTypeType.TempDependentThermal Then
                    Return True
                End If
            Next elementId
            If SelectionProperties.HasType(Of spRadiation) Then Return True
        ElseIf AnalysisType = AnalysisTypeType.Static3D Then
            If SelectionProperties.HasType(Of spCompressionOnlySupport) Then Return True
            For elementId = 1 To NumElements
                If [Element](elementId).MaterialNeverNone.MechanicalType = MaterialTypeType.TensionOnly Then Return True
                If [Element](elementId).MaterialNeverNone.MechanicalType = MaterialTypeType.Gap Then Return True
            Next elementId
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' On OK, each node is converted into the form's current coordinate system and only the
    ''' components whose boxes are not blank are replaced, then converted back to Cartesian. For
    ''' example, a node at (1, 2, 3) in that system with only Z entered as 5 becomes (1, 2, 5).
    ''' Nodes keep their own values in the blank components.
    ''' </summary>
    Public Sub EditNodeCoordinates(nodes As List(Of Integer))
        If nodes.Count > 0 Then
            Dim coordinatesForm As New Bridador.frmNodeCoordinates()
            ' The handler is called when the form's coordinate system changes, and it refills the
            ' boxes for these nodes in the new system.
            coordinatesForm.ChangedCoordinatesHandler = Function(form, newCoordinateSystem) EditNodeChangedCoordinateSystem(form, newCoordinateSystem, nodes)
            If CommonCode.UIState.ShowForm(coordinatesForm, True) = DialogResult.OK Then
                For Each node In nodes
                    Dim newCoordinates As VectorDouble = coordinatesForm.CurrentCoordinateSystem.FromCartesian(Mesh.Coordinates(node))
                    If coordinatesForm.XControl.rtbData.Text.Trim <> "" Then newCoordinates.X = coordinatesForm.XControl.NativeValueConstant
                    If coordinatesForm.YControl.rtbData.Text.Trim <> "" Then newCoordinates.Y = coordinatesForm.YControl.NativeValueConstant
                    If coordinatesForm.ZControl.rtbData.Text.Trim <> "" Then newCoordinates.Z = coordinatesForm.ZControl.NativeValueConstant
                    Mesh.Coordinates(node) = coordinatesForm.CurrentCoordinateSystem.ToCartesian(newCoordinates)
                Next
                CommonCode.WindowView.RefreshAll(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts from the first node's coordinates in the new system and replaces any component that
    ''' differs between nodes with the fixed large constant, then hands the result to the form. It
    ''' expects at least one node, which EditNodeCoordinates ensures, and returns the default False.
    ''' </summary>
    Private Function EditNodeChangedCoordinateSystem(coordinatesForm As frmNodeCoordinates, newCoordinateSystem As ICoordinateSystem, nodes As IList(Of Integer)) As Boolean
        Dim newCoordinates As VectorDouble = newCoordinateSystem.FromCartesian(CommonCode.Project.ModelerModel.Mesh.Coordinates(nodes(0)))
        For Each nodeId In nodes
            Dim coordinates = newCoordinateSystem.FromCartesian(CommonCode.Project.ModelerModel.Mesh.Coordinates(nodeId))
            If coordinates.X <> newCoordinates.X Then newCoordinates.X = 1.0633823966279327E+37
            If coordinates.Y <> newCoordinates.Y Then newCoordinates.Y = 1.0633823966279327E+37
            If coordinates.Z <> newCoordinates.Z Then newCoordinates.Z = 1.0633823966279327E+37
        Next
        coordinatesForm(newCoordinateSystem) = newCoordinates
    End Function


#End Region 'Workflow actions

End Class 'ModelData
