NotInheritable Class CodeAsterStudyFiles
    ''' <summary>The unit number that code_aster reads the input mesh from.</summary>
    Friend Const MeshUnit As Integer = 20
    ''' <summary>The unit number that code_aster writes the message file to. Set to 6 which stands for
    ''' standard output.</summary>
    Const MessageUnit As Integer = 6
    ''' <summary>The unit number that code_aster writes the results to.</summary>
    Friend Const ResultUnit As Integer = 80
    ''' <summary>The field that contains displacements.</summary>
    Friend Const DisplacementFieldName = "DEPL"
    ''' <summary>The field that contains displacements for trusses.</summary>
    Friend Const TrussDisplacementFieldName = "DEPL_TRUSS"
    ''' <summary>The field that contains beam internal forces.</summary>
    Friend Const BeamForceFieldName = "SIEF_ELNO"
    ''' <summary>The field that contains truss internal forces.</summary>
    Friend Const TrussForceFieldName = "SIEF_ELNO_TRUSS"
    ''' <summary>The field that contains reaction forces.</summary>
    Friend Const ReactionFieldName = "REAC_NODA"

    ''' <summary>The field that contains shell internal forces.</summary>
    Friend Const ShellForceFieldName = "EFGE_ELNO"

    ''' <summary>The fields that contain shell stresses for the inferior, median and superior layers.</summary>
    Friend Shared ReadOnly ShellStressFieldNames As String() = {
        "SIGM_ELNO_INF",
        "SIGM_ELNO_MOY",
        "SIGM_ELNO_SUP"}

    ''' <summary>The fields that contain plastic shell stresses for the inferior, median and superior layers.</summary>
    Friend Shared ReadOnly PlasticShellStressFieldNames As String() = {
        "SIGM_ELNO_PLASTIC_INF",
        "SIGM_ELNO_PLASTIC_MOY",
        "SIGM_ELNO_PLASTIC_SUP"}

    ''' <summary>The names of the inferior, median and superior shell layers.</summary>
    Friend Shared ReadOnly ShellLevels As String() = {
        "INF", "MOY", "SUP"}

    ''' <summary>
    ''' All members are shared, and the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Writes the code_aster study files (.comm, .export, .med) for this model.</summary>
    Public Shared Sub Write(model As ModelData, solutionObjects As SolutionObjectCollection, commFileName As String)
        ' All three files share the base name of commFileName: "beam.comm" gives "beam.export" and
        ' "beam.med".
        Dim exportFileName As String = IO.Path.ChangeExtension(commFileName, ".export")
        Dim medFileName As String = IO.Path.ChangeExtension(commFileName, ".med")

        ' Always export through the code_aster solver, regardless of the solver chosen in the model.
        Dim oldSolver = model.Solver
        Try
            ' The Finally block puts the previous solver back even if building or writing throws,
            ' so the caller's model is left unchanged.
            model.Solver = SolverType.CodeAster

            If model.AnalysisType = AnalysisTypeType.MaxCode Then
                Dim beamSectionMesh As New MedFile(model, "mesh", 2)
                Dim beamSectionBuilder As New BeamSectionCommFileBuilder(model, beamSectionMesh)
                ' Build adds the boundary edge groups and the fixed node group to beamSectionMesh,
                ' so the mesh must be written after it.
                beamSectionBuilder.Build()
                beamSectionMesh.Write(medFileName)
                IO.File.WriteAllText(commFileName, beamSectionBuilder.Text)
                ' A section study only prints a table to the message file, so no result file is
                ' declared.
                IO.File.WriteAllText(exportFileName, ExportContent(commFileName, medFileName, writesResults:=False))
                Return
            End If

            Dim medFile As New MedFile(model, "mesh", 3)
            Dim commFileBuilder As New CommFileBuilder(model, medFile, solutionObjects.MacrosForSolverToGenerate(model, False))
            commFileBuilder.Build()
            medFile.Write(medFileName)
            IO.File.WriteAllText(commFileName, commFileBuilder.Text)
            IO.File.WriteAllText(exportFileName, ExportContent(commFileName, medFileName, commFileBuilder.WritesResults))
        Finally
            model.Solver = oldSolver
        End Try
    End Sub

    Private Shared Function ExportContent(commFileName As String, medFileName As String, writesResults As Boolean) As String
        Dim studyName As String = System.IO.Path.GetFileNameWithoutExtension(commFileName)
        Dim sb As New System.Text.StringBuilder
        ' There's redunancy between memory limit and time limit and ncpus. This is here in case we need to set up parallel calculation later, or other limits.
        sb.AppendLine("P time_limit 3600")
        sb.AppendLine("P memory_limit 2048")
        sb.AppendLine("P ncpus 1")
        sb.AppendLine("P mpi_nbcpu 1")

        ' Only bare file names are written, with no directory. The comm file is on unit 1, and the
        ' mesh unit must match the UNITE given to LIRE_MAILLAGE in the comm file.
        sb.AppendLine("F comm " & System.IO.Path.GetFileName(commFileName) & " D 1")
        sb.AppendLine("F mmed " & System.IO.Path.GetFileName(medFileName) & " D " & MeshUnit)

        ' For a study named "beam" this gives "F mess beam.mess R 6".
        sb.AppendLine("F mess " & studyName & ".mess R " & MessageUnit)

        If writesResults Then
            ' The result file is declared only when the comm file writes results, on ResultUnit.
            sb.AppendLine("F rmed " & studyName & ".rmed R " & ResultUnit)
        End If

        Return sb.ToString()
    End Function

    ''' <summary>Whether an element is exported as a code_aster gap element: a Gap material on a line element.</summary>
    Friend Shared Function IsExportedGap(element As ElementWrapper) As Boolean
        Return element.IsLine() AndAlso element.MaterialNeverNone().MechanicalType = MaterialTypeType.Gap
    End Function

    ''' <summary>The element ids of the elements that are exported as code_aster gap elements.</summary>
    Friend Shared Function GapElementIds(model As ModelData) As List(Of Integer)
        Dim gapElements As New List(Of Integer)
        ' Element ids run from 1 to NumElements, so the list is in ascending id order and is empty
        ' when there are no gap elements.
        For elementId As Integer = 1 To model.NumElements
            If IsExportedGap(model.Element(elementId)) Then
                gapElements.Add(elementId)
            End If
        Next
        Return gapElements
    End Function

End Class
