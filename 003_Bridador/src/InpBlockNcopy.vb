''' <summary>
''' Copies every node of OLDSET MULTIPLE times, giving copy i the id nodeId + CHANGENUMBER * i and
''' optionally collecting the new ids in NEWSET.
''' </summary>
Friend Class InpBlockNcopy
    Implements IInpBlock
    ' Syntax
    '*NCOPY,CHANGENUMBER=increment[,SHIFT | POLE | REFLECT],OLDSET=Node_set[,MULTIPLE=multiple][,NEWSET=new_set]
    'Data for Generating Nodal Coordinates:
    ' Default: store nodes on line (3 cooridate values) to be transformed
    '           TranslationVectorX, TranslationVectorY, TranslationVectorZ
    'Data for Generating Pole Nodes:
    '     Undocumented: store pole nodes and transformation data
    '        One node id is given wihch is part of OLDSET. But NCOPY uses a (blank?) pole instead?
    'Data for Generating Reflected Nodal Coordinates: - not completed!
    'Data for Generating Transformed Nodal Coordinates:
    '     Default: store nodes on line + angle (7 cooridate values) to be transformed
    '       Offset 3 Nodal coordinates of a point on the axis of rotation.
    '       Offset 3 Nodal coordinates of a second point on the axis of rotation.
    '       Angle of rotation in degrees counterclockwise about the axis of rotation when looking from the second point to the pointof the axis of rotation. (unlabeled)
    '       TranslationVectorX, TranslationVectorY, TranslationVectorZ         

    Private OldSetName As String
    Private ChangeNumber As Integer
    Private TransformOption As TransformType
    Private Multiple As Integer
    Private NewSetName As String
    Private TranslationVector As VectorDouble
    Private RotationAxisA, RotationAxisB As VectorDouble
    Private AngleOfRotation As Double

    Private Enum TransformType
        Pole
        Reflect
        Shift
    End Enum

    Private _ErrorMessages As New Generic.List(Of String)


    Private ParamCHANGENUMBER As String = "CHANGENUMBER"
    Private ParamOLDSET As String = "OLDSET"
    Private ParamPOLE As String = "POLE"
    Private ParamREFLECT As String = "REFLECT"
    Private ParamSHIFT As String = "SHIFT"
    Private ParamMULTIPLE As String = "MULTIPLE"
    Private ParamNEWSET As String = "NEWSET"

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Public Sub New(ByVal rawBlock As InpRawBlock)
        LineNumber = rawBlock.LineNumber

        rawBlock.CompleteParameterNames(New String(){ParamCHANGENUMBER _
                                                        , ParamOLDSET _
                                                        , ParamPOLE _
                                                        , ParamREFLECT _
                                                        , ParamSHIFT _
                                                        , ParamMULTIPLE _
                                                        , ParamNEWSET _
                                                        })

        OldSetName = rawBlock(ParamOLDSET)
        ChangeNumber = CommonUtilities.ValInt(rawBlock(ParamCHANGENUMBER))

        ' When several options are given, POLE wins over REFLECT and REFLECT over SHIFT. With none
        ' of them, TransformOption keeps its first enum value, Pole, and is rejected below.
        If rawBlock.Parameters.ContainsKey(ParamPOLE) Then
            TransformOption = TransformType.Pole
        ElseIf rawBlock.Parameters.ContainsKey(ParamREFLECT) Then
            TransformOption = TransformType.Reflect
        ElseIf rawBlock.Parameters.ContainsKey(ParamShift) Then
            TransformOption = TransformType.Shift
        End If

        ' Without MULTIPLE, one copy is made.
        If rawBlock.Parameters.ContainsKey(ParamMULTIPLE) Then
            Multiple = CommonUtilities.ValInt(rawBlock(ParamMULTIPLE))
        Else
            Multiple = 1
        End If

        NewSetName = rawBlock(ParamNEWSET)

        ' Read data
        If TransformOption <> TransformType.Shift Then
            _ErrorMessages.Add("POLE and REFLECT options are not supported. It must be SHIFT.")
            Return
        End If

        ' The first data line must exist; components it leaves out stay 0.
        If rawBlock.Data(0).Length > 0 Then TranslationVector.X = CommonUtilities.ValDbl(rawBlock.Data(0)(0))
        If rawBlock.Data(0).Length > 1 Then TranslationVector.Y = CommonUtilities.ValDbl(rawBlock.Data(0)(1))
        If rawBlock.Data(0).Length > 2 Then TranslationVector.Z = CommonUtilities.ValDbl(rawBlock.Data(0)(2))

        ' The optional second line holds two axis points and the angle in degrees; without it the
        ' angle stays 0 and no rotation is applied.
        If rawBlock.DataCount > 1 Then
            If rawBlock.Data(1).Length > 0 Then RotationAxisA.X = CommonUtilities.ValDbl(rawBlock.Data(1)(0))
            If rawBlock.Data(1).Length > 1 Then RotationAxisA.Y = CommonUtilities.ValDbl(rawBlock.Data(1)(1))
            If rawBlock.Data(1).Length > 2 Then RotationAxisA.Z = CommonUtilities.ValDbl(rawBlock.Data(1)(2))
            If rawBlock.Data(1).Length > 3 Then RotationAxisB.X = CommonUtilities.ValDbl(rawBlock.Data(1)(3))
            If rawBlock.Data(1).Length > 4 Then RotationAxisB.Y = CommonUtilities.ValDbl(rawBlock.Data(1)(4))
            If rawBlock.Data(1).Length > 5 Then RotationAxisB.Z = CommonUtilities.ValDbl(rawBlock.Data(1)(5))

            If rawBlock.Data(1).Length > 6 Then
                AngleOfRotation = CommonUtilities.ValDbl(rawBlock.Data(1)(6))
            End If
        End If
    End Sub

    Public Shared Function KeyWord() As String
        Return "NCOPY"
    End Function

    Public ReadOnly Property KeywordName As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        Dim thisTransformOption As TransformType = TransformOption
        If thisTransformOption = TransformType.Shift Then
            If model.NodeSets.GetSet(OldSetName) Is Nothing Then
                Return
            End If

            Dim newSetIDs As New System.Collections.Generic.List(Of Integer)

            Dim rotationMatrix As LittleMatrix
            If AngleOfRotation <> 0 Then
                ' Axis direction is A minus B, normalised before building the matrix.
                Dim tempAxis As VectorDouble = (RotationAxisA.Minus(RotationAxisB))
                tempAxis.Normalize()
                ' Degrees to radians, for example 90 becomes π/2.
                rotationMatrix = LittleMatrix.RotationMatrixAxisAngle(tempAxis, AngleOfRotation * Math.PI / 180)
                ' Transposing gives the opposite rotation sense to the matrix as built.
                rotationMatrix = rotationMatrix.Transpose
            Else
                rotationMatrix = LittleMatrix.Identity(3)
            End If

            For Each nodeId As Integer In model.NodeSets.GetSet(OldSetName).Items()
                Dim nodeCoords As VectorDouble = model(nodeId)

                For i = 1 To Multiple
                    ' Each pass shifts the previous copy before rotating it, so with a shift of 1
                    ' and MULTIPLE=3 the copies sit 1, 2 and 3 away.
                    nodeCoords = nodeCoords.Plus(TranslationVector)
                    ' Moving to the axis point A, rotating and moving back rotates about the axis
                    ' through A. Each pass rotates the previous copy, so with 30 degrees and
                    ' MULTIPLE=3 the copies sit at 30, 60 and 90 degrees.
                    nodeCoords = nodeCoords.Minus(RotationAxisA)
                    nodeCoords = rotationMatrix.Times(nodeCoords)
                    nodeCoords = nodeCoords.Plus(RotationAxisA)
                    ' For example, node 5 with CHANGENUMBER 1000 gives 1005 and 2005 for i=1 and
                    ' 2; a node that already has that id is overwritten.
                    model(nodeId + ChangeNumber * i) = nodeCoords
                    If Not String.IsNullOrEmpty(NewSetName) Then
                        newSetIDs.Add(nodeId + ChangeNumber * i)
                    End If
                Next

            Next

            If Not String.IsNullOrEmpty(NewSetName) Then  'New nodeset!
                ' The ids are stored unsorted, in copy order, only when NEWSET does not exist yet
                ' and OLDSET is unsorted; otherwise they are added one at a time.
                If model.NodeSets.GetSet(NewSetName) Is Nothing _
                    AndAlso model.NodeSets.GetSet(OldSetName).IsSorted = False Then

                    'Assigning an unsorted list of node ids
                    model.AddUnsortedNodeSet(NewSetName, newSetIDs)
                Else
                    For Each id As Integer In newSetIDs
                        model.AddToNodeSet(NewSetName, id)
                    Next
                End If

            End If

        End If

    End Sub

    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        ' Returns the internal list itself, not a copy.
        Return _ErrorMessages
    End Function

    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock

    End Sub

End Class
