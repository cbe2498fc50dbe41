''' <summary>
''' Writes a GAP block for an element set. The ELSET parameter names the set, and a single data line
''' carries the clearance, a direction vector, the stiffness and the tensile force at infinity.
''' Unlike several other blocks here, it registers itself with the InpModel as a section, while
''' ToModel and LineNumber throw.
''' </summary>
Friend Class InpBlockGap
    Implements IInpBlock
    Implements IInpToModelable

    Private Const ParamELSET As String = "ELSET"
    Private ElsetName As String
    Private Clearance As Double
    Private Direction As VectorDouble
    Private Stiffness As Double
    Private TensileForceAtInfinity As Double
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987352")
        End Get
    End Property

    Public Sub New(ByVal elSet As String, ByVal clearance As Double, direction As VectorDouble, stiffness As Double, tensileForceAtInfinity As Double)
        ElsetName = elSet
        Me.Clearance = clearance
        Me.Direction = direction
        Me.Stiffness = stiffness
        Me.TensileForceAtInfinity = tensileForceAtInfinity
    End Sub

    Public Shared Function KeyWord() As String
        Return "GAP"
    End Function
    Private ReadOnly Property IInpBlock_Keyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        ' Hands this block to InpModel.AddSection; blockIndex is not advanced.
        model.AddSection(Me)
    End Sub
    Public Function ErrorMessages() As Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New Generic.List(Of String)
    End Function
    Public Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String)) Implements IInpToModelable.ToModel
        Throw New Exception("E062346")
    End Sub
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock(ParamELSET) = ElsetName
        ' The empty fifth field keeps stiffness and tensile force in positions six and seven,
        ' after the clearance and the three direction components.
        rawBlock.AddDataLine(New String() {InpFile.NumStr(Clearance, False), InpFile.NumStr(Direction.X, False), InpFile.NumStr(Direction.Y, False), InpFile.NumStr(Direction.Z, False), "", InpFile.NumStr(Stiffness, False), InpFile.NumStr(TensileForceAtInfinity, False)})
    End Sub

End Class
