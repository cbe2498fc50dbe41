' Holds one fragment of raw input text and writes it back unchanged, so it can stand in as a
' general, material-property or step block. It adds nothing to the model or to materials and
' reports no errors. Asking for its line number, or converting it as a step block, throws.
Option Explicit On
Option Strict On
Friend Class InpBlockAnyText
    Implements IInpBlock
    Implements IInpMaterialProperty
    Implements IInpStepBlock

    Private Content As String

    Public Sub New(ByVal content As String)
        ' A missing trailing newline is added, so "abc" is stored as "abc" followed by CR LF. Text
        ' that already ends in CR LF is kept as is.
        If Not content.EndsWith(ControlChars.NewLine) Then content += ControlChars.NewLine
        Me.Content = content
    End Sub

    Public Overloads Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel

    End Sub

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public Overloads Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock.SetAnyText(Content)
    End Sub

    Public ReadOnly Property Keyword As String Implements IInpBlock.Keyword
        Get
            ' An empty keyword, because the stored text carries any keywords it needs itself.
            Return ""
        End Get
    End Property

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Throw New Exception("E987349")
        End Get
    End Property

    Public Overloads Sub ToModel(ByVal model As ModelData, ByVal inpModel As InpModel, ByVal dimensions As Integer, ByVal stepObj As InpStep, ByVal conversionErrors As System.Collections.Generic.IList(Of String)) Implements IInpStepBlock.ToModel
        Throw New Exception("E098455")
    End Sub

    ''' <summary>
    ''' Converting to material properties adds nothing and records no conversion errors.
    ''' </summary>
    Public Overloads Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As System.Collections.Generic.IList(Of String)) Implements IInpMaterialProperty.ToModel
    End Sub
End Class
