''' <summary>
''' Reads, builds and writes back two input-file keyword blocks. SURFACE holds either element-face
''' lines or node ids and node-set names. TRANSFORM holds a node-set name, a coordinate-system type
''' and two points. Each block is built either from an InpRawBlock or from model-side data,
''' registers itself with an InpModel through AddToInpModel, and writes itself out through
''' FillRawBlock. A surface's ToModel turns whichever list was filled into a face or node named
''' selection, while a transform's XVector, YVector and ZVector derive local axes at a node's
''' coordinates. Parse problems are collected as messages, not thrown.
''' </summary>
Class InpBlockSurface
    Implements IInpBlock

    Const ParamNAME As String = "NAME"
    Const ParamPROPERTY As String = "PROPERTY"
    Const ParamCOMBINE As String = "COMBINE"
    Const ParamCROP As String = "CROP"
    Const ParamDEFINITION As String = "DEFINITION"
    Const ParamFILLETRADIUS As String = "FILLETRADIUS"
    Const ParamINTERNAL As String = "INTERNAL"
    Const ParamREGIONTYPE As String = "REGIONTYPE"
    Const ParamTRIM As String = "TRIM"
    Const ParamTYPE As String = "TYPE"
    Const ParamMAXRATIO As String = "MAXRATIO"
    Const ParamNOOFFSET As String = "NOOFFSET"
    Const ParamNOTHICK As String = "NOTHICK"
    Const ParamSCALETHICK As String = "SCALETHICK"

    ''' <summary>
    ''' Name keys the surface in the model and is written back as NAME; TypeName stays Nothing for
    ''' the two face-based constructors, and ToModel treats that as element type.
    ''' </summary>
    Dim Name As String
    Dim TypeName As String

    ''' <summary>
    ''' Filled only for element-type surfaces and Nothing otherwise; FillRawBlock decides what data
    ''' to write by testing this field, not TypeName.
    ''' </summary>
    Public ElementLines As List(Of InpDLoadLine)

    ''' <summary>
    ''' Filled only for node-type surfaces: integer data entries go to NodeIds, and any other entry
    ''' is kept as a node-set name.
    ''' </summary>
    Private NodeSets As List(Of String)
    Private NodeIds As List(Of Integer)

    Const TypeNode As String = "NODE"
    Const TypeElement As String = "ELEMENT"

    Private _ErrorMessages As New List(Of String)
    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(name As String, faces As IEnumerable(Of FaceWrapper), is3D As Boolean)
        Me.Name = name
        ElementLines = New List(Of InpDLoadLine)
        For Each fw In faces
            ' Every line yielded for a face is appended, in face order.
            For Each dll In InpDLoadLine.Create(New AFace(fw.Element.ElemId, fw.FaceId), fw.Element.Shape, is3D)
                ElementLines.Add(dll)
            Next
        Next
    End Sub

    Public Sub New(name As String, elemIds As IEnumerable(Of Integer), faceNum As Integer)
        Me.Name = name
        ElementLines = New List(Of InpDLoadLine)
        For Each e In elemIds
            ' Every element in the list gets the same face number.
            ElementLines.Add(New InpDLoadLine(e, faceNum))
        Next
    End Sub

    Public Sub New(name As String, nodeSetName As String)
        Me.Name = name
        TypeName = TypeNode
        NodeSets = New List(Of String)
        ' NodeIds starts empty, not Nothing, because ToModel loops over it without a Nothing
        ' check.
        NodeIds = New List(Of Integer)
        NodeSets.Add(nodeSetName)
    End Sub
    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber

        ' Must run before the lookups below, which read parameters only under these full names.
        rawBlock.CompleteParameterNames(
        ParamNAME,
        ParamPROPERTY,
        ParamCOMBINE,
        ParamCROP,
        ParamDEFINITION,
        ParamFILLETRADIUS,
        ParamINTERNAL,
        ParamREGIONTYPE,
        ParamTRIM,
        ParamTYPE,
        ParamMAXRATIO,
        ParamNOOFFSET,
        ParamNOTHICK,
        ParamSCALETHICK
        )

        Name = rawBlock(ParamNAME)
        TypeName = rawBlock(ParamTYPE)
        ' A missing TYPE means element type.
        If String.IsNullOrEmpty(TypeName) Then TypeName = TypeElement

        ' StartsWith accepts an abbreviated value, e.g. TYPE=EL matches ELEMENT and TYPE=N matches
        ' NODE; an empty value would match both, which is why it is defaulted above.
        If TypeElement.StartsWith(TypeName) Then
            ElementLines = New List(Of InpDLoadLine)
            For Each dat In rawBlock.Data
                Dim ilid As Integer
                Dim sname As String
                ' The first field is either an element id or an element-set label; for "12, S3"
                ' the id is 12 and the label is empty, and for "TOP, S3" TryParse leaves the id at
                ' 0 and the label is "TOP".
                If Integer.TryParse(dat(0), ilid) Then sname = "" Else sname = dat(0)
                Dim dll As New InpDLoadLine(dat(1))
                dll.ElementId = ilid
                dll.ElementSetLabel = sname
                ElementLines.Add(dll)
            Next

        ElseIf TypeNode.StartsWith(TypeName) Then
            NodeSets = New List(Of String)
            NodeIds = New List(Of Integer)
            For Each dat In rawBlock.Data
                Dim nid As Integer
                If Integer.TryParse(dat(0), nid) Then
                    NodeIds.Add(nid)
                Else
                    NodeSets.Add(dat(0))
                End If
            Next

        Else
            ' Both lists stay Nothing here, so ToModel returns Nothing and FillRawBlock writes no
            ' data lines.
            _ErrorMessages.Add("TYPE = " & TypeName & " is not supported.")
        End If
    End Sub

    Public Shared Function KeyWord() As String
        Return "SURFACE"
    End Function
    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        ' Registers under the surface name with a function that returns this same instance.
        model.Surfaces.Add(Me.Name, Function(Name As String) Me)
    End Sub
    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function
    Public Function ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) As INamedSelection
        ' Each element line adds its own faces to the selection through its ToModel.
        If String.IsNullOrEmpty(TypeName) OrElse TypeElement.StartsWith(TypeName) Then
            Dim sel = model.NamedSelections.AddFaceSelection(Name, False)
            For Each dll In ElementLines
                dll.ToModel(model, inpModel, conversionErrors, sel)
            Next
            Return sel
        ElseIf TypeNode.StartsWith(TypeName) Then
            Dim sel = model.NamedSelections.AddNodeSelection(Name, False)
            For Each ni In NodeIds
                sel.Add(ni)
            Next
            For Each nsn In NodeSets
                ' Node-set names not found in inpModel are skipped without adding a conversion
                ' error.
                If inpModel.NodeSets.GetSet(nsn) IsNot Nothing Then
                    For Each ni In inpModel.NodeSets.GetSet(nsn).Items
                        sel.Add(ni)
                    Next
                End If
            Next
            Return sel
        Else
            Return Nothing
        End If
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamNAME) = Name
        ' Only node type writes TYPE, always in full; element type is left out because it is the
        ' default when reading.
        If Not String.IsNullOrEmpty(TypeName) AndAlso TypeNode.StartsWith(TypeName) Then rawBlock(ParamTYPE) = TypeNode
        If ElementLines IsNot Nothing Then
            For Each dll In ElementLines
                rawBlock.AddDataLine(dll.ToInpLine)
            Next
        ElseIf NodeSets IsNot Nothing Then
            If NodeIds IsNot Nothing Then
                ' Ids are written before set names, so a mixed input order comes back grouped,
                ' though both land in the same lists when read again.
                For Each ni In NodeIds
                    ' Invariant culture keeps the ids free of locale formatting.
                    rawBlock.AddDataLine(New String() {ni.ToString(System.Globalization.CultureInfo.InvariantCulture)})
                Next
            End If
            For Each nsn In NodeSets
                rawBlock.AddDataLine(New String() {nsn})
            Next
        End If
    End Sub
End Class

Class InpBlockTransform
    Implements IInpBlock

    Const ParamNSET As String = "NSET"
    Const ParamTYPE As String = "TYPE"

    Private _ErrorMessages As New List(Of String)
    Private NodeSetName As String
    ''' <summary>
    ''' C is treated as cylindrical; R, empty or Nothing as rectangular; S has its own axis rules
    ''' below.
    ''' </summary>
    Private [Type] As String
    ''' <summary>
    ''' Filled from the six numbers of the first data line only; fields missing from that line keep
    ''' their default values.
    ''' </summary>
    Private PointA As VectorDouble
    Private PointB As VectorDouble

    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Public Sub New(rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber

        rawBlock.CompleteParameterNames(ParamNSET, ParamTYPE)

        NodeSetName = rawBlock(ParamNSET)
        [Type] = rawBlock(ParamTYPE)
        ' Any other value is reported and reset to empty, so the block falls back to rectangular.
        If [Type] <> "C" And [Type] <> "S" And [Type] <> "R" And [Type] <> "" Then
            _ErrorMessages.Add("Invalid value for parameter " & ParamTYPE & "=" & [Type] & ".")
            [Type] = ""
        End If

        If rawBlock.DataCount > 0 Then
            With rawBlock.Data(0)
                If .Length > 0 Then
                    PointA.X = CommonUtilities.ValDbl(.ElementAt(0))
                End If
                If .Length > 1 Then
                    PointA.Y = CommonUtilities.ValDbl(.ElementAt(1))
                End If
                If .Length > 2 Then
                    PointA.Z = CommonUtilities.ValDbl(.ElementAt(2))
                End If

                If .Length > 3 Then
                    PointB.X = CommonUtilities.ValDbl(.ElementAt(3))
                End If
                If .Length > 4 Then
                    PointB.Y = CommonUtilities.ValDbl(.ElementAt(4))
                End If
                If .Length > 5 Then
                    PointB.Z = CommonUtilities.ValDbl(.ElementAt(5))
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Type stays Nothing here, which every axis method and IsRectangular treat as rectangular.
    ''' </summary>
    Public Sub New(nSet As String, aVector As VectorDouble, bVector As VectorDouble)
        NodeSetName = nSet
        PointA = aVector
        PointB = bVector
    End Sub

    Public Shared Function KeyWord() As String
        Return "TRANSFORM"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        model.AddTransform(Me)
    End Sub

    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return _ErrorMessages
    End Function

    Public ReadOnly Property NodeSet As String
        Get
            Return NodeSetName
        End Get
    End Property

    ''' <summary>
    ''' Cylindrical: X = Y × axis points radially from the A→B axis toward the node. E.g. A=(0,0,0),
    ''' B=(0,0,1), node (2,0,0) gives Y=(0,1,0) and X=(1,0,0). Spherical: X points from A to the
    ''' node. Rectangular: X is simply A normalized.
    ''' </summary>
    Public Function XVector(nodeCoordinates As VectorDouble) As VectorDouble
        Select Case [Type]
            Case "C"
                Dim yAxis = YVector(nodeCoordinates)
                Return (yAxis.Cross(PointB.Minus(PointA))).Normalized
            Case "S"
                Dim toNode = nodeCoordinates.Minus(PointA)
                Return toNode.Normalized
            Case Else
                Return PointA.Normalized
        End Select
    End Function
    ''' <summary>
    ''' Cylindrical and spherical both take (B−A) × (node−A), which is perpendicular to both the
    ''' axis and the node offset. Rectangular: (A×B)×A is the part of B perpendicular to A. E.g.
    ''' A=(1,0,0), B=(1,1,0) gives Y=(0,1,0).
    ''' </summary>
    Public Function YVector(nodeCoordinates As VectorDouble) As VectorDouble
        Select Case [Type]
            Case "C"
                Dim tangent = (PointB.Minus(PointA)).Cross(nodeCoordinates.Minus(PointA))
                Return (tangent).Normalized
            Case "S"
                Return PointB.Minus(PointA).Cross(nodeCoordinates.Minus(PointA)).Normalized
            Case Else
                Dim perpendicular = (PointA.Cross(PointB).Cross(PointA))
                Return (perpendicular).Normalized
        End Select
    End Function
    ''' <summary>
    ''' Spherical Z is X × Y without normalizing; X and Y are unit vectors and perpendicular, so the
    ''' product is already unit length. Rectangular Z = A×B, e.g. (0,0,1) for the example above.
    ''' </summary>
    Public Function ZVector(nodeCoordinates As VectorDouble) As VectorDouble
        Select Case [Type]
            Case "C"
                Return PointB.Minus(PointA).Normalized
            Case "S"
                Return XVector(nodeCoordinates).Cross(YVector(nodeCoordinates))
            Case Else
                Return PointA.Cross(PointB).Normalized
        End Select
    End Function
    Public ReadOnly Property IsRectangular As Boolean
        Get
            ' True for R, empty and Nothing alike.
            Return [Type] <> "C" And [Type] <> "S"
        End Get
    End Property
    Public ReadOnly Property IsCylindrical As Boolean
        Get
            Return [Type] = "C"
        End Get
    End Property

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamNSET) = NodeSetName
        If Not String.IsNullOrEmpty([Type]) Then rawBlock(ParamTYPE) = [Type]
        ' All six coordinates are always written, including defaults for fields absent from the
        ' input.
        rawBlock.AddDataLine(New String() {InpFile.NumStr(PointA.X, False), InpFile.NumStr(PointA.Y, False), InpFile.NumStr(PointA.Z, False),
                                           InpFile.NumStr(PointB.X, False), InpFile.NumStr(PointB.Y, False), InpFile.NumStr(PointB.Z, False)})
    End Sub
End Class
