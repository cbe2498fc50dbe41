''' <summary>
''' Writes a gmsh script for a CAD file, runs gmsh on it and loads the resulting mesh into the
''' model. The script has three parts in order: a first part that merges the CAD file and sets size
''' options and refinement fields, then the user's own gmsh commands, then a last part that meshes,
''' optionally raises the order and saves the mesh file. MeshCadFile drives the whole sequence and
''' then post-processes the mesh by resetting components, converting units, transforming coordinates
''' and optionally straightening elements. When DontGenerateGmshCommands is set, only the merge,
''' format, save and exit commands are generated.
''' </summary>
Class Gmsh
    Public Shared Function DropFileFirstPart(ByVal cadFileName As String, geometry As GeometryCad, parameters As MesherParameters, forPreview As Boolean) As String
        Dim output = New Text.StringBuilder
        output.AppendLine("Merge """ & cadFileName & """;")
        If Not parameters.DontGenerateGmshCommands Then

            'Meshing strategy: if surface refinements are set then the cad model is meshed by netgen to give a triangulation.
            'The refinements are then inserted by gmsh as ball refinements. We find an appropriate ball to represent
            'each netgen point, and supplement that with a few extra at each bend so the smooth triangulation makes
            'a decent representation of a pointy bend.
            'Finally, the main gmsh mesher is run which uses "background meshes" of ball refinement to control local element sizes while
            'doing a proper parametric meshing job on the CAD geoemtry.

            'First calculate netgen triangulation if needed.
            Dim triangulation As GeometryTriangulation
            ' A triangulation is made only when geometry is given and at least one refinement
            ' reports that it needs one.
            If geometry IsNot Nothing Then
                Dim triangulationRequiredForRefinement = False
                For Each refinementEntry In parameters.Refinements
                    triangulationRequiredForRefinement = triangulationRequiredForRefinement Or refinementEntry.RequiresTriangulation()
                Next
                If triangulationRequiredForRefinement Then
                    ' The timeout passed is ExtendedTimeOut scaled by 1.1 and converted to
                    ' Integer. If triangulation fails, surface refinements are skipped later, and
                    ' the error is recorded only outside preview.
                    triangulation = GeometryTriangulation.MakeTriangulationWithNetgen(cadFileName, CInt(GeometryTriangulation.ExtendedTimeOut * 1.1), GeometryCad.MesherDeflection, Nothing, Nothing)
                    If triangulation Is Nothing AndAlso (Not forPreview) Then
                        geometry.AddMeshingError("Error generating triangulation. Surface refinement will not be applied.")
                    End If
                End If
            End If

            ' Each size option is written only when its value is nonzero, which leaves gmsh's own
            ' default otherwise. InvariantCulture keeps the decimal separator a period regardless
            ' of locale.
            If parameters.MaxElementSize.NativeValue <> 0 Then output.AppendLine("Mesh.MeshSizeMax = " & parameters.MaxElementSize.ValueInMillimeter.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
            If parameters.MinElementSize.NativeValue <> 0 Then output.AppendLine("Mesh.MeshSizeMin = " & parameters.MinElementSize.ValueInMillimeter.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
            If parameters.ElementSizeFactor <> 0 Then output.AppendLine("Mesh.MeshSizeFactor = " & parameters.ElementSizeFactor.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
            If parameters.SizeFromCurvature Then output.AppendLine("Mesh.MeshSizeFromCurvature = 1;")
            If parameters.MeshAlgorithm <> 0 Then output.AppendLine("Mesh.Algorithm = " & parameters.MeshAlgorithm.ToString & ";")
            If parameters.SecondOrder Then output.AppendLine("Mesh.SecondOrderIncomplete = 1;")

            Dim refinements = New Text.StringBuilder
            Dim fieldId As Integer = 1
            ' Suppressed refinements produce nothing. Each sphere gives one ball field, and each
            ' surface gives one ball per mesher point, with radius and size both equal to that
            ' point's max size.
            For Each refinementEntry In parameters.Refinements
                If Not refinementEntry.Suppressed Then
                    If TypeOf refinementEntry Is RefinementSphere Then
                        Dim sphere As RefinementSphere = CType(refinementEntry, RefinementSphere)
                        Dim position = New VectorDouble(sphere.X.NativeValue, sphere.Y.NativeValue, sphere.Z.NativeValue)
                        output.AppendLine()
                        AddBallRefinement(output, fieldId, refinements, position, sphere.Radius.NativeValue, sphere.MaxSize.NativeValue)
                    ElseIf TypeOf refinementEntry Is RefinementSurface Then
                        Dim surface As RefinementSurface = CType(refinementEntry, RefinementSurface)
                        If triangulation IsNot Nothing Then
                            For Each c In surface.PointsForMesher(triangulation)
                                AddBallRefinement(output, fieldId, refinements, c.Position, c.maxSize, c.maxSize)
                            Next
                        End If
                    End If
                End If
            Next
            ' fieldId is now one past the last ball, so it names the Min field that combines all
            ' balls and becomes the background size field. For example, two balls give fields 1
            ' and 2, the list "1, 2", and Field[3] = Min.
            If fieldId > 1 Then
                output.AppendLine()
                output.AppendLine("Field[" & fieldId.ToString & "] = Min;")
                output.AppendLine("Field[" & fieldId.ToString & "].FieldsList = {" & refinements.ToString & "};")
                output.AppendLine("Background Field = " & fieldId.ToString & ";")
                output.AppendLine()
            End If
        End If
        Return output.ToString
    End Function

    Private Shared Sub AddBallRefinement(commandList As Text.StringBuilder, ByRef fieldId As Integer, ByRef fieldIds As Text.StringBuilder, position As VectorDouble, radius As Double, maxSize As Double)
        ' This value is used as VOut, so outside the ball the field sets no practical limit, and
        ' the Min field is then governed by the other balls or the global options.
        Dim outerRadius = 1.0E+22
        ' Lengths and position are scaled by 1000 to match the millimeter values written for the
        ' size options, and the mesh is converted back from millimeters after reading.
        radius *= 1000
        maxSize *= 1000
        position = position.Times(1000)
        commandList.AppendLine("Field[" & fieldId.ToString & "] = Ball;")
        commandList.AppendLine("Field[" & fieldId.ToString & "].Radius = " & radius.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
        commandList.AppendLine("Field[" & fieldId.ToString & "].VIn = " & maxSize.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
        commandList.AppendLine("Field[" & fieldId.ToString & "].VOut = " & outerRadius.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
        commandList.AppendLine("Field[" & fieldId.ToString & "].XCenter = " & position.X.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
        commandList.AppendLine("Field[" & fieldId.ToString & "].YCenter = " & position.Y.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
        commandList.AppendLine("Field[" & fieldId.ToString & "].ZCenter = " & position.Z.ToString(Globalization.CultureInfo.InvariantCulture) & ";")
        ' This builds the comma-separated id list and advances the shared counter so the next
        ' field gets the following id.
        If fieldId > 1 Then fieldIds.Append(", ")
        fieldIds.Append(fieldId.ToString)
        fieldId += 1
    End Sub


    Public Shared Function DropFileLastPart(ByVal mshFileName As String, parameters As MesherParameters) As String
        Dim output = New Text.StringBuilder
        If Not parameters.DontGenerateGmshCommands Then
            ' Volume meshing uses Mesh 3. Otherwise a surface mesh is made, with recombination
            ' into quads requested first when the mesh is quad-dominated.
            If parameters.VolumeMesh Then
                output.AppendLine("Mesh 3;")
            Else
                If parameters.QuadDominated Then output.AppendLine("Mesh.RecombineAll = 1;")
                output.AppendLine("Mesh 2;")
            End If
            output.AppendLine("OptimizeMesh ""Gmsh"";")
            If parameters.SecondOrder Then
                ' SecondOrderLinear is set before SetOrder 2 so that the new mid-side nodes stay
                ' on straight edges.
                If parameters.SecondOrder And parameters.StraightEdges Then
                    output.AppendLine("Mesh.SecondOrderLinear = 1;")
                End If
                output.AppendLine("SetOrder 2;")
            End If
        End If

        ' These lines are written even when command generation is off, so the user's commands must
        ' do the meshing while the file is still saved and gmsh still exits.
        output.AppendLine("Mesh.Format = 1;")
        output.AppendLine("Save """ & mshFileName & """;")
        output.AppendLine("Exit;")

        Return output.ToString
    End Function

    Public Shared Function MshFileFileName(ByVal cadFileName As String) As String
        ' For example, a CAD file named part.step gives part.msh in the temp folder.
        Return IO.Path.Combine(CommonCode.TempFolder, IO.Path.GetFileNameWithoutExtension(cadFileName) + ".msh")
    End Function

    Public Shared Function MeshCadFile(ByVal fileName As String, geometry As GeometryCad, parameters As MesherParameters, model As ModelData, CreateFieldMacrosFromFieldVariables As DelegateFieldVariableTypes, ByRef exitCode As Integer, ByRef numElementsStraightened As Integer, transform As LittleMatrix) As Boolean
        numElementsStraightened = 0

        Dim mshFileName = MshFileFileName(fileName)
        ' The old mesh file is removed so that the later existence check only sees output from
        ' this run; a missing file is ignored.
        Try
            My.Computer.FileSystem.DeleteFile(mshFileName)
        Catch ex As IO.FileNotFoundException
        End Try

        Dim geoFileName = CommonCode.TempFolder & "gmshparameters.geo"
        ' The script order is first part, user commands, last part, so the user commands run after
        ' the refinements and before meshing.
        Using outFile = New IO.StreamWriter(geoFileName)
            outFile.Write(Gmsh.DropFileFirstPart(fileName, geometry, parameters, False))
            outFile.WriteLine(parameters.GmshCommands)
            outFile.Write(Gmsh.DropFileLastPart(mshFileName, parameters))
        End Using

        exitCode = 0
        Dim p As Process
        Try
            p = New Process
            p.StartInfo.WorkingDirectory = CommonCode.TempFolder
            p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            p.StartInfo.FileName = My.Settings.GmshPath
            ' The script path is quoted. The trailing "-" tells gmsh to parse the input and exit.
            p.StartInfo.Arguments = """" & geoFileName & """ -"
            ' The mesher runs synchronously, since WaitForExit blocks until gmsh finishes.
            p.Start()
            p.WaitForExit()
            exitCode = p.ExitCode
            p.Close()
        Catch
            MessageBox.Show("Could not start mesher " & p.StartInfo.FileName)
            Return False
        End Try

        If My.Computer.FileSystem.FileExists(mshFileName) Then

            If Not GmshFile.Read(mshFileName, True, model, False) Then
                Return False
            End If

            ' Element numbering runs from 1 to NumElements, and every element's ComponentId is
            ' reset to 0.
            For i = 1 To model.NumElements
                model.Element(i).ComponentId = 0
            Next

            ' Coordinates are converted from millimeters before the transform is applied to every
            ' node.
            model.Mesh.ChangeUnitsFromMillimeter()

            CommonUtilities.TransformPoints(model.NumNodes,
                            Function(pointNo) model.Mesh.Coordinates(pointNo),
                            Sub(pointNo, value) model.Mesh.Coordinates(pointNo) = value,
                            transform)

            If parameters.StraightenBadElements Then
                numElementsStraightened = MeshTools.StraightenBadElements(model)
            End If

            ' A nonzero exit code with a mesh file present only shows a warning, with the code in
            ' hex, and the function still returns True.
            If exitCode <> 0 Then MsgBox("Gmsh exit code " & exitCode.ToString("X") & ". Mesh may be bad.")
            Return True
        Else
            ' Without a mesh file the function returns False, and the message appears only when
            ' gmsh reported success.
            If exitCode = 0 Then MsgBox("Could not find mesh file")
        End If

        Return False
    End Function

End Class
