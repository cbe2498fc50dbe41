''' <summary>
''' The load cases of a model; callers use the name of the active one.
''' </summary>
Friend Class LoadCaseCollection
    Private _ActiveLCname As String = ""
    Public ViewChanges As ViewInvalidation

    Public Property ActiveLCname() As String
        Get
            Return _ActiveLCname
        End Get
        Set(ByVal Value As String)
            ' Switching the active case flags graphics for rebuilding.
            If _ActiveLCname <> Value Then
                ViewChanges.HeavyGraphics = True
                ViewChanges.LightGraphics = True
            End If
            _ActiveLCname = Value
        End Set
    End Property
End Class
