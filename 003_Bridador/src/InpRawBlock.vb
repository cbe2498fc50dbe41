' Reads one keyword block of a comma-separated input file and writes it back as text. A block is a
' header line starting with '*' that holds the keyword and its NAME=value parameters, followed by
' data lines up to the next '*' line. The constructor moves a line index that the caller shares,
' so the caller can read blocks one after another. Parameter names are stored upper-case, and the
' indexer and DeleteParameter upper-case the name they are given. InpBlockUnrecognized keeps only
' the keyword and line number of an unsupported block and reports one error.
Imports System.Text

Friend Class InpRawBlock

    Public Keyword As String
    Public Parameters As New Dictionary(Of String, String)
    Public Data As New List(Of String())
    Dim FirstLineNo As Integer
    Private AnyText As String

    ''' <summary>
    ''' currentLineNo must point at a header line. On return it points at the next '*' line, or at
    ''' fileLines.Count, which is where the caller reads the next block from.
    ''' </summary>
    Public Sub New(ByVal fileLines As IList(Of LineAndNumber), ByRef currentLineNo As Integer)
        Me.New()
        FirstLineNo = fileLines(currentLineNo).LineNo
        Dim linebits() As String = fileLines(currentLineNo).Text.Split(","c)
        ' Trim("*"c) strips asterisks at both ends, so "*NODE" becomes "NODE", but it leaves
        ' spaces in place.
        Keyword = linebits(0).Trim("*"c)
        For paramIndex As Integer = 1 To linebits.Length - 1
            ' "TYPE=S4" gives the key TYPE with the value "S4". A bit with no '=', or with two or
            ' more, such as "A=B=C", is stored with an empty value. Values are not trimmed.
            Dim parambits() As String = linebits(paramIndex).Split("="c)
            If parambits.Length = 2 Then
                ' Keys are trimmed and upper-cased, matching the name the indexer looks up.
                Parameters(parambits(0).Trim.ToUpper) = parambits(1)
            Else
                Parameters(parambits(0).Trim.ToUpper) = ""
            End If
        Next
        currentLineNo += 1
        ' Empty lines are skipped, and any line starting with '*' ends the block.
        Do While currentLineNo < fileLines.Count AndAlso Not fileLines(currentLineNo).Text.StartsWith("*")
            If fileLines(currentLineNo).Text.Length > 0 Then
                Dim dataLine As String() = fileLines(currentLineNo).Text.Split(","c)
                Data.Add(dataLine)
            End If
            currentLineNo += 1
        Loop
    End Sub

    Public Sub New()
    End Sub

    Public ReadOnly Property DataCount() As Integer
        Get
            Return Data.Count
        End Get
    End Property

    Public Sub AddDataLine(ByVal values As IList(Of String))
        Data.Add(values.ToArray)
    End Sub

    Public Sub AddDataLine(ByVal ParamArray values() As String)
        Data.Add(values)
    End Sub

    ''' <summary>
    ''' A non-empty AnyText replaces the whole generated output of ToFileString.
    ''' </summary>
    Public Sub SetAnyText(ByVal newText As String)
        AnyText = newText
    End Sub

    Public Function ToFileString() As String

        If String.IsNullOrEmpty(AnyText) Then

            Dim sb As New StringBuilder
            sb.Append("*" & Keyword)
            ' A parameter with an empty value is written as a bare name, which the constructor
            ' reads back as an empty value.
            For Each name As String In Parameters.Keys
                sb.Append("," & name)
                If Parameters(name) <> "" Then
                    sb.Append("=" & Parameters(name))
                End If
            Next
            sb.Append(vbCrLf)
            For Each dataLine() As String In Data
                For valueIndex As Integer = 0 To dataLine.Length - 1
                    If valueIndex > 0 Then
                        sb.Append(",")
                    End If
                    ' After every sixteenth value a line break follows the comma. Twenty values
                    ' become one line of sixteen ending in ",", then a line of four.
                    If valueIndex Mod 16 = 0 And valueIndex > 0 Then
                        sb.Append(vbCrLf)
                    End If
                    sb.Append(dataLine(valueIndex))
                Next
                sb.Append(vbCrLf)
            Next

            Return sb.ToString

        Else

            Return AnyText

        End If

    End Function


    ''' <summary>
    ''' A missing name reads as "" rather than Nothing. Setting a name adds it or overwrites it.
    ''' </summary>
    Default Public Property ParameterValue(ByVal name As String) As String
        Get
            Dim result As String = Nothing
            Parameters.TryGetValue(name.ToUpper, result)
            If result Is Nothing Then
                result = ""
            End If
            Return result
        End Get
        Set(ByVal value As String)
            Parameters(name.ToUpper) = value
        End Set
    End Property

    Public Sub DeleteParameter(ByVal name As String)
        If name IsNot Nothing Then
            Parameters.Remove(name.ToUpper)
        End If
    End Sub

    Public Sub CompleteParameterNames(ByVal ParamArray fullNames() As String)
        CompleteParameterNames(CType(fullNames, IList(Of String)))
    End Sub

    ''' <summary>
    ''' Each key is kept under the single full name it prefixes. If several full names match, the
    ''' key is kept only when it equals one of them; otherwise it is dropped. With
    ''' {"ELSET","ELEMENT"}, "ELS" becomes "ELSET", while "EL" is dropped. StartsWith is
    ''' case-sensitive, so full names must be upper-case to match.
    ''' </summary>
    Public Sub CompleteParameterNames(ByVal fullNames As IList(Of String))
        Dim completedParameters As New Dictionary(Of String, String)
        For Each abbrev As String In Parameters.Keys
            Dim matchCount As Integer = 0
            Dim matchName As String
            For Each thisName As String In fullNames
                If thisName.StartsWith(abbrev) Then
                    matchCount += 1
                    matchName = thisName
                End If
            Next
            If matchCount = 1 Then
                completedParameters(matchName) = Parameters(abbrev)
            ElseIf matchCount >= 2 AndAlso fullNames.Contains(abbrev) Then
                completedParameters(abbrev) = Parameters(abbrev)
            End If
        Next
        ' A new dictionary replaces the old one, and a later key that resolves to the same full
        ' name overwrites an earlier one.
        Me.Parameters = completedParameters
    End Sub

    Public Function LineNumber() As Integer
        Return FirstLineNo
    End Function

End Class


''' <summary>
''' Stands in for a block with an unsupported keyword. Adding it to the model and filling a raw
''' block from it both do nothing.
''' </summary>
Class InpBlockUnrecognized
    Implements IInpBlock

    Dim Keyword As String
    Dim _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property


    Public Sub New(ByVal rawBlock As InpRawBlock)
        Me._LineNumber = rawBlock.LineNumber
        Me.Keyword = rawBlock.Keyword
    End Sub

    Public Sub AddToInpModel(ByVal model As InpModel, ByVal blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
    End Sub

    Public Function ErrorMessages() As System.Collections.Generic.IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return {"Keyword is not supported."}
    End Function

    Private ReadOnly Property InpBlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return Me.Keyword
        End Get
    End Property

    Public Sub FillRawBlock(ByVal rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
    End Sub

End Class
