''' <summary>
''' Shows a text overlay with the distance between two model nodes and the absolute x, y and z
''' differences, all in the unit picked in UnitChooser. It can also show the same figures for the
''' deformed positions. SetData stores the node ids and redraws. A change of unit redraws with the
''' same ids.
''' </summary>
Friend Class TapeMeasureDisplay
    Inherits TextBoxOverlay

    Dim mFirstNodeId, mSecondNodeId As Integer
    Dim mUseDeformed As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub SetData(ByVal firstNodeId As Integer, secondNodeId As Integer, ByVal useDeformed As Boolean)
        mFirstNodeId = firstNodeId
        mSecondNodeId = secondNodeId
        mUseDeformed = useDeformed
        Display()
    End Sub

    Public Overrides Sub Display()
        Dim contentStr As String = ""
        If CommonCode.Project.AModelActive Then
            Dim model As ModelData = CommonCode.Project.ActiveModel
            ' Only the upper bound is checked against the node count. When no model is active or
            ' an id is too high, the text is left empty.
            If mFirstNodeId <= model.NumNodes And mSecondNodeId <= model.NumNodes Then
                Dim firstPoint As VectorDouble = model.Mesh.Coordinates(mFirstNodeId)
                Dim secondPoint As VectorDouble = model.Mesh.Coordinates(mSecondNodeId)
                Dim defFirstPoint As VectorDouble = model.DeformedPositions(mFirstNodeId)
                Dim defSecondPoint As VectorDouble = model.DeformedPositions(mSecondNodeId)
                contentStr = TapeMeasureText(firstPoint, secondPoint)
                If mUseDeformed Then contentStr &= vbCrLf & vbCrLf & vbTab & "Deformed" & vbCrLf & TapeMeasureText(defFirstPoint, defSecondPoint)
            End If
        End If
        txtContent.Text = contentStr
        ' The text box is sized to the overlay's current height before SetSize runs.
        txtContent.Height = Me.Height
        SetSize()
    End Sub

    Private Function TapeMeasureText(ByVal firstPoint As VectorDouble, ByVal secondPoint As VectorDouble) As String
        Dim unit As UnitClass = UnitChooser.GetUnit()
        Dim deltaVec As VectorDouble = secondPoint.Minus(firstPoint)
        ' For the points (0,0,0) and (3,-4,0), the stored values are a distance of 5, Δx 3, Δy 4
        ' and Δz 0, each then converted to the user's unit.
        Return "Distance" & vbTab & unit.ConvertToUser(firstPoint.DistanceFrom(secondPoint)) & vbCrLf _
               & "Δx" & vbTab & unit.ConvertToUser(Math.Abs(deltaVec.X)).ToString & vbCrLf _
               & "Δy" & vbTab & unit.ConvertToUser(Math.Abs(deltaVec.Y)).ToString & vbCrLf _
               & "Δz" & vbTab & unit.ConvertToUser(Math.Abs(deltaVec.Z)).ToString
    End Function

    Private Sub UnitChooser_Changed(sender As Object, e As EventArgs) Handles UnitChooser.SelectedIndexChanged
        Display()
    End Sub

End Class	'end of the class
