''' <summary>
''' A Windows Forms dialog that shows and edits the properties of a set of mesh elements: node list,
''' truss flag, shell offset, per-element orientation and component. SetValues must be called first;
''' it stores the model and a sorted copy of the element indices, then RefreshForm fills every
''' control from the first element and blanks any field where a later element differs. The
''' option-button handlers enable the vector panels and may preload default vectors, and they are
''' also called directly from RefreshForm. cmdOK_Click writes back to every selected element only
''' the fields the user left non-blank or determinate, then closes.
''' </summary>
Friend Class frmElementProperties


    ''' <summary>
    ''' Copies the indices into a new list so later changes to the caller's sequence do not affect
    ''' the dialog; sorting makes the displayed compact list ascending.
    ''' </summary>
    Public Sub SetValues(theModel As ModelData, ElementList As IEnumerable(Of Integer))
        model = theModel
        ElementSelection = New List(Of Integer)
        For Each elem As Integer In ElementList
            ElementSelection.Add(elem)
        Next
        ElementSelection.Sort()

        RefreshForm()
    End Sub
    Public Sub RefreshForm()


        ' Long selections are summarised instead of listed; for example 5000 scattered elements
        ' whose compact list exceeds 3000 characters show as "(5000 elements)". The list is
        ' generated twice when it is short enough to display.
        If GenerateCompactList(ElementSelection, 0).Length > 3000 Then
            txtElements.Text = "(" + CStr(ElementSelection.Count) + " elements)"
        Else
            txtElements.Text = GenerateCompactList(ElementSelection, 0)
        End If


        cboComponent.Items.Clear()
        For i As Integer = 0 To Project.ModelerModel.Components.Count - 1
            cboComponent.Items.Add(Project.ModelerModel.Components.Name(i))
        Next


        ' The first selected element supplies every initial value, so the selection must hold at
        ' least one index or the List indexer throws.
        Dim firstWrapper As ElementWrapper = model.Element(ElementSelection(0))
        Dim orientation As ElemOrientation = firstWrapper.PerElementOrientation
        chkTruss.Enabled = False
        optOrientationVectorU.Enabled = True
        optOrientationVectorV.Enabled = True
        optUandV.Enabled = True
        lblShellOffset.Enabled = False
        txtOrientationUX.Text = ""
        txtOrientationUY.Text = ""
        txtOrientationUZ.Text = ""
        txtOrientationVX.Text = ""
        txtOrientationVY.Text = ""
        txtOrientationVZ.Text = ""
        ' Truss and shell-offset controls become enabled if any element's validity passes
        ' ShouldItBeEnabled, while an orientation option is disabled as soon as any element
        ' reports it NOTALLOWED.
        For i As Integer = 0 To ElementSelection.Count - 1
            Dim firstWrapper1 As ElementWrapper = model.Element(ElementSelection(i))
            If ShouldItBeEnabled(firstWrapper1, ElementWrapper.ElemPropID.Truss) Then
                chkTruss.Enabled = True
            End If
            If ShouldItBeEnabled(firstWrapper1, ElementWrapper.ElemPropID.ShellOffset) Then
                lblShellOffset.Enabled = True
            End If
            If firstWrapper1.ValidityOrientationWay(OrientationType.VectorU) = VALID.NOTALLOWED Then optOrientationVectorU.Enabled = False
            If firstWrapper1.ValidityOrientationWay(OrientationType.VectorV) = VALID.NOTALLOWED Then optOrientationVectorV.Enabled = False
            If firstWrapper1.ValidityOrientationWay(OrientationType.VectorUV) = VALID.NOTALLOWED Then optUandV.Enabled = False
        Next i
        ' Overwritten by the Checked assignment below; the only later state change is to
        ' Indeterminate when elements disagree.
        chkTruss.CheckState = System.Windows.Forms.CheckState.Unchecked
        txtShape.Text = ElementWrapper.ShapeName(firstWrapper.Shape)
        ' Nodes are read through the element's default indexer at positions 1 through Etype and
        ' joined with commas, e.g. "12,13,27".
        txtNodes.Text = CStr(firstWrapper(1))
        For i As Integer = 2 To firstWrapper.Etype
            txtNodes.Text = txtNodes.Text & "," & CStr(firstWrapper(i))
        Next i
        chkTruss.Checked = firstWrapper.Truss
        Select Case orientation.OrientationWay
            ' The handler is called directly because setting Checked raises CheckedChanged only
            ' when the value changes, and panel enablement must match even if the button was
            ' already checked. The vector text boxes are filled after the handler, so stored
            ' vectors replace any defaults the handler wrote.
            Case Bridador.OrientationType.DefaultWay : optOrientationDefault.Checked = True : optOrientationDefault_CheckedChanged(Nothing, Nothing)
            Case Bridador.OrientationType.VectorU : optOrientationVectorU.Checked = True : optOrientationVectorU_CheckedChanged(Nothing, Nothing)
                txtOrientationUX.Text = CStr(orientation.VectorU.X)
                txtOrientationUY.Text = CStr(orientation.VectorU.Y)
                txtOrientationUZ.Text = CStr(orientation.VectorU.Z)
            Case Bridador.OrientationType.VectorV : optOrientationVectorV.Checked = True : optOrientationVectorV_CheckedChanged(Nothing, Nothing)
                txtOrientationVX.Text = CStr(orientation.VectorV.X)
                txtOrientationVY.Text = CStr(orientation.VectorV.Y)
                txtOrientationVZ.Text = CStr(orientation.VectorV.Z)
            Case Bridador.OrientationType.VectorUV : optUandV.Checked = True : optUandV_CheckedChanged(Nothing, Nothing)
                txtOrientationUX.Text = CStr(orientation.VectorU.X)
                txtOrientationUY.Text = CStr(orientation.VectorU.Y)
                txtOrientationUZ.Text = CStr(orientation.VectorU.Z)
                txtOrientationVX.Text = CStr(orientation.VectorV.X)
                txtOrientationVY.Text = CStr(orientation.VectorV.Y)
                txtOrientationVZ.Text = CStr(orientation.VectorV.Z)
        End Select

        cboComponent.Text = Project.ModelerModel.Components.Name(firstWrapper.ComponentId)

        ' Each later element is compared with the first; a blank text box, an unchecked option set
        ' or an Indeterminate checkbox marks a field whose values are mixed, and cmdOK_Click
        ' treats those as "leave unchanged".
        For i As Integer = 1 To ElementSelection.Count - 1
            Dim nextWrapper As ElementWrapper = model.Element(ElementSelection(i))
            If firstWrapper.Shape <> nextWrapper.Shape Then
                txtShape.Text = ""
            End If
            If firstWrapper.Etype <> nextWrapper.Etype Then
                txtNodes.Text = ""
            Else
                For j As Integer = 1 To firstWrapper.Etype
                    If firstWrapper(j) <> nextWrapper(j) Then
                        txtNodes.Text = ""
                    End If
                Next j
            End If
            If firstWrapper.Truss <> nextWrapper.Truss Then
                chkTruss.CheckState = System.Windows.Forms.CheckState.Indeterminate
            End If

            If firstWrapper.PerElementShellOffset <> nextWrapper.PerElementShellOffset Then
                txtShellOffset.Text = ""
            End If

            ' Clearing all four buttons shows that the elements use different orientation ways;
            ' the handlers are not run for this, so the panels keep the state set above.
            If orientation.OrientationWay <> nextWrapper.PerElementOrientation.OrientationWay Then
                optOrientationDefault.Checked = False
                optOrientationVectorU.Checked = False
                optOrientationVectorV.Checked = False
                optUandV.Checked = False
            End If
            If orientation.VectorU.X <> nextWrapper.PerElementOrientation.VectorU.X Then
                txtOrientationUX.Text = ""
            End If
            If orientation.VectorU.Y <> nextWrapper.PerElementOrientation.VectorU.Y Then
                txtOrientationUY.Text = ""
            End If
            If orientation.VectorU.Z <> nextWrapper.PerElementOrientation.VectorU.Z Then
                txtOrientationUZ.Text = ""
            End If
            If orientation.VectorV.X <> nextWrapper.PerElementOrientation.VectorV.X Then
                txtOrientationVX.Text = ""
            End If
            If orientation.VectorV.Y <> nextWrapper.PerElementOrientation.VectorV.Y Then
                txtOrientationVY.Text = ""
            End If
            If orientation.VectorV.Z <> nextWrapper.PerElementOrientation.VectorV.Z Then
                txtOrientationVZ.Text = ""
            End If

            ' The text, selected text and index are all cleared so no component appears chosen,
            ' which cmdOK_Click reads as "keep each element's component".
            If firstWrapper.ComponentId <> nextWrapper.ComponentId Then
                cboComponent.Text = ""
                cboComponent.SelectedText = ""
                cboComponent.SelectedIndex = -1
            End If
        Next i

        ' The angle editor is rebuilt on every refresh from all selected elements' angles,
        ' removing the previous one first so only one editor sits in the panel at txtAngPrinc's
        ' place.
        pnlVectorV.Controls.Remove(AngleControl)
        Dim vals As New List(Of ValueWithUnit)
        For Each elemIndex As Integer In ElementSelection
            vals.Add(model.Element(elemIndex).PerElementOrientation.AngleWithUnit)
        Next
        AngleControl = ValueWithUnit.GetMultiEditControl(vals)
        pnlVectorV.Controls.Add(AngleControl)
        AngleControl.Location = txtAngPrinc.Location

        Me.Controls.Remove(ShellOffsetControl)
        Dim ShellOffsetValues As New List(Of ValueWithUnit)
        For Each elemIndex As Integer In ElementSelection
            ShellOffsetValues.Add(model.Element(elemIndex).ShellOffsetWithUnit)
        Next
        ShellOffsetControl = ValueWithUnit.GetMultiEditControl(ShellOffsetValues)
        Me.Controls.Add(ShellOffsetControl)
        ShellOffsetControl.Location = txtShellOffset.Location
        ' The check is against the exact text "0"; any other text, including a blank, keeps the
        ' offset label enabled with the conversion tooltip.
        If ShellOffsetControl.txtValue.Text = "0" Then
            ShellOffsetControl.Enabled = False
            lblShellOffset.Enabled = False
            ToolTip1.SetToolTip(LblShellOffsetDeprecated, "Replaced by Element offset in Loads & Constraints.")
        Else
            lblShellOffset.Enabled = True
            ToolTip1.SetToolTip(lblShellOffset, "Future versions will convert Shell offset to Element offset in Loads & Constraints.")
            ToolTip1.SetToolTip(LblShellOffsetDeprecated, "Future versions will convert Shell offset to Element offset in Loads & Constraints.")
        End If
        ' Whatever was decided above, the shell-offset label, its deprecated label and its editor
        ' all end hidden.
        lblShellOffset.Visible = False
        LblShellOffsetDeprecated.Visible = False
        ShellOffsetControl.Visible = False
    End Sub

    ''' <summary>
    ''' Model the dialog reads and writes; set only by SetValues.
    ''' </summary>
    Dim model As ModelData
    ''' <summary>
    ''' Sorted element indices being edited; every loop in the form walks this list.
    ''' </summary>
    Dim ElementSelection As List(Of Integer)
    Private Function ShouldItBeEnabled(element As ElementWrapper, elemProperty As ElementWrapper.ElemPropID) As Boolean
        ' True when the validity is USEFUL, REQD or NOTALLOWED; any other VALID value gives False.
        ' Or evaluates all three comparisons, so the property is read three times.
        Return element.ValidityElemProperties(elemProperty) = VALID.USEFUL Or element.ValidityElemProperties(elemProperty) = VALID.REQD Or element.ValidityElemProperties(elemProperty) = VALID.NOTALLOWED
    End Function
    ''' <summary>
    ''' Closes without writing anything back to the model.
    ''' </summary>
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Editors rebuilt by RefreshForm and read back by cmdOK_Click through UpdateFromControl.
    ''' </summary>
    Dim ShellOffsetControl As ValueEditor
    Dim AngleControl As ValueEditor


    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Lets the node-list error appear once even though the loop still tries the list on every
        ' element.
        Dim BadNodes As Boolean = False

        For Each elem As Integer In ElementSelection
            If Not (txtNodes.Text = "") Then
                'changed so nodes not modified if "".
                If Not model.SetLinksWithList(elem, txtNodes.Text) Then
                    If Not BadNodes Then
                        MsgBox("Error in node list. Not updating node numbers.")
                        BadNodes = True
                    End If
                End If
            End If

            ' Indeterminate means the elements disagreed and the user did not choose, so each
            ' keeps its own truss flag.
            If Not (chkTruss.CheckState = System.Windows.Forms.CheckState.Indeterminate) Then
                model.Element(elem).Truss = chkTruss.Checked
            End If

            model.Element(elem).ShellOffsetWithUnit.UpdateFromControl(ShellOffsetControl, False)

            Dim orien As ElemOrientation = model.Element(elem).PerElementOrientation
            ' Starting from each element's stored vectors means a blank component box keeps that
            ' element's own value; e.g. UX blank and UY "2" gives each element its own X with Y
            ' set to 2.
            Dim VectorU As VectorDouble = orien.VectorU
            Dim VectorV As VectorDouble = orien.VectorV

            ' When no option is checked (mixed orientation ways left untouched), none of these
            ' branches runs and the orientation is not rewritten.
            If optOrientationDefault.Checked Then
                model.Mesh.Element(elem).SetPerElementOrientation(OrientationType.DefaultWay, VectorU, VectorV, Nothing)
            ElseIf optOrientationVectorU.Checked Then
                If Not txtOrientationUX.Text = "" Then VectorU.X = Bridador.ValDbl(txtOrientationUX.Text)
                If Not txtOrientationUY.Text = "" Then VectorU.Y = Bridador.ValDbl(txtOrientationUY.Text)
                If Not txtOrientationUZ.Text = "" Then VectorU.Z = Bridador.ValDbl(txtOrientationUZ.Text)
                ' Only the U vector is passed for this way, so V is cleared before the call.
                VectorV = Nothing
                model.Mesh.Element(elem).SetPerElementOrientation(OrientationType.VectorU, VectorU, VectorV, Nothing)
            ElseIf optOrientationVectorV.Checked Then
                If Not txtOrientationVX.Text = "" Then VectorV.X = Bridador.ValDbl(txtOrientationVX.Text)
                If Not txtOrientationVY.Text = "" Then VectorV.Y = Bridador.ValDbl(txtOrientationVY.Text)
                If Not txtOrientationVZ.Text = "" Then VectorV.Z = Bridador.ValDbl(txtOrientationVZ.Text)
                VectorU = Nothing
                ' The angle is passed only for the V and U-and-V ways; it is read from the shared
                ' angle editor into a fresh value each time.
                Dim ThetaCCW As New ValueWithUnit(QuantityType.Angle)
                ThetaCCW.UpdateFromControl(AngleControl, False)
                model.Mesh.Element(elem).SetPerElementOrientation(OrientationType.VectorV, VectorU, VectorV, ThetaCCW)
            ElseIf optUandV.Checked Then
                If Not txtOrientationUX.Text = "" Then VectorU.X = Bridador.ValDbl(txtOrientationUX.Text)
                If Not txtOrientationUY.Text = "" Then VectorU.Y = Bridador.ValDbl(txtOrientationUY.Text)
                If Not txtOrientationUZ.Text = "" Then VectorU.Z = Bridador.ValDbl(txtOrientationUZ.Text)
                If Not txtOrientationVX.Text = "" Then VectorV.X = Bridador.ValDbl(txtOrientationVX.Text)
                If Not txtOrientationVY.Text = "" Then VectorV.Y = Bridador.ValDbl(txtOrientationVY.Text)
                If Not txtOrientationVZ.Text = "" Then VectorV.Z = Bridador.ValDbl(txtOrientationVZ.Text)
                ' Here the element's own angle is also updated from the editor before a separate
                ' copy is passed to SetPerElementOrientation.
                orien.AngleWithUnit.UpdateFromControl(AngleControl, False)
                Dim ThetaCCW As New ValueWithUnit(QuantityType.Angle)
                ThetaCCW.UpdateFromControl(AngleControl, False)
                model.Mesh.Element(elem).SetPerElementOrientation(OrientationType.VectorUV, VectorU, VectorV, ThetaCCW)
            End If

            ' The component is matched by name against the full list; if several components share
            ' the name the last match wins, and a name matching none leaves the element unchanged.
            If Not (cboComponent.Text = "") Then
                For i As Integer = 0 To Project.ModelerModel.Components.Count - 1
                    If cboComponent.Text = Project.ModelerModel.Components.Name(i) Then
                        Project.ModelerModel.Element(elem).ComponentId = i
                    End If
                Next
            End If


        Next elem

        ' Sets the Manager flag on the shared model's ViewChanges after all edits and before
        ' closing.
        Project.ModelerModel.ViewChanges.Manager = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Default orientation needs no vectors, so both panels are disabled.
    ''' </summary>
    Private Sub optOrientationDefault_CheckedChanged(sender As Object, e As EventArgs) Handles optOrientationDefault.CheckedChanged
        pnlVectorU.Enabled = False
        pnlVectorV.Enabled = False
    End Sub

    Private Sub optOrientationVectorU_CheckedChanged(sender As Object, e As EventArgs) Handles optOrientationVectorU.CheckedChanged
        pnlVectorU.Enabled = True
        pnlVectorV.Enabled = False
    End Sub

    Private Sub optOrientationVectorV_CheckedChanged(sender As Object, e As EventArgs) Handles optOrientationVectorV.CheckedChanged
        pnlVectorU.Enabled = False
        pnlVectorV.Enabled = True

        ' Defaults are preloaded only when all V boxes are blank, every selected element's
        ' orientation way equals the enum's default value, and all elements agree on
        ' IsParallelToZ.
        If optOrientationVectorV.Checked Then
            Dim vectorVisZ As Boolean
            Dim shouldreset As Boolean = True
            If Not txtOrientationVX.Text = "" Or Not txtOrientationVY.Text = "" Or Not txtOrientationVZ.Text = "" Then shouldreset = False
            For Each ElementI As Integer In ElementSelection
                If model.Element(ElementI).PerElementOrientation.OrientationWay <> Nothing Then shouldreset = False
            Next
            vectorVisZ = ElementMatrices.IsParallelToZ(model.Element(ElementSelection(0)))
            For Each ElementI As Integer In ElementSelection
                If Not ElementMatrices.IsParallelToZ(model.Element(ElementI)) = vectorVisZ Then shouldreset = False
            Next
            If shouldreset = True Then
                ' Elements parallel to Z get V = (0,1,0) and angle 0; others get V = (0,0,1) and
                ' angle -π/2 (about -1.5708). The integers become text through implicit
                ' conversion.
                If vectorVisZ Then
                    txtOrientationVX.Text = 0 : txtOrientationVY.Text = 1 : txtOrientationVZ.Text = 0
                    AngleControl.NativeValue = 0
                Else
                    txtOrientationVX.Text = 0 : txtOrientationVY.Text = 0 : txtOrientationVZ.Text = 1
                    AngleControl.NativeValue = -Math.PI / 2
                End If
            End If

        End If
    End Sub

    Private Sub optUandV_CheckedChanged(sender As Object, e As EventArgs) Handles optUandV.CheckedChanged
        pnlVectorU.Enabled = True
        pnlVectorV.Enabled = True

        ' Same reset rule as the V option, but both vector groups must be blank; the defaults are
        ' U = (1,0,0), V = (0,1,0) and angle 0.
        If optUandV.Checked Then
            Dim shouldreset As Boolean = True
            If Not txtOrientationUX.Text = "" Or Not txtOrientationUY.Text = "" Or Not txtOrientationUZ.Text = "" Then shouldreset = False
            If Not txtOrientationVX.Text = "" Or Not txtOrientationVY.Text = "" Or Not txtOrientationVZ.Text = "" Then shouldreset = False
            For Each ElementI As Integer In ElementSelection
                If model.Element(ElementI).PerElementOrientation.OrientationWay <> Nothing Then shouldreset = False
            Next
            If shouldreset = True Then
                txtOrientationUX.Text = 1 : txtOrientationUY.Text = 0 : txtOrientationUZ.Text = 0
                txtOrientationVX.Text = 0 : txtOrientationVY.Text = 1 : txtOrientationVZ.Text = 0
                AngleControl.NativeValue = 0
            End If
        End If
    End Sub


End Class
