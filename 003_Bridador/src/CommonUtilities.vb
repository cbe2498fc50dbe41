Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Module CommonUtilities

    Public Const MousePan As String = "pan"
    Public Const MouseRotate As String = "rotate"
    Public Const MouseZoom As String = "zoom"
    Public Const MouseNone As String = ""
    Public Const MouseSelectRectangle As String = "rect"
    Public Const MouseSelectCircle As String = "circle"
    Public Const MousePaint As String = "paint"
    Public Const MouseEdgeDetectingSelection As String = "edgedetect"
    Public Const MouseTapeMeasure As String = "tapemeasure"
    Public Const MouseGeometrySelect As String = "geometry"
    Public Const MouseSetRotationCenter As String = "setcenter"
    Public Const MouseUnmodifiedLeft As String = "left"
    Public Const MouseUnmodifiedRight As String = "right"
    Public Const MousePickPoint As String = "pickpoint"

    Function DofLoadToConstraint(load As PointLoad.PointLoadType) As PointLoad.PointLoadType
        ' Maps each load type to the degree of freedom it acts on. Any other type falls through
        ' and returns the enum's zero value.
        Select Case load
            Case PointLoad.PointLoadType.ForceX : Return PointLoad.PointLoadType.DisplX
            Case PointLoad.PointLoadType.ForceY : Return PointLoad.PointLoadType.DisplY
            Case PointLoad.PointLoadType.ForceZ : Return PointLoad.PointLoadType.DisplZ

            Case PointLoad.PointLoadType.MomX : Return PointLoad.PointLoadType.RotX
            Case PointLoad.PointLoadType.MomY : Return PointLoad.PointLoadType.RotY
            Case PointLoad.PointLoadType.MomZ : Return PointLoad.PointLoadType.RotZ

            Case PointLoad.PointLoadType.HeatFlux : Return PointLoad.PointLoadType.Temperature

            Case PointLoad.PointLoadType.AccelerationTimesArea : Return PointLoad.PointLoadType.Pressure
        End Select
    End Function

    Function ValDbl(Input As String) As Double
        Dim output As Double
        ' A failed parse, including Nothing, leaves 0. The current culture decides the decimal
        ' separator.
        Double.TryParse(Input, output)
        Return output
    End Function

    Function ValInt(Input As String) As Integer
        Dim output As Integer
        Int32.TryParse(Input, output)
        Return output
    End Function

    Function ValAxis(input As String) As AxisType
        Dim number As Integer
        If Int32.TryParse(input, number) Then
            Select Case number
                Case 1 : Return AxisType.X
                Case 2 : Return AxisType.Y
                Case 3 : Return AxisType.Z
            End Select
        End If
        ' Unparseable or out-of-range input gives X.
        Return AxisType.X
    End Function

    Public Function UnicodeToRtf(unicodeText As String) As String
        Dim output As String
        For Each c In unicodeText
            output = output & "\u" & Convert.ToUInt32(c) & "?"
        Next
        Return output
    End Function

    ''' <summary>
    ''' For a list of integers, return a compact string to display those numbers.
    ''' Consecutive numbers will be shows as an inclusive range, for example 3, 4, 5, 6 becomes 3-6.
    ''' </summary>
    ''' <param name="allNumbers"></param>
    ''' <param name="maxLength"></param>
    ''' <returns></returns>
    Public Function GenerateCompactList(allNumbers As IEnumerable(Of Integer), Optional maxLength As Integer = 0) As String
        ' SortedList puts the numbers in ascending order. Add throws ArgumentException on a
        ' duplicate, so each number may appear only once.
        Dim listM As New SortedList(Of Integer, Integer)
        For Each number In allNumbers
            listM.Add(number, 0)
        Next
        Dim label As New StringBuilder
        ' Starting at -2 means a first number of 0 or more never counts as continuing a run.
        Dim previousPrevious As Integer = -2 'Hack
        Dim previous As Integer
        Dim inRun As Boolean
        For Each number In listM.Keys
            ' Only the first number of a run is written straight away; its end is written when the
            ' run breaks. For 1, 2, 3, 5, 7, 8 the result is "1-3, 5, 7, 8".
            If number = previousPrevious + 1 Then
                'In a run
                inRun = True
            Else
                'New run
                If inRun Then
                    'End the previous run
                    If previousPrevious = previous + 1 Then
                        ' A run of just two numbers is written as a list rather than a range, so
                        ' 7, 8 stays "7, 8".
                        label.Append(", " & previousPrevious)
                    Else
                        label.Append("-" & previousPrevious)
                    End If
                    inRun = False
                End If

                ' The length is checked only when a run starts, so the label can pass maxLength by
                ' the last entry and its range end before " ..." is added. A maxLength of 0 means
                ' no limit.
                If maxLength > 0 AndAlso label.Length >= maxLength Then
                    'Break label because it's getting long
                    label.Append(" ...")
                    Exit For
                End If

                If label.Length = 0 Then
                    label.Append(number)
                Else
                    label.Append(", " & number)
                End If

                previous = number
            End If

            previousPrevious = number
        Next
        ' Closes a run still open after the last number. When the loop stopped at maxLength, inRun
        ' is already False.
        If inRun Then
            'Display the range
            If previousPrevious = previous + 1 Then
                label.Append(", " & previousPrevious)
            Else
                label.Append("-" & previousPrevious)
            End If
        End If

        Return label.ToString
    End Function

    Function ParseCompactList(List As String) As IList(Of Integer)
        Dim ListInt As New List(Of Integer)
        If LTrim(List) = "" Then
            Return ListInt
        End If
        ' Blank or unparseable entries between commas add 0, because ValInt returns 0.
        Dim Temp1 = Split(List, ",")
        For a = 0 To UBound(Temp1)
            ' "3-6" adds 3, 4, 5 and 6. A leading minus leaves Temp2(0) empty, so negative
            ' numbers, and ranges starting with one, are skipped. A range whose end is below its
            ' start adds nothing, and text after a second dash is ignored.
            If Temp1(a).Contains("-") Then
                Dim Temp2 = Split(Temp1(a), "-")
                If Temp2(0).Trim = "" Then Continue For
                Dim level1 As Integer = ValInt(Temp2(0))
                Dim level2 As Integer = ValInt(Temp2(1))
                For b = level1 To level2
                    ListInt.Add(b)
                Next
            Else
                ListInt.Add(ValInt(Temp1(a)))
            End If
        Next
        Return ListInt
    End Function

    Function CubeRoot(x As Double) As Double
        ' Math.Pow returns NaN for a negative base with a fractional exponent, so the sign is
        ' taken out first: -8 gives -2.
        If x >= 0 Then
            Return Math.Pow(x, (1 / 3))
        Else
            Return -Math.Pow(-x, (1 / 3))
        End If
    End Function

    ''' <summary>
    ''' Returns a normalized vector which is orthogonal to the given vector.
    ''' The choice of which vector out of the infinite number orthogonal vectors
    ''' is made deterministically but is otherwise arbitrary.
    ''' </summary>
    ''' <param name="input"></param>
    ''' <returns></returns>
    Public Function ArbitraryOrthogonalVector(input As VectorDouble) As VectorDouble
        'Choose a vector to cross with vector "input" to generate the vector.
        'The purpose is to have similar 3D views of the same model come out
        'the same regardless of rotation, that is, to avoid degeneracy problems
        'when trying to make a table of numbers from the rotated view such as stress
        'and assemble them in a physically significant way.
        Dim pickAVector As VectorDouble
        ' When input is within about 6 degrees of the Z axis (XY length under a tenth of |Z|),
        ' crossing with Z would give a short, poorly conditioned vector, so Y is used instead. A
        ' zero Z makes the ratio infinite and takes the Z branch.
        If Math.Abs(Math.Sqrt(input.X ^ 2 + input.Y ^ 2) / input.Z) < 0.1 Then
            pickAVector = New VectorDouble(0, 1, 0)
            pickAVector = pickAVector.Cross(input)
            Return pickAVector.Normalized
        Else
            pickAVector = New VectorDouble(0, 0, 1)
            pickAVector = pickAVector.Cross(input)
            Return pickAVector.Normalized
        End If
    End Function

    ''' <summary>
    ''' Return true if TestVal greater than a machine precision and suitably small value.
    ''' </summary>
    ''' <param name="TestVal"></param>
    ''' <returns></returns>
    Function NonZero(TestVal As Double) As Boolean
        Return Math.Abs(TestVal) > 1.0E-100
    End Function

    ''' <summary>
    ''' Return true if TestVal greater than a machine precision and suitably small value.
    ''' </summary>
    ''' <param name="TestVal"></param>
    ''' <returns></returns>
    Function NonZero(TestVal As Single) As Boolean
        Return Math.Abs(TestVal) > 1.0E-38
    End Function

    Function IsNaNOrInfinity(testValue As Double) As Boolean
        Return Double.IsNaN(testValue) Or Double.IsInfinity(testValue)
    End Function

    ''' <summary>
    ''' If a and b are bathe index equivalents to Hogwart indices i and j, return k, the Bathe equivalent of Hogwart k
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <returns></returns>
    Function ContractTensorIndices(a As Integer, b As Integer) As Integer
        ' a and b run from 1 to 3, and row and column 0 only pad the table for 1-based indices.
        ' The map is symmetric: 1, 2 and 3 on the diagonal, (1,2) gives 4, (2,3) gives 5 and (1,3)
        ' gives 6.
        Return BatheTensorIndexContractionMap(a, b)
    End Function

    ''' <summary>
    ''' Both tables hold the same pairs. The Hogwart table puts (1,2) at 6, (2,3) at 4 and (1,3) at
    ''' 5.
    ''' </summary>
    Private HogwartTensorIndexContractionMap(,) As Integer = {{0, 0, 0, 0}, {0, 1, 6, 5}, {0, 6, 2, 4}, {0, 5, 4, 3}}
    Private BatheTensorIndexContractionMap(,) As Integer = {{0, 0, 0, 0}, {0, 1, 4, 6}, {0, 4, 2, 5}, {0, 6, 5, 3}}

    Function HogwartToBathe(index As Integer) As Integer
        ' Follows the two tables: Hogwart 6, 4 and 5 are Bathe 4, 5 and 6. Any index outside 1 to
        ' 6 throws.
        Select Case index
            Case 1
                Return 1
            Case 2
                Return 2
            Case 3
                Return 3
            Case 4
                Return 5
            Case 5
                Return 6
            Case 6
                Return 4
            Case Else
                Throw New Exception("E972345")
        End Select
    End Function

    ''' <summary>
    ''' Alter a given string using simple rules such that it's suitable for a unique name in the current model,
    ''' but keeping as most as possible of the original name.
    ''' </summary>
    ''' <param name="RequestedName"></param>
    ''' <returns></returns>
    Function UniqueName(RequestedName As String, hasName As DelegateStringToBoolean, Optional firstCharNotANumber As Boolean = False) As String

        'Tidy up the name
        Dim nameTidy = RequestedName
        If nameTidy Is Nothing Then nameTidy = ""
        nameTidy = nameTidy.Trim
        If nameTidy = "" Then nameTidy = "Unnamed"

        'Name tidier
        nameTidy = nameTidy.Replace("<", "(")
        ' Angle brackets become round ones, so "Beam<3>" enters the numbering below as "Beam(3)".
        nameTidy = nameTidy.Replace(">", ")")
        nameTidy = nameTidy.Replace(Chr(34), "_")
        nameTidy = nameTidy.Replace(Chr(32), "_")
        nameTidy = nameTidy.Replace(",", "_")

        'Strip out control characters, these cause problems with displaying file names and sending them though text db.
        Dim sb As New StringBuilder
        For index = 0 To nameTidy.Length - 1
            If Not Char.IsControl(nameTidy, index) Then
                sb.Append(nameTidy.Chars(index))
            End If
        Next
        nameTidy = sb.ToString
        If nameTidy = "" Then nameTidy = "Unnamed"


        If firstCharNotANumber And Char.IsNumber(nameTidy.Chars(0)) Then
            nameTidy = "_" & nameTidy
        End If

        Dim NameOK As Boolean
        Do
            ' hasName returns True when the name is already taken, so the loop runs until a free
            ' name is found.
            NameOK = hasName.Invoke(nameTidy)
            If NameOK Then
                Dim ListBracket As Integer
                ' "Beam" becomes "Beam(2)", then "Beam(3)". The number after the last "(" is
                ' incremented, and non-numeric text there reads as 0, so "Beam(x)" becomes
                ' "Beam(1)". A ")" with no "(" gets "(2)" appended.
                If Strings.Right(nameTidy, 1) = ")" Then
                    'Already has a bracket - iterate it
                    '"Base(1)"->"Base(2)"->"Base(3)"
                    ListBracket = 0
                    For lenTemp = 1 To Len(nameTidy)
                        If Mid(nameTidy, lenTemp, 1) = "(" Then ListBracket = lenTemp
                    Next
                    If ListBracket = 0 Then
                        nameTidy &= "(2)"
                    Else
                        Dim leVal As Integer = ValInt(Mid(nameTidy, ListBracket + 1, Len(nameTidy) - ListBracket - 1))
                        nameTidy = Left(nameTidy, ListBracket) & (leVal + 1) & ")"
                    End If
                Else
                    'Add (2) to the end
                    nameTidy &= "(2)"
                End If
            End If
        Loop Until Not NameOK

        Return nameTidy
    End Function

    Sub SolverJacobianError(elemId As Integer)
        Throw New SolverException("Element " & elemId & " has incorrect topology. It may be inverted, tangled, flattened or severely distorted.")
    End Sub

