' Keeps a free-text comment as a selection property. The text is read from an XML node's value,
' written back as the text of a "comment" element, edited in a text editor dialog, and shown in
' the manager tree as a short preview of its first line. For export, GenerateAllComments collects
' the model's unsuppressed comments. GenerateForExport word-wraps each comment's text with
' WordWrap and puts the prefix in front of every resulting line.
Imports SlimDX
Imports CodersLab.Windows.Controls
Imports System.Xml.XPath
Imports System.Xml
Imports System.Windows.Forms
Friend Class spComment
  Inherits SelectionPropertyBase0

#Region "Members"
  Private _Content As String = ""
#End Region

#Region "Class Methods"
  Public Sub New(configurations As IConfigurationCollection)
    MyBase.New(configurations)
  End Sub
  Public Sub New(ByVal xpiter As XPathNodeIterator, configurations As IConfigurationCollection)
    MyBase.New(configurations)
    ' The node's whole text value becomes the content, which is the same text that WriteLimlFile
    ' writes inside the element.
    _Content = xpiter.Current.Value
  End Sub
#End Region

#Region "Properities"
  Public Shared ReadOnly Property TypeName() As String
    Get
      Return "comment"
    End Get
  End Property
  Public Shared ReadOnly Property DefaultNameShared As String
    Get
      Return "comment"
    End Get
  End Property
  Public Overrides ReadOnly Property DefaultName() As String
    Get
      Return DefaultNameShared
    End Get
  End Property
#End Region

#Region "Interfaces"
  Public Overrides Sub WriteLimlFile(Writer As System.Xml.XmlWriter)
    Writer.WriteStartElement(TypeName)
    WriteLimlFileCommon(Writer)

    ' The text comes after WriteLimlFileCommon, because XmlWriter accepts no attributes once
    ' element content has been written.
    Writer.WriteString(_Content)

    Writer.WriteEndElement()
  End Sub
  Public Overrides Sub ChangeUnits(newSystem As UnitSystem, convertValues As Boolean)
    'no measures
  End Sub
  Public Overrides Sub UpdateUnitSystem(system As UnitSystem)
    'No units
  End Sub
  Protected Overrides Sub InstantiateValues()
    ' no values
  End Sub
  Public Overrides Function DeepCopyDerivedOnce() As SelectionPropertyBase0
    ' Only the text is copied, and the copy is given Nothing for configurations.
    Dim newSp As New spComment(Nothing)
    newSp._Content = _Content
    Return newSp
  End Function
  Public Overrides Function EditUI(allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, maxNodeId As Integer, solver As SolverType, analysisType As AnalysisTypeType, ic As Boolean) As Boolean
    Dim frm As New frmTextEditor
    frm.SetupForm(DefaultName, Nothing, _Content, Nothing, False)
    If CommonCode.UIState.ShowForm(frm, True) = DialogResult.OK Then
      ' The edited text passes through XmlSafeText before it is stored. The ViewChanges.Manager
      ' flag raised here is cleared again by ManagerTreeNode.
      _Content = CommonUtilities.XmlSafeText(frm.txtText.Text)
      ViewChanges.Manager = True
      Return True
    End If
    Return False
  End Function
  Public Overrides Function IsUnique() As Boolean
    Return False
  End Function
  Public Overrides Function ManagerTreeNode(container As SelectionPropertyCollection, allowTimeDependence As Boolean, namedSelections As NamedSelectionCollection, model As ModelData) As TreeNode
    Dim preview As String = _Content.Trim
    Dim firstLine As String
    Dim newlineIndex As Integer = -1
    ' A carriage return is looked for first, and a line feed only when there is none. This way a
    ' CRLF break cuts at the CR, and a lone LF still ends the first line.
    If newlineIndex = -1 Then
      newlineIndex = preview.IndexOf(vbCr)
    End If
    If newlineIndex = -1 Then
      newlineIndex = preview.IndexOf(vbLf)
    End If
    If newlineIndex = -1 Then
      firstLine = preview
    Else
      firstLine = preview.Substring(0, newlineIndex)
    End If
    ' The label shows at most 20 characters of the first line and gets "..." whenever the trimmed
    ' text is longer than that. For example, "Load case A" followed by CRLF and more text shows
    ' all 11 characters and becomes "Load case A...". Empty content gives an empty label.
    Dim firstNCharacters = Math.Min(20, firstLine.Length)
    Dim text As String = firstLine.Substring(0, firstNCharacters)
    If (firstNCharacters < preview.Length) Then
      text &= "..."
    End If
    Dim thisNode As New ManagerCustomTreeNode(text, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections, model), 99)
    SelectionPropertyHelper.ShowSuppressState(thisNode, SuppressedSomehow(container))
    ViewChanges.Manager = False
    Return thisNode
  End Function
  Public Overrides Function NamedSelections() As System.Collections.Generic.List(Of INamedSelection)
    Return New List(Of INamedSelection)
  End Function
  Public Overrides Function ComponentsByName() As LoadComponentsByName
    Return New LoadComponentsByName
  End Function
