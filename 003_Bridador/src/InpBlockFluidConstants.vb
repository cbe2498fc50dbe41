''' <summary>
''' Holds the specific heat at constant pressure and the dynamic viscosity for a FLUID CONSTANTS
''' material block, and writes them as one data line. As shown it is output only: AddToInpModel adds
''' nothing, while ToModel and LineNumber throw. Callers therefore must not read it back into a
''' material or ask for its source line.
''' </summary>
Friend Class InpBlockFluidConstants
    Implements IInpBlock
    Implements IInpMaterialProperty

    Private SpecificHeatAtConstantPressure As Double
    Private DynamicViscosity As Double
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E157243")
        End Get
    End Property
    Public Sub New(ByVal specificHeatAtConstantPressure As Double, ByVal dynamicViscosity As Double)
        Me.SpecificHeatAtConstantPressure = specificHeatAtConstantPressure
        Me.DynamicViscosity = dynamicViscosity
    End Sub

    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub
    Public Shared Function KeyWord() As String
        Return "FLUID CONSTANTS"
    End Function
    Private ReadOnly Property IInpBlock_Keyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property
    Public Function ErrorMessages() As Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New Generic.List(Of String)
    End Function
    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
        Throw New Exception("E276350")
    End Sub
    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        ' The two stored values come first in fixed order, and the third field is always written
        ' as 0.0.
        rawBlock.AddDataLine(New String() {
            InpFile.NumStr(SpecificHeatAtConstantPressure, False),
            InpFile.NumStr(DynamicViscosity, False),
            InpFile.NumStr(0.0, False)
            })
    End Sub
End Class