#Region "Compare Row Values"
    ''' <summary>
    ''' Takes two values. If they are not equal, then return the proportional difference between them.
    ''' If they are both not-a-number then they are equal.
    ''' If they are in agreement, then return 0.
    ''' If the are both absolutely small, then return 0.
    ''' </summary>
    ''' <param name="knownval"></param>
    ''' <param name="testval"></param>
    ''' <param name="maxAbsVal"></param>
    ''' <returns></returns>
    Function CompValues(knownval As Double, testval As Double, maxAbsVal As Double, noValueIsZero As Boolean) As Double
        'Make no value equal zero
        If noValueIsZero Then
            ' NoValue is the value ResultToText shows as "NoValue". With
            ' noValueIsZero it compares as 0.
            If knownval = NoValue Then knownval = 0
            If testval = NoValue Then testval = 0
        End If

        'Common cases to check first
        If Double.IsNaN(testval) And Double.IsNaN(knownval) Then
            Return 0
        End If

        If testval = knownval Then
            Return 0
        End If

        'If both are less than 1e-10 of the largest then they agree
        If Math.Abs(knownval) < maxAbsVal / 10000000000.0 And Math.Abs(testval) < maxAbsVal / 10000000000.0 Then
            Return 0
        End If

        Dim Temp As Double
        ' Dividing the larger magnitude by the smaller keeps the result symmetric and never
        ' negative. 100 against 101 gives 0.01; 100 against 100.1 gives 0.001, which is under the
        ' 0.2% tolerance and returns 0. Opposite signs such as 1 and -1 give 2.
        If Math.Abs(testval) > Math.Abs(knownval) Then
            Temp = Math.Abs(testval / knownval - 1)
        Else
            Temp = Math.Abs(knownval / testval - 1)
        End If
        ' A zero on one side makes Temp infinite, and it is returned here. A NaN on one side makes
        ' Temp NaN, which fails this test and is mapped to infinity below.
        If Temp > 0.002 Then
            Return Temp
        End If

        If IsNaNOrInfinity(Temp) Then
            Return Double.PositiveInfinity
        End If

        Return 0
    End Function

    ' Compare the values of two numbers. Return the difference between them 
    ' divided by the maxAbsVal value.
    Function CompValuesDifference(knownval As Double, testval As Double, maxAbsVal As Double, noValueIsZero As Boolean) As Double
        'Make no value equal zero
        If noValueIsZero Then
            If knownval = NoValue Then knownval = 0
            If testval = NoValue Then testval = 0
        End If

        If Double.IsNaN(testval) And Double.IsNaN(knownval) Then
            Return 0
        End If

        If testval = knownval Then
            Return 0
        End If

        ' Both values are rounded to Single first, so differences below Single precision count as
        ' none. With maxAbsVal 1000, a difference of 0.005 gives 5E-6 and returns 0, while 0.02
        ' gives 2E-5 and is returned.
        Dim val1 As Single = testval
        Dim val2 As Single = knownval
        Dim Temp As Double
        Temp = Math.Abs(val1 - val2) / maxAbsVal

        If Temp > 0.00001 Then
            Return Temp
        End If

        Return 0
    End Function

    Function ResultToText(Value As Double) As String
        If Value = NoValue Then
            Return "NoValue"
        Else
            Return Value
        End If
    End Function
