''' <summary>
''' Writes a PRE-TENSION SECTION block that names a surface and a node in its header and gives the
''' surface normal as its single data line. It stores no element. AddToInpModel does nothing and
''' LineNumber throws, so the block only feeds FillRawBlock output.
''' </summary>
Friend Class InpBlockPretensionSection
    Implements IInpBlock

    Private Const ParamSURFACE As String = "SURFACE"
    Private SurfaceName As String
    Private Const ParamELEMENT As String = "ELEMENT"
    Private Const ParamNODE As String = "NODE"
    Private Node As Integer
    Private SurfaceNormal As VectorDouble
    Public Sub New(surfaceName As String, node As Integer, surfaceNormal As VectorDouble)
        Me.SurfaceName = surfaceName
        Me.Node = node
        Me.SurfaceNormal = surfaceNormal
    End Sub
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub
    Public Function ErrorMessages() As Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New Generic.List(Of String)
    End Function
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E017350")
        End Get
    End Property
    Public Shared Function KeyWord() As String
        Return "PRE-TENSION SECTION"
    End Function
    Private ReadOnly Property IInpBlock_Keyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamSURFACE) = SurfaceName
        ' The node id goes into the header as the NODE parameter rather than into a data line.
        rawBlock(ParamNODE) = InpFile.NumStr(Node, False)
        ' The normal's components pass True as the second NumStr argument, while the node id above
        ' passes False.
        rawBlock.AddDataLine(New String() {InpFile.NumStr(SurfaceNormal.X, True), InpFile.NumStr(SurfaceNormal.Y, True), InpFile.NumStr(SurfaceNormal.Z, True)})
    End Sub
End Class
