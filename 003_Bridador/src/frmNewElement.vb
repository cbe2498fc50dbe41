''' <summary>
''' Dialog for building elements from nodes. On load it fills the shape list, greying shapes the
''' model does not allow, fills the component list, and registers AddNode as the pick-point
''' callback. Each node picked in the view, or created where no node was hit, is spliced into the
''' node-list text at the caret. Once the pick count equals the value ElementImplementation.EType
''' gives for the selected shape, CmdAdd_Click creates the element from that text.
''' StartingNewElement makes sure at most one undo snapshot is taken per element. Closing the form
''' puts the mouse back into rectangle selection.
''' </summary>
Friend Class frmNewElement


    ''' <summary>
    ''' Counts nodes added through AddNode since the last element, cancel or load. Typed node
    ''' numbers are not counted.
    ''' </summary>
    Dim NumNodesClicked As Integer

    Dim XControl As ValueEditor
    Dim YControl As ValueEditor
    Dim ZControl As ValueEditor

    ''' <summary>
    ''' True until a click creates a node for the current element. AddNode takes the undo snapshot
    ''' before creating that node and clears the flag, so CmdAdd_Click only saves when no such node
    ''' was created.
    ''' </summary>
    Public StartingNewElement As Boolean


    Private Sub CmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        Dim TheModel As ModelData
        TheModel = CommonCode.Project.ModelerModel

        NumNodesClicked = 0

        If ListView1.SelectedItems.Count > 0 Then
            Dim AShape As ShapeType
            AShape = ElementWrapper.ShapeByName(ListView1.SelectedItems(0).SubItems(0).Text)
            If StartingNewElement Then
                CommonCode.Project.SaveForUndo()
            End If
            StartingNewElement = True

            Dim NewElemNo As Integer
            ' The element starts with a 20-entry zeroed link array (indices 0 to 19).
            ' SetLinksWithList then fills it from the text. If parsing fails, the element is
            ' deleted and the text is kept so it can be corrected.
            NewElemNo = TheModel.AddElement(AShape, New Integer(19) {})
            If Not TheModel.SetLinksWithList(NewElemNo, txtNodeList.Text) Then
                MsgBox("Error in node list. Element not created.")
                TheModel.DeleteElement(NewElemNo)
                Exit Sub
            End If

            TheModel.Element(NewElemNo).ChangeUnits(CommonCode.DefaultUnitSystem)
            txtNodeList.Text = ""

            Dim NewCompId As integer
            NewCompId = TheModel.Components.GetIdByName(CboComponent.Text)
            ' GetIdByName is range-checked. An unmatched name leaves the element's component and
            ' the remembered default unchanged.
            If NewCompId >= 0 And NewCompId <= TheModel.Components.Count() - 1 Then
                TheModel.Element(NewElemNo).ComponentId = NewCompId
                frmMain.DefaultComponentName = CboComponent.Text
            End If

            ' Shapes for which the truss property is required are flagged as truss automatically.
            If TheModel.Element(NewElemNo).ValidityElemProperties(ElementWrapper.ElemPropID.Truss) = VALID.REQD Then
                TheModel.Element(NewElemNo).Truss = True
            End If

            CommonCode.WindowView.RefreshAll()
        Else
            MsgBox("Please select an element shape")
        End If
    End Sub

    ''' <summary>
    ''' Sets the flag back to true so the next created node or element takes a fresh undo snapshot.
    ''' </summary>
    Public Sub CancelCurrentElement()
        NumNodesClicked = 0
        StartingNewElement = True
        txtNodeList.Clear()
    End Sub

    ''' <summary>
    ''' Pick-point callback. A NewNodeNo of 0 means the click hit no existing node, so a node is
    ''' created at the click position.
    ''' </summary>
    Public Sub AddNode(ByVal NewNodeNo As Integer, ByVal clickMouseModelCoords As VectorDouble)

        If NewNodeNo = 0 Then
            If StartingNewElement Then
                CommonCode.Project.SaveForUndo()
                StartingNewElement = False
            End If
            With clickMouseModelCoords
                NewNodeNo = CommonCode.Project.ModelerModel.AddNode(.X, .Y, .Z)
            End With
        End If


        ' Enter node number into box without losing old number

        Dim TheSelectionStart As Integer
        Dim StartOfNewNode As Integer
        Dim x As Integer

        ' Snaps the insertion point to the start of a number when the caret sits between two
        ' digits. Example: with "12,345" and the caret at 5, the loop finds the last non-digit,
        ' the comma at 2, so StartOfNewNode becomes 3. If no non-digit is found, it stays 0.
        TheSelectionStart = txtNodeList.SelectionStart
        If TheSelectionStart = 0 Then
            StartOfNewNode = 0
        ElseIf TheSelectionStart = Len(txtNodeList.Text) Then
            StartOfNewNode = Len(txtNodeList.Text)
        ElseIf Int32.TryParse(txtNodeList.Text.Chars(TheSelectionStart), x) And Int32.TryParse(txtNodeList.Text.Chars(TheSelectionStart - 1), x) Then
            StartOfNewNode = 0

            Dim i As Integer
            For i = 0 To TheSelectionStart
                If Int32.TryParse(txtNodeList.Text.Chars(i), x) = False Then
                    StartOfNewNode = i
                End If
            Next i
            If StartOfNewNode > 0 Then
                StartOfNewNode = StartOfNewNode + 1
            End If
        Else
            StartOfNewNode = TheSelectionStart
        End If


        Dim BeforeNewNodeTxt As String
        Dim AfterNewNodeTxt As String
        Dim NewNodeTxt As String
        Dim NewLen As Integer
        Dim TestChar As String

        ' Mid is 1-based, so the first call takes the first StartOfNewNode characters and the
        ' second takes everything after them.
        BeforeNewNodeTxt = Mid(txtNodeList.Text, 1, StartOfNewNode)
        AfterNewNodeTxt = Mid(txtNodeList.Text, StartOfNewNode + 1, Len(txtNodeList.Text))

        NewNodeTxt = BeforeNewNodeTxt
        ' A comma is added only when the neighbouring character is a digit, so existing separators
        ' are not doubled. Continuing the example with node 7 gives "12," plus "7" plus "," plus
        ' "345", that is "12,7,345".
        If Len(BeforeNewNodeTxt) > 0 Then
            TestChar = BeforeNewNodeTxt.Chars(Len(BeforeNewNodeTxt) - 1)
            If Int32.TryParse(TestChar, x) Then
                NewNodeTxt = NewNodeTxt & ","
            End If
        End If

        NewNodeTxt = NewNodeTxt & CStr(NewNodeNo)
        NewLen = Len(NewNodeTxt)

        If AfterNewNodeTxt <> "" Then
            TestChar = AfterNewNodeTxt.Chars(0)
            If Int32.TryParse(TestChar, x) Then
                NewNodeTxt = NewNodeTxt & ","
            End If
            NewNodeTxt = NewNodeTxt & AfterNewNodeTxt
        End If

        txtNodeList.Text = NewNodeTxt
        ' The caret goes just after the inserted number (4 in the example), so the next pick lands
        ' after it.
        txtNodeList.SelectionStart = NewLen
        NumNodesClicked = NumNodesClicked + 1

        If ListView1.SelectedItems.Count > 0 Then
            Dim SelectedType As ShapeType
            SelectedType = ElementWrapper.ShapeByName(ListView1.SelectedItems(0).SubItems(0).Text)
            Dim SelectedNumNodes As Integer
            SelectedNumNodes = ElementImplementation.EType(SelectedType)
            ' Picking the last required node builds the element immediately. That also resets the
            ' pick count and clears the text.
            If NumNodesClicked = SelectedNumNodes Then
                CmdAdd_Click(Nothing, Nothing)
            End If
        End If
    End Sub


    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmNewElement_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Ends the pick-point routing to AddNode by restoring rectangle selection.
        CommonCode.UIState.MouseMode = MouseModeType.SelectRectangle
    End Sub

    Private Sub frmNewElement_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Opens the form over the top-left corner of the render panel.
        Top = frmMain.pnlRender.Top + 0
        Left = frmMain.pnlRender.Left + 0

        NumNodesClicked = 0

        ListView1.Items.Clear()

        Dim TheModel As ModelData
        Dim defaultCompId As Integer

        Dim AShape As ShapeType
        Dim LG As ListViewGroup

        ' Lines go to group 0, flat shapes to group 1 and all others to group 2. Disallowed shapes
        ' are still listed, only shown grey.
        For Each AShape In {ShapeType.LINE2, ShapeType.LINE3, ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.TET4, ShapeType.TET10, ShapeType.PYR5, ShapeType.PYR13, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.MaxShape}
            If ElementWrapper.IsLine(AShape) Then
                LG = ListView1.Groups(0)
            ElseIf ElementWrapper.IsFlat(AShape) Then
                LG = ListView1.Groups(1)
            Else
                LG = ListView1.Groups(2)
            End If

            If CommonCode.Project.ModelerModel.ShapeAllowed(AShape) Then
                ListView1.Items.Add(ElementWrapper.ShapeName(AShape), ElementWrapper.ShapeName(AShape), 0)
            Else
                ListView1.Items.Add(ElementWrapper.ShapeName(AShape), ElementWrapper.ShapeName(AShape), 0)
                ListView1.Items(ElementWrapper.ShapeName(AShape)).ForeColor = Color.LightGray
            End If
            ListView1.Items.Item(ElementWrapper.ShapeName(AShape)).Group = LG
            ' Selecting the remembered shape raises SelectedIndexChanged, which shows its picture.
            If AShape = frmMain.DefaultShape Then
                ListView1.Items.Item(ListView1.Items.Count - 1).Selected = True
            End If
        Next

        ListView1.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

        TheModel = CommonCode.Project.ModelerModel
        ' If the remembered component name is not found, the first combo entry is selected
        ' afterwards.
        defaultCompId = TheModel.Components.GetIdByName(frmMain.DefaultComponentName)

        CboComponent.Items.Clear()

        Dim compId As Integer
        For Each compId In TheModel.Components.IdsSorted
            Dim newCompIndex As Integer
            newCompIndex = CboComponent.Items.Add(TheModel.Components.Name(compId))
            If compId = defaultCompId Then
                CboComponent.SelectedIndex = newCompIndex
            End If
        Next
        If CboComponent.SelectedItem Is Nothing Then
            CboComponent.SelectedIndex = 0
        End If

        CommonCode.UIState.SetPickPoint(AddressOf Me.AddNode)
        StartingNewElement = True
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count > 0 Then
            ' Writing the choice back to frmMain.DefaultShape lets the next opening reselect it.
            ' MaxShape is shown with the Hex20 picture.
            frmMain.DefaultShape = ElementWrapper.ShapeByName(ListView1.SelectedItems(0).SubItems(0).Text)
            Select Case frmMain.DefaultShape
                Case ShapeType.LINE2
                    picTheShape.Image = My.Resources.ElementLine2
                Case ShapeType.LINE3
                    picTheShape.Image = My.Resources.ElementLine3
                Case ShapeType.TRI3
                    picTheShape.Image = My.Resources.ElementTri3
                Case ShapeType.TRI6
                    picTheShape.Image = My.Resources.ElementTri6
                Case ShapeType.QUAD4
                    picTheShape.Image = My.Resources.ElementQuad4
                Case ShapeType.QUAD8
                    picTheShape.Image = My.Resources.ElementQuad8
                Case ShapeType.TET4
                    picTheShape.Image = My.Resources.ElementTet4
                Case ShapeType.TET10
                    picTheShape.Image = My.Resources.ElementTet10
                Case ShapeType.PYR5
                    picTheShape.Image = My.Resources.ElementPyr5
                Case ShapeType.PYR13
                    picTheShape.Image = My.Resources.ElementPyr13
                Case ShapeType.WEDGE6
                    picTheShape.Image = My.Resources.ElementWedge6
                Case ShapeType.WEDGE15
                    picTheShape.Image = My.Resources.ElementWedge15
                Case ShapeType.HEX8
                    picTheShape.Image = My.Resources.ElementHex8
                Case ShapeType.MaxShape
                    picTheShape.Image = My.Resources.ElementHex20
            End Select
        End If
    End Sub
End Class
