' Keeps a growable list of coupled degree-of-freedom pairs, each tying one DOF at a master node to
' one DOF at a slave node, plus per-node rotation angles about X, Y and Z. ReadLimlFile fills
' both, and reads rotations only for nodes that already appear in some pair.
' RemoveCoupledDofWithConstraints replaces pairs that collide with single-point constraints by
' zero MPCs. ConvertToConstraintEquations then turns the remaining pairs into constraint
' equations, writing them in each node's rotated frame when any of its angles is nonzero.
' ApplyRotations and UnApplyRotations transform node DOFs of an ILoadable by the same angles, and
' each undoes the other.
Option Explicit On
Friend Class CoupledDofCollection

    ''' <summary>
    ''' One coupling between a master node DOF and a slave node DOF; the two DOF types may differ,
    ''' for example master DisplX with slave DisplY.
    ''' </summary>
    Private Structure ACoupledDOF
        Public MasterNode As Int32
        Public SlaveNode As Int32
        Public MasterDOF As PointLoad.PointLoadType
        Public SlaveDOF As PointLoad.PointLoadType
    End Structure

    ''' <summary>
    ''' Pairs are stored from index 1 to NumberOfPairs and slot 0 is never used, so this starts with
    ''' room for 10 pairs.
    ''' </summary>
    Private AllCoupledDOF(10) As ACoupledDOF
    ''' <summary>
    ''' Both the pair count and the index of the last used slot; every loop in the class runs 1 To
    ''' Count over it.
    ''' </summary>
    Private NumberOfPairs As Int32 = 0
    ''' <summary>
    ''' The unit in which all three rotation dictionaries hold their angles; the NativeAngle
    ''' properties convert out of it.
    ''' </summary>
    Private AngleUnit As New UnitClass(QuantityType.Angle)
    ''' <summary>
    ''' Rotations keyed by node id, held in AngleUnit's units; a node absent from a dictionary is
    ''' treated as zero rotation about that axis.
    ''' </summary>
    Private RotationX As New Dictionary(Of Int32, Double)
    Private RotationY As New Dictionary(Of Int32, Double)
    Private RotationZ As New Dictionary(Of Int32, Double)

    ''' <summary>
    ''' Removes a pair by moving the last pair into its slot, so pair order is not kept and the pair
    ''' that was last changes index. A caller deleting several pairs must go from the highest index
    ''' down, so that no pair still waiting to be deleted gets moved.
    ''' </summary>
    Private Sub Delete(ByVal Index As Int32)
        AllCoupledDOF(Index) = AllCoupledDOF(NumberOfPairs)
        NumberOfPairs -= 1
    End Sub

    ''' <summary>
    ''' Couplings whose DOF is constrained are dropped and both of their ends are fixed to zero by
    ''' MPCs. Axial pairs go alone, while radial and cyclic pairs go only together, when both share
    ''' a constrained master node. Any other constraint that still touches a coupled DOF raises
    ''' SolverException.
    ''' </summary>
    Public Sub RemoveCoupledDofWithConstraints(ByVal mpcs As MpcCombiner, ByVal cyclicAxis As AxisType)
        'If the user puts in a constraint in the symmetry direction, then
        'remove that coupled dof pair and coupled node.
        mpcs.MpcsForSolver()
        ' Only translational constraints are required to be zero; a nonzero rotational constraint
        ' passes this check.
        Dim spcs As Dictionary(Of NodeAndDof, Double) = mpcs.FindSpcs()
        'check for nonzero
        For Each nad As NodeAndDof In spcs.Keys
            If (nad.Dof = PointLoad.PointLoadType.DisplX Or nad.Dof = PointLoad.PointLoadType.DisplY Or nad.Dof = PointLoad.PointLoadType.DisplZ) And spcs(nad) <> 0 Then
                Throw New SolverException("Non-zero constraint on node " & nad.NodeId)
            End If
        Next
        'determine cyclic constraint
        Dim axial As PointLoad.PointLoadType
        Dim radial As PointLoad.PointLoadType
        Dim cyclic As PointLoad.PointLoadType
        ' Maps the symmetry axis to the roles of the three translations. For AxisType.Z, for
        ' example, DisplZ is axial, DisplX is radial and DisplY is cyclic. Any other axis value
        ' leaves all three as their default value.
        Select Case cyclicAxis
            Case AxisType.X
                axial = PointLoad.PointLoadType.DisplX
                radial = PointLoad.PointLoadType.DisplY
                cyclic = PointLoad.PointLoadType.DisplZ
            Case AxisType.Y
                axial = PointLoad.PointLoadType.DisplY
                radial = PointLoad.PointLoadType.DisplZ
                cyclic = PointLoad.PointLoadType.DisplX
            Case AxisType.Z
                axial = PointLoad.PointLoadType.DisplZ
                radial = PointLoad.PointLoadType.DisplX
                cyclic = PointLoad.PointLoadType.DisplY
        End Select
        'find all coupled axial displacements which contain a constraint
        Dim axialcdof As New List(Of Int32)
        ' A pair qualifies only if both ends carry the axial DOF and at least one end appears in
        ' the constraint set.
        For iCdof As Int32 = 1 To Me.Count
            If Me.MasterDOF(iCdof) = axial And Me.SlaveDOF(iCdof) = axial And
              (spcs.ContainsKey(New NodeAndDof(Me.MasterNode(iCdof), Me.MasterDOF(iCdof))) Or
              spcs.ContainsKey(New NodeAndDof(Me.SlaveNode(iCdof), Me.SlaveDOF(iCdof)))) Then
                axialcdof.Add(iCdof)
            End If
        Next
        'find all coupled radial displacements which contain a constraint
        Dim radialcdof As New Dictionary(Of Int32, Int32)
        ' Keyed by master node, so that the cyclic loop below can find the radial pair of the same
        ' node. If one master node has several radial pairs, the last one wins.
        For iCdof As Int32 = 1 To Me.Count
            If Me.MasterDOF(iCdof) = radial And Me.SlaveDOF(iCdof) = radial And
              (spcs.ContainsKey(New NodeAndDof(Me.MasterNode(iCdof), Me.MasterDOF(iCdof))) Or
              spcs.ContainsKey(New NodeAndDof(Me.SlaveNode(iCdof), Me.SlaveDOF(iCdof)))) Then
                radialcdof(Me.MasterNode(iCdof)) = iCdof
            End If
        Next
        'find all coupled cyclic displacements that contain a constraint
        Dim cyclicCdof As New List(Of Int32)
        For iCdof As Int32 = 1 To Me.Count
            If Me.MasterDOF(iCdof) = cyclic And Me.SlaveDOF(iCdof) = cyclic And
              (spcs.ContainsKey(New NodeAndDof(Me.MasterNode(iCdof), Me.MasterDOF(iCdof))) Or
              spcs.ContainsKey(New NodeAndDof(Me.SlaveNode(iCdof), Me.SlaveDOF(iCdof)))) Then
                cyclicCdof.Add(iCdof)
            End If
        Next
        'find the corresponding radial cdof
        For Each iCdof As Integer In cyclicCdof
            If radialcdof.ContainsKey(Me.MasterNode(iCdof)) Then
                axialcdof.Add(radialcdof(Me.MasterNode(iCdof)))
                axialcdof.Add(iCdof)
            End If
        Next
        'add mpc zero for cdofs and their slave dofs
        For Each iCdof As Integer In axialcdof
            mpcs.AddMpc(New MpcLowLevel(Me.MasterNode(iCdof), Me.MasterDOF(iCdof), 0))
            mpcs.AddMpc(New MpcLowLevel(Me.SlaveNode(iCdof), Me.SlaveDOF(iCdof), 0))
        Next
        'delete cdofs
        axialcdof.Sort()
        axialcdof.Reverse()
        For Each iCdof As Integer In axialcdof
            Delete(iCdof)
        Next
        'check for conflicts remaining on master nodes
        Dim h As New Dictionary(Of NodeAndDof, Int32)
        For iCdof As Int32 = 1 To Me.Count
            h(New NodeAndDof(Me.MasterNode(iCdof), Me.MasterDOF(iCdof))) = 0
            h(New NodeAndDof(Me.SlaveNode(iCdof), Me.SlaveDOF(iCdof))) = 0
        Next
        Dim conflict As Int32 = 0
        ' Scans retained and condensed terms of every solver MPC, including the zero MPCs just
        ' added. conflict keeps the node id of the last hit, so only one offending node is
        ' reported.
        For Each m As MpcLowLevel In mpcs.MpcsForSolver()
            For Each term As NodeDofValue In m.RetainedTerms
                If h.ContainsKey(term.NodeDof()) Then
                    conflict = term.NodeId
                End If
            Next
            If h.ContainsKey(m.CondensedTerm.NodeDof()) Then
                conflict = m.CondensedTerm.NodeId
            End If
        Next
        If conflict > 0 Then
            Throw New SolverException("Disallowed constraint sharing node " & conflict & " with cyclic symmetry")
        End If

    End Sub

    ''' <summary>
    ''' Appends without checking for duplicates. When the 11th pair arrives and exceeds UBound 10,
    ''' the array is re-dimensioned to 22 with its contents kept, so capacity roughly doubles.
    ''' </summary>
    Public Sub Add(ByVal MasterN As Int32, ByVal SlaveN As Int32, ByVal MasterD As PointLoad.PointLoadType, ByVal SlaveD As PointLoad.PointLoadType)
        NumberOfPairs += 1
        If NumberOfPairs > UBound(AllCoupledDOF) Then ReDim Preserve AllCoupledDOF(NumberOfPairs * 2)
        MasterNode(NumberOfPairs) = MasterN
        SlaveNode(NumberOfPairs) = SlaveN
        MasterDOF(NumberOfPairs) = MasterD
        SlaveDOF(NumberOfPairs) = SlaveD
    End Sub

    ''' <summary>
    ''' Adds the pair only if no existing pair already has the same slave node and slave DOF, so
    ''' through this path each slave DOF is coupled once. The first pair given wins and later ones
    ''' are dropped.
    ''' </summary>
    Public Sub AddSafe(ByVal MasterN As Int32, ByVal SlaveN As Int32, ByVal MasterD As PointLoad.PointLoadType, ByVal SlaveD As PointLoad.PointLoadType)
        Dim flag As Boolean
        For iCdof As Int32 = 1 To Me.Count
            If AllCoupledDOF(iCdof).SlaveNode = SlaveN And AllCoupledDOF(iCdof).SlaveDOF = SlaveD Then flag = True
        Next
        If Not flag Then Add(MasterN, SlaveN, MasterD, SlaveD)
    End Sub

    ''' <summary>
    ''' Returns the stored angle in AngleUnit's units. TryGetValue leaves d2 at 0 when the node has
    ''' no entry, so an unrotated node reads as 0.
    ''' </summary>
    Private ReadOnly Property RotationAngleUser(ByVal axisId As AxisType, ByVal nodeId As Int32) As Double
        Get
            Dim d2 As Double
            Select Case axisId
                Case AxisType.X
                    RotationX.TryGetValue(nodeId, d2)
                Case AxisType.Y
                    RotationY.TryGetValue(nodeId, d2)
                Case AxisType.Z
                    RotationZ.TryGetValue(nodeId, d2)
            End Select
            Return d2
        End Get
    End Property

    ''' <summary>
    ''' Index-free accessor: the angle about X of any node, converted to native units; the value is
    ''' 0 for nodes with no stored rotation.
    ''' </summary>
    Public ReadOnly Property NativeAngleX(ByVal nodeId As Int32) As Double
        Get
            Return AngleUnit.ConvertToNative(RotationAngleUser(AxisType.X, nodeId))
        End Get
    End Property

    Public ReadOnly Property NativeAngleY(ByVal nodeId As Int32) As Double
        Get
            Return AngleUnit.ConvertToNative(RotationAngleUser(AxisType.Y, nodeId))
        End Get
    End Property

    Public ReadOnly Property NativeAngleZ(ByVal nodeId As Int32) As Double
        Get
            Return AngleUnit.ConvertToNative(RotationAngleUser(AxisType.Z, nodeId))
        End Get
    End Property

    Public Function Count() As Int32
        Return NumberOfPairs
    End Function

    ''' <summary>
    ''' Index is 1-based and meaningful from 1 to Count; the setters change the pair in place.
    ''' </summary>
    Public Property MasterNode(ByVal Index As Int32) As Int32
        Get
            Return AllCoupledDOF(Index).MasterNode
        End Get
        Set(ByVal Value As Int32)
            AllCoupledDOF(Index).MasterNode = Value
        End Set
    End Property

    Public Property SlaveNode(ByVal Index As Int32) As Int32
        Get
            Return AllCoupledDOF(Index).SlaveNode
        End Get
        Set(ByVal Value As Int32)
            AllCoupledDOF(Index).SlaveNode = Value
        End Set
    End Property

    Public Property MasterDOF(ByVal Index As Int32) As PointLoad.PointLoadType
        Get
            Return AllCoupledDOF(Index).MasterDOF
        End Get
        Set(ByVal Value As PointLoad.PointLoadType)
            AllCoupledDOF(Index).MasterDOF = Value
        End Set
    End Property

    Public Property SlaveDOF(ByVal Index As Int32) As PointLoad.PointLoadType
        Get
            Return AllCoupledDOF(Index).SlaveDOF
        End Get
        Set(ByVal Value As PointLoad.PointLoadType)
            AllCoupledDOF(Index).SlaveDOF = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the node's full 3x3 rotation from its three single-axis matrices. The X matrix is the
    ''' outer operand, and the product of the Y and Z matrices is the inner one. With all angles
    ''' zero, the result is the identity.
    ''' </summary>
    Private Function RotationMatrix(ByVal nodeId As Int32) As LittleMatrix
        Dim m As New LittleMatrix(3, 3)
        m.MatrixMatrixMultiply(OneAxisRotationMatrix(AxisType.Y, NativeAngleY(nodeId)), OneAxisRotationMatrix(AxisType.Z, NativeAngleZ(nodeId)), 1, False, False)
        Dim matrix2 As New LittleMatrix(3, 3)
        matrix2.MatrixMatrixMultiply(OneAxisRotationMatrix(AxisType.X, NativeAngleX(nodeId)), m, 1, False, False)
        Return matrix2
    End Function

    ''' <summary>
    ''' Turns every pair into an spConstraintEquation inside selectionProperties. Two plain
    ''' displacement or rotation DOFs on unrotated nodes use the simple master-slave form. Where
    ''' either node is rotated, a weighted equation over all three components is built instead.
    ''' </summary>
    Public Sub ConvertToConstraintEquations(ByVal selectionProperties As SelectionPropertyCollection, ByVal namedSelections As NamedSelectionCollection, ByVal configurations As IConfigurationCollection)
        For iCdof As Int32 = 1 To Me.Count
            Dim row As ACoupledDOF = AllCoupledDOF(iCdof)
            Dim skip, nonzero As Boolean
            skip = False
            nonzero = False
            ' Pairs where exactly one end is a displacement or rotation are skipped. Pairs where
            ' both ends are other DOF types still get a plain equation below.
            Select Case row.MasterDOF
                Case PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ,
                  PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ
                    Select Case row.SlaveDOF
                        Case PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ,
                          PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ
                            ' Any nonzero angle on either node forces the rotated form, even if
                            ' that angle is about the coupled DOF's own axis.
                            If NativeAngleX(row.MasterNode) <> 0.0 _
                              Or NativeAngleY(row.MasterNode) <> 0.0 _
                              Or NativeAngleZ(row.MasterNode) <> 0.0 _
                              Or NativeAngleX(row.SlaveNode) <> 0.0 _
                              Or NativeAngleY(row.SlaveNode) <> 0.0 _
                              Or NativeAngleZ(row.SlaveNode) <> 0.0 Then
                                'some relative rotation
                                nonzero = True
                            End If
                        Case Else
                            skip = True
                    End Select
                Case Else
                    Select Case row.SlaveDOF
                        Case PointLoad.PointLoadType.DisplX, PointLoad.PointLoadType.DisplY, PointLoad.PointLoadType.DisplZ,
                          PointLoad.PointLoadType.RotX, PointLoad.PointLoadType.RotY, PointLoad.PointLoadType.RotZ
                            skip = True
                    End Select
            End Select
            'for relative rotation, we need constraint equation.
            'if no relative rotation, then add to the list of
            'compulsory constraints instead
            If skip Then
                Continue For
            ElseIf nonzero Then
                'rotational coupled dof: constraint equation
                Dim masterRotation, slaveRotation As LittleMatrix
                masterRotation = RotationMatrix(row.MasterNode)
                slaveRotation = RotationMatrix(row.SlaveNode)

                Dim anew As New spConstraintEquation(configurations)
                ' m and s index a column of the 3x3 rotation matrices, which LittleMatrix indexes
                ' from 1 in OneAxisRotationMatrix.
                Dim m As Int32 = PointLoad.DofToAxis(row.MasterDOF)
                Dim s As Int32 = PointLoad.DofToAxis(row.SlaveDOF)
                If row.SlaveDOF = PointLoad.PointLoadType.DisplX Or row.SlaveDOF = PointLoad.PointLoadType.DisplY Or row.SlaveDOF = PointLoad.PointLoadType.DisplZ Then
                    ' Column s of the slave rotation gives the slave's local axis s in global
                    ' components, so these three terms express the slave's local component.
                    ' Example: the slave is rotated 90° about Z with DOF DisplX, giving column (0,
                    ' 1, 0), so a single -1 lands on slave DisplY.
                    anew.AddTerm(-slaveRotation(1, s), row.SlaveNode, PointLoad.PointLoadType.DisplX)
                    anew.AddTerm(-slaveRotation(2, s), row.SlaveNode, PointLoad.PointLoadType.DisplY)
                    anew.AddTerm(-slaveRotation(3, s), row.SlaveNode, PointLoad.PointLoadType.DisplZ)
                ElseIf row.SlaveDOF = PointLoad.PointLoadType.RotX Or row.SlaveDOF = PointLoad.PointLoadType.RotY Or row.SlaveDOF = PointLoad.PointLoadType.RotZ Then
                    anew.AddTerm(-slaveRotation(1, s), row.SlaveNode, PointLoad.PointLoadType.RotX)
                    anew.AddTerm(-slaveRotation(2, s), row.SlaveNode, PointLoad.PointLoadType.RotY)
                    anew.AddTerm(-slaveRotation(3, s), row.SlaveNode, PointLoad.PointLoadType.RotZ)
                End If
                ' Same projection for the master with a positive sign. With an unrotated master on
                ' DisplX, the column is (1, 0, 0). The equation from the slave example then reads
                ' master DisplX minus slave DisplY.
                If row.MasterDOF = PointLoad.PointLoadType.DisplX Or row.MasterDOF = PointLoad.PointLoadType.DisplY Or row.MasterDOF = PointLoad.PointLoadType.DisplZ Then
                    anew.AddTerm(masterRotation(1, m), row.MasterNode, PointLoad.PointLoadType.DisplX)
                    anew.AddTerm(masterRotation(2, m), row.MasterNode, PointLoad.PointLoadType.DisplY)
                    anew.AddTerm(masterRotation(3, m), row.MasterNode, PointLoad.PointLoadType.DisplZ)
                ElseIf row.MasterDOF = PointLoad.PointLoadType.RotX Or row.MasterDOF = PointLoad.PointLoadType.RotY Or row.MasterDOF = PointLoad.PointLoadType.RotZ Then
                    anew.AddTerm(masterRotation(1, m), row.MasterNode, PointLoad.PointLoadType.RotX)
                    anew.AddTerm(masterRotation(2, m), row.MasterNode, PointLoad.PointLoadType.RotY)
                    anew.AddTerm(masterRotation(3, m), row.MasterNode, PointLoad.PointLoadType.RotZ)
                End If
                ' Continue For keeps a rotated pair from also being added in the plain form below.
                selectionProperties.Add(CType(anew, ISelectionProperty), Nothing)
                Continue For
            End If

            'no relative rotation: add to list of compulsory equations
            selectionProperties.Add(New spConstraintEquation(row.MasterNode, row.MasterDOF, row.SlaveNode, row.SlaveDOF, configurations), Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Reads couple elements first, then transformrx, transformry and transformrz elements below
    ''' the navigator's current node. Each MoveToParent returns the navigator to that node, so the
    ''' next MoveToChild searches the same level.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        'couple dofs
        If xpiter.Current.MoveToChild("couple", "") = True Then
            Do
                Dim nidMaster As Int32 = ValInt(xpiter.Current.GetAttribute("nidmaster", ""))
                Dim dofMaster As PointLoad.PointLoadType = PointLoad.DOFType(xpiter.Current.GetAttribute("dofmaster", ""))
                Dim nidSlave As Int32 = ValInt(xpiter.Current.GetAttribute("nidslave", ""))
                Dim dofSlave As PointLoad.PointLoadType = PointLoad.DOFType(xpiter.Current.GetAttribute("dofslave", ""))
                ' A DOF that DOFType maps to 0 drops the whole couple element. Accepted pairs go
                ' through AddSafe, so a repeated slave DOF is ignored.
                If dofMaster <> 0 And dofSlave <> 0 Then
                    AddSafe(nidMaster, nidSlave, dofMaster, dofSlave)
                End If
            Loop While xpiter.Current.MoveToNext("couple", "") = True
            xpiter.Current.MoveToParent()
        End If
        'rotations
        Dim listOfNodes As New Dictionary(Of Int32, Int32)
        For iCdof As Int32 = 1 To Me.Count
            listOfNodes(AllCoupledDOF(iCdof).MasterNode) = 0
            listOfNodes(AllCoupledDOF(iCdof).SlaveNode) = 0
        Next
        Dim nodeId As Int32
        ' Shared across all three rotation loops, so only the first accepted rotation value in the
        ' whole file is parsed into AngleUnit.
        Dim isFirst As Boolean = True
        Dim unit As New UnitClass(QuantityType.Angle)
        Dim tf As Double
        If xpiter.Current.MoveToChild("transformrx", "") = True Then
            Do
                nodeId = ValInt(xpiter.Current.GetAttribute("nid", ""))
                If listOfNodes.ContainsKey(nodeId) Then
                    ' Only the first accepted value is parsed into AngleUnit. Every value is also
                    ' parsed with unit and then converted by ConvertToOther into AngleUnit, so the
                    ' X, Y and Z dictionaries share one unit. A repeated node id overwrites the
                    ' earlier angle.
                    If isFirst Then AngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
                    tf = unit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
                    RotationX(nodeId) = unit.ConvertToOther(tf, AngleUnit)
                    isFirst = False
                End If
            Loop While xpiter.Current.MoveToNext("transformrx", "") = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("transformry", "") = True Then
            Do
                nodeId = ValInt(xpiter.Current.GetAttribute("nid", ""))
                If listOfNodes.ContainsKey(nodeId) Then
                    If isFirst Then AngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
                    tf = unit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
                    RotationY(nodeId) = unit.ConvertToOther(tf, AngleUnit)
                    isFirst = False
                End If
            Loop While xpiter.Current.MoveToNext("transformry", "") = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("transformrz", "") = True Then
            Do
                nodeId = ValInt(xpiter.Current.GetAttribute("nid", ""))
                If listOfNodes.ContainsKey(nodeId) Then
                    If isFirst Then AngleUnit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
                    tf = unit.ParseStringFromLimlFile(xpiter.Current.GetAttribute("value", ""))
                    RotationZ(nodeId) = unit.ConvertToOther(tf, AngleUnit)
                    isFirst = False
                End If
            Loop While xpiter.Current.MoveToNext("transformrz", "") = True
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Takes a native angle, which the parameter calls radians. The angle is stored converted to
    ''' the user unit, so it reads back unchanged through the NativeAngle properties. A later call
    ''' for the same node and axis replaces the earlier angle.
    ''' </summary>
    Public Sub AddRotation(ByVal nodeId As Int32, ByVal axis As AxisType, ByVal angleRadians As Double)
        Select Case axis
            Case AxisType.X
                RotationX(nodeId) = AngleUnit.ConvertToUser(angleRadians)
            Case AxisType.Y
                RotationY(nodeId) = AngleUnit.ConvertToUser(angleRadians)
            Case AxisType.Z
                RotationZ(nodeId) = AngleUnit.ConvertToUser(angleRadians)
        End Select
    End Sub


    ''' <summary>
    ''' Rotates each listed node's DOFs in the order X, Y, then Z. In 2D only the Z rotations are
    ''' applied and stored X and Y angles are ignored.
    ''' </summary>
    Public Sub ApplyRotations(ByVal equations As ILoadable, ByVal is3D As Boolean)
        'this is applied to k and f.
        If is3D Then
            For Each nodeId As Int32 In RotationX.Keys
                RotateNode(equations, nodeId, AxisType.X, NativeAngleX(nodeId))
            Next
            For Each nodeId As Int32 In RotationY.Keys
                RotateNode(equations, nodeId, AxisType.Y, NativeAngleY(nodeId))
            Next
        End If
        For Each nodeId As Int32 In RotationZ.Keys
            RotateNode(equations, nodeId, AxisType.Z, NativeAngleZ(nodeId))
        Next
    End Sub

    ''' <summary>
    ''' The inverse of ApplyRotations: negated angles in reverse order Z, Y, X. Because rotations
    ''' about different axes do not commute, this order is what brings a node rotated about all
    ''' three axes back to its original frame. is3D must match the value used in ApplyRotations.
    ''' </summary>
    Public Sub UnApplyRotations(ByVal equations As ILoadable, ByVal is3D As Boolean)
        For Each nodeId As Int32 In RotationZ.Keys
            RotateNode(equations, nodeId, AxisType.Z, -NativeAngleZ(nodeId))
        Next
        If is3D Then
            For Each nodeId As Int32 In RotationY.Keys
                RotateNode(equations, nodeId, AxisType.Y, -NativeAngleY(nodeId))
            Next
            For Each nodeId As Int32 In RotationX.Keys
                RotateNode(equations, nodeId, AxisType.X, -NativeAngleX(nodeId))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Difference of the two nodes' native angles about one axis, node1 minus node2, returned in
    ''' degrees. Example: π/6 for node1 and 0 for node2 gives 30. A node without a rotation counts
    ''' as 0.
    ''' </summary>
    Public Function AngularSeparation(ByVal node1 As Int32, ByVal node2 As Int32, ByVal axis As AxisType) As Double
        Dim rotation As Double
        Select Case axis
            Case AxisType.X
                rotation = NativeAngleX(node1) - NativeAngleX(node2)
            Case AxisType.Y
                rotation = NativeAngleY(node1) - NativeAngleY(node2)
            Case AxisType.Z
                rotation = NativeAngleZ(node1) - NativeAngleZ(node2)
        End Select
        ' Multiplying by 180/π turns the native value into degrees, because NativeAngle values are
        ' passed as radians to the rotation matrices.
        Return rotation * 180 / Math.PI
    End Function

    ''' <summary>
    ''' Right-handed rotation about one coordinate axis, with 1-based indices. Example: about Z by
    ''' π/2, the vector (1, 0, 0) maps to (0, 1, 0).
    ''' </summary>
    Private Function OneAxisRotationMatrix(ByVal CoordinateAxis As AxisType, ByVal TransformAngleRad As Double) As LittleMatrix
        Dim rotation As New LittleMatrix(3, 3)
        Select Case CoordinateAxis
            Case AxisType.X
                rotation(1, 1) = 1
                rotation(1, 2) = 0
                rotation(1, 3) = 0
                rotation(2, 1) = 0
                rotation(2, 2) = Math.Cos(TransformAngleRad)
                rotation(2, 3) = -Math.Sin(TransformAngleRad)
                rotation(3, 1) = 0
                rotation(3, 2) = Math.Sin(TransformAngleRad)
                rotation(3, 3) = Math.Cos(TransformAngleRad)
            Case AxisType.Y
                rotation(1, 1) = Math.Cos(TransformAngleRad)
                rotation(1, 2) = 0
                rotation(1, 3) = Math.Sin(TransformAngleRad)
                rotation(2, 1) = 0
                rotation(2, 2) = 1
                rotation(2, 3) = 0
                rotation(3, 1) = -Math.Sin(TransformAngleRad)
                rotation(3, 2) = 0
                rotation(3, 3) = Math.Cos(TransformAngleRad)
            Case AxisType.Z
                rotation(1, 1) = Math.Cos(TransformAngleRad)
                rotation(1, 2) = -Math.Sin(TransformAngleRad)
                rotation(1, 3) = 0
                rotation(2, 1) = Math.Sin(TransformAngleRad)
                rotation(2, 2) = Math.Cos(TransformAngleRad)
                rotation(2, 3) = 0
                rotation(3, 1) = 0
                rotation(3, 2) = 0
                rotation(3, 3) = 1
        End Select
        Return rotation
    End Function

    ''' <summary>
    ''' Builds the same single-axis matrix as OneAxisRotationMatrix and hands it to the ILoadable
    ''' for one node.
    ''' </summary>
    Private Sub RotateNode(ByVal equations As ILoadable, ByVal TransformedNode As Int32, ByVal CoordinateAxis As AxisType, ByVal TransformAngleRad As Double)
        Dim rotation As New LittleMatrix(3, 3)
        ' A zero angle, as NonZero judges it, leaves the equations untouched; the all-zero
        ' rotation matrix is then never passed on.
        If NonZero(TransformAngleRad) Then
            Select Case CoordinateAxis
                Case AxisType.X
                    rotation(1, 1) = 1
                    rotation(1, 2) = 0
                    rotation(1, 3) = 0
                    rotation(2, 1) = 0
                    rotation(2, 2) = Math.Cos(TransformAngleRad)
                    rotation(2, 3) = -Math.Sin(TransformAngleRad)
                    rotation(3, 1) = 0
                    rotation(3, 2) = Math.Sin(TransformAngleRad)
                    rotation(3, 3) = Math.Cos(TransformAngleRad)
                Case AxisType.Y
                    rotation(1, 1) = Math.Cos(TransformAngleRad)
                    rotation(1, 2) = 0
                    rotation(1, 3) = Math.Sin(TransformAngleRad)
                    rotation(2, 1) = 0
                    rotation(2, 2) = 1
                    rotation(2, 3) = 0
                    rotation(3, 1) = -Math.Sin(TransformAngleRad)
                    rotation(3, 2) = 0
                    rotation(3, 3) = Math.Cos(TransformAngleRad)
                Case AxisType.Z
                    rotation(1, 1) = Math.Cos(TransformAngleRad)
                    rotation(1, 2) = -Math.Sin(TransformAngleRad)
                    rotation(1, 3) = 0
                    rotation(2, 1) = Math.Sin(TransformAngleRad)
                    rotation(2, 2) = Math.Cos(TransformAngleRad)
                    rotation(2, 3) = 0
                    rotation(3, 1) = 0
                    rotation(3, 2) = 0
                    rotation(3, 3) = 1
            End Select
            ' The transform is applied twice, once with True and once with False.
            equations.ApplyNodeTransform(TransformedNode, rotation, True)
            equations.ApplyNodeTransform(TransformedNode, rotation, False)
        End If
    End Sub

End Class
