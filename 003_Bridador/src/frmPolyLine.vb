''' <summary>
''' Builds a polyline in the shared model one node at a time, from typed absolute coordinates or
''' from offsets added to the previous node, joining each new node to the last with a two-node line
''' element. The model's FirstPolyNode and PrevPolyNode carry the chain between clicks, and a
''' FirstPolyNode of zero means no chain is open, so the next node starts one instead of drawing a
''' line. Closing the shape links back to the first node and clears FirstPolyNode. Each edit saves
''' an undo state first and refreshes every view afterward.
''' </summary>
Friend Class frmPolyLine
	Inherits System.Windows.Forms.Form
#Region "Member Variables"
    Dim XControl As ValueEditor
    Dim YControl As ValueEditor
    Dim ZControl As ValueEditor
    Dim DeltaXControl As ValueEditor
    Dim DeltaYControl As ValueEditor
    Dim DeltaZControl As ValueEditor
#End Region

	Private Sub frmPolyLine_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Leaving the polyline tool puts the mouse back into rectangle selection.
        UIState.MouseMode = MouseModeType.SelectRectangle
	End Sub

    Private Sub Command1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAbsolute.Click
        Project.SaveForUndo()
        With Project.MDLModel
            'create a new node
            .AddNode(XControl.NativeValue, YControl.NativeValue, ZControl.NativeValue)

            'create a line from the previous node, if this is not the first
            If .FirstPolyNode = 0 Then
                ' NNGESGlobal is read straight after AddNode as the number of the node just added,
                ' so it becomes the chain's first node.
                .FirstPolyNode = .NNGESGlobal
            Else
                AddLineElement(Project.MDLModel, .PrevPolyNode, .NNGESGlobal)
            End If

            .PrevPolyNode = .NNGESGlobal    'set the state variables for the next node to be added
        End With

        With Project.MDLModel.DefaultUnitSystem
            .SuggestUnits(New ValueEditor() {XControl, YControl, ZControl})
        End With

        WindowView.RefreshAll()
	End Sub

	Private Sub cmdAddRelative_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddRelative.Click
        Project.SaveForUndo()
        Dim startX, startY, startZ As Double
        ' With no previous node the offsets are measured from the origin, so dX=2, dY=0, dZ=1
        ' places the node at (2,0,1). Closing a shape leaves PrevPolyNode set, so a relative add
        ' afterwards starts from the last node's position.
        If Project.MDLModel.PrevPolyNode > 0 Then
            startX = Project.MDLModel.XGlobal(Project.MDLModel.PrevPolyNode, False)
            startY = Project.MDLModel.YGlobal(Project.MDLModel.PrevPolyNode, False)
            startZ = Project.MDLModel.ZGlobal(Project.MDLModel.PrevPolyNode, False)
        Else
            startX = 0.0
            startY = 0.0
            startZ = 0.0
        End If

        'create a new node
        Project.MDLModel.AddNode(startX + DeltaXControl.NativeValue, startY + DeltaYControl.NativeValue, startZ + DeltaZControl.NativeValue)

        'create a line from the previous node, if this is not the first
        If Project.MDLModel.FirstPolyNode = 0 Then
            Project.MDLModel.FirstPolyNode = Project.MDLModel.NNGESGlobal
        Else
            AddLineElement(Project.MDLModel, Project.MDLModel.PrevPolyNode, Project.MDLModel.NNGESGlobal)
        End If

        Project.MDLModel.PrevPolyNode = Project.MDLModel.NNGESGlobal    'set the state variables for the next node to be added

        With Project.MDLModel.DefaultUnitSystem
            .SuggestUnits(New ValueEditor() {DeltaXControl, DeltaYControl, DeltaZControl})
        End With

        WindowView.RefreshAll()
	End Sub

	Private Sub cmdCloseShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCloseShape.Click
		' With no open chain there is nothing to close, and no undo state is saved.
		If Project.MDLModel.FirstPolyNode <> 0 Then
            Project.SaveForUndo()
            ' A chain holding a single node would otherwise get a line from that node to itself.
            If Project.MDLModel.PrevPolyNode <> Project.MDLModel.FirstPolyNode Then
                AddLineElement(Project.MDLModel, Project.MDLModel.PrevPolyNode, Project.MDLModel.FirstPolyNode)
            End If
            Project.MDLModel.FirstPolyNode = 0
            WindowView.RefreshAll()
		End If
	End Sub

	''' <summary>
	''' NEGESGlobal is read as the element just added, so the truss flag lands on the new line.
	''' </summary>
	Public Sub AddLineElement(ByVal model As ModelData, ByVal localNode1 As Integer, ByVal localNode2 As Integer)
        model.AddElement(ShapeType.LINE2, New Integer() {localNode1, localNode2})

        'if current element properties include truss, apply this to new element
        If model.ValidityElemProps(ShapeType.LINE2, ModelData.ElemPropID.Truss) = VALID.REQD Then
            model.Element(model.NEGESGlobal).Truss = True
		End If
	End Sub

	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Close()
	End Sub

	Private Sub frmPolyLine_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        'initialize fields and value editor
        Project.MDLModel.AddValueEditorControl(Me.Controls, XControl, txtX, QuantityType.First)
        Project.MDLModel.AddValueEditorControl(Me.Controls, YControl, txtY, QuantityType.First)
        Project.MDLModel.AddValueEditorControl(Me.Controls, ZControl, txtZ, QuantityType.First)
        Project.MDLModel.AddValueEditorControl(Me.Controls, DeltaXControl, txtdX, QuantityType.First)
        Project.MDLModel.AddValueEditorControl(Me.Controls, DeltaYControl, txtdY, QuantityType.First)
        Project.MDLModel.AddValueEditorControl(Me.Controls, DeltaZControl, txtdZ, QuantityType.First)

	End Sub
End Class
