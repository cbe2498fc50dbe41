''' <summary>
''' Holds one configuration: its name, the solution model whose results belong to it, and a flag
''' saying its tab caption must be redrawn. Copying follows a reset-then-copy protocol.
''' ResetDeepCopy chooses whether later copies are plain configurations or ConfigurationForSolution
''' objects. After that, DeepCopyOnce or DeepCopyToSolution returns one cached copy per reset, so
''' every object that refers to this configuration during a copy pass maps to the same new instance.
''' A plain copy refers to the same model object as its source, and replacing the model disposes the
''' old one.
''' </summary>
Friend Class ConfigurationClass
    Implements Bridador.IConfiguration, IDisposable


    ''' <summary>
    ''' Holds the copy cached by DeepCopyOnce, or the destination configuration set by MergeTo; only
    ''' ResetDeepCopy clears it.
    ''' </summary>
    Private NewCopy As ConfigurationClass
    Private NewCopyForSolution As ConfigurationForSolution
    Private ConvertToSolution As Boolean
    Private _SolutionModel As ModelData
    Private _Name As String
    Private ViewChanges As ViewInvalidation
    Private disposedValue As Boolean

    ''' <summary>
    ''' Only the empty form is accepted, so callers must pass True; the configuration starts with an
    ''' empty model.
    ''' </summary>
    Public Sub New(emptySolution As Boolean)
        If Not emptySolution Then
            Throw New Exception("E833425")
        End If
        _SolutionModel = New ModelData(Nothing, False)
    End Sub

    ''' <summary>
    ''' Called only from DeepCopyOnce: the copy refers to its source's ModelData object rather than
    ''' a duplicate.
    ''' </summary>
    Private Sub New(linkExistingSolution As ModelData)
        _SolutionModel = linkExistingSolution
    End Sub

    ''One and only one instance of ModelData must
    ''exist for a ConfigurationForSolution instance, but here we don't meet
    ''that requirement. For this reason 
    '' 1. only certain functions should be called on the ConfigurationClass
    ''    instance: deep copy, and all functions in this class. Role is
    ''    similar to an interface.
    '' 2. All other users must hold pointers to the solution model
    ''Functions shouldn't be added to ConfigurationClass unless they can be
    ''called while a solution exists.
    Public Property SolutionModel As ModelData
        Get
            Return _SolutionModel
        End Get
        Set(value As ModelData)
            ' Deformation settings carry over to the new model. If any of the three real deform
            ' variables was set on the old model, all six, real and imaginary, are copied;
            ' otherwise the new model takes its defaults.
            If _SolutionModel.DeformXFieldVariable <> 0 Or _
                _SolutionModel.DeformYFieldVariable <> 0 Or _
                _SolutionModel.DeformZFieldVariable <> 0 Then
                value.DeformXFieldVariable = _SolutionModel.DeformXFieldVariable
                value.DeformYFieldVariable = _SolutionModel.DeformYFieldVariable
                value.DeformZFieldVariable = _SolutionModel.DeformZFieldVariable
                value.DeformXImaginaryFieldVariable = _SolutionModel.DeformXImaginaryFieldVariable
                value.DeformYImaginaryFieldVariable = _SolutionModel.DeformYImaginaryFieldVariable
                value.DeformZImaginaryFieldVariable = _SolutionModel.DeformZImaginaryFieldVariable
            Else
                value.SetDefaultDeformVariables()
            End If
            value.DeformFactor = _SolutionModel.DeformFactor
            value.SetDefaultDeformAmplitude(True)
            value.ClearSelection()
            value.NamedSelections.CurrentType(value) = _SolutionModel.NamedSelections.CurrentType
            ' The old model is disposed only after every setting has been read from it.
            _SolutionModel.Dispose()
            _SolutionModel = value
        End Set
    End Property
    ''See note for Property SolutionModel() As ModelData

    Public Sub RemoveSolution()
        ' The configuration keeps a non-null, empty model, so callers such as MergeTo can still
        ' test NumNodes.
        _SolutionModel.Dispose()
        _SolutionModel = New ModelData(Nothing, False)
    End Sub

    ''' <summary>
    ''' Must run before each copy pass so the next copy call builds a new instance instead of
    ''' returning the last pass's one.
    ''' </summary>
    Public Sub ResetDeepCopy(convertToSolution As Boolean)
        Me.ConvertToSolution = convertToSolution
        NewCopy = Nothing
        NewCopyForSolution = Nothing
    End Sub

    Public Function DeepCopyOnce() As ConfigurationClass
        If ConvertToSolution Then
            Throw New Exception("E146342")
        End If
        If NewCopy Is Nothing Then
            NewCopy = New ConfigurationClass(SolutionModel)
            NewCopy._Name = _Name
        End If
        Return NewCopy
    End Function

    ''' <summary>
    ''' Dispatches on the mode set by the last ResetDeepCopy, so callers through the interface need
    ''' not know which copy type is wanted.
    ''' </summary>
    Private Function IConfiguration_DeepCopyOnce() As IConfiguration Implements IConfiguration.DeepCopyOnce
        If ConvertToSolution Then
            Return DeepCopyToSolution()
        Else
            Return DeepCopyOnce()
        End If
    End Function

    Public Function DeepCopyToSolution() As ConfigurationForSolution
        If Not ConvertToSolution Then
            Throw New Exception("E146343")
        End If
        If NewCopyForSolution Is Nothing Then
            NewCopyForSolution = New ConfigurationForSolution()
        End If
        Return NewCopyForSolution
    End Function

    ''' <summary>
    ''' Points the cached copy at the destination configuration, so later DeepCopyOnce calls during
    ''' the merge return it. The solution itself is not merged; a source with nodes reports Solution
    ''' so the caller knows it was left out.
    ''' </summary>
    Public Function MergeTo(existingConfiguration As ConfigurationClass,
                            project As ProjectClass) As ProjectClass.MergeExcluded
        ''Changes here should be consistent with
        ''ProjectClass.MergeConfigurations. 
        NewCopy = existingConfiguration
        Dim result As ProjectClass.MergeExcluded
        If SolutionModel.NumNodes > 0 Then
            result = ProjectClass.MergeExcluded.Solution
        Else
            result = ProjectClass.MergeExcluded.None
        End If
        Return result
    End Function


    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ' Only a real change flags the controls, so assigning the same name causes no redraw.
            If _Name <> value Then
                ViewChanges.Controls = True
            End If
            _Name = value
        End Set
    End Property

    Public Function DoesItNeedToRenderControls() As Boolean
        Return ViewChanges.Controls
    End Function

    Public Sub RenderControls()
        ViewChanges.Controls = False
    End Sub

    ''' <summary>
    ''' Writes only the name, e.g. &lt;configuration name="A" /&gt;; solutions are written by the
    ''' collection.
    ''' </summary>
    Public Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement("configuration")
        Writer.WriteAttributeString("name", Name)
        Writer.WriteEndElement()
    End Sub

    ''ConfigurationCollection holds the only instance of ConfigurationClass,
    ''which is disposed as well.
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _SolutionModel.Dispose()
            End If
        End If
        ' Later calls do nothing because the flag stays set.
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
    End Sub

End Class
