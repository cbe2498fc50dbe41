Imports CodersLab.Windows.Controls
Imports SlimDX.Direct3D9
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports ZedGraph

''' <summary>
''' Shared helpers for loads and constraints. They swap the named selections a load uses and report
''' errors and warnings on its tree node.
''' </summary>
Friend Class SelectionPropertyHelper

    Public Const MasterName As String = "Master"
    Public Const SlaveName As String = "Slave"


    ''' <summary>
    ''' Changes what named selection a load or constraint is applied to.
    ''' </summary>
    ''' <param name="namedSelection"></param>
    ''' <param name="namedSelections"></param>
    ''' <param name="combo"></param>
    ''' <remarks></remarks>
    Public Shared Sub ChangeNamedSelection(ByRef namedSelection As INamedSelection, ByVal namedSelections As NamedSelectionCollection, ByVal combo As ComboBox)

        ' The old selection is read before the ByRef argument is overwritten, so it can still be
        ' deleted after the swap.
        Dim prevSel As INamedSelection = namedSelection
        ' Every combo item must be a NamedSelectionProvider; any other item type fails the cast
        ' here.
        namedSelection = DirectCast(combo.SelectedItem, NamedSelectionProvider).GetIt()

        'delete direct named selections we have replaced
        If prevSel IsNot Nothing AndAlso prevSel.IsDirect And prevSel IsNot namedSelection Then
            ' Only a direct selection that is actually replaced is removed. Picking the same item
            ' again keeps it.
            namedSelections.Delete(prevSel)
        End If

    End Sub

    ''' <summary>
    ''' Changes what named selection a load or constraint is applied to. 
    ''' </summary>
    ''' <param name="namedSelection1"></param>
    ''' <param name="namedSelection2"></param>
    ''' <param name="namedSelections"></param>
    ''' <param name="combo1"></param>
    ''' <param name="combo2"></param>
    ''' <remarks></remarks>
    Public Shared Sub ChangeNamedSelections(ByRef namedSelection1 As INamedSelection, ByRef namedSelection2 As INamedSelection, ByVal namedSelections As NamedSelectionCollection, ByVal combo1 As ComboBox, ByVal combo2 As ComboBox)
        'the seperate method for this (instead of two calls to the one one NamedSelectionWasDeleted) prevents "base" being lost

        Dim prevSel1 As INamedSelection = namedSelection1
        ' Both old values are captured before either ByRef argument changes. That way a selection
        ' moved from one slot to the other still counts as in use.
        Dim prevSel2 As INamedSelection = namedSelection2
        namedSelection1 = DirectCast(combo1.SelectedItem, NamedSelectionProvider).GetIt()
        namedSelection2 = DirectCast(combo2.SelectedItem, NamedSelectionProvider).GetIt()

        'delete direct named selections we have replaced
        If prevSel1 IsNot Nothing AndAlso prevSel1.IsDirect And prevSel1 IsNot namedSelection1 And prevSel1 IsNot namedSelection2 Then
            ' A previous selection is deleted only if neither new slot holds it. Swapping the two
            ' combos therefore deletes nothing.
            namedSelections.Delete(prevSel1)
        End If
        If prevSel2 IsNot Nothing AndAlso prevSel2.IsDirect And prevSel2 IsNot namedSelection1 And prevSel2 IsNot namedSelection2 Then
            namedSelections.Delete(prevSel2)
        End If

    End Sub


    ''' <summary>
    ''' This only greys out suppressed nodes. A node that is not suppressed keeps whatever colour it
    ''' already had.
    ''' </summary>
    Public Shared Sub ShowSuppressState(ByVal node As ManagerCustomTreeNode, ByVal suppressed As Boolean)
        If suppressed Then
            node.ForeColor = Color.LightGray
        End If
    End Sub

    ''' <summary>
    ''' Warns only when all of these hold: nonlinear 3D, CCX, the model has time, the value is a
    ''' nonzero uniform constant, and the load came from v4 or 5. A zero constant needs no ramp, so
    ''' it gets no warning.
    ''' </summary>
    Public Shared Sub NonRampedErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData, ByVal loadComponent As ILoadComponent, ByVal fromV4or5 As Boolean, Optional ByVal vagueMessage As Boolean = False)

        'if nonlinear (always CCX), has a time, constant value, and constant value imported from v4 or 5
        'then show a special warning
        'only for CCX to NL or NR because NL doesn't apply load ramping and others may not want to step for anyother reason

        If model.AnalysisType = AnalysisTypeType.Nonlinear3D And model.Solver = SolverType.CCX And
            model.HasTime() And loadComponent.IsConstantUniform() And loadComponent.NativeValue() <> 0 And fromV4or5 Then

            ' The vague form suggests no exact expression, so it never reads the time period.
            If vagueMessage Then
                outlineNode.ReportError("A constant value in this load or constraint will not be automatically ramped as it was with previous versions of Bridador up to version 5. To ramp it, replace the constant value " & loadComponent.ToString("") & " with a function of t (time).", ErrorSeverity.Warning)
            Else
                ' Example: a constant 100 with a time period of 2 gives the suggestion 100*t/2,
                ' which reaches 100 at t = 2.
                Dim totalTime As Double = model.TimeStepSettings.TimePeriod
                outlineNode.ReportError("A constant value in this load or constraint will not be automatically ramped as it was with previous versions of Bridador up to version 5. To ramp it, replace the constant value " & loadComponent.ToString("") & " with " & loadComponent.ToString("") & "*t/" & totalTime & " and choose s for the time unit.", ErrorSeverity.Warning)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Confirms that theems of a LoadVector follow the settings stored at model.  These settings may need to imported if reading data from an earlier version, where the model setting may not have been set during the read process.
    ''' </summary>
    ''' <param name="outlineNode"></param>
    ''' <param name="allowTimeDependence"></param>
    ''' <param name="allowPositionDependence"></param>
    ''' <param name="analysisTypeValid"></param>
    ''' <param name="loadVector1"></param>
    ''' <param name="loadVector2"></param>
    ''' <param name="loadScalar1"></param>
    ''' <param name="loadScalar2"></param>
    ''' <remarks></remarks>
    Public Shared Sub ComponentErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal allowTimeDependence As Boolean, ByVal allowPositionDependence As Boolean, ByVal analysisTypeValid As Boolean, ByVal loadVector1 As LoadVector, Optional loadVector2 As LoadVector = Nothing, Optional ByVal loadScalar1 As LoadScalar = Nothing, Optional ByVal loadScalar2 As LoadScalar = Nothing)

        'assemble all components into one list
        Dim components As New List(Of ILoadComponent)

        ' Each vector adds its X, Y and Z components in that order, and each scalar adds one
        ' component. Any argument left as Nothing is skipped.
        If loadVector1 IsNot Nothing Then
            components.Add(loadVector1(AxisType.X))
            components.Add(loadVector1(AxisType.Y))
            components.Add(loadVector1(AxisType.Z))
        End If
        If loadVector2 IsNot Nothing Then
            components.Add(loadVector2(AxisType.X))
            components.Add(loadVector2(AxisType.Y))
            components.Add(loadVector2(AxisType.Z))
        End If
        If loadScalar1 IsNot Nothing Then
            components.Add(loadScalar1.Component)
        End If
        If loadScalar2 IsNot Nothing Then
            components.Add(loadScalar2.Component)
        End If

        'check each component
        For Each component As ILoadComponent In components

            'confirm that the is no error in the component
            Dim errorMessage As String = component.ErrorMessage()
            ' The loop stops at the first problem found. Each call reports at most one error, and
            ' it is always fatal.
            If errorMessage <> "" Then
                outlineNode.ReportError(errorMessage, ErrorSeverity.Fatal)
                Return
            End If

            'check for errors in the component
            If analysisTypeValid AndAlso Not allowTimeDependence AndAlso component.DependsOnTime() Then
                'if the component depends on time but this load type can not then warn the user
                outlineNode.ReportError("This load or constraint contains time dependent values but either it or the analysis type does not support time steps.", ErrorSeverity.Fatal)
                ' Time dependence is reported only when analysisTypeValid is true. An invalid
                ' analysis type lets time-dependent components pass this check.
                Return
            End If

            ' Position dependence is checked whatever the analysis type.
            If Not allowPositionDependence AndAlso component.DependsOnPosition() Then
                'if the component depends on position but this load type can not then warn the user
                outlineNode.ReportError("This load or constraint contains position dependent values but it does not support them.", ErrorSeverity.Fatal)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds an error to the outline's associated tree node (if any) if some item doesn't work with this type of load or constraint
    ''' </summary>
    ''' <param name="outlineNode"></param>
    ''' <param name="allowedTypes"></param>
    ''' <param name="namedSelection"></param>
    ''' <remarks></remarks>
    Public Shared Sub ErrorCheck(ByVal model As ModelData, ByVal outlineNode As ManagerCustomTreeNode, ByVal allowedTypes As SelectionType, ByVal namedSelection As INamedSelection, ByVal analysisTypeValid As Boolean, Optional ByVal noItemsMessage As String = Nothing)

        'things sorted by logic in terms of the UI rather than the properties in terms of the math
        'we describe the items that are allowed, for example "nodes, faces or the whole model"

        Dim allowedTypesDescription As String = ""
        ' Builds an "or" list in the fixed order nodes, faces, elements, whole model. Example:
        ' Nodes with WholeModel gives "nodes or the whole model". If none of the four flags is
        ' set, the text stays empty.
        Dim first As Boolean = True
        For Each oneType As SelectionType In {SelectionType.Nodes, SelectionType.Faces, SelectionType.Elements, SelectionType.WholeModel}
            ' SelectionType is treated as a flag set, and each listed type is tested on its own.
            If (oneType And allowedTypes) > 0 Then
                If Not first Then
                    allowedTypesDescription += " or "
                End If
                first = False
                Select Case oneType
                    Case SelectionType.Nodes Or SelectionType.Faces
                    Case SelectionType.Nodes
                        allowedTypesDescription += "nodes"
                    Case SelectionType.Faces
                        allowedTypesDescription += "faces"
                    Case SelectionType.Elements
                        allowedTypesDescription += "elements"
                    Case SelectionType.WholeModel
                        allowedTypesDescription += "the whole model"
                End Select
            End If
        Next

        ' A null or empty message is replaced by generated text, for example "This load or
        ' constraint is not applied to any faces."
        If String.IsNullOrEmpty(noItemsMessage) Then
            noItemsMessage = "This load or constraint is not applied to any " & allowedTypesDescription & "."
        End If

        Dim wrongTypeError As String

        ' With no selection, the error is raised only when some type is required and the whole
        ' model is not allowed. A load that permits the whole model needs no selection.
        If namedSelection IsNot Nothing Then
            'check that it matches the type and has something in it
            If namedSelection.MatchesType(allowedTypes) Then

                ' An empty selection is fatal only when the model has elements, so an unmeshed
                ' model does not get this error.
                If namedSelection.Count = 0 AndAlso model.NumElements > 0 Then
                    outlineNode.ReportError(noItemsMessage, ErrorSeverity.Fatal)
                End If
            Else

                'they picked the wrong type
                wrongTypeError &= "This load or constraint can only be applied to " & allowedTypesDescription

                'and this is what was choosen instead
                wrongTypeError &= " but it is applied to "
                ' Every type the selection matches is appended to the message.
                If namedSelection.MatchesType(SelectionType.Nodes) Then
                    wrongTypeError &= "nodes"
                End If
                If namedSelection.MatchesType(SelectionType.Faces) Then
                    wrongTypeError &= "faces"
                End If
                If namedSelection.MatchesType(SelectionType.Elements) Then
                    wrongTypeError &= "elements"
                End If
                wrongTypeError &= "."
                outlineNode.ReportError(wrongTypeError, ErrorSeverity.Fatal)

            End If

        ElseIf allowedTypes <> SelectionType.None And (allowedTypes And SelectionType.WholeModel) = 0 Then
            'no selection but it should have something attached
            outlineNode.ReportError(noItemsMessage, ErrorSeverity.Fatal)
        End If

        'check that the type is usable
        If Not analysisTypeValid Then
            ' This is reported in addition to any selection error above, because none of these
            ' checks return early.
            outlineNode.ReportError("This item can not be used with this analysis type and solver.", ErrorSeverity.Fatal)
        End If

    End Sub

    ''' <summary>
    ''' Only CCX models are checked, and a Nothing face selection is skipped.
    ''' </summary>
    Public Shared Sub PyramidFaceErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData, ByVal faces As INamedSelection, ByVal loadName As String)

        If model.Solver = SolverType.CCX AndAlso faces IsNot Nothing Then

            Dim count As Integer = 0
            For Each face As AFace In faces.Faces()
                Dim shape As ShapeType = model.Mesh.Element(face.ElemID).Shape
                ' Only face IDs up to 4 on PYR5 and PYR13 elements are counted. Faces of other
                ' shapes never add to the count.
                If (shape = ShapeType.PYR5 Or shape = ShapeType.PYR13) AndAlso face.FaceID <= 4 Then
                    'this is a triangular face on a pyramid (so doesn't have a local analogous face)
                    count += 1
                End If
            Next

            If count > 0 Then
                Dim message As String = "This " & loadName & " is applied to " & CommonUtilities.NThings(count, "pyramid element triangular face") & ". These faces may cause it to behave incorrectly with the CCX solver."
                outlineNode.ReportError(message, ErrorSeverity.Warning)
            End If
        End If
    End Sub

    Public Shared Sub LargeDisplacementWarning(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData, ByVal forces As Boolean, ByVal mpcs As Boolean)

        ' Exactly one of forces and mpcs must be true. Passing both or neither throws.
        If forces = mpcs Then
            Throw New Exception("E019722")
        End If

        Dim loadDescription As String
        If forces Then
            loadDescription = "Node forces"
        ElseIf mpcs Then
            loadDescription = "Multipoint constraints"
        End If

        ' Only Nonlinear3D and NonlinearDynResp3D get this warning.
        If model.AnalysisType = AnalysisTypeType.Nonlinear3D Or model.AnalysisType = AnalysisTypeType.NonlinearDynResp3D Then
            outlineNode.ReportError("Not for large displacements. " & loadDescription & " are determined by the initial modeled positions of the nodes, not their deformed positions.", ErrorSeverity.Warning)
        End If


    End Sub

End Class
