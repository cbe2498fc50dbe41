''' <summary>
''' COUPLING block: ties the surface SURFACE to the reference node REF NODE. The KINEMATIC or
''' DISTRIBUTING block that follows it says how. Written only.
''' </summary>
Friend Class InpBlockCoupling
    Implements IInpBlock

    Private Const ParamREFNODE As String = "REF NODE"
    Private Const ParamSURFACE As String = "SURFACE"
    Private Const ParamCONSTRAINTNAME As String = "CONSTRAINT NAME"
    Private Const ParamORIENTATION As String = "ORIENTATION"

    Private RefNode As Integer
    Private SurfaceName As String
    Private ConstraintName As String
    Private OrientationName As String

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            ' A block built in code has no source line.
            Throw New Exception("E388141")
        End Get
    End Property

    ''' <summary>
    ''' An empty orientation name is not written.
    ''' </summary>
    Public Sub New(refNode As Integer, surfaceName As String, constraintName As String, orientationName As String)
        Me.RefNode = refNode
        Me.SurfaceName = surfaceName
        Me.ConstraintName = constraintName
        Me.OrientationName = orientationName
    End Sub

    Public Shared Function KeyWord() As String
        Return "COUPLING"
    End Function

    Public ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamREFNODE) = InpFile.NumStr(RefNode, False)
        rawBlock(ParamSURFACE) = SurfaceName
        rawBlock(ParamCONSTRAINTNAME) = ConstraintName
        If Not String.IsNullOrEmpty(OrientationName) Then rawBlock(ParamORIENTATION) = OrientationName
    End Sub
End Class