#End Region

    Function BoolToWord(bool As Boolean) As String
        If bool Then
            Return "true"
        Else
            Return "false"
        End If
    End Function

    Function WordToBool(word As String) As Boolean
        ' Only "true", in any case and ignoring surrounding spaces, gives True. Nothing throws.
        Return word.Trim.ToLower = BoolToWord(True)
    End Function

    Function WordToBoolOrNothing(word As String) As Boolean?
        ' Only Nothing or "" gives Nothing; blank text such as " " gives False.
        If String.IsNullOrEmpty(word) Then
            Return Nothing
        Else
            Return word.Trim.ToLower = BoolToWord(True)
        End If
    End Function

    Function RelativizePath(ByVal absolutePathFileName As String, referenceDirectory As String) As String
        If String.IsNullOrEmpty(referenceDirectory) Then Return absolutePathFileName
        ' An empty referenceDirectory returns the input unchanged, even when it is relative.
        ' Otherwise a relative input gives Nothing.
        If Not Path.IsPathRooted(absolutePathFileName) Then Return Nothing

        ' The trailing separator stops "C:\a" from matching the start of "C:\ab\f.txt".
        If Not referenceDirectory.EndsWith(Path.DirectorySeparatorChar) And Not referenceDirectory.EndsWith(Path.AltDirectorySeparatorChar) Then
            referenceDirectory = referenceDirectory & Path.DirectorySeparatorChar
        End If

        Dim relativeDirectory As String = Path.GetDirectoryName(absolutePathFileName) & Path.DirectorySeparatorChar
        ' The prefix test is case sensitive. "C:\a\b\f.txt" with "C:\a" gives "b\f.txt". A file
        ' outside referenceDirectory keeps its full directory and comes back rooted.
        If relativeDirectory.StartsWith(referenceDirectory) Then
            relativeDirectory = relativeDirectory.Remove(0, referenceDirectory.Length)
        End If

        Return Path.Combine(relativeDirectory, Path.GetFileName(absolutePathFileName))
    End Function

    Function EnumerableEmpty(Of T)(things As IEnumerable(Of T)) As Boolean
        Dim isEmpty = True
        If things IsNot Nothing Then
            ' At most one element is read, and Nothing counts as empty.
            For Each thing In things
                isEmpty = False
                Exit For
            Next
        End If
        Return isEmpty
    End Function

    Function TruncateDigits(value As Double) As Double
        ' Floor moves negative values away from zero. 1.23456789012345 gives 1.234567890123, and
        ' -1E-13 gives -1E-12.
        Return Math.Floor(value * (10 ^ 12)) / (10 ^ 12)
    End Function

    Function RoundSigFigs(value As Double, digits As Integer) As Double
        If value = 0 Then
            Return 0
        End If
        ' first is the power of ten just above |value|, so value / first lies in [0.1, 1). 1234.5
        ' with 2 digits gives 0.12345, then 0.12, then 1200. Math.Round rounds halves to even and
        ' accepts digits from 0 to 15 only.
        Dim first As Double = Math.Pow(10, Math.Floor(Math.Log10(Math.Abs(value))) + 1)
        Return first * Math.Round(value / first, digits)
    End Function

    Function NormalizeFieldValue(value As Double, maxValue As Double, minValue As Double) As Double
        ' The no-value marker has no place on the scale, so it throws rather than giving a
        ' proportion.
        If value = NoValue Then
            Throw New Exception("E283453")
        End If

        'Introduce a tiny improbably difference between max and min values in case they happen to be the same value
        Const TinyProportion = 0.000001
        ' Widening by 1E-6 of the depth at each end maps max and min just inside 1 and 0. For min
        ' 0 and max 10, minValue becomes -1E-5, depth becomes 10.00002, and 10 maps to about
        ' 0.999999.
        Dim depth = maxValue - minValue
        minValue -= depth * TinyProportion
        depth *= 1 + TinyProportion * 2
        Dim valueProportionOfDepth As Double
        ' When max equals min the widening leaves depth at 0. A value equal to them in Single
        ' precision then maps to 0.5, a value above to 100 and one below to -100.
        If depth <> 0 Then
            valueProportionOfDepth = (value - minValue) / depth
        Else
            If CSng(value) = CSng(maxValue) Then
                valueProportionOfDepth = 0.5
            Else
                'Outside the range
                If value > maxValue Then
                    valueProportionOfDepth = 100
                ElseIf value < minValue Then
                    valueProportionOfDepth = -100
                End If
            End If
        End If
        Return valueProportionOfDepth
    End Function

    ''' <summary>
    ''' Colour in red the characters of a RichTextBox's text that are errors in a formula
    ''' using the given variable names.
    ''' </summary>
    ''' <param name="currentRTB"></param>
    ''' <param name="variableNames"></param>
    Sub FormulaErrorHighlight(currentRTB As RichTextBox, ParamArray variableNames() As String)

        ' Recolouring works through the selection, so the user's selection is saved here and
        ' restored at the end.
        Dim oldPosition As Integer = currentRTB.SelectionStart
        Dim oldLength As Integer = currentRTB.SelectionLength
        Dim mathexp As New MathExpression(currentRTB.Text, variableNames)
        ' Every character is recoloured, which clears marks from an earlier check where the error
        ' is gone.
        For a = 0 To currentRTB.Text.Length - 1
            If mathexp.IsCharAnError(a) Then
                currentRTB.SelectionStart = a
                currentRTB.SelectionLength = 1
                currentRTB.SelectionColor = Color.Red
            Else
                currentRTB.SelectionStart = a
                currentRTB.SelectionLength = 1
                currentRTB.SelectionColor = currentRTB.ForeColor
            End If
        Next
        currentRTB.SelectionStart = oldPosition
        currentRTB.SelectionLength = oldLength
    End Sub

    Function GeneratedBy() As String
        Return "Generated by Bridador " & 37
    End Function

