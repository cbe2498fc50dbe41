''' <summary>
''' The box shown over the view when a node is clicked: its number and coordinates, and where the
''' solution is shown, its deformed position.
''' </summary>
Friend Class NodeInfoDisplay
    Inherits TextBoxOverlay

    Dim mNodeId As Integer

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Shows node nodeId beside location (in the render panel).
    ''' </summary>
    Public Sub SetData(ByVal nodeId As Integer, ByVal location As Point)
        mNodeId = nodeId
        Position = location
        Display()
    End Sub

    Public Overrides Sub Display()
        ' With no active model, or a node id out of range, the overlay is cleared.
        Dim contentStr As String = ""
        If CommonCode.Project.AModelActive Then
            Dim model As ModelData = CommonCode.Project.ActiveModel
            If mNodeId >= 1 And mNodeId <= model.NumNodes Then
                contentStr = "Node" & vbTab & mNodeId & vbCrLf & CoordinatesText(model.Mesh.Coordinates(mNodeId))
                If CommonCode.Project.PostProActive Then contentStr &= vbCrLf & vbCrLf & vbTab & "Deformed" & vbCrLf & CoordinatesText(model.DeformedPositions(mNodeId))
            End If
        End If
        txtContent.Text = contentStr
        txtContent.Height = Me.Height
        SetSize()
    End Sub

    Private Function CoordinatesText(ByVal point As VectorDouble) As String
        Dim unit As UnitClass = UnitChooser.GetUnit()
        Return "x" & vbTab & unit.ConvertToUser(point.X).ToString & vbCrLf _
               & "y" & vbTab & unit.ConvertToUser(point.Y).ToString & vbCrLf _
               & "z" & vbTab & unit.ConvertToUser(point.Z).ToString
    End Function

    ''' <summary>
    ''' Redraws so the figures follow the newly chosen unit.
    ''' </summary>
    Private Sub UnitChooser_Changed(sender As Object, e As EventArgs) Handles UnitChooser.SelectedIndexChanged
        Display()
    End Sub

End Class
