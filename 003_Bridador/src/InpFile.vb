' Reads a keyword-based input deck into typed blocks and turns them into a model, and also
' collects blocks from a model and writes them back out as a deck. Reading takes several steps.
' First every line is stripped of spaces, upper-cased and cleared of "**" comment lines, keeping
' its original line number. Keyword lines ending in a comma are then joined with their
' continuation lines, and the result is cut into raw blocks at each "*" line. Each raw block goes
' through a keyword table to a block constructor. ToModel flattens include blocks and lets each
' block add itself, in order, to an intermediate InpModel. Writing uses the second constructor's
' omit and override rules, filters in AddBlock and edits parameters in GenerateInpFile.
Option Strict On
Imports System.IO
Imports System.Text

Class InpFile

    ''' <summary>
    ''' Numbers are i + 1, the 1-based line in the file, so dropped comment lines leave gaps in the
    ''' numbering. Spaces are removed everywhere, even inside names and paths, so keyword lookups
    ''' must use upper-case text with no spaces.
    ''' </summary>
    Public Shared Function ReadFileLines(fileName As String) As IEnumerable(Of LineAndNumber)
        Dim lines = CommonUtilities.ReadAllLinesSharing(fileName).ToArray
        'Remove spaces (Abaqus ignores them)
        For i = 0 To lines.Length - 1
            lines(i) = lines(i).Replace(" ", "")
        Next
        'Convert to upper case
        For i = 0 To lines.Length - 1
            lines(i) = lines(i).ToUpper
        Next
        'Remove comments
        Dim filteredLines = New List(Of LineAndNumber)
        For i = 0 To lines.Length - 1
            ' The test runs after space removal, so "  ** note" also counts as a comment. Empty
            ' lines are kept.
            If lines(i).StartsWith("**") Then Continue For
            filteredLines.Add(New LineAndNumber(i + 1, lines(i)))
        Next
        Return filteredLines
    End Function
    ''' <summary>
    ''' Both formats use the current culture's decimal separator. "E12" always writes a mantissa
    ''' with 12 decimals, e.g. 1 gives "1.000000000000E+000", while "G13" gives "1" for 1 and "0.5"
    ''' for 0.5.
    ''' </summary>
    Public Shared Function NumStr(value As Double, Optional forceDecimalPoint As Boolean = False) As String
        If forceDecimalPoint Then
            Return value.ToString("E12")
        Else
            Return value.ToString("G13") 'G forces the use of decimal notation when exponent smaller than number of digits.
        End If
    End Function


    ''' <summary>
    ''' Holds the blocks in file order, filled either by the reading constructor or through
    ''' AddBlock.
    ''' </summary>
    Dim Blocks As List(Of IInpBlock)
    '======================================================
    'Read from file
    '======================================================
    Sub New(fileName As String, Optional previousFullPaths As List(Of String) = Nothing)
        SourceFileName = fileName

        Dim headerBlockDirectory As String
        ' Only the top-level read creates this list, seeded with its own upper-cased full path.
        ' The same list is handed to every include block created below.
        If previousFullPaths Is Nothing Then
            previousFullPaths = New List(Of String)
            Dim fi As New FileInfo(fileName)
            previousFullPaths.Add(fi.FullName.ToUpper)
        End If
        '--Read all file's lines--------------
        Dim lines = ReadFileLines(fileName)
        '--Make one line per command----
        Dim fileLines = New List(Of LineAndNumber)
        Dim cline = New LineAndNumber(0, "")
        Dim first As Boolean = True
        For Each line In lines
            ' A line is appended only when the pending line is a keyword line ending in a comma
            ' and the new line is not a keyword. For example, "*NODE," followed by "NSET=A"
            ' becomes "*NODE,NSET=A" under the first line's number. Data lines ending in a comma
            ' are never joined.
            If cline.Text.EndsWith(",") AndAlso Not line.Text.StartsWith("*") AndAlso cline.Text.StartsWith("*") Then
                cline.Text &= line.Text
            Else
                ' The first flag keeps the (0, "") placeholder out of the list.
                If Not first Then fileLines.Add(cline)
                cline = line
            End If
            first = False
        Next
        ' Flushes the last pending line. An empty file yields just the placeholder, which the
        ' block loop skips because it lacks "*".
        fileLines.Add(cline)

        '--Read blocks----------
        Dim rawBlocks = New List(Of InpRawBlock)
        ' i advances here only past non-keyword lines, so the InpRawBlock constructor must move i
        ' past the lines it takes, or the loop never ends. Lines before the first keyword are
        ' skipped.
        Dim i = 0
        While i < fileLines.Count
            If fileLines(i).Text.StartsWith("*") Then
                rawBlocks.Add(New InpRawBlock(fileLines, i))
            Else
                i += 1
            End If
        End While

        '--Create blocks--
        headerBlockDirectory = System.IO.Path.GetDirectoryName(fileName)
        ' Keys have their spaces removed to match the stripped file text. Dictionary.Add throws on
        ' a repeated key, so every registered keyword must be distinct.
        Dim blockCreators As New Dictionary(Of String, BlockCreator)
        blockCreators.Add(InpBlockPhysicalConstants.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockPhysicalConstants(rawBlock))
        ' Node and element blocks also receive this file's directory.
        blockCreators.Add(InpBlockNode.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockNode(rawBlock, headerBlockDirectory))
        blockCreators.Add(InpBlockNgen.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockNgen(rawBlock))
        blockCreators.Add(InpBlockNcopy.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockNcopy(rawBlock))
        blockCreators.Add(InpBlockNfill.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockNfill(rawBlock))
        blockCreators.Add(InpBlockNset.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockNset(rawBlock))
        blockCreators.Add(InpBlockElement.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockElement(rawBlock, headerBlockDirectory))
        blockCreators.Add(InpBlockElgen.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockElgen(rawBlock))
        blockCreators.Add(InpBlockElset.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockElset(rawBlock))
        blockCreators.Add(InpBlockSurface.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockSurface(rawBlock))
        ' The include block gets the directory and the shared path list, so nested reads extend
        ' the same list.
        blockCreators.Add(InpBlockInclude.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockInclude(rawBlock, headerBlockDirectory, previousFullPaths))
        blockCreators.Add(InpBlockMaterial.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockMaterial(rawBlock))
        blockCreators.Add(InpBlockElastic.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockElastic(rawBlock))
        blockCreators.Add(InpBlockDensity.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockDensity(rawBlock))
        blockCreators.Add(InpBlockConductivity.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockConductivity(rawBlock))
        blockCreators.Add(InpBlockSpecificHeat.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockSpecificHeat(rawBlock))
        blockCreators.Add(InpBlockSolidSection.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockSolidSection(rawBlock))
        blockCreators.Add(InpBlockShellSection.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockShellSection(rawBlock))
        blockCreators.Add(InpBlockMembraneSection.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockMembraneSection(rawBlock))
        blockCreators.Add(InpBlockBeamSection.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockBeamSection(rawBlock))
        blockCreators.Add(InpBlockBeamGeneralSection.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockBeamGeneralSection(rawBlock))
        blockCreators.Add(InpBlockSpring.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockSpring(rawBlock))
        blockCreators.Add(InpBlockDashpot.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockDashpot(rawBlock))
        blockCreators.Add(InpBlockOrientation.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockOrientation(rawBlock))
        blockCreators.Add(InpBlockStep.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockStep(rawBlock))
        blockCreators.Add(InpBlockEndStep.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockEndStep())
        blockCreators.Add(InpBlockFrequency.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockFrequency(rawBlock))
        blockCreators.Add(InpBlockStatic.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockStatic(rawBlock))
        blockCreators.Add(InpBlockDynamic.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockDynamic(rawBlock))
        blockCreators.Add(InpBlockHeatTransfer.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockHeatTransfer(rawBlock))
        blockCreators.Add(InpBlockBoundary.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockBoundary(rawBlock))
        blockCreators.Add(InpBlockTransform.KeyWord.Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockTransform(rawBlock))

        ' One class is registered under two keywords, and the flag passed to it picks the variant.
        ' The three InpBlockDload entries below work the same way.
        blockCreators.Add(InpBlockCloadCflux.KeyWord(tf:=False).Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockCloadCflux(rawBlock, tf:=False))
        blockCreators.Add(InpBlockCloadCflux.KeyWord(tf:=True).Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockCloadCflux(rawBlock, tf:=True))
        blockCreators.Add(InpBlockDload.KeyWord(InpBlockDload.FaceLoadKeyword.Dload).Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockDload(rawBlock, InpBlockDload.FaceLoadKeyword.Dload))
        blockCreators.Add(InpBlockDload.KeyWord(InpBlockDload.FaceLoadKeyword.Film).Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockDload(rawBlock, InpBlockDload.FaceLoadKeyword.Film))
        blockCreators.Add(InpBlockDload.KeyWord(InpBlockDload.FaceLoadKeyword.Radiate).Replace(" ", ""), Function(rawBlock As InpRawBlock) New InpBlockDload(rawBlock, InpBlockDload.FaceLoadKeyword.Radiate))

        Blocks = New List(Of IInpBlock)
        For Each rawBlock In rawBlocks
            Dim block As IInpBlock
            ' A constructor that throws becomes an InpBlockFailError, so one bad block does not
            ' stop the read. Keywords not in the table become InpBlockUnrecognized, and file order
            ' is kept either way.
            Try
                If blockCreators.ContainsKey(rawBlock.Keyword) Then
                    block = blockCreators(rawBlock.Keyword)(rawBlock)
                Else
                    block = New InpBlockUnrecognized(rawBlock)
                End If
                Blocks.Add(block)
            Catch ex As Exception
                Blocks.Add(New InpBlockFailError(rawBlock))
            End Try
        Next
    End Sub
    Private Delegate Function BlockCreator(rawBlock As InpRawBlock) As IInpBlock

    Public Function ToModel(model As ModelData) As Boolean

        '---Include---
        Dim initialBlocks As New List(Of IInpBlock)
        ' Each include block is replaced in place by its IncludedBlocks, so their order is kept.
        ' This pass does not look inside that included list.
        For Each b In Blocks
            Dim blockAsInclude = TryCast(b, InpBlockInclude)
            If blockAsInclude IsNot Nothing Then
                initialBlocks.AddRange(blockAsInclude.IncludedBlocks)
            Else
                initialBlocks.Add(b)
            End If
        Next
        '--Convert inp model to layi
        Dim inpModel As New InpModel
        Dim i = 0
        While i < initialBlocks.Count
            ' Each block receives the whole list and its own index, so it can use the blocks
            ' around it. The order of blocks therefore matters.
            initialBlocks(i).AddToInpModel(inpModel, initialBlocks, i)
            i += 1
        End While
        Dim errors As New List(Of String)
        inpModel.ToModel(errors, model)

        Dim reportErrors = New List(Of String)
        ' Block parse errors come first, then conversion errors, under a header line and a blank
        ' line. With no errors an empty list is passed.
        If Not CommonUtilities.EnumerableEmpty(Me.ErrorMessages()) Or errors.Count > 0 Then
            reportErrors.Add("Errors reading file " & SourceFileName)
            reportErrors.Add("")
            reportErrors.AddRange(Me.ErrorMessages())
            reportErrors.AddRange(errors)
        End If
        model.SetFileImportErrorList(reportErrors)

        ' Returns True even when errors occurred; errors reach the caller only through the model's
        ' error list.
        Return True
    End Function

    '======================================================
    'Write from model
    '======================================================
    Sub New(omitKeywords As Dictionary(Of String, Integer), setParameters As Dictionary(Of String, Dictionary(Of String, String)), omitParameters As Dictionary(Of String, List(Of String)))
        Blocks = New List(Of IInpBlock)
        ' These replace the field initializers below and must not be Nothing, since AddBlock and
        ' GenerateInpFile use them directly.
        Me.KeywordsToOmit = omitKeywords
        Me.ParametersToSet = setParameters
        Me.ParametersToOmit = omitParameters
    End Sub
    Dim KeywordsToOmit As New Dictionary(Of String, Integer)
    Dim ParametersToSet As New Dictionary(Of String, Dictionary(Of String, String))
    Dim ParametersToOmit As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Set only by the reading constructor and used in the error header.
    ''' </summary>
    Dim SourceFileName As String
    ''' <summary>
    ''' Each block fills a fresh raw block under its own keyword, and then that keyword's rules are
    ''' applied. Deletions run before settings, so a parameter named in both lists ends up set to
    ''' the given value.
    ''' </summary>
    Public Function GenerateInpFile() As List(Of String)
        Dim fileLines = New List(Of String)
        For Each b In Blocks
            Dim tmp = New InpRawBlock
            tmp.Keyword = b.Keyword
            b.FillRawBlock(tmp)
            Dim omit As List(Of String)
            If ParametersToOmit.TryGetValue(tmp.Keyword, omit) Then
                For Each p In omit
                    tmp.DeleteParameter(p)
                Next
            End If
            Dim [set] As Dictionary(Of String, String)
            If ParametersToSet.TryGetValue(tmp.Keyword, [set]) Then
                For Each k In [set].Keys
                    tmp(k) = [set](k)
                Next
            End If
            ' Yields one string per block, which may span several lines.
            fileLines.Add(tmp.ToFileString)
        Next
        Return fileLines
    End Function
    Public Sub WriteInpFile(fileName As String)
        '--Write--------------------------------------------------------------
        Dim fileLines = GenerateInpFile()
        Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
        ' UTF8Encoding(False) writes no byte-order mark.
        Using sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(fileName, append:=False, encoding:=utf8WithoutBom)
            For Each line In fileLines
                ' Write adds no line break, so each block string must carry its own line endings.
                sw.Write(line)
            Next
        End Using
    End Sub

    '======================================================
    'Utilities
    '======================================================
    Public Function ErrorMessages() As IEnumerable(Of String)
        Dim messages = New List(Of String)
        For Each b In Blocks
            For Each msg In b.ErrorMessages
                messages.Add(MessageHeader(b) & vbTab & msg)
            Next
        Next
        Return messages
    End Function
    Public Function GetBlocks() As IEnumerable(Of IInpBlock)
        ' Returns the internal list itself, not a copy.
        Return Blocks
    End Function
    Public Sub AddBlock(newBlock As IInpBlock)
        ' Keywords are matched exactly against the dictionary keys, and omitted blocks are dropped
        ' without notice.
        If KeywordsToOmit.ContainsKey(newBlock.Keyword) Then Exit Sub
        Blocks.Add(newBlock)
    End Sub
    Public Sub AddBlocks(newBlocks As IEnumerable(Of IInpBlock))
        For Each block In newBlocks
            AddBlock(block)
        Next
    End Sub
    Public Shared Function MessageHeader(block As IInpBlock) As String
        Return "*" & block.Keyword & " line " & CStr(block.LineNumber) & ": "
    End Function
End Class