#Region "End User Syntax Checking"

    Function NoValueTo0(value As Double) As Double
        If value = NoValue Then
            Return 0
        End If
        Return value
    End Function

#End Region

#Region "Text Parsing"

    Function FileNameify(candidateName As String) As String
        candidateName = candidateName.Replace("""", "_")
        candidateName = candidateName.Replace("<", "_")

        candidateName = candidateName.Replace(">", "_")
        candidateName = candidateName.Replace("|", "_")
        candidateName = candidateName.Replace("/", "_")
        candidateName = candidateName.Replace("\", "_")
        candidateName = candidateName.Replace(":", "_")
        candidateName = candidateName.Replace("*", "_")
        candidateName = candidateName.Replace("?", "_")
        Return candidateName
    End Function

    Function XmlSafeText(text As String) As String
        If text Is Nothing Then Return Nothing
        Dim builder As New StringBuilder(text.Length)
        For i As Integer = 0 To text.Length - 1
            Dim c As Char = text(i)
            ' Vertical tab and form feed are not legal XML 1.0 characters. They become line
            ' breaks, whereas other illegal characters are dropped.
            If c = Chr(11) OrElse c = Chr(12) Then
                'Vertical tab or form feed
                builder.Append(vbCrLf)
            ElseIf XmlConvert.IsXmlChar(c) Then
                builder.Append(c)
            ElseIf Char.IsHighSurrogate(c) AndAlso i + 1 < text.Length AndAlso
XmlConvert.IsXmlSurrogatePair(text(i + 1), c) Then
                ' A valid surrogate pair is copied whole and i skips its low half; a lone
                ' surrogate is dropped. IsXmlSurrogatePair takes the low character first.
                builder.Append(c)
                builder.Append(text(i + 1))
                i += 1
            End If
        Next

        Return builder.ToString
    End Function

    Function Pluralify(word As String, number As Integer) As String
        If number = 1 Then
            Return word
        Else
            Return word & "s"
        End If
    End Function

    Function NThings(number As Integer, thing As String) As String
        Return number & " " & Pluralify(thing, number)
    End Function

    Function NThings(number As Integer, singular As String, plural As String) As String
        If number = 1 Then
            Return number & " " & singular
        Else
            Return number & " " & plural
        End If
    End Function

    Function Capitalize(text As String) As String
        ' A leading σ is left alone because upper-casing it would give Σ, a different symbol.
        ' Empty text comes back unchanged.
        If text.Length >= 1 AndAlso text(0) <> "σ" Then
            Dim r As String
            If text.Length >= 2 Then
                r = text.Substring(1)
            Else
                r = ""
            End If
            Return text.Substring(0, 1).ToUpper & r
        Else
            Return text
        End If
    End Function

    Function ReadAllLinesSharing(fileName As String) As List(Of String)
        Dim output As New List(Of String)
        ' FileShare.ReadWrite lets the file be read while another process still has it open for
        ' writing.
        Using fileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using strmRdr As New StreamReader(fileStream)
                While Not strmRdr.EndOfStream
                    output.Add(strmRdr.ReadLine)
                End While
            End Using
        End Using
        Return output
    End Function

    Function BoundingBox(points As IList(Of VectorDouble)) As AxisAlignedBoundingBox
        Dim aabb As New AxisAlignedBoundingBox
        For Each point In points
            aabb.AddPoint(point)
        Next
        Return aabb
    End Function

    Public Function ChooseProgram(defaultFileName As String, existingPath As String) As String
        Dim openProgramDialog As New OpenFileDialog
        openProgramDialog.Filter = "Executable files|*.exe;*.cmd;*.bat"
        openProgramDialog.FilterIndex = 1
        Try
            If Directory.Exists(Path.GetDirectoryName(existingPath)) Then
                openProgramDialog.InitialDirectory = Path.GetDirectoryName(existingPath)
            Else
                openProgramDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            End If
            If File.Exists(existingPath) Then
                openProgramDialog.FileName = existingPath
            Else
                openProgramDialog.FileName = defaultFileName
            End If
        Catch e As ArgumentException
            ' Path.GetDirectoryName throws ArgumentException for an empty path or one with invalid
            ' characters, and the dialog then starts from Program Files with defaultFileName. A
            ' Nothing existingPath reaches the same defaults through the branches above.
            openProgramDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            openProgramDialog.FileName = defaultFileName
        End Try

        If openProgramDialog.ShowDialog = DialogResult.OK Then
            Return openProgramDialog.FileName
        Else
            ' An empty string means the user cancelled.
            Return ""
        End If
    End Function

    'Return true if any element connected to the node has rotational degress of freedom
    'Rotational dof for nodes in layered or generalized shells and beams.
    Function HasRotationalDof(model As ModelData, nodeId As Integer) As Boolean
        Dim has As Boolean = False

        For Each i In model.ElementsConnectedToNode(nodeId)
            For Each Dof In model.Element(i).Dofs(True)
                If Dof = PointLoad.PointLoadType.RotX Or Dof = PointLoad.PointLoadType.RotY Or Dof = PointLoad.PointLoadType.RotZ Then
                    has = True
                    Exit For
                End If
            Next
            If has Then Exit For
        Next
        ' A node counts as rotational, even with no rotating element, when it is the reference
        ' node of an unsuppressed node-surface coupling.
        has = has OrElse IsNodeSurfaceReferenceNode(model, nodeId)
        Return has
    End Function

    Function IsNodeSurfaceReferenceNode(model As ModelData, nodeId As Integer)
        For Each item In model.SelectionProperties.UnsuppressedItems(Of spNodeSurfaceCoupling)
            ' An unset TheNodeId reads as 0.
            If item.TheNodeId.GetValueOrDefault = nodeId Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Take an exception's stack trace and make it a lot shorter, easier to read.
    ''' </summary>
    ''' <param name="stackTraceFromException"></param>
    ''' <returns></returns>
    Function CleanStackTrace(stackTraceFromException As String) As String

        'Remove library names
        Dim result = stackTraceFromException.Replace("Bridador.", "").Replace("System.Windows.Forms.", "").Replace("   at ", "")

        'Regex replace parenthesis needs to be done after library names are removed
        Return Regex.Replace(result, "\(.*?\)", "")
    End Function

    ''' <summary>
    ''' Format a value concisely but keeping up to digits significant digits
    ''' and using Unicode "⁻³" type characters rather than "^-3"
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="digits"></param>
    ''' <returns></returns>
    Function PrettyNumber(value As Double, digits As Integer) As String
        ' "G" uses exponent form only when the exponent is below -5 or not less than the
        ' precision.
        Dim sout = value.ToString("G" & digits)

        'ToString outputs something like 4.88E-06. Looks a bit nicer to put Unicode superscript characters, convert to 4.88×10⁻⁶ 
        Dim indexE = sout.IndexOf("E")
        If indexE >= 0 Then
            ' Parsing the exponent drops its leading zeros and plus sign, so "1.2E+15" becomes
            ' "1.2×10¹⁵".
            Dim exponent = ValInt(sout.Substring(indexE + 1))
            Dim se = exponent.ToString
            se = se.Replace("-", "⁻")
            se = se.Replace("0", "⁰")
            se = se.Replace("1", "¹")
            se = se.Replace("2", "²")
            se = se.Replace("3", "³")
            se = se.Replace("4", "⁴")
            se = se.Replace("5", "⁵")
            se = se.Replace("6", "⁶")
            se = se.Replace("7", "⁷")
            se = se.Replace("8", "⁸")
            se = se.Replace("9", "⁹")

            Return sout.Substring(0, indexE) & "×10" & se
        End If
        Return sout
    End Function

#Region "Saving"
    Sub Autosave()
        If Project.HasChanged Then

            'Only save if we can read and write files
            Dim license As New ALicense
            ' Save permission is checked against the modeller model's node count. When saving is
            ' not allowed, the autosave is skipped silently.
            Dim licensedSpaceCodes = Project.ModelerModel.NumNodes
            Dim licenseErr As String = Nothing
            If Not license.SaveSolveOrScriptAllowed(licensedSpaceCodes, licenseErr) Then
                Exit Sub
            End If

            Try
                Dim currentSavePath = Project.FileNameForSaving
                Dim saveName As String
                ' A project never saved is autosaved as "unnamed". Otherwise the file takes the
                ' current name with AutoSaveExtension in place of its extension.
                If String.IsNullOrEmpty(currentSavePath) Then
                    saveName = "unnamed"
                Else
                    saveName = Path.GetFileNameWithoutExtension(currentSavePath)
                End If
                'Save file to Bridador temp folder
                Project.SaveLimlFile(Path.Combine(TempFolder, saveName & AutoSaveExtension), False, New SlowThreadBgw)
            Catch
                'E.g. lack of permissions
                Exit Sub
            End Try
        End If
    End Sub
#End Region

    Function PlaneNormal(model As ModelData, nodes As IEnumerable(Of Integer), ByRef errorMessage As String, aspectRatoThreshold As Double) As VectorDouble?
        Dim minimum(2) As VectorDouble
        minimum(0) = New VectorDouble(Double.MaxValue, Double.MaxValue, Double.MaxValue)
        minimum(1) = New VectorDouble(Double.MinValue, Double.MinValue, Double.MinValue)
        Dim nodeIdAtMinimum As New VectorDouble
        Dim nodeIdAtMaximum As New VectorDouble
        Dim numFaceNodes = 0
        ' nodes is enumerated twice, here and below, so it must give the same ids both times. For
        ' each axis this records the lowest and highest coordinate and the id of the node at each,
        ' held in VectorDouble slots.
        For Each i In nodes
            numFaceNodes += 1
            Dim posn = model.Mesh.Coordinates(i)
            For Each Axis In AllAxes
                If posn(Axis, 0) < minimum(0)(Axis, 0) Then
                    minimum(0)(Axis, 0) = posn(Axis, 0)
                    nodeIdAtMinimum(Axis, 0) = i
                End If
                If posn(Axis, 0) > minimum(1)(Axis, 0) Then
                    minimum(1)(Axis, 0) = posn(Axis, 0)
                    nodeIdAtMaximum(Axis, 0) = i
                End If
            Next
        Next

        If numFaceNodes < 3 Then
            errorMessage = "Less than 3 nodes are available for symmetry plane defined by face nodes."
            Return Nothing
        End If

        'Find two most far apart points
        Dim spans = minimum(1).Minus(minimum(0))
        Dim longestAxis As AxisType
        ' Ties go to the later axis. Equal X and Y spans pick Y, or Z if Z is at least as long.
        If spans.X > spans.Y Then
            If spans.X > spans.Z Then
                longestAxis = AxisType.X
            Else
                longestAxis = AxisType.Z
            End If
        Else
            If spans.Y > spans.Z Then
                longestAxis = AxisType.Y
            Else
                longestAxis = AxisType.Z
            End If
        End If

        Dim minNode = model.Mesh.Coordinates(nodeIdAtMinimum(longestAxis, 0))
        Dim maxNode = model.Mesh.Coordinates(nodeIdAtMaximum(longestAxis, 0))
        Dim most = maxNode.Minus(minNode)
        'Check all other points are not aligned with them
        Dim furthestDistanceFromLine = 0.0
        Dim furthestVector As VectorDouble
        For Each i In nodes
            Dim pn = model.Mesh.Coordinates(i)
            Dim minNode_pn = pn.Minus(minNode)
            'm is 'most'
            'm times t + minNode = pm
            'd is the part of minNode_pn perpendicular to m
            Dim t = minNode_pn(longestAxis, 0) / most(longestAxis, 0)
            Dim m_t = most.Times(t)
            Dim d = minNode_pn.Minus(m_t)
            Dim abslen = d.Magnitude
            If abslen > furthestDistanceFromLine Then
                furthestDistanceFromLine = abslen
                furthestVector = minNode_pn
            End If
        Next
        ' The largest offset is compared with the span along longestAxis. For example, an offset
        ' of 0.01 over a span of 10 is 0.001, which is rejected when aspectRatoThreshold is above
        ' that.
        If (furthestDistanceFromLine / most(longestAxis, 0)) < aspectRatoThreshold Then
            errorMessage = "All nodes are collinear with symmetry plane defined by face nodes."
            Return Nothing
        End If

        'Normal is most cross line from most to furthestVector
        Dim vectorNormal = most.Cross(furthestVector)
        Dim faceNormalNormalized As VectorDouble = vectorNormal.Normalized


        'Keep the normal in the positive Z half-space
        If faceNormalNormalized.Z < 0 Then
            faceNormalNormalized = faceNormalNormalized.Times(-1)
        End If
        Return faceNormalNormalized
    End Function

    ''' <summary>
    ''' For each point, x, in a set, perform x = transform * x
    ''' </summary>
    ''' <param name="numPoints"></param>
    ''' <param name="getPoint"></param>
    ''' <param name="setPoint"></param>
    ''' <param name="transform">Use Nothing to stop transform</param>
    Sub TransformPoints(numPoints As Integer, getPoint As DelegateIntegerToVector, setPoint As DelegateIntegerVector, transform As LittleMatrix)

        If transform Is Nothing Then Exit Sub

        ' Points are stored as columns of homogeneous coordinates with a fourth row of 1, so the
        ' translation part of the transform applies. Point ids run from 1 to numPoints.
        Dim points As New LittleMatrix(4, numPoints)

        For nodeId = 1 To numPoints
            For Axis = 1 To 3
                points(Axis, nodeId) = getPoint(nodeId)(Axis, 0)
            Next
            points(4, nodeId) = 1
        Next

        Dim newPoints As New LittleMatrix(4, numPoints)

        newPoints.MatrixMatrixMultiply(transform, points, 1, True, False)

        ' Only the first three rows are read back; the results are not divided by the fourth.
        For nodeId = 1 To numPoints
            Dim newPoint As New VectorDouble
            For Axis = 1 To 3
                newPoint(Axis, 0) = newPoints(Axis, nodeId)
            Next
            setPoint(nodeId, newPoint)
        Next

    End Sub

    ''' <summary>
    ''' Convert bytes to string of hex digits.
    ''' Used for security.
    ''' </summary>
    ''' <param name="bytes"></param>
    ''' <returns></returns>
    Public Function ToHexString(bytes As Byte()) As String
        Dim sb As New StringBuilder(bytes.Length * 2)
        For Each b As Byte In bytes
            ' Two lower-case digits per byte: {10, 255} gives "0aff".
            sb.AppendFormat("{0:x2}", b)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Convert string of even number of hex digits to byte array.
    ''' Used for security.
    ''' </summary>
    ''' <param name="hex"></param>
    ''' <returns></returns>
    Public Function FromHexString(hex As String) As Byte()
        Dim length = CInt(hex.Length / 2)
        Dim output(length - 1) As Byte
        For a = 0 To length - 1
            ' Each pair is read as base 16 in either case. A non-hex pair makes Convert.ToByte
            ' throw.
            output(a) = Convert.ToByte(hex.Substring(a * 2, 2), 16)
        Next
        Return output
    End Function

    ''' <summary>
    ''' Return a new axis chosen by advancing by nextAxis from axis. For 0 &lt;= nextAxis &lt; 3. 
    ''' For example if axis is AxisType.X and nextAxis = 2, returns AxisType.Z.
    ''' </summary>
    ''' <param name="axis"></param>
    ''' <param name="nextAxis">0 for axis itself, 1 for next axis, 2 for second next axis</param>
    ''' <returns></returns>
    Function ChooseAxis(axis As AxisType, nextAxis As Integer) As AxisType
        Debug.Assert(0 <= nextAxis And nextAxis < 3)
        ' The arithmetic relies on X, Y and Z having the values 1, 2 and 3. It wraps round, so X
        ' with nextAxis 2 gives Z, and Z with nextAxis 1 gives X.
        Return ((axis - 1 + nextAxis) Mod 3) + 1
    End Function

    ''' <summary>
    ''' overclosure is how much the gap is closed
    ''' k is stiffness when high overclosures
    ''' forceAtInfiity is force at large overclosure
    ''' 
    ''' Returns a gap modulus smoothly varying between 0 and k.
    ''' </summary>
    ''' <param name="overclosure"></param>
    ''' <param name="k"></param>
    ''' <param name="forceAtInfinity"></param>
    ''' <returns></returns>
    Function LinearGapModulus(overclosure As Double, k As Double, forceAtInfinity As Double) As Double
        If forceAtInfinity = 0 Then
            ' With no forceAtInfinity the modulus is a step: k from zero overclosure upward, 0
            ' below.
            Return If(overclosure >= 0, k, 0)
        End If
        ' The arctangent gives k/2 at zero overclosure and tends to 0 and k at the extremes, with
        ' c setting the width. For k 1000 and forceAtInfinity 10, c is about 0.0314, and an
        ' overclosure equal to c gives 750.
        Dim c = forceAtInfinity * Math.PI / k
        Return k * (1 / 2 + 1 / Math.PI * Math.Atan(overclosure / c))
    End Function

    Function DegToRad(degrees As Double) As Double
        Return degrees * Math.PI / 180
    End Function

    Function RadToDeg(radians As Double) As Double
        Return radians * 180 / Math.PI
    End Function

End Module
