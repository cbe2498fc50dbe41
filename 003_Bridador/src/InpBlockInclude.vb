''' <summary>
''' Resolves an *INCLUDE file name against the including file's folder, parses that file into its
''' own InpFile and exposes its blocks through IncludedBlocks. The previousFullPaths list is shared
''' across nested includes as a stack of upper-cased full paths. A file already being read further
''' up the chain is therefore reported as circular rather than parsed again. Open failures and
''' circular references become error messages, and AddToInpModel adds nothing itself.
''' </summary>
Friend Class InpBlockInclude
    Implements IInpBlock
    ' Syntax
    '*INCLUDE, INPUT=filename

    Private Blocks As InpFile
    Private InputFileName As String
    Private _ErrorMessages As New Generic.List(Of String)

    Private ParamInput As String = "INPUT"
    Private ParamPassword As String = "PASSWORD"

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Public Sub New(ByVal rawBlock As InpRawBlock, ByVal filePath As String, ByVal previousFullPaths As Generic.List(Of String))
        LineNumber = rawBlock.LineNumber()

        rawBlock.CompleteParameterNames(New String(){ParamInput _
                                                        , ParamPassword _
                                                        })

        InputFileName = rawBlock(ParamInput)
        Dim fullPath As String
        ' A rooted name is used as it stands; any other name is taken relative to filePath.
        If System.IO.Path.IsPathRooted(InputFileName) Then
            fullPath = InputFileName
        Else
            fullPath = System.IO.Path.Combine(filePath, InputFileName)
        End If

        ' Paths are compared upper-cased, so names that differ only in letter case count as the
        ' same file.
        If previousFullPaths.Contains(fullPath.ToUpper) Then
            'Circular reference
            _ErrorMessages.Add("Circular reference to file " + fullPath)
            Return
        Else
            ' The path is pushed before parsing and popped afterwards, so the same file may be
            ' included twice side by side but not inside itself.
            previousFullPaths.Add(fullPath.ToUpper())

            Try
            ' Any exception while reading becomes a message and leaves Blocks as Nothing.
            Blocks = New InpFile(fullPath, previousFullPaths)
            Catch ex as Exception
                _ErrorMessages.Add("Error opening file " + fullPath)
            End Try
            previousFullPaths.RemoveAt(previousFullPaths.Count - 1)
        End If
    End Sub

    Public Function IncludedBlocks() As Generic.IEnumerable(Of IInpBlock)
        If Blocks IsNot Nothing Then
            Return Blocks.GetBlocks()
        Else
            ' Returns an empty sequence when the file was circular or could not be read.
            Return New Generic.LinkedList(Of IInpBlock)
        End If
    End Function
    
    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Shared Function KeyWord() As String
        Return "INCLUDE"
    End Function

    Public ReadOnly Property KeywordName As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Dim errMsg As New Generic.List(Of String)
        ' This block's own messages come first, followed by those of the included file.
        errMsg.AddRange(_ErrorMessages)
        If Blocks Is Nothing = False Then
            errMsg.AddRange(Blocks.ErrorMessages)
        End If
        Return errMsg
    End Function

    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock

    End Sub


End Class
