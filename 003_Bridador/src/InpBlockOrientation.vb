Friend Class InpBlockOrientation
    Implements IInpBlock

    Private Const ParamNAME As String = "NAME"
    Private Const ParamDEFINITION As String = "DEFINITION"
    Private Const ParamLOCALDIRECTIONS As String = "LOCALDIRECTIONS"
    Private Const ParamSYSTEM As String = "SYSTEM"

    Private _ErrorMessages As New List(Of String)

    Private Name As String 'ORIENTATION NAME
    Private SystemShape As String 'orientations system, currently fixed as Rectangular
    Private Definition As String 'coordinates, nodes, direction cosines or distributions

    Private PointA As VectorDouble
    Private PointB As VectorDouble
    Private PointC As VectorDouble
    Private RotationAxis As Integer
    Private Valid As Boolean = False
    Private HasPointC As Boolean

    Private Const SystemRectangular As String = "RECTANGULAR"
    Private Const DefinitionCoordinates As String = "COORDINATES"


    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(ByVal rawBlock As InpRawBlock)
        'convert InpRawBlock to InpBlockOrientation
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(New String() {ParamNAME, ParamDEFINITION, ParamLOCALDIRECTIONS, ParamSYSTEM})
        Name = rawBlock(ParamNAME)  'ORIENTATION NAME

        If rawBlock.Parameters.ContainsKey(ParamSYSTEM) Then
            SystemShape = rawBlock.Parameters(ParamSYSTEM)
        Else
            SystemShape = SystemRectangular 'default value
        End If

        If rawBlock.Parameters.ContainsKey(ParamDEFINITION) Then
            Definition = rawBlock.Parameters(ParamDEFINITION)
        Else
            Definition = DefinitionCoordinates 'default value
        End If

        ' Prefix match, so an abbreviated DEFINITION such as COORD is accepted as COORDINATES;
        ' anything else is reported below and leaves the block invalid.
        If DefinitionCoordinates.StartsWith(Definition) Then

            'CHECK IF VALUES ARE GIVEN AS NUMBERS, NOT DISTRIBUTIONS
            Dim v As Double
            ' Without a first data line Valid stays False, and ApplyToElement then does nothing
            ' and reports nothing for this orientation.
            If rawBlock.DataCount > 0 AndAlso rawBlock.Data(0).Length > 0 Then 'if no data in the line after *ORIENTATION the orientation is void
                ' Only the first item is tested; a non-numeric one is taken as a distribution
                ' name, so the whole line is skipped.
                If Not Double.TryParse(rawBlock.Data(0)(0), v) Then 'check if first item is numeric else dataitem = distribtion
                    'the first data item is a distribution -> ignore it since distributions are not supported
                    _ErrorMessages.Add("Distrubutions are not supported (" & rawBlock.Data(0)(0) & ")")
                Else
                    '3D DIRECTIONS -- PointA(0) To C PointB(1) to C, but pointC optional
                    If rawBlock.Data(0).Length > 0 Then PointA.X = ValDbl(rawBlock.Data(0)(0))
                    ' Coordinates are read positionally: 0-2 are point A, 3-5 are point B, 6-8 are
                    ' point C. A short line leaves the later coordinates unassigned.
                    If rawBlock.Data(0).Length > 1 Then PointA.Y = ValDbl(rawBlock.Data(0)(1))
                    If rawBlock.Data(0).Length > 2 Then PointA.Z = ValDbl(rawBlock.Data(0)(2))
                    If rawBlock.Data(0).Length > 3 Then PointB.X = ValDbl(rawBlock.Data(0)(3))
                    If rawBlock.Data(0).Length > 4 Then PointB.Y = ValDbl(rawBlock.Data(0)(4))
                    If rawBlock.Data(0).Length > 5 Then PointB.Z = ValDbl(rawBlock.Data(0)(5))
                    If rawBlock.Data(0).Length > 6 Then PointC.X = ValDbl(rawBlock.Data(0)(6))
                    If rawBlock.Data(0).Length > 7 Then PointC.Y = ValDbl(rawBlock.Data(0)(7))
                    If rawBlock.Data(0).Length > 8 Then PointC.Z = ValDbl(rawBlock.Data(0)(8))
                    ' Any seventh value counts as a given point C, even if its Y and Z are
                    ' missing.
                    HasPointC = rawBlock.Data(0).Length > 6
                    Valid = True
                End If
            End If

            '2D and 3D rotation axis and angle
            If rawBlock.DataCount > 1 Then
                If rawBlock.Data(1).Length > 0 Then RotationAxis = ValInt(rawBlock.Data(1)(0))
                ' Any non-zero angle is only reported, never applied.
                Dim rotation As Double ' !!!in degrees!!! 0=local direction 1 and 2; 1=local direction 2 and 3; 2=local direction 3 and 1
                If rawBlock.Data(1).Length > 1 Then rotation = ValDbl(rawBlock.Data(1)(1))
                If rotation <> 0 Then _ErrorMessages.Add("Non-zero rotation angle is not supported.")
            End If

        Else
            _ErrorMessages.Add("DEFINITION=" & rawBlock(ParamDEFINITION) & " is not supported.")
        End If
    End Sub

    ''' <summary>
    ''' Only points A and B and the axis are set; Valid and HasPointC are not set and PointC is not
    ''' given.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal pointA As VectorDouble, ByVal pointB As VectorDouble, Optional ByVal rotationAxis As Integer = 0)
        Me.Name = name
        Me.SystemShape = SystemRectangular
        Me.Definition = DefinitionCoordinates

        Me.PointA = pointA
        Me.PointB = pointB
        Me.RotationAxis = rotationAxis
    End Sub

    Public Shared Function KeyWord() As String
        Return "ORIENTATION"
    End Function

    Public ReadOnly Property KeywordText As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        'Convert InpBlockOrientation to InpModel
        model.AddOrientation(Name, Me)
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public Sub ApplyToElement(ByVal model As ModelData, ByVal elemId As Integer, ByVal conversionErrors As IList(Of String))
        ' Blocks that read no numeric points carry no direction data.
        If Not Valid Then Return
        'set a and b as the directions for elements in XY use the conversion matrix here the loads/stress/etc will follow
        Dim a As VectorDouble, b As VectorDouble
        ' Same prefix rule as DEFINITION, so abbreviations of RECTANGULAR are accepted.
        If SystemRectangular.StartsWith(SystemShape) Then 'rectangular, so convert 2 points to 2x direction 2x vectors
            'Given the two points in plane the first vector is from C to A, and the second is from C to B
            a = PointA.Minus(PointC)
            ' Both vectors are measured from point C, so the stored point C shifts both
            ' directions.
            b = PointB.Minus(PointC)
        Else
            conversionErrors.Add(InpFile.MessageHeader(Me) & "SYSTEM=" & SystemShape & " is not supported.")
            Return
        End If
        ' Order matters: line elements are rejected first, then flat elements split by model
        ' dimension, and everything else is handled as a solid.
        If model.Element(elemId).IsLine() Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "Line elements are not supported.")
        ElseIf model.Element(elemId).IsFlat AndAlso model.Is2D() Then
            conversionErrors.Add(InpFile.MessageHeader(Me) & "2D elements are not supported.")
        ElseIf model.Element(elemId).IsFlat AndAlso model.Is3D() Then
            Dim c As VectorDouble
            If HasPointC Or RotationAxis <> 0 Then

                ' For shells only axis 3 is mapped, and the second direction is passed as an empty
                ' vector.
                If RotationAxis = 3 Then
                    'Used in imported MSC Nastran files
                    model.Mesh.Element(elemId).SetPerElementOrientation(OrientationType.VectorU, a, New VectorDouble, Nothing)
                Else
                    conversionErrors.Add(InpFile.MessageHeader(Me) & "Element " & elemId & ". Only the value 3 is supported for rotation axis with shell elements.")
                End If
            Else
                'ASSIGN the first local direction to the first two CalculiX shell nodes
                conversionErrors.Add(InpFile.MessageHeader(Me) & "Assuming CalculiX format for element " & elemId & " because no point c or rotation is specified.")
                'only 1 local direction is valid here. Set the second local direction(related to the node 2 of the input triangle) to zero...
                model.Mesh.Element(elemId).SetPerElementOrientation(OrientationType.VectorU, a, New VectorDouble, Nothing)
                'Check if the local coordinates are nearly perpendicular to the face as they should be
                c = a.Cross(b)
                c = c.Normalized
                ' Angle in degrees between the normal of the A-B plane and the face normal. A dot
                ' product of 0.9998 gives about 1.15°, which is reported. An opposite face normal
                ' gives about 180°. A dot product that rounds above 1 makes Acos return NaN, and
                ' NaN > 1 is false, so nothing is reported.
                Dim angle = System.Math.Acos(c.Dot(model.Element(elemId).Face(5).NormalApprox(Nothing))) * 180 / System.Math.PI
                If angle > 1 Then
                    conversionErrors.Add(InpFile.MessageHeader(Me) & "Element " & elemId & ". The points define an orientation that is " & angle.ToString(CommonCode.CompactNumberFormat) & "° out of the element's plane.")
                End If
            End If
        Else
            ' Solids take both vectors directly as U and V, for axis 0 or 1 only.
            If RotationAxis = 0 Or RotationAxis = 1 Then
                model.Mesh.Element(elemId).SetPerElementOrientation(OrientationType.VectorUV, a, b, Nothing)
            Else
                conversionErrors.Add(InpFile.MessageHeader(Me) & "Only the value 1 is supported for rotation axis with solid elements.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Point C is never written, and the second line always has a zero angle, so a block read with
    ''' point C or another angle is not written back the same way.
    ''' </summary>
    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        'convert InpBlockOrientation to InpRawBlock
        rawBlock(ParamNAME) = Name
        rawBlock.AddDataLine(New String() {
            InpFile.NumStr(PointA.X, False),
            InpFile.NumStr(PointA.Y, False),
            InpFile.NumStr(PointA.Z, False),
            InpFile.NumStr(PointB.X, False),
            InpFile.NumStr(PointB.Y, False),
            InpFile.NumStr(PointB.Z, False)
            })
        rawBlock.AddDataLine(New String() {
            InpFile.NumStr(RotationAxis, False),
            InpFile.NumStr(0, False) 'rotation
            })
    End Sub

End Class