#End Region

#Region "Other"
  ''' <summary>
  ''' Each line is broken at the last space before lineLength characters, and that space is dropped.
  ''' A line with no space is cut at exactly lineLength characters. Existing LF breaks are kept and
  ''' restart the count. With lineLength 5, "aaa bbb" becomes "aaa" and "bbb"; with lineLength 3,
  ''' "abcdefg" becomes "abc", "def" and "g".
  ''' </summary>
  Private Shared Function WordWrap(text As String, lineLength As Integer) As String
    Dim builder As New System.Text.StringBuilder

    Dim i As Integer = 0
    Dim start As Integer = i
    While (i < text.Length())
      'handle a line that existed with or without wordwrapping
      If (text(i) = vbLf) Then
        ' The slice keeps its LF, so the original break survives as is.
        builder.Append(text.Substring(start, i - start + 1))
        start = i + 1
      End If

      'handle the creation of a new wordwrapped line
      If (i - start = lineLength) Then
        ' lineLength chars - time to wordwrap

        'scan for previous space character
        Do While (text(i) <> " "c)
          'if we found a space, we want the i here
          'to add the string we found the space
          'if not, we want i reset because we're 
          'going to forcibly break the string
          i = i - 1
          If (i = start) Then
            Exit Do
          End If
        Loop
        If (i = start) Then
          'we didn't find a space and i was reset to Start
          'we will forcibly break the word prematurely.
          i = start + lineLength
          builder.Append(text.Substring(start, i - start))
        Else
          'we found a space!
          builder.Append(text.Substring(start, i - start))
          ' Stepping past the space leaves it out of both lines.
          i = i + 1
        End If
        'add the line, post-whitespace adjust
        builder.Append(vbLf)
        'lastly, adjust start for the next line
        start = i
      End If
      i = i + 1

    End While

    'add the last piece, either of of the string
    'or the remainder after the last whitespace
    builder.Append(text.Substring(start, i - start))

    Return builder.ToString
  End Function

  Public Function GenerateForExport(linePrefix As String, maxLineLength As Integer) As String
    ' CRLF is folded to LF so that each break splits once. The wrap width is reduced by the prefix
    ' length so the prefix plus the text fits in maxLineLength. For example, prefix "$ " with
    ' maxLineLength 10 wraps at 8, so "aaa bbb ccc" becomes "$ aaa bbb" and "$ ccc".
    Dim splitted As String() = WordWrap(_Content.Replace(vbCrLf, vbLf), maxLineLength - linePrefix.Length).Split({vbLf}, StringSplitOptions.None)
    ' Empty content splits into one empty string. Dropping it makes the result empty instead of a
    ' lone prefix, and GenerateAllComments then skips it.
    If splitted.Length = 1 AndAlso String.IsNullOrEmpty(splitted(0)) Then
      splitted = New String() {}
    End If
    Dim output As New System.Text.StringBuilder
    If splitted.Length <> 1 OrElse Not String.IsNullOrEmpty(splitted(0)) Then
      Dim firstLine As Boolean = True
      For Each line As String In splitted
        If Not firstLine Then
          output.Append(vbLf)
        End If
        output.Append(linePrefix & line)
        firstLine = False
      Next
    End If
    ' Lines are joined with LF while being built, then all are converted to the platform newline
    ' at once.
    output.Replace(vbLf, vbNewLine)
    Return output.ToString
  End Function

  Public Shared Function GenerateAllComments(model As ModelData, prefix As String, maxLineLength As Integer) As String
    Dim builder As New System.Text.StringBuilder
    ' Comments are exported in collection order, and each block is ended by AppendLine.
    For Each c As spComment In model.SelectionProperties.UnsuppressedItems(Of spComment)()
      Dim same As String = c.GenerateForExport(prefix, maxLineLength)
      If Not String.IsNullOrEmpty(same) Then
        builder.AppendLine(same)
      End If
    Next
    Return builder.ToString
  End Function
#End Region

End Class
