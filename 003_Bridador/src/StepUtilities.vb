' Reads a STEP exchange file into a StepFile object and writes one back out. StepParser is a
' recursive-descent parser in which each grammar rule is a method. Each rule tests the
' one-character lookahead Symbol and consumes input through SingleCharacter and MoveNext. It
' returns Nothing or False when its opening character is absent, and raises FatalError when what
' follows is malformed. All rules share FileText, Position, Symbol and PreviousSymbol, so they
' must run in grammar order, and scanners read PreviousSymbol right after each successful match.
' Header and reference sections are kept as raw text and anchors are only checked, while data
' sections become entity instances that StepWriter later reassembles with the stored text.
Imports System.IO
Imports Bridador.CommonUtilities

Friend Class StepParser
    ''' <summary>
    ''' Holds the file text with every control character removed, so line breaks and tabs never
    ''' reach the grammar and Position indexes this filtered string rather than the original file.
    ''' </summary>
    Dim FileText As String
    ''' <summary>
    ''' Index of Symbol in FileText; it starts at -1 so that the first MoveNext loads character 0.
    ''' </summary>
    Dim Position As Integer
    ''' <summary>
    ''' Character consumed by the most recent MoveNext; scanners such as UpperName and IntegerOrReal
    ''' append it right after a successful match to build the token text.
    ''' </summary>
    Dim PreviousSymbol As Char
    ''' <summary>
    ''' One-character lookahead that every rule tests before consuming anything.
    ''' </summary>
    Dim Symbol As Char
    Public Output As StepFile

    ' Parse the entire file and put it in Output.
    Public Sub New(fileName As String)
        ' The file is decoded as UTF-8; read errors and syntax errors both propagate out of the
        ' constructor.
        FileText = File.ReadAllText(fileName, System.Text.Encoding.UTF8)
        Parse()
    End Sub

    Private Sub Parse()
        Output = New StepFile

        'For Exchange Files, ignore all control characters.
        Dim sb As New System.Text.StringBuilder
        ' Control characters include CR, LF and tab, so a token split across two lines is joined,
        ' e.g. "12" CR LF "34" becomes "1234".
        For i As Integer = 0 To FileText.Length - 1
            Dim ch As Char = FileText(i)
            If Not Char.IsControl(ch) Then sb.Append(ch)
        Next
        FileText = sb.ToString

        ' Position -1 followed by one MoveNext puts character 0 in Symbol; an empty text raises an
        ' exception here because MoveNext cannot advance.
        Position = -1
        MoveNext()
        ExchangeFile()

        ' Set formal References.
        For Each i In Output.DataSections
            i.FindBackLinks()
        Next
    End Sub

    ''' <summary>
    ''' Sections come in a fixed order: the header is required, anchor and reference sections are
    ''' optional, and zero or more data sections follow.
    ''' </summary>
    Private Sub ExchangeFile()
        ExpectString(StepFile.MagicNumber)
        TokenSeparators()
        If Not HeaderSection() Then FatalError()
        TokenSeparators()
        AnchorSection()
        TokenSeparators()
        ReferenceSection()
        TokenSeparators()
        ' Data sections repeat until the next character is not 'D'.
        While DataSection()
            TokenSeparators()
        End While
        ' The end marker is matched except for its last character, which is only compared in
        ' Symbol: MoveNext raises an error whenever it steps past the final character, so
        ' consuming the file's last ';' would fail.
        ExpectString(StepFile.EndMarker.Substring(0, StepFile.EndMarker.Length - 1))
        If Symbol <> ";" Then FatalError()
    End Sub

    Private Function HeaderSection() As Boolean
        ' The 'H' alone decides whether a header is present; once it is seen, the rest of
        ' "HEADER;" is mandatory.
        If SingleCharacter("H") Then
            ExpectString("EADER;")
            ' Captured after "HEADER;" has been consumed, so the saved text excludes that keyword.
            Dim start As Integer = Position
            TokenSeparators()
            ' Each of the first three calls must return 1, so fewer than three header entities
            ' before ENDSEC is an error.
            If HeaderEntityOrEndSec() <> 1 Then FatalError()
            TokenSeparators()
            If HeaderEntityOrEndSec() <> 1 Then FatalError()
            TokenSeparators()
            If HeaderEntityOrEndSec() <> 1 Then FatalError()
            TokenSeparators()
            ' Further entities are read until ENDSEC makes the call return 2.
            Do
                Select Case HeaderEntityOrEndSec()
                    Case 2 : Exit Do
                    Case 0 : FatalError()
                    Case 1 : TokenSeparators()
                End Select
            Loop
            ' After "ENDSEC;" Position is just past its ';', so subtracting 7 drops the marker:
            ' with start 100 and Position 250, characters 100 to 242 are stored, separators and
            ' comments included.
            Output.HeaderSection = FileText.Substring(start, Position - start - "ENDSEC;".Length)
            Return True
        Else
            Return False
        End If
    End Function

    ' 0 indicates not found, 1 indicates found, 2 inicates header end.
    Private Function HeaderEntityOrEndSec() As Integer
        ' ENDSEC is an ordinary upper-case name to KeyWord, so the terminator is recognised only
        ' by comparing the returned text.
        Dim k As String = KeyWord()
        If k IsNot Nothing Then
            If k = "ENDSEC" Then
                ExpectCharacter(";"c)
                Return 2
            Else
                ' A header entity is KEYWORD(parameters); the parameters are checked but the
                ' parsed list is discarded.
                TokenSeparators()
                ExpectCharacter("("c)
                TokenSeparators()
                ParameterList()
                TokenSeparators()
                ExpectCharacter(")"c)
                TokenSeparators()
                ExpectCharacter(";"c)
                Return 1
            End If
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns an empty list when no parameter starts at the current character, which is how "()"
    ''' is accepted; after each comma a parameter is mandatory, so "(1,)" fails.
    ''' </summary>
    Private Function ParameterList() As StepFile.ParameterList
        Dim L As New StepFile.ParameterList
        Dim p As StepFile.IParameter
        p = Parameter()
        If p IsNot Nothing Then
            L.Parameters.Add(p)
            TokenSeparators()
            Do While SingleCharacter(",")
                TokenSeparators()
                p = Parameter()
                If p IsNot Nothing Then
                    L.Parameters.Add(p)
                    TokenSeparators()
                Else : FatalError()
                End If
            Loop
        End If
        Return L
    End Function

    Private Function Parameter() As StepFile.IParameter
        ' The typed form is tried first; no untyped form begins with an upper-case letter, '_' or
        ' '!', so this order hides no alternative.
        Dim param As StepFile.IParameter = TypedParameter()
        If param Is Nothing Then param = UntypedParameter()
        Return param
    End Function

    ''' <summary>
    ''' Parses KEYWORD(value) with exactly one inner parameter, e.g. IFCLABEL('x') becomes a
    ''' TypedParameter named IFCLABEL.
    ''' </summary>
    Private Function TypedParameter() As StepFile.IParameter
        Dim k As String
        k = KeyWord()
        If k IsNot Nothing Then
            TokenSeparators()
            ExpectCharacter("("c)
            TokenSeparators()
            Dim P As StepFile.IParameter = Parameter()
            If P Is Nothing Then FatalError()
            TokenSeparators()
            ExpectCharacter(")"c)
            Return New StepFile.TypedParameter(k, P)
        End If
        Return Nothing
    End Function

    Private Function UntypedParameter() As StepFile.IParameter
        Dim S As StepFile.IParameter
        ' Each alternative is tried only when the earlier ones returned Nothing. '$', '*',
        ' numbers, enumerations and binaries keep their source text, strings are stored decoded,
        ' '#' or '@' names become occurrence names, and nested lists become ParameterList.
        S = If(SingleCharacter("$"c), New StepFile.ParameterDumb("$"), Nothing)
        If S Is Nothing Then
            Dim x As String = IntegerOrReal()
            S = If(x IsNot Nothing, New StepFile.ParameterDumb(x), Nothing)
        End If
        If S Is Nothing Then
            Dim x As String = StringLiteral()
            S = If(x IsNot Nothing, New StepFile.ParameterString(x), Nothing)
        End If
        If S Is Nothing Then
            Dim x As String = RhsOccurrenceName()
            S = If(x IsNot Nothing, New StepFile.ParameterOccurrenceName(x), Nothing)
        End If
        If S Is Nothing Then
            Dim x As String = Enumeration()
            S = If(x IsNot Nothing, New StepFile.ParameterDumb(x), Nothing)
        End If
        If S Is Nothing Then
            Dim x As String = Binary()
            S = If(x IsNot Nothing, New StepFile.ParameterDumb(x), Nothing)
        End If
        If S Is Nothing Then
            S = List()
        End If
        If S Is Nothing Then
            S = If(SingleCharacter("*"c), New StepFile.ParameterDumb("*"), Nothing)
        End If
        Return S
    End Function

    Private Function List() As StepFile.ParameterList
        ' Same shape as ParameterList but wrapped in parentheses; "()" yields an empty list.
        If SingleCharacter("("c) Then
            Dim L As New StepFile.ParameterList
            TokenSeparators()
            Dim P As StepFile.IParameter
            P = Parameter()
            If P IsNot Nothing Then
                L.Parameters.Add(P)
                TokenSeparators()
                Do While SingleCharacter(",")
                    TokenSeparators()
                    P = Parameter()
                    If P IsNot Nothing Then
                        L.Parameters.Add(P)
                        TokenSeparators()
                    Else : FatalError()
                    End If
                Loop
            End If
            ExpectCharacter(")"c)
            Return L
        End If
        Return Nothing
    End Function

    Private Function AnchorSection() As Boolean
        ' Anchor content is checked for syntax but nothing is stored, so anchors do not appear in
        ' Output and StepWriter never writes them.
        If SingleCharacter("A") Then
            RareFeatureAlert("Anchor section.")
            ExpectString("NCHOR;")
            TokenSeparators()
            AnchorList()
            TokenSeparators()
            ExpectString("ENDSEC;")
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub AnchorList()
        Do While Anchor()
            TokenSeparators()
        Loop
    End Sub

    Private Function Anchor() As Boolean
        ' Parses <name> = item, then any number of {tag:item} pairs, then ';'.
        If AnchorName() Then
            TokenSeparators()
            ExpectCharacter("="c)
            TokenSeparators()
            If Not AnchorItem() Then FatalError()
            TokenSeparators()
            Do While AnchorTag()
                TokenSeparators()
            Loop
            ExpectCharacter(";"c)
            Return True
        End If
        Return False
    End Function

    Private Function AnchorItem() As Boolean
        ' Short-circuit chain: the first alternative that matches wins and later ones are not
        ' tried.
        Return SingleCharacter("$"c) OrElse IntegerOrReal() IsNot Nothing OrElse StringLiteral() IsNot Nothing OrElse RhsOccurrenceName() IsNot Nothing OrElse Enumeration() IsNot Nothing OrElse Binary() IsNot Nothing OrElse AnchorItemList() OrElse Resource()
    End Function

    Private Function AnchorItemList() As Boolean
        If SingleCharacter("("c) Then
            TokenSeparators()
            If AnchorItem() Then
                TokenSeparators()
                Do While SingleCharacter(",")
                    TokenSeparators()
                    If AnchorItem() Then
                        TokenSeparators()
                    Else : FatalError()
                    End If
                Loop
            End If
            ExpectCharacter(")"c)
            Return True
        End If
        Return False
    End Function

    Private Function AnchorTag() As Boolean
        ' Parses {name:item}; the tag name is validated but not captured.
        If SingleCharacter("{") Then
            TokenSeparators()
            If Not TagName() Then FatalError()
            TokenSeparators()
            ExpectCharacter(":")
            TokenSeparators()
            If Not AnchorItem() Then FatalError()
            TokenSeparators()
            ExpectCharacter("}")
            Return True
        Else
            Return False
        End If
    End Function

    Private Function ReferenceSection() As Boolean
        ' Taken before the 'R', so unlike the header the stored text keeps "REFERENCE;" and
        ' "ENDSEC;", which lets StepWriter append it unchanged.
        Dim start As Integer = Position
        If SingleCharacter("R") Then
            RareFeatureAlert("Reference section")
            ExpectString("EFERENCE;")
            TokenSeparators()
            ReferenceList()
            ExpectString("ENDSEC;")
            Output.ReferenceSection = FileText.Substring(start, Position - start)
            Return True
        End If
        Return False
    End Function

    Private Sub ReferenceList()
        Do While Reference()
            TokenSeparators()
        Loop
    End Sub

    Private Function Reference() As Boolean
        ' A reference is #name or @name = <resource> ;, and it too is only validated.
        If LhsOccurrenceName() Then
            TokenSeparators()
            ExpectCharacter("="c)
            TokenSeparators()
            Resource()
            TokenSeparators()
            ExpectCharacter(";"c)
            Return True
        Else
            Return False
        End If
    End Function

    Private Function DataSection() As Boolean
        ' Accepts "DATA;" or "DATA(p1,...);" followed by entity instances and "ENDSEC;"; a
        ' parenthesised list must hold at least one parameter.
        If SingleCharacter("D") Then
            Dim D As New StepFile.DataSection
            ExpectString("ATA")
            TokenSeparators()
            If SingleCharacter("(") Then
                TokenSeparators()
                Dim P As StepFile.ParameterList = ParameterList()
                If P.Parameters.Count >= 1 Then
                    D.Parameters = P
                Else : FatalError()
                End If
                TokenSeparators()
                ExpectCharacter(")"c)
                RareFeatureAlert("Parameters on data section.")
            End If

            TokenSeparators()
            ExpectCharacter(";"c)
            TokenSeparators()
            ' Instances are read until the next character is not '#', which is where "ENDSEC;"
            ' must begin.
            D.EntityInstances = EntityInstanceList()
            ExpectString("ENDSEC;")
            Output.DataSections.Add(D)
            If Output.DataSections.Count > 1 Then RareFeatureAlert("Multiple data sections.")
            Return True
        Else
            Return False
        End If
    End Function

    Private Function EntityInstanceList() As Dictionary(Of String, StepFile.EntityInstance)
        Dim e As New Dictionary(Of String, StepFile.EntityInstance)
        Dim Name As String
        Dim Entity As StepFile.EntityInstance
        Do While EntityInstance(Name, Entity)
            ' Keys are instance names including the '#', e.g. "#12"; a repeated name replaces the
            ' earlier instance instead of raising an error.
            e.Item(Name) = Entity
            TokenSeparators()
        Loop
        Return e
    End Function

    Private Function EntityInstance(ByRef instanceName As String, ByRef instance As StepFile.EntityInstance) As Boolean
        ' Parses #name = record ; where the record is a single KEYWORD(...) or a parenthesised run
        ' of them, e.g. #5=(A(1)B(2)); gives two records.
        instanceName = HashAtName("#"c)
        If instanceName IsNot Nothing Then
            TokenSeparators()
            ExpectCharacter("="c)
            TokenSeparators()
            instance = New StepFile.EntityInstance
            Dim rec As StepFile.Record = SimpleRecord()
            If rec IsNot Nothing Then
                instance.Records.Add(rec)
            Else
                ' Complex instances list several records inside one pair of parentheses with no
                ' commas between them.
                Dim superRecord As List(Of StepFile.Record) = SubSuperRecord()
                If superRecord IsNot Nothing Then
                    instance.Records.AddRange(superRecord)
                Else : FatalError()
                End If
            End If

            TokenSeparators()
            ExpectCharacter(";"c)
            Return True
        End If
        Return False
    End Function

    Private Function SimpleRecord() As StepFile.Record
        Dim k As String
        k = KeyWord()
        If k IsNot Nothing Then
            TokenSeparators()
            ExpectCharacter("("c)
            TokenSeparators()
            Dim p As StepFile.ParameterList = ParameterList()
            TokenSeparators()
            ExpectCharacter(")"c)
            Return New StepFile.Record(k, p)
        End If
        Return Nothing
    End Function

    Private Function SubSuperRecord() As List(Of StepFile.Record)
        If SingleCharacter("("c) Then
            TokenSeparators()
            Dim L As List(Of StepFile.Record) = SimpleRecordList()
            ExpectCharacter(")"c)
            Return L
        End If
        Return Nothing
    End Function

    Private Function SimpleRecordList() As List(Of StepFile.Record)
        Dim L As New List(Of StepFile.Record)
        Do
            Dim r As StepFile.Record = SimpleRecord()
            If r Is Nothing Then Exit Do
            L.Add(r)
            TokenSeparators()
        Loop
        ' An empty complex instance "()" is rejected.
        If L.Count = 0 Then FatalError()
        Return L
    End Function

    Private Function KeyWord() As String
        ' User-defined keywords start with '!' and keep it in the returned text, e.g. "!MYTYPE".
        Dim s As String = UserDefinedKeyWord()
        If s Is Nothing Then s = StandardKeyWord()
        Return s
    End Function

    Private Function UserDefinedKeyWord() As String
        If SingleCharacter("!") Then
            Dim x As String = UpperName()
            If x Is Nothing Then FatalError()
            Return "!" & x
        Else
            Return Nothing
        End If
    End Function

    Private Function StandardKeyWord() As String
        Return UpperName()
    End Function

    Private Function UpperName() As String
        ' Starts as Nothing and &= treats Nothing as empty, so the first append gives a
        ' one-character string; Nothing is returned when the first character is neither upper-case
        ' nor '_'.
        Dim s As String = Nothing
        If Upper() Then
            s &= PreviousSymbol
            Do
                If Upper() Then
                    s &= PreviousSymbol
                ElseIf Digit() Then
                    s &= PreviousSymbol
                Else : Exit Do
                End If
            Loop
        End If
        Return s
    End Function

    Private Function Sign() As Boolean
        Return SingleCharacter("+") OrElse SingleCharacter("-")
    End Function

    Private Function IntegerOrReal() As String
        ' Takes an optional sign, digits, an optional '.' and more digits, and an exponent only
        ' after the point: "-12.5E+3" and "1." are returned as written, while "12E3" stops at
        ' "12".
        Dim s As String = ""
        If Sign() Then
            s &= PreviousSymbol
        End If
        If Digit() Then
            s &= PreviousSymbol
            Do While Digit()
                s &= PreviousSymbol
            Loop
            If SingleCharacter(".") Then
                s &= PreviousSymbol
                Do While Digit()
                    s &= PreviousSymbol
                Loop
                If SingleCharacter("E") Then
                    s &= PreviousSymbol
                    If Sign() Then
                        s &= PreviousSymbol
                    End If
                    If Digit() Then
                        s &= PreviousSymbol
                    Else
                        ' After 'E' at least one digit is required.
                        FatalError()
                    End If
                    Do While Digit()
                        s &= PreviousSymbol
                    Loop
                End If
            End If

            If s = "" Then Return Nothing
            Return s
        End If
        Return Nothing
    End Function

    Private Function StringLiteral() As String
        ' After the opening quote, escapes are tried before quotes: '' adds one apostrophe, a lone
        ' ' ends the string, and any other character is copied, so 'It''s' decodes to It's.
        If SingleCharacter("'"c) Then
            ' Alphabet for \S\ escapes; it starts at A and BackSlashCode changes it through ByRef
            ' on \P?\, so a switch lasts only for the rest of this literal.
            Dim backslashabc As Char = "A"c
            Dim s As String = ""
            Do
                Dim alt As String = BackSlashCode(backslashabc)
                If alt IsNot Nothing Then
                    s &= alt
                Else
                    Select Case Apostrophes()
                        Case 1 : Exit Do
                        Case 0
                            ' MoveNext moves Symbol into PreviousSymbol, taking the character as
                            ' it is.
                            MoveNext()
                            s &= PreviousSymbol
                        Case 2 : s &= "'"
                        Case Else : Throw New Exception("E217663")
                    End Select
                End If

            Loop
            Return s
        End If
        Return Nothing
    End Function

    Private Function BackSlashCode(ByRef alphabet As Char) As String
        ' Returns Nothing when no '\' starts here; otherwise returns the decoded text, or "" for
        ' an alphabet switch.
        If SingleCharacter("\"c) Then
            ' Here we attempt to follow, approximately, the ISO document
            ' 8859-1 (pdf) page 72 of the 'printed' page number.
            If SingleCharacter("\"c) Then
                Return "\"
            ElseIf SingleCharacter("S"c) Then
                ExpectCharacter("\"c)
                ' The next character is taken raw and shifted into the upper half: with alphabet
                ' A, \S\A gives 65+128=193, U+00C1, while any other alphabet yields the
                ' replacement character.
                MoveNext()
                If alphabet = "A" Then
                    ' UTF-32 here is little-endian, so the first array element is the lowest byte
                    ' of the code point.
                    Return System.Text.Encoding.UTF32.GetString(New Byte() {CByte(Asc(PreviousSymbol) + 128), 0, 0, 0})
                Else
                    Return "�"
                End If
            ElseIf SingleCharacter("P"c) Then
                If Upper() Then
                    alphabet = PreviousSymbol
                    If Not "ABCDEFGHI".Contains(alphabet) Then
                        FatalError()
                    End If
                    ExpectCharacter("\"c)
                    Return ""
                Else : FatalError()
                End If
            ElseIf SingleCharacter("X"c) Then
                ' The character after X must be '\'; two hex digits then give one code point from
                ' 0 to 255, e.g. \X\E9 is U+00E9.
                MoveNext()
                If PreviousSymbol = "\"c Then
                    Dim num As Byte? = HexOne()
                    If num IsNot Nothing Then
                        Return System.Text.Encoding.UTF32.GetString(New Byte() {num.Value, 0, 0, 0})
                    Else
                        FatalError()
                    End If
                ElseIf PreviousSymbol = "2" Then
                    ' Groups of four hex digits, high byte first, run until '\' and then X0\
                    ' follows: \X2\00E9\X0\ gives bytes {E9,00,0,0}, U+00E9.
                    ExpectCharacter("\")
                    Dim s As String = ""
                    Do
                        Dim cHigh As Byte? = HexOne()
                        If cHigh Is Nothing Then FatalError()
                        Dim cLow As Byte? = HexOne()
                        If cLow Is Nothing Then FatalError()

                        s &= System.Text.Encoding.UTF32.GetString(New Byte() {cLow.Value, cHigh.Value, 0, 0})
                        If SingleCharacter("\"c) Then Exit Do
                    Loop
                    ExpectString("X0\")
                    Return s
                ElseIf PreviousSymbol = "4" Then
                    ' Groups of eight hex digits whose first two must be 00, so code points reach
                    ' at most FFFFFF.
                    ExpectCharacter("\")
                    Dim s As String = ""
                    Do
                        ExpectCharacter("0"c)
                        ExpectCharacter("0"c)

                        Dim cHigh As Byte? = HexOne()
                        If cHigh Is Nothing Then FatalError()
                        Dim cMiddle As Byte? = HexOne()
                        If cMiddle Is Nothing Then FatalError()
                        Dim cLow As Byte? = HexOne()
                        If cLow Is Nothing Then FatalError()

                        s &= System.Text.Encoding.UTF32.GetString(New Byte() {cLow.Value, cMiddle.Value, cHigh.Value, 0})
                        If SingleCharacter("\"c) Then Exit Do
                    Loop
                    ExpectString("X0\")
                    Return s
                Else : FatalError()
                End If
            Else : FatalError()
            End If
        Else
            Return Nothing
        End If
        Return Nothing
    End Function

    Private Function HexOne() As Byte?
        ' Returns Nothing only when the first hex digit is absent; a missing second digit is an
        ' error.
        Dim c1 As Char, c2 As Char
        If Hex() Then
            c1 = PreviousSymbol
        Else
            Return Nothing
        End If
        If Hex() Then
            c2 = PreviousSymbol
        Else : FatalError()
        End If
        ' Two hex characters read in base 16, e.g. "E9" gives 233.
        Return System.Convert.ToByte(c1 & c2, 16)
    End Function

    Private Function HashAtName(prefix As Char) As String
        ' The prefix must be followed by digits or by an upper-case or '_' name with digits; the
        ' result keeps the prefix, e.g. "#12" or "@ABC".
        Dim s As String = Nothing
        If SingleCharacter(prefix) Then
            s = PreviousSymbol
            If Digit() Then
                s &= PreviousSymbol
                Do While Digit()
                    s &= PreviousSymbol
                Loop
            ElseIf Upper() Then
                s &= PreviousSymbol
                Do While Digit() OrElse Upper()
                    s &= PreviousSymbol
                Loop
            Else : FatalError()
            End If
        End If

        Return s
    End Function

    Private Function LhsOccurrenceName() As Boolean
        ' HashAtName with '@' runs only when the '#' form returned Nothing.
        Return HashAtName("#"c) IsNot Nothing OrElse HashAtName("@"c) IsNot Nothing
    End Function

    Private Function RhsOccurrenceName() As String
        Dim s As String = HashAtName("#"c)
        If s Is Nothing Then s = HashAtName("@"c)
        Return s
    End Function

    Private Function AnchorName() As Boolean
        ' Text between '<' and '>' is skipped without being stored; a missing '>' runs into the
        ' end-of-text error.
        If SingleCharacter("<"c) Then
            Do While Not SingleCharacter(">"c)
                MoveNext()
            Loop
            Return True
        End If
        Return False
    End Function

    Private Function TagName() As Boolean
        ' Characters are consumed but not kept, since callers only need the match.
        If Upper() OrElse Lower() Then
            Do While Upper() OrElse Lower() OrElse Digit()
            Loop
            Return True
        Else
            Return False
        End If
    End Function

    Private Function Resource() As Boolean
        If SingleCharacter("<"c) Then
            Do While Not SingleCharacter(">"c)
                MoveNext()
            Loop
            Return True
        End If
        Return False
    End Function

    Private Function Enumeration() As String
        ' Both dots are kept, e.g. ".T.", and the name must begin with an upper-case letter or
        ' '_'.
        If SingleCharacter("."c) Then
            Dim s As String = PreviousSymbol
            If Upper() Then
                s &= PreviousSymbol
                Do While Upper() OrElse Digit()
                    s &= PreviousSymbol
                Loop
                ExpectCharacter(".")
                s &= PreviousSymbol
            Else : FatalError()
            End If
            Return s
        Else : Return Nothing
        End If
    End Function

    Private Function Hex() As Boolean
        ' Each SingleCharacter consumes only on a match, so at most one character is taken, in
        ' either case.
        Return SingleCharacter("0"c) OrElse SingleCharacter("1"c) OrElse SingleCharacter("2"c) OrElse SingleCharacter("3"c) OrElse SingleCharacter("4"c) OrElse SingleCharacter("5"c) OrElse SingleCharacter("6"c) OrElse SingleCharacter("7"c) OrElse SingleCharacter("8"c) OrElse SingleCharacter("9"c) OrElse SingleCharacter("A"c) OrElse SingleCharacter("a"c) OrElse SingleCharacter("B"c) OrElse SingleCharacter("b"c) OrElse SingleCharacter("C"c) OrElse SingleCharacter("c"c) OrElse SingleCharacter("D"c) OrElse SingleCharacter("d"c) OrElse SingleCharacter("E"c) OrElse SingleCharacter("e"c) OrElse SingleCharacter("F"c) OrElse SingleCharacter("f"c)
    End Function

    Private Function Binary() As String
        ' The first digit must be 0 to 3 and hex digits follow; the result keeps both quotes.
        If SingleCharacter(""""c) Then
            Dim s As String = PreviousSymbol
            If SingleCharacter("0"c) OrElse SingleCharacter("1"c) OrElse SingleCharacter("2"c) OrElse SingleCharacter("3"c) Then
                s &= PreviousSymbol
            Else : FatalError()
            End If
            Do While Hex()
                s &= PreviousSymbol
            Loop
            ExpectCharacter(""""c)
            s &= PreviousSymbol
            Return s
        Else : Return Nothing
        End If
    End Function

    Private Function Digit() As Boolean
        ' Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9.
        If Char.IsDigit(Symbol) Then
            MoveNext()
            Return True
        End If
        Return False
    End Function

    Private Function Lower() As Boolean
        ' Char.IsLower is Unicode-aware, so accented lower-case letters also count.
        If Char.IsLower(Symbol) Then
            MoveNext()
            Return True
        End If
        Return False
    End Function

    Private Function Upper() As Boolean
        ' Underscore counts as upper-case, which admits names such as A_B and enumerations such as
        ' ._X.
        If Char.IsUpper(Symbol) OrElse Symbol = "_"c Then
            MoveNext()
            Return True
        End If
        Return False
    End Function

    ' <apostrophe> Return 1 if there was only one apostrophe, return 0 if
    ' there were no apostrophes, return 2 if there were two apostrophes.
    Private Function Apostrophes() As Integer
        If SingleCharacter("'"c) Then
            If SingleCharacter("'"c) Then
                Return 2
            Else
                Return 1
            End If
        Else
            Return 0
        End If
    End Function

    Private Sub TokenSeparators()
        ' Only spaces, comments and \N\ or \F\ directives are skipped, because line breaks and
        ' tabs are already gone from FileText.
        Do While SingleCharacter(" "c) OrElse Comment() OrElse PrintControlDirective()
        Loop
    End Sub

    Private Function Comment() As Boolean
        If SingleCharacter("/"c) AndAlso SingleCharacter("*"c) Then
            Do
                If SingleCharacter("*"c) Then
                    If SingleCharacter("/"c) Then Return True
                Else : MoveNext()
                End If
            Loop
        End If
        Return False
    End Function

    Private Function PrintControlDirective() As Boolean
        If SingleCharacter("\"c) Then
            ' Only \N\ and \F\ are separators; any other letter after '\' here is an error.
            If SingleCharacter("N"c) OrElse SingleCharacter("F"c) Then
                ExpectCharacter("\"c)
            Else : FatalError()
            End If
            Return True
        End If
        Return False
    End Function

    Private Sub ExpectString(expected As String)
        ' Consumes character by character and fails at the first mismatch.
        For Each ch As Char In expected
            ExpectCharacter(ch)
        Next
    End Sub

    Private Sub ExpectCharacter(expected As Char)
        If Not SingleCharacter(expected) Then FatalError()
    End Sub

    Private Function SingleCharacter(expected As Char) As Boolean
        ' On a match PreviousSymbol becomes the matched character, which is what the scanners
        ' append.
        If Symbol = expected Then
            MoveNext()
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub MoveNext()
        ' On the initial call, with Position at -1, PreviousSymbol is left unchanged.
        If Position >= 0 AndAlso Position <= FileText.Length - 1 Then PreviousSymbol = FileText(Position)
        Position += 1
        ' Stepping beyond the last character throws through FatalError, so the Return is never
        ' reached and the parser can never consume the file's last character.
        If Position > FileText.Length - 1 Then
            FatalError()
            Return
        End If
        Symbol = FileText(Position)
    End Sub

    Private Sub FatalError()
        ' The message shows up to 20 characters on either side of Position.
        Dim start As Integer = Math.Max(Position - 20, 0)
        Dim endK As Integer = Math.Min(Position + 20, FileText.Length - 1)
        Dim s As String = FileText.Substring(start, endK - start)
        Throw New System.Exception("Unexpected character """ & Symbol & """ in" & vbCrLf & s)
    End Sub

    ''' <summary>
    ''' The body is empty, so the calls that mark rare constructs have no effect.
    ''' </summary>
    Private Sub RareFeatureAlert(message As String)
    End Sub
End Class

Friend Class StepWriter
    ''' <summary>
    ''' Builds the whole text in memory and then writes it; returns True on success and False for
    ''' one specific IOException HResult, and any other IOException is rethrown.
    ''' </summary>
    Public Shared Function Write(fileName As String, data As StepFile, overwriteFile As Boolean) As Boolean
        Dim sb As New System.Text.StringBuilder
        sb.Append(StepFile.MagicNumber)
        sb.Append(ControlChars.NewLine)
        sb.Append("HEADER;")
        sb.Append(ControlChars.NewLine)
        ' The stored header text starts just after HEADER;, so a comment written here by an
        ' earlier save is parsed back into HeaderSection and kept below the new one.
        sb.Append("/* " & GeneratedBy() & " */")
        sb.Append(ControlChars.NewLine)
        ' Parsing removed control characters, so the stored header text comes out on a single
        ' line.
        sb.Append(data.HeaderSection)
        sb.Append(ControlChars.NewLine)
        sb.Append("ENDSEC;")
        sb.Append(ControlChars.NewLine)
        ' This text carries its own REFERENCE; and ENDSEC;, so it is appended as is; when it is
        ' empty, only a blank line results.
        sb.Append(data.ReferenceSection)
        sb.Append(ControlChars.NewLine)
        For Each section In data.DataSections
            sb.Append("DATA")
            ' Writes "DATA(...);" when parameters exist and "DATA;" otherwise.
            If section.Parameters.Parameters.Count > 0 Then
                sb.Append(section.Parameters.ToP21String)
            End If
            sb.Append(";")
            sb.Append(ControlChars.NewLine)
            ' Instances are written in the dictionary's enumeration order of their names.
            For Each iname As String In section.EntityInstances.Keys
                sb.Append(section.ToP21StringOneInstance(iname))
            Next
            sb.Append("ENDSEC;")
            sb.Append(ControlChars.NewLine)
        Next
        sb.Append(StepFile.EndMarker)

        ' Create truncates an existing file, while CreateNew raises an IOException if the file
        ' already exists.
        Dim fm As System.IO.FileMode = If(overwriteFile, System.IO.FileMode.Create, System.IO.FileMode.CreateNew)
        Try
            Using stream As New System.IO.FileStream(fileName, fm)
                ' UTF8Encoding(False) writes no byte-order mark.
                Using streamWriter = New StreamWriter(stream, New System.Text.UTF8Encoding(False))
                    streamWriter.Write(sb.ToString)
                End Using
            End Using
        Catch ex As IO.IOException
            ' Only this HResult is turned into a False return; every other IOException propagates
            ' to the caller.
            If ex.HResult = &H80070050 Then
                Return False
            Else
                Throw ex
            End If
        End Try
        Return True
    End Function
End Class
