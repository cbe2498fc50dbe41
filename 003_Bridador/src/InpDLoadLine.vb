Option Strict On
Imports System.Math
''' <summary>
''' Holds one DLOAD line. The constructors map model faces to file face numbers, and ToModel maps
''' them back.
''' </summary>
Class InpDLoadLine
    Public ElementSetLabel As String
    Public ElementId As Integer
    Public Magnitude As Double ' pressure, thermal flux, thermal flux, gravity
    Public Temperature As Double ' sink temperature for thermal flux / convection (°C)
    Public Coefficient As Double ' film coefficient for convection
    Public Emissivity As Double ' thermal flux
    Public FluidNetworkNodeId As Integer ' Forced convection
    Public Enum typeOfLoad
        None
        Pressure
        Film
        ForcedConvection
        Radiation
        CavityRadiation
        Surface
        Grav
        Centrif
    End Enum
    ''' <summary>
    ''' Set only in the constructors. None marks a line that ToInpLine writes as nothing and
    ''' LoadTypeLabel refuses.
    ''' </summary>
    Public ReadOnly LoadType As typeOfLoad ' None LoadTypes are not added
    Public ReadOnly FaceNo As Integer ' load type is F, R, VS and P one face is denoted by N for Pressure load type 
    Public GravityVector As VectorDouble ' gravity vector for LoadType = Grav
    Public CentrifPt1 As VectorDouble ' Location of the first point of the centerline
    Public CentrifPt2 As VectorDouble ' Location of the second point of the centerline

    ' Create InpDLoadLine based pressure, film, or thermal flux
    Public Sub New(faceId As AFace, shape As ShapeType, magnitude As Double, is3D As Boolean)
        ' Only 2D or 3D shell and volume faces are kept. Other shapes become None and write
        ' nothing.
        Me.LoadType = typeOfLoad.Pressure
        Me.ElementId = faceId.ElemID
        Me.Magnitude = magnitude ' Pressure value or heat flux
        If ElementWrapper.IsVolume(shape) Then
            Me.FaceNo = SolidFaceIdToInpFaceNo(shape, faceId.FaceID)
        Else
            Select Case shape
                Case ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.TRI3, ShapeType.TRI6
                    If is3D Then
                        ' Both sides of a 3D shell are written as face 7 (plain "P"), so direction
                        ' is carried by the sign. Face 5 negates the magnitude and face 6 keeps
                        ' it, e.g. 100 on face 5 is written as -100.
                        If faceId.FaceID = 5 Then
                            Me.FaceNo = 7 ' red, pressure so load applied normally
                            Me.Magnitude = -magnitude ' reverse value
                        ElseIf faceId.FaceID = 6 Then
                            Me.FaceNo = 7 ' green
                        Else
                            Me.LoadType = typeOfLoad.None ' ignore this load
                        End If
                    Else
                        ' Shells in 2D take only edges 1..4. Loads on a side face are dropped as
                        ' None.
                        If faceId.FaceID <= 4 Then Me.FaceNo = faceId.FaceID Else Me.LoadType = typeOfLoad.None
                    End If
                Case Else
                    Me.LoadType = typeOfLoad.None
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Create InpDLoadLine for thermal part
    ''' </summary>
    ''' <param name="sinkTemperature">sink temperature</param>
    ''' <param name="filmCoefficientOrEmissivity">film coefficient or emissivity</param>
    Public Sub New(loadType As typeOfLoad, faceId As AFace, shape As ShapeType, sinkTemperature As Double, filmCoefficientOrEmissivity As Double, Optional fluidNetworkNodeId As Integer = 0)
        ' The last numeric argument fills Coefficient for Film and ForcedConvection, and
        ' Emissivity for the two radiation types. Other types leave both zero.
        Me.LoadType = loadType
        Me.ElementId = faceId.ElemID
        Me.Temperature = sinkTemperature
        Me.FluidNetworkNodeId = fluidNetworkNodeId
        Select Case loadType
            Case typeOfLoad.Film, typeOfLoad.ForcedConvection
                Me.Coefficient = filmCoefficientOrEmissivity
            Case typeOfLoad.Radiation, typeOfLoad.CavityRadiation
                Me.Emissivity = filmCoefficientOrEmissivity
        End Select
        If ElementWrapper.IsVolume(shape) Then
            Me.FaceNo = SolidFaceIdToInpFaceNo(shape, faceId.FaceID) ' solid face is mapped to Inp face number
        Else
            Select Case shape
                Case ShapeType.QUAD4, ShapeType.QUAD8, ShapeType.TRI3, ShapeType.TRI6
                    ' This mapping ignores dimensionality. Edges 1..4 shift up by two and the two
                    ' sides become 2 and 1. ToModel's 3D table is the inverse, e.g. face 2 -> 4 ->
                    ' 2.
                    If faceId.FaceID = 5 Then
                        Me.FaceNo = 2 ' gamma face is 2 face of 3dload
                    ElseIf faceId.FaceID = 6 Then
                        Me.FaceNo = 1 ' epsilon face is 1 face of 3d load
                    Else
                        ' Example: edge FaceID 3 is written as face 5.
                        Me.FaceNo = faceId.FaceID + 2
                    End If
                Case Else
                    Me.LoadType = typeOfLoad.None
            End Select
        End If
    End Sub

    ' create inpDloadLine for surface load type
    Public Sub New(elementId As Integer, inpFaceNo As Integer)
        Me.LoadType = typeOfLoad.Surface
        Me.ElementId = elementId
        Me.FaceNo = inpFaceNo
    End Sub
    ''' <summary>
    ''' Create surface InpDLoadLines for a face.
    ''' </summary>
    Public Shared Function Create(faceId As AFace, shape As ShapeType, is3D As Boolean) As List(Of InpDLoadLine)
        Dim result As New List(Of InpDLoadLine)
        If ElementWrapper.IsVolume(shape) Then
            result.Add(New InpDLoadLine(faceId.ElemID, SolidFaceIdToInpFaceNo(shape, faceId.FaceID)))
        Else
            Select Case shape
                Case ShapeType.LINE2, ShapeType.LINE3
                    If faceId.FaceID = 2 Then
                        result.Add(New InpDLoadLine(faceId.ElemID, 6))
                    ElseIf faceId.FaceID = 3 Then
                        result.Add(New InpDLoadLine(faceId.ElemID, 4))
                    Else ' We are connecting a load to its hinted face, but in MC the "face" is the whole line. In
                        ' InpLoad we need to specify which edge(s) to apply the load to. To mimic the Bridador load we will
                        ' apply the load to all edges.
                        result.Add(New InpDLoadLine(faceId.ElemID, 1))
                        result.Add(New InpDLoadLine(faceId.ElemID, 2))
                        result.Add(New InpDLoadLine(faceId.ElemID, 3))
                        result.Add(New InpDLoadLine(faceId.ElemID, 5))
                    End If
                Case ShapeType.TRI3, ShapeType.TRI6, ShapeType.QUAD4, ShapeType.QUAD8
                    Dim inpFaceNo As Integer
                    ' 3D shells use POS/NEG (10/9) for the sides and shift edges up by two. 2D
                    ' shells use P/N (8/7) and keep edge numbers, so the same FaceID gives
                    ' different keywords by dimensionality.
                    If is3D Then
                        If faceId.FaceID = 5 Then
                            inpFaceNo = 10 ' pos dir
                        ElseIf faceId.FaceID = 6 Then
                            inpFaceNo = 9 ' neg dir
                        Else
                            inpFaceNo = faceId.FaceID + 2
                        End If
                    Else
                        If faceId.FaceID = 5 Then
                            inpFaceNo = 8 ' pos dir
                        ElseIf faceId.FaceID = 6 Then
                            inpFaceNo = 7 ' neg dir
                        Else
                            inpFaceNo = faceId.FaceID
                        End If
                    End If
                    ' Shells always give exactly one line. Shapes that are neither volume, line
                    ' nor shell give an empty list.
                    result.Add(New InpDLoadLine(faceId.ElemID, inpFaceNo))
            End Select
        End If
        Return result
    End Function

    ' Convert SolidId to Inp face number space
    Private Shared Function SolidFaceIdToInpFaceNo(ByVal shape As ShapeType, ByVal faceId As Integer) As Integer
        Select Case shape
            ' These shapes already share the file's face numbering.
            Case ShapeType.TET4, ShapeType.TET10, ShapeType.WEDGE6, ShapeType.WEDGE15, ShapeType.HEX8, ShapeType.HEX20
                Return faceId
            Case ShapeType.PYR5, ShapeType.PYR13
                ' Pyramid face order differs from the file's: the square face becomes 1 and the
                ' triangles become 3..6. Any other faceId falls through to Return 0, which
                ' LoadTypeLabel then rejects.
                Select Case faceId
                    Case 1 ' 3 node face
                        Return 3
                    Case 2
                        Return 4
                    Case 3
                        Return 5
                    Case 4
                        Return 6
                    Case 5 ' 4 node square face
                        Return 1
                End Select
            Case Else
                ' Shapes with no face mapping throw rather than write a wrong face.
                Throw New Exception("E074534")
        End Select
        Return 0
    End Function

    ' E.g. P1, P2, R, R3, GRAV... depending on the load type.
    ' Only implemented for some Types (F,P,R,GRAV)
    ' others are unknown types, and don't make sense for PFEM because they can't be used in surface definitions.
    ''' <summary>
    ''' Get the keyword (F1, P, GRAV) as it should appear in the inp file
    ''' </summary>
    Public ReadOnly Property LoadTypeLabel As String
        Get
            Dim result As String
            Dim keywordbase As String = Nothing
            Dim typestring1 As String = "" ' applicable for Radiation and Film,FC
            Select Case LoadType
                Case typeOfLoad.Pressure
                    keywordbase = "P"
                Case typeOfLoad.Film
                    keywordbase = "F"
                Case typeOfLoad.ForcedConvection
                    keywordbase = "F"
                    typestring1 = "FC"
                Case typeOfLoad.Radiation
                    keywordbase = "R"
                Case typeOfLoad.CavityRadiation
                    keywordbase = "R"
                    typestring1 = "CR"
                Case typeOfLoad.Surface
                    keywordbase = "S"
                Case typeOfLoad.Grav
                    keywordbase = "GRAV"
                Case typeOfLoad.Centrif
                    keywordbase = "CENTRIF"
                Case typeOfLoad.None
                    Throw New Exception("E959875")
            End Select
            Select Case Me.LoadType
                ' Non-pressure labels accept faces 1..6 and 7..10. Face 0 or any other value
                ' throws, so the face mapping must have produced a valid number.
                Case typeOfLoad.Radiation, typeOfLoad.Film, typeOfLoad.ForcedConvection, typeOfLoad.CavityRadiation, typeOfLoad.Surface
                    If Me.FaceNo <= 6 AndAlso Me.FaceNo > 0 Then
                        result = keywordbase & CStr(Me.FaceNo) & typestring1 ' Note: ToString uses string group/sepatator characters.
                    ElseIf Me.FaceNo = 7 Then
                        result = keywordbase & "N" ' applicable to the pressure load only
                    ElseIf Me.FaceNo = 8 Then
                        result = keywordbase & "P" ' applicable non linear pressure load
                    ElseIf Me.FaceNo = 9 Then
                        result = keywordbase & "NEG" ' applicable for 3D membrane negative directions
                    ElseIf Me.FaceNo = 10 Then
                        result = keywordbase & "POS" ' applicable for 3D membrane positive directions
                    Else
                        Throw New Exception("E434674")
                    End If
                Case typeOfLoad.Pressure
                    If Me.FaceNo <= 6 AndAlso Me.FaceNo > 0 Then
                        result = keywordbase & CStr(Me.FaceNo) ' Note: ToString uses string group/sepatator characters.
                    ElseIf Me.FaceNo = 7 Then
                        result = keywordbase
                    Else
                        Throw New Exception("E434673")
                    End If
                Case typeOfLoad.Grav, typeOfLoad.Centrif
                    result = keywordbase
                Case Else
                    Throw New Exception("E434672")
            End Select
            Return result
        End Get
    End Property

    'Used for converting the PFEM INP file to a Bridador model.
    Public Sub New(loadTypeLabel As String)
        ' The label must be non-empty. The first character alone picks the type, so "GRAV" and
        ' "CENTRIF" are matched by "G" and "C".
        Select Case loadTypeLabel.Substring(0, 1) ' choosing the first character
            Case "P"
                Me.LoadType = typeOfLoad.Pressure
            Case "F"
                Me.LoadType = typeOfLoad.Film
            Case "R"
                Me.LoadType = typeOfLoad.Radiation
            Case "S"
                Me.LoadType = typeOfLoad.Surface
            Case "G"
                Me.LoadType = typeOfLoad.Grav
            Case "C"
                Me.LoadType = typeOfLoad.Centrif
            Case Else
                Me.LoadType = typeOfLoad.None
        End Select
        ' Now consider the optional second character which indicates the face number.
        If loadTypeLabel.Length >= 2 Then
            Select Case loadTypeLabel.Substring(1, 1)
                Case "1"
                    Me.FaceNo = 1
                Case "2"
                    Me.FaceNo = 2
                Case "3"
                    Me.FaceNo = 3
                Case "4"
                    Me.FaceNo = 4
                Case "5"
                    Me.FaceNo = 5
                Case "6"
                    Me.FaceNo = 6
                Case "N" ' Negative direction
                    Me.FaceNo = 7
                Case "P" ' positive direction
                    Me.FaceNo = 8
                Case Else
                    Me.FaceNo = 0
            End Select
        ElseIf Me.LoadType = typeOfLoad.Pressure AndAlso loadTypeLabel.Length = 1 Then
            Me.FaceNo = 7 ' Pressure load applied to the Negative direction of the element
        Else
            Me.FaceNo = 0
        End If
        ' If a radiation load type is a cavity radiation
        If Me.LoadType = typeOfLoad.Radiation And loadTypeLabel.Length = 4 AndAlso loadTypeLabel.Substring(2) = "CR" Then
            Me.LoadType = typeOfLoad.CavityRadiation
        End If
        ' If a load type is a forced convection
        If Me.LoadType = typeOfLoad.Film And loadTypeLabel.Length = 4 AndAlso loadTypeLabel.Substring(2) = "FC" Then
            Me.LoadType = typeOfLoad.ForcedConvection
        End If
    End Sub
    ''' <summary>
    ''' Converts an inp DLOAD line to a Bridador SelectionProperty.
    ''' </summary>
    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String), faceSelection As INamedSelection)
        ' Get the appropriate elements.
        ' Add the appropriate faces to faceSelection.
        ' Add the SPs to the selection.
        ' get the elements
        Dim elements As New List(Of Integer)
        Dim eidx As Integer
        ' ElementId 0 means the line names an element set. If that set is missing and no id is
        ' given, no faces are selected, but the property below is still added.
        If Me.ElementId = 0 And inpModel.ElemSets.GetSet(Me.ElementSetLabel) IsNot Nothing Then
            For Each eidx In inpModel.ElemSets.GetSet(Me.ElementSetLabel).Items()
                elements.Add(eidx)
            Next
        ElseIf Me.ElementId > 0 Then
            elements.Add(Me.ElementId)
        End If
        'Select the faces
        Dim faceIdx As Integer
        Dim elmIdx As Integer
        Dim shape As ShapeType
        ' for each element in elements
        For Each elmIdx In elements
            'look up the shapeType of the current elmIdx in our model
            If inpModel.ElementType(elmIdx) Is Nothing Then Continue For
            shape = inpModel.ElementType(elmIdx).Shape
            'Set FaceIdx according to the shape and face number of the element
            ' load types (S1, S2.... etc are used based on shape and dimensionality to avoid ambiguous definitions.
            If shape = ShapeType.LINE2 Or shape = ShapeType.LINE3 Then
                faceIdx = 0 ' no transposition
                ' Ignore the FaceNo of the inp line in this case because all lines are loaded rather than a specific face.
            ElseIf inpModel.ElementType(elmIdx).Dimensions = 3 And _
              (shape = ShapeType.TRI3 Or shape = ShapeType.TRI6 Or shape = ShapeType.QUAD4 Or shape = ShapeType.QUAD8) Then
                ' Face between Bridador and Inp are numbered differently Transpose the 2D face number into a 3D face number.
                Select Case Me.FaceNo
                    Case 1 ' green
                        faceIdx = 6
                    Case 2 ' gamma
                        faceIdx = 5
                    Case 3 ' red
                        faceIdx = 1
                    Case 4 ' beta
                        faceIdx = 2
                    Case 5 ' blue
                        faceIdx = 3
                    Case 6 ' alpha
                        faceIdx = 4
                    Case 7 ' Pressure load applied to N face
                        faceIdx = 6
                    Case 8 ' P face
                        faceIdx = 5
                    Case Else
                        faceIdx = 0
                End Select
            ElseIf inpModel.ElementType(elmIdx).Dimensions = 2 And _
              (shape = ShapeType.TRI3 Or shape = ShapeType.TRI6 Or shape = ShapeType.QUAD4 Or shape = ShapeType.QUAD8) Then
                ' Edge numbers are the same in the 2D case, the N and P faces are transposed.
                Select Case Me.FaceNo
                    Case 1, 2, 3, 4 ' The face numbers are the same in 2d case
                        faceIdx = Me.FaceNo
                    Case 7 ' N face
                        faceIdx = 6
                    Case 8 ' P face
                        faceIdx = 5
                    Case Else
                        faceIdx = 0
                End Select
            Else
                ' Volume faces pass through, except pyramids, whose export mapping is undone.
                ' FaceNo 0 gives faceIdx 0, which adds nothing.
                If Me.FaceNo <= 6 Then
                    faceIdx = Me.FaceNo 'for all other shapes face numbering transposition is not required
                Else
                    faceIdx = 0
                End If
                If shape = ShapeType.PYR5 Or shape = ShapeType.PYR13 Then
                    Select Case faceIdx
                        Case 1 ' 4 node square face
                            faceIdx = 5
                        Case 3, 4, 5, 6 ' 3 node faces
                            faceIdx = faceIdx - 2
                        Case Else
                            faceIdx = 0
                    End Select
                End If
            End If
            If faceIdx > 0 Then
                faceSelection.ContainsFace(New AFace(elmIdx, faceIdx)) = True
            End If
        Next
        'Add Selection Property to model
        Select Case Me.LoadType
            Case typeOfLoad.Pressure
                model.SelectionProperties.Add(New spPressure(faceSelection, Me.Magnitude, model.Configurations), Nothing)
            Case typeOfLoad.Film
                ' Sink temperatures are shifted by inpModel.AbsoluteZero on the way into the
                ' model. ToInpLine writes Temperature with no shift, so callers must set it in the
                ' file's scale.
                model.SelectionProperties.Add(New spConvection(faceSelection, Me.Temperature - inpModel.AbsoluteZero, Me.Coefficient, model.Configurations), Nothing)
            Case typeOfLoad.ForcedConvection
                ' This cast needs faceSelection to be a FaceSelection, otherwise it throws
                ' InvalidCastException.
                model.SelectionProperties.Add(New spForcedConvection(CType(faceSelection, FaceSelection), Me.Coefficient, model.Configurations), Nothing)
            Case typeOfLoad.Radiation
                model.SelectionProperties.Add(New spRadiation(faceSelection, Me.Temperature - inpModel.AbsoluteZero, Me.Emissivity, model.Configurations, False), Nothing)
            Case typeOfLoad.CavityRadiation
                model.SelectionProperties.Add(New spRadiation(faceSelection, Me.Temperature - inpModel.AbsoluteZero, Me.Emissivity, model.Configurations, True), Nothing)
        End Select
    End Sub

    ' Converts into the form that Inp understands
    Public Function ToInpLine() As IList(Of String)
        Dim result As New List(Of String)
        ' A None load gives an empty list, so callers must skip empty results.
        If Me.LoadType <> typeOfLoad.None Then
            ' The first field is the set label when no element id is given, matching how ToModel
            ' reads it.
            If Me.ElementId = 0 Then
                result.Add(Me.ElementSetLabel)
            Else
                result.Add(InpFile.NumStr(Me.ElementId, False))
            End If
            Select Case Me.LoadType
                Case typeOfLoad.Surface
                    result.Add(Me.LoadTypeLabel)
                Case typeOfLoad.Pressure
                    result.AddRange({Me.LoadTypeLabel, InpFile.NumStr(Me.Magnitude, False)})
                Case typeOfLoad.Grav
                    result.AddRange({Me.LoadTypeLabel, InpFile.NumStr(Me.Magnitude, False)})
                    result.AddRange({InpFile.NumStr(Me.GravityVector.X, False), InpFile.NumStr(Me.GravityVector.Y, False), InpFile.NumStr(Me.GravityVector.Z, False)})
                Case typeOfLoad.Centrif
                    result.AddRange({Me.LoadTypeLabel, InpFile.NumStr(Me.Magnitude, False)})
                    result.AddRange({InpFile.NumStr(Me.CentrifPt1.X, False), InpFile.NumStr(Me.CentrifPt1.Y, False), InpFile.NumStr(Me.CentrifPt1.Z, False), _
                                     InpFile.NumStr(Me.CentrifPt2.X, False), InpFile.NumStr(Me.CentrifPt2.Y, False), InpFile.NumStr(Me.CentrifPt2.Z, False)})
                Case typeOfLoad.Film
                    result.AddRange({Me.LoadTypeLabel, InpFile.NumStr(Me.Temperature, False), InpFile.NumStr(Me.Coefficient, False)})
                Case typeOfLoad.ForcedConvection
                    ' The fluid network node id takes the slot that Film uses for the sink
                    ' temperature.
                    result.AddRange({Me.LoadTypeLabel, InpFile.NumStr(Me.FluidNetworkNodeId, False), InpFile.NumStr(Me.Coefficient, False)})
                Case typeOfLoad.Radiation, typeOfLoad.CavityRadiation
                    result.AddRange({Me.LoadTypeLabel, InpFile.NumStr(Me.Temperature, False), InpFile.NumStr(Me.Emissivity, False)})
            End Select
        End If
        Return result
    End Function
End Class
