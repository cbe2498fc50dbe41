''' <summary>
''' Accumulates point loads and heat fluxes per node and degree of freedom as time/value
''' interpolation tables, then writes them into a CalculiX input model. Callers add constant values
''' with AddConstant or sampled time histories with UntransformAndAdd, and each call sums into any
''' table already stored for the same node and DOF. StoreToInp condenses the tables and emits one
''' shared constant block for forces and one for heat flux. For each varying history it creates an
''' amplitude block plus a load block that refers to it. ErrorCheck reads the same tables, so its
''' result reflects only the loads added so far.
''' </summary>
Class CLoadAccumulator
    Private ResultingInpModel As InpModel
    ''' <summary>
    ''' A table with exactly one pair is treated as a constant by StoreToInp; a table with more
    ''' pairs becomes an amplitude.
    ''' </summary>
    Private Amplitudes As Dictionary(Of NodeAndDof, InterpolationTable)

    Public Sub New(inpModel As InpModel)
        Amplitudes = New Dictionary(Of NodeAndDof, InterpolationTable)
        Me.ResultingInpModel = inpModel
    End Sub

    Public Sub AddConstant(nodeDof As NodeAndDof, value As Double)
        ' A single pair at time 0 represents the constant, and Plus merges it into an existing
        ' table for the same key, so repeated calls sum.
        Dim table As New InterpolationTable(1)
        table.AddNextPair(0, value)
        If Amplitudes.ContainsKey(nodeDof) Then
            Amplitudes(nodeDof) = Amplitudes(nodeDof).Plus(table)
        Else
            Amplitudes(nodeDof) = table
        End If
    End Sub

    Public Sub UntransformAndAdd(loadsAtTimes As LoadableTimeVector, sortedtimes As IList(Of Double))
        'Note it is possible that a node has BOTH a coordinate transform and an amplitude. This will lead to an error on generating the input file for Ccx.
        'So collect an error when we start writing an INP file and the user will have to try another modelling approach
        For Each nodeNumber In loadsAtTimes.Nodes
            ' The columns are the node's local X, Y and Z axes taken from the model, so the
            ' transpose maps global vector components onto the node's own axes.
            Dim rotationMatrix = New LittleMatrix(3, 3)
            rotationMatrix.ColumnVector(1) = ResultingInpModel.NodeAxis(nodeNumber, AxisType.X)
            rotationMatrix.ColumnVector(2) = ResultingInpModel.NodeAxis(nodeNumber, AxisType.Y)
            rotationMatrix.ColumnVector(3) = ResultingInpModel.NodeAxis(nodeNumber, AxisType.Z)
            ' The transpose is applied once with the flag True, and a second time with False
            ' unless the node is listed in SkipRotTransforms.
            loadsAtTimes.ApplyNodeTransform(nodeNumber, rotationMatrix.Transpose, True)
            If Not ResultingInpModel.SkipRotTransforms.ContainsKey(nodeNumber) Then
                loadsAtTimes.ApplyNodeTransform(nodeNumber, rotationMatrix.Transpose, False)
            End If
        Next nodeNumber
        For Each nodeDof In loadsAtTimes.NodesAndDofs
            ' There is one pair per sorted time, using the load value at that time index, so
            ' sortedtimes must line up with the indices of loadsAtTimes; for example, times {0, 1,
            ' 2} give pairs (0, v0), (1, v1), (2, v2).
            Dim interpolationTable = New InterpolationTable(sortedtimes.Count)
            For i = 0 To sortedtimes.Count - 1
                interpolationTable.AddNextPair(sortedtimes(i), loadsAtTimes(nodeDof, i))
            Next
            ' The new table is summed with any earlier contribution for the same node and DOF.
            If Amplitudes.ContainsKey(nodeDof) Then
                Amplitudes(nodeDof) = Amplitudes(nodeDof).Plus(interpolationTable)
            Else
                Amplitudes(nodeDof) = interpolationTable
            End If
        Next
    End Sub

    Private Sub Condense()
        'Condense any load describes by a constant (0 to infinite time) into a CLoad block
        Dim nodeDofsToRemove As New List(Of NodeAndDof)
        ' This loop marks tables whose every value is zero, because they carry no load and are
        ' dropped.
        For Each nodeDof In Amplitudes.Keys
            Dim constant As Boolean = True
            For Each time In Amplitudes(nodeDof)
                If time(1) <> 0 Then constant = False
            Next
            If constant Then nodeDofsToRemove.Add(nodeDof)
        Next
        ' Removal happens after the scan because the dictionary cannot be modified while its keys
        ' are being enumerated.
        For Each nodeDof In nodeDofsToRemove
            Amplitudes.Remove(nodeDof)
        Next

        'Now amplitudes that are constant but not zero can be removed entirely and stored as a CLoad to save a bit of work in the solver
        Dim nodeDofValues = New List(Of NodeDofValue)
        For Each nodeDof In Amplitudes.Keys
            Dim constantNonZero As Boolean = True
            ' Every remaining table has at least one nonzero value, so the first pair's value is
            ' compared against all the others.
            Dim value = CommonCode.GetFirst(Amplitudes(nodeDof))(1)
            For Each time In Amplitudes(nodeDof)
                If time(1) <> value Then constantNonZero = False
            Next
            If constantNonZero Then
                nodeDofValues.Add(New NodeDofValue(nodeDof.NodeId, nodeDof.Dof, value))
            End If
        Next
        ' Each constant table is replaced by a single pair at time 0, which StoreToInp writes as a
        ' plain load line; for example, (0, 5), (1, 5), (2, 5) becomes (0, 5).
        For Each nodeDofValue In nodeDofValues
            Dim interpolationTable = New InterpolationTable(1)
            interpolationTable.AddNextPair(0, nodeDofValue.Value)
            Amplitudes(nodeDofValue.NodeDof()) = interpolationTable
        Next
    End Sub

    Public Function ErrorCheck() As String
        ' Only nodes with a transform block are checked, and a DOF counts when its table has more
        ' than one pair, meaning it will be written as an amplitude.
        For Each nodeNumber In ResultingInpModel.NodeNumbers
            If ResultingInpModel.NodeTransformBlock(nodeNumber) IsNot Nothing Then
                Dim localNumAmplitudesInNodeFrame = 0
                For Each loadType In {PointLoad.PointLoadType.ForceX, PointLoad.PointLoadType.ForceY, PointLoad.PointLoadType.ForceZ,
                                PointLoad.PointLoadType.MomX, PointLoad.PointLoadType.MomY, PointLoad.PointLoadType.MomZ}
                    Dim nodeDof = New NodeAndDof(nodeNumber, loadType)
                    If Amplitudes.ContainsKey(nodeDof) AndAlso Amplitudes(nodeDof).Count > 1 Then
                        localNumAmplitudesInNodeFrame += 1
                    End If
                Next
                ' One amplitude per transformed node passes, while two or more return the message.
                ' The first offending node ends the scan, and a result of Nothing means no
                ' conflict was found.
                If localNumAmplitudesInNodeFrame > 1 Then
                    Return "Node " & nodeNumber.ToString & " has a coordinate transform (*TRANSFORM) together with more than one *AMPLITUDE block. This is not allowed by CCX."
                End If
            End If
        Next
        Return Nothing
    End Function

    Public Sub StoreToInp(loadStepBlocks As List(Of IInpStepBlock))
        Dim pointLoadBlock = New InpBlockCloadCflux(False, "")
        Dim heatLoadBlock = New InpBlockCloadCflux(True, "")
        ' Condense runs first so that all-zero tables are skipped and constant histories land in
        ' the shared blocks.
        Condense()
        For Each nodeDof In Amplitudes.Keys
            ' For a single-pair table, the value at time 0 is the constant load.
            If Amplitudes(nodeDof).Count = 1 Then
                'Constant load
                If nodeDof.Dof = PointLoad.PointLoadType.HeatFlux Then
                    heatLoadBlock.AddLine(nodeDof.NodeId, nodeDof.Dof, Amplitudes(nodeDof).InterpolateLinear(0))
                Else
                    pointLoadBlock.AddLine(nodeDof.NodeId, nodeDof.Dof, Amplitudes(nodeDof).InterpolateLinear(0))
                End If
            Else
                Dim loadTypeName As String
                Select Case nodeDof.Dof
                    Case PointLoad.PointLoadType.ForceX : loadTypeName = "Ax"
                    Case PointLoad.PointLoadType.ForceY : loadTypeName = "Ay"
                    Case PointLoad.PointLoadType.ForceZ : loadTypeName = "Az"
                    Case PointLoad.PointLoadType.MomX : loadTypeName = "AxM"
                    Case PointLoad.PointLoadType.MomY : loadTypeName = "AyM"
                    Case PointLoad.PointLoadType.MomZ : loadTypeName = "AzM"
                    Case PointLoad.PointLoadType.HeatFlux : loadTypeName = "HFL"
                End Select
                ' The name joins the DOF prefix, the node id and the model's UniqueCode; ForceX at
                ' node 12 gives Ax_12_ followed by the code.
                Dim amplitudeBlock = New inpBlockAmplitude(loadTypeName & "_" & nodeDof.NodeId & "_" & ResultingInpModel.UniqueCode)
                For Each pair In Amplitudes(nodeDof)
                    amplitudeBlock.AddPair(pair(0), pair(1))
                Next
                ' The load line uses a value of 1 so the amplitude values supply the magnitude.
                ' The amplitude goes into the model blocks, while the load goes into the step.
                Dim cloadBlock = New InpBlockCloadCflux(nodeDof.Dof = PointLoad.PointLoadType.HeatFlux, amplitudeBlock.Name)
                ResultingInpModel.ModelBlocks.Add(amplitudeBlock)
                cloadBlock.AddLine(nodeDof.NodeId, nodeDof.Dof, 1)
                loadStepBlocks.Add(cloadBlock)
            End If
        Next nodeDof
        ' The shared constant blocks are appended after all amplitude loads, and only when they
        ' hold lines.
        If pointLoadBlock.Count > 0 Then loadStepBlocks.Add(pointLoadBlock)
        If heatLoadBlock.Count > 0 Then loadStepBlocks.Add(heatLoadBlock)
    End Sub

End Class
