''' <summary>
''' A snapshot of everything undo and redo swap in and out of a project: the modeler model with its
''' configurations, the geometries, solution objects, background pictures and saved views.
''' </summary>
Friend Class UndoImage

    Public ReadOnly Configurations As ConfigurationCollection
    Public ReadOnly Model As ModelData
    Public ReadOnly Geometries As GeometryCollection
    Public ReadOnly SolutionObjects As SolutionObjectCollection
    Public ReadOnly BackgroundPictures As BackgroundPictureCollection
    Public ReadOnly SavedViews As SavedViewCollection

    ''' <summary>
    ''' With copy, the image holds deep copies, so later edits of the project leave it unchanged
    ''' (SaveForUndo). Without copy it takes the project's own objects, for the state that is about
    ''' to be replaced by another image and so needs no copy.
    ''' </summary>
    Public Sub New(ByVal project As ProjectClass, ByVal copy As Boolean)
        If copy Then
            ' The configurations are copied first and the model copy then refers to the same
            ' copies, as in ProjectClass's copy constructor.
            project.Configurations.ResetDeepCopy(False)
            Configurations = project.Configurations.DeepCopyOnce()
            Model = New ModelData(project.ModelerModel)
            Geometries = project.Geometry.DeepCopy()
            SolutionObjects = project.SolutionObjects.DeepCopy()
            BackgroundPictures = project.BackgroundPictures.DeepCopy()
            SavedViews = project.SavedViews.DeepCopy()
        Else
            Configurations = project.Configurations
            Model = project.ModelerModel
            Geometries = project.Geometry
            SolutionObjects = project.SolutionObjects
            BackgroundPictures = project.BackgroundPictures
            SavedViews = project.SavedViews
        End If
    End Sub

    ''' <summary>
    ''' A rough size of the image in kB, from its mesh: about 64 bytes a node (coordinates and
    ''' bookkeeping) and 128 bytes an element (links and properties). SaveForUndo keeps images up
    ''' to a total of 500,000 kB.
    ''' </summary>
    Public ReadOnly Property MemoryEstimatekB As Integer
        Get
            If Model Is Nothing Then Return 1
            Dim bytes As Long = CLng(Model.NumNodes) * 64 + CLng(Model.NumElements) * 128
            Return CInt(Math.Min(Integer.MaxValue, bytes \ 1024 + 1))
        End Get
    End Property

End Class
