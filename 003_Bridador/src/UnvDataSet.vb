''' <summary>
''' Used to hold the components of a unv dataset i.e. the number (first line) and the content following on the next line(s)
''' </summary>
''' <remarks></remarks>
Friend Class UnvDataSet
    Public ReadOnly DataSetNumber As Integer
    Public ReadOnly Content() As String
    Public Sub New(ByVal firstLine As String, ByVal contentLines() As String)
        ' firstLine must not be Nothing, since Trim is called on it.
        DataSetNumber = CommonUtilities.ValInt(firstLine.Trim)
        ' The caller's array is kept as is, so later changes to it show here.
        Content = contentLines
    End Sub
End Class
