''' <summary>
''' Builds one fixed-column bulk-data card from a name and a growing list of typed fields, and
''' renders it as text. Each field number has a FieldTypes entry saying which of the three value
''' lists holds it. The Add methods append at Count + 1 and reserve the slots ending in 0 and 1 of
''' each group of ten for continuation markers. Complete formats every field through
''' ConvertToStrings and uses the 8-character layout when all of them fit, otherwise the
''' 16-character layout with '*' markers.
''' </summary>
Public Class BdfEntry
  Private FieldTypes As New IndexedList(Of FieldType)
  Private CharacterFields As New IndexedList(Of String)
  Private IntegerFields As New IndexedList(Of Integer)
  Private RealFields As New IndexedList(Of Double)


  Public Sub New(name As String)
    ' Slot 0 is a placeholder, so Count, taken as FieldTypes.Count - 1, equals the highest field
    ' number; the name is field 1.
    FieldTypes(0) = FieldType.BdfCharacter
    ' The limit is seven, not eight, because the wide layout writes the name plus '*' into one
    ' 8-character column.
    If name.Length > 7 Then Throw New Exception("E067532")
    Me.CharacterField(1) = name
  End Sub

  Private ReadOnly Property Count As Integer
    Get
      Return FieldTypes.Count - 1
    End Get
  End Property

  Public ReadOnly Property EntryName As String
    Get
      Return CharacterFields(1)
    End Get
  End Property

  Default Public WriteOnly Property CharacterField(fieldNumber As Integer) As String
    Set(value As String)
      If value.Length > 8 Then Throw New Exception("E902722")
      FieldTypes(fieldNumber) = FieldType.BdfCharacter
      CharacterFields(fieldNumber) = value
    End Set
  End Property

  Public WriteOnly Property IntegerField(fieldNumber As Integer) As Integer
    Set(value As Integer)
      FieldTypes(fieldNumber) = FieldType.BdfInteger
      IntegerFields(fieldNumber) = value
    End Set
  End Property

  Public WriteOnly Property RealField(fieldNumber As Integer) As Double
    Set(value As Double)
      FieldTypes(fieldNumber) = FieldType.BdfReal
      RealFields(fieldNumber) = value
    End Set
  End Property

  Public Sub AddCharacterField(value As String)
    ' Complete writes the line-end and continuation markers at field numbers ending in 0 and 1, so
    ' when Count ends in 9 two blank fields go in first. With Count = 9 the blanks take 10 and 11
    ' and the value lands in 12.
    If Count Mod 10 = 9 Then
      Me.CharacterField(Count + 1) = ""
      Me.CharacterField(Count + 1) = ""
    End If
    Me.CharacterField(Count + 1) = value
  End Sub

  Public Sub AddIntegerField(value As Integer)
    If Count Mod 10 = 9 Then
      Me.CharacterField(Count + 1) = ""
      Me.CharacterField(Count + 1) = ""
    End If
    Me.IntegerField(Count + 1) = value
  End Sub

  Public Sub AddRealField(value As Double)
    If Count Mod 10 = 9 Then
      Me.CharacterField(Count + 1) = ""
      Me.CharacterField(Count + 1) = ""
    End If
    Me.RealField(Count + 1) = value
  End Sub

  Public Function Complete() As String
    ' Reals are formatted at the 16-character width even here. 1.5 gives ' 1.5+0' and still fits 8
    ' columns, while 1.23456789 gives ' 1.23456789+0' (13 characters) and switches the whole card
    ' to the wide layout.
    Dim smallStrings As String() = Me.ConvertToStrings(False)
    Dim positionalFormat As Boolean = True

    For Each s In smallStrings
      If s.Length > 8 Then
        positionalFormat = False
      End If
    Next

    Dim builder As New System.Text.StringBuilder
    If positionalFormat Then
      'Positional format.
      builder.Append(CharacterFields(1).PadRight(8))

      ' Each line holds the name or a '+' label, then fields 2 to 9 of its group at 8 characters
      ' each, then a closing '+'.
      For i As Integer = 2 To Count
        Select Case i Mod 10
          Case 1
            builder.Append("+       ")
          Case 2 To 9
            builder.Append(smallStrings(i).PadLeft(8))
          Case 0
            builder.Append("+" & vbCrLf)
        End Select
      Next
    Else
      builder.Append((CharacterFields(1) & "*").PadRight(8))
      For i As Integer = 2 To Count
        Select Case i Mod 10
          Case 1
            builder.Append("*       ")
          Case 2 To 9
            builder.Append(smallStrings(i).PadLeft(16))
            ' A wide line fits only four 16-character fields, so the fourth field of each group (i
            ' Mod 10 = 5) closes the line with '*' and opens a new '*' line.
            If i Mod 10 = 5 Then builder.Append("*" & vbCrLf & "*       ")
          Case 0
            builder.Append("*" & vbCrLf)
        End Select
      Next
      ' When the last field comes before that break, blanks fill the slots up to 5 and the break
      ' is written; with Count = 3 two blank columns follow fields 2 and 3.
      If Count Mod 10 < 5 Then
        For i As Integer = Count Mod 10 + 1 To 5
          builder.Append("".PadLeft(16))
        Next
        builder.Append("*" & vbCrLf & "*")
      End If
    End If

    builder.Append(vbCrLf)
    Return builder.ToString
  End Function

  Private Function ConvertToStrings(smallField As Boolean) As String()
    'Returns 1-based array of strings with empty string at zeroth index.
    Dim result(Me.Count) As String
    result(0) = ""
    For i As Integer = 1 To Count
      Select Case FieldTypes(i)
        Case FieldType.BdfCharacter
          result(i) = If(CharacterFields(i), "")
        Case FieldType.BdfInteger
          result(i) = IntegerFields(i).ToString("D")
        Case FieldType.BdfReal
          Dim value As Double = RealFields(i)

          Dim fieldWidth As Integer
          If smallField Then
            fieldWidth = 8
          Else
            fieldWidth = 16
          End If

          ' A one-digit exponent is tried first. A result two characters too long means a
          ' two-digit exponent, so one decimal is dropped, and a three-digit exponent drops
          ' another. Removing 'E' then keeps the text within fieldWidth: 1234.0 at width 8 gives '
          ' 1.234E+3', then ' 1.234+3'.
          Dim format As String = New String("#"c, fieldWidth - 6)
          Dim result1 As String = value.ToString(" 0.0" & format & "E+0;-0.0" & format & "E+0")
          Dim format2 As String = New String("#"c, fieldWidth - 7)
          If result1.Length = fieldWidth + 2 Then
            result1 = value.ToString(" 0.0" & format2 & "E+00;-0.0" & format2 & "E+00")
          End If
          If result1.Length >= fieldWidth + 2 Then
            Dim format3 As String = New String("#"c, fieldWidth - 8)
            result1 = value.ToString(" 0.0" & format3 & "E+000;-0.0" & format3 & "E+000")
          End If
          result1 = result1.Replace("E", "")
          result(i) = result1
      End Select
    Next
    Return result
  End Function

  Private Enum FieldType
    BdfCharacter
    BdfInteger
    BdfReal
  End Enum

End Class
