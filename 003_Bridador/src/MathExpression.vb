Option Strict On

''' <summary>
''' Represents a mathematical expression which is evaluated in reverse polish notation.
''' </summary>
''' <remarks>
''' Supports following operators: +,-,*,/,^ (exponentiation), and enclosing brackets: ().
''' </remarks>
Friend Class MathExpression

    ''' <summary>
    ''' Tokens' properties during instantiation: symbol, usage and operator precedence, associativity, and the number of operands
    ''' </summary>
    ''' <remarks>'Number' is a variable, its value can be re-assigned during Evaluation.
    ''' used to be 'readonly' ; set to public for unit testing
    ''' </remarks>
    Private Structure TokenDefinition
        Public ReadOnly Symbol As String
        Public ReadOnly Usage As tokenusage
        Public ReadOnly Precedence As Integer
        Public ReadOnly Associativity As Integer
        Public ReadOnly NumberOfOperands As Integer
        Public Value As Double

        Sub New(theSymbol As String, theUsage As tokenusage, thePrecedence As Integer, theAssociativity As Integer, theNumOperands As Integer)
            Me.Symbol = theSymbol
            Me.Usage = theUsage
            Me.Precedence = thePrecedence
            Me.Associativity = theAssociativity
            Me.NumberOfOperands = theNumOperands
            Me.Value = 0
        End Sub
    End Structure
    ''' <summary>
    ''' Symbol table for Tokens(operators + operands, left and right brackets)
    ''' , Symbol is case and width sensitive
    ''' </summary>
    ''' <remarks>used to be shared; modified for unit testing</remarks>
    Private SymbolTable As List(Of TokenDefinition)


    '1. if adding a new entry kind, modify: enum tokentype; MathToken.value; Symbol Table in New()
    Public Enum tokentype
        ''' <summary>the string in a token is not recognised as valid. error condition.</summary>
        none = 0
        number = 1
        plus = 2
        minus = 3
        times = 4
        divide = 5
        exponent = 6
        unaryplus = 7
        unaryminus = 8
        openbracket = 9
        closebracket = 10
        ''' <summary>A character used for separating the arguments of a function</summary>
        argumentseparator = 11
        '''<summary>Implement new functions here</summary>
        sin = 12
        cos = 13
        tan = 14
        asin = 15
        acos = 16
        atan = 17
        ln = 18
        pi = 19
        e = 20
        abs = 21
        sqrt = 22
        atan2 = 23
        heaviside = 24
        unittriangle = 25
        max = 26
        min = 27

        ''' <summary>
        '''variableStart + i is the type of a variable,
        ''' where i is a 1-based ID for the current expression object
        ''' </summary>
        ''' <remarks>
        ''' this is needed to keep enum values the same for different objects
        ''' </remarks>
        variableStart = 28
    End Enum


    Public Enum tokenusage
        operand = 0 'number, variable, e, pi
        binaryoperator = 1
        unaryprefixoperator = 2
        leftbracket = 3
        rightbracket = 4
        functn = 5
        argumentseparator = 6
    End Enum


    ''' <summary>
    ''' Retrieves a list of symbols for Tokens that are reserved
    ''' </summary>
    ''' <returns>A list of reserved symbols</returns>
    Public Shared Function ReservedOperatorSymbols() As IList(Of String)
        Return New String() {"+", "-", "*", "/", "^", "(", ")", "<", ">", "|", "!", "&", ",", ";", "."}
    End Function


    ''' <summary>
    ''' Represents a piece in tokenized mathematical expression,
    ''' including number, variable, operator and functions.
    ''' </summary>
    Private Structure MathToken

        Public ReadOnly type As tokentype
        Private _value As Double
        Public ReadOnly startPosition As Integer
        Private SymbolTable As List(Of TokenDefinition)

        Public Sub New(newType As tokentype, position As Integer, ByRef symbols As List(Of TokenDefinition))
            Me.type = newType
            Me.startPosition = position
            Me.SymbolTable = symbols
        End Sub

        ''' <summary>
        ''' For a number token
        ''' </summary>
        Public Sub New(newValue As Double, position As Integer, ByRef symbols As List(Of TokenDefinition))
            Me.type = tokentype.number
            Me._value = newValue
            Me.startPosition = position
            Me.SymbolTable = symbols
        End Sub

        Public Function Usage() As tokenusage
            Return SymbolTable(CInt(type)).Usage
        End Function

        Public Function Precedence() As Integer
            Return SymbolTable(CInt(type)).Precedence
        End Function

        Public Function Associativity() As Integer
            Return SymbolTable(CInt(type)).Associativity
        End Function

        Public ReadOnly Property Value() As Double
            Get
                Select Case type
                    Case tokentype.number
                        Return _value
                    Case tokentype.e
                        Return System.Math.E
                    Case tokentype.pi
                        Return System.Math.PI
                    Case Is >= tokentype.variableStart
                        Return SymbolTable(CInt(type)).Value
                    Case Else
                        Throw New Exception("E237854")
                End Select
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Marks whether error occurs on each character in raw expression
    ''' </summary>
    Private ErrorPositions As Boolean()

    ''' <summary>
    ''' Indicates whether the mathematical expression contains syntactical errors
    ''' </summary>
    Private _HasError As Boolean
    ''' <summary>
    ''' Indicates whether there is any syntacticall error in the mathematical exrepssion
    ''' </summary>
    Public ReadOnly Property HasError() As Boolean
        Get
            Return _HasError
        End Get
    End Property

    Private Sub SetError(position As Integer)
        Me._HasError = True
        Me.ErrorPositions(position) = True
    End Sub

    ''' <summary>
    ''' Represents the original input math expression string
    ''' </summary>
    ''' <remarks>read only</remarks>
    Public ReadOnly RawExpression As String


    ''' <summary>
    ''' Tokenizes the original input mathematical expression.
    ''' </summary>
    ''' <returns>Tokenized result in infix order in the form of ArrayList</returns>
    Private Function Tokenize() As ArrayList

        Dim temp As Double
        Dim InfixTokens As New ArrayList
        Dim matchSymbolLength As Integer
        Dim found As tokentype
        Dim symbol As String

        Dim expression = RawExpression

        For i = 0 To expression.Length - 1
            If expression(i) = ";" Then
                SetError(i)
            End If
        Next

        'for simplicity, replace , with ; in expression
        expression = expression.Replace(",", ";")

        Dim expPos = 0

        While expPos < expression.Length

            'skip spaces
            Do While expression.Substring(expPos, 1) = " " Or expression.Substring(expPos, 1) = vbTab
                expPos += 1
                If expPos = expression.Length Then Exit Do
            Loop

            If expPos = expression.Length Then Exit While

            found = tokentype.none
            matchSymbolLength = 0

            'assume unambiguous tokens: find the longest matching symbol in the symboltabel
            For i = 0 To SymbolTable.Count - 1
                symbol = SymbolTable(i).Symbol

                If symbol IsNot Nothing AndAlso expression.Length - expPos >= symbol.Length AndAlso expression.Substring(expPos, symbol.Length) = symbol Then

                    If symbol.Length > matchSymbolLength Then
                        found = CType(i, tokentype)
                        matchSymbolLength = symbol.Length
                    End If

                End If
            Next

            'if current token not a symbol then try for a number
            If found = 0 Then
                'number parsing : try to parse string up to this integer value of characters 
                'in decreasing magnitude from 40 to 1 (40 digits for a number is more than enough)
                For i As Integer = System.Math.Min(40, expression.Length - expPos) To 1 Step -1
                    'test out the first i characters in expression at location expPos, going in descending order of length
                    If Double.TryParse(expression.Substring(expPos, i), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, temp) Then
                        found = tokentype.number
                        matchSymbolLength = i
                        Exit For
                    End If
                Next
            End If

            'if still not found, then we have an unrecognised token
            If found = 0 Then
                matchSymbolLength = 1
                SetError(expPos)
            End If

            'differentiate unaryminus from minus by checking the preceding token for operands on right
            'a cruder version: "2**" won't be tagged as error

            If found = tokentype.minus Or found = tokentype.unaryminus Then
                found = tokentype.unaryminus
                If InfixTokens.Count > 0 Then
                    If CType(InfixTokens.Item(InfixTokens.Count - 1), MathToken).Usage = tokenusage.operand Or CType(InfixTokens.Item(InfixTokens.Count - 1), MathToken).Usage = tokenusage.rightbracket Then
                        found = tokentype.minus
                    End If
                End If
            End If

            If found = tokentype.plus Or found = tokentype.unaryplus Then
                found = tokentype.unaryplus
                If InfixTokens.Count > 0 Then
                    If CType(InfixTokens.Item(InfixTokens.Count - 1), MathToken).Usage = tokenusage.operand Or CType(InfixTokens.Item(InfixTokens.Count - 1), MathToken).Usage = tokenusage.rightbracket Then
                        found = tokentype.plus
                    End If
                End If
            End If

            'create and add a new token
            If found = tokentype.number Then
                InfixTokens.Add(New MathToken(temp, expPos, SymbolTable))
            ElseIf found <> tokentype.none Then
                InfixTokens.Add(New MathToken(found, expPos, SymbolTable))
            End If

            expPos += matchSymbolLength

        End While

        Return InfixTokens
    End Function


    ''' <summary>
    ''' Represents the mathematical expression in the form of reverse polish notation, a postfix tokenized sequence.
    ''' </summary>
    ''' <remarks>order: the left-most item is at the top of the stack, so the list is reversed when displaying or debugging.</remarks>
    Private RPNExpression As List(Of MathToken)


    ''' <summary>
    ''' Converts the expression in infix order into the form of reverse polish notation expression
    ''' </summary>
    ''' <param name="InfixTokens">expression in infix order</param>
    Private Sub InfixToRPN(ByVal InfixTokens As ArrayList)

        Dim opStack As New System.Collections.Generic.Stack(Of MathToken)

        RPNExpression = New List(Of MathToken)
        RPNExpression.Clear()

        Dim t, p As MathToken

        For Each t0 In InfixTokens
            t = CType(t0, MathToken)

            Select Case t.Usage

                Case tokenusage.operand
                    RPNExpression.Add(t)

                Case tokenusage.functn
                    opStack.Push(t)

                Case tokenusage.argumentseparator
                    If opStack.Count > 0 Then

                        p = opStack.Peek

                        'Loop while opStack not empty and not reached left bracket
                        While p.type <> tokentype.openbracket And opStack.Count > 0
                            p = opStack.Pop
                            RPNExpression.Add(p)
                            If opStack.Count > 0 Then
                                p = opStack.Peek
                            Else
                                SetError(t.startPosition)
                            End If
                        End While

                    Else
                        'function missing its left bracket or argument ( Someting like "sin;cos(pi" )
                        SetError(t.startPosition)
                    End If

                Case tokenusage.unaryprefixoperator
                    opStack.Push(t)

                Case tokenusage.binaryoperator
                    If opStack.Count > 0 Then

                        p = opStack.Peek

                        'remove ALL operators with higher precedence off the opstack and into the RPNexpression
                        While (p.Usage = tokenusage.binaryoperator _
                        Or p.Usage = tokenusage.unaryprefixoperator) _
                        And ((t.Associativity = -1 And p.Precedence >= t.Precedence) Or (t.Associativity = +1 And p.Precedence > t.Precedence)) _
                        And opStack.Count > 0

                            RPNExpression.Add(opStack.Pop)

                            If opStack.Count > 0 Then p = opStack.Peek

                        End While

                    End If
                    opStack.Push(t)

                Case tokenusage.leftbracket
                    opStack.Push(t)

                Case tokenusage.rightbracket

                    Do
                        If opStack.Count > 0 Then

                            p = opStack.Pop
                            If p.type <> tokentype.openbracket Then RPNExpression.Add(p)

                        Else
                            SetError(t.startPosition)
                        End If
                    Loop Until p.type = tokentype.openbracket Or opStack.Count = 0
                    If p.type <> tokentype.openbracket Then SetError(t.startPosition)

                    'if token at the top of the stack is a function then pop it onto the output
                    If opStack.Count > 0 Then
                        p = opStack.Peek
                        If p.Usage = tokenusage.functn Then
                            p = opStack.Pop
                            RPNExpression.Add(p)
                        End If
                    End If

            End Select
        Next

        'pop the remaining items from the stack into the postfix expression
        While opStack.Count > 0
            p = opStack.Pop
            If p.type = tokentype.openbracket Or p.type = tokentype.closebracket Then
                SetError(p.startPosition)
            Else
                RPNExpression.Add(p)
            End If
        End While

    End Sub

    ''' <summary>
    ''' Specifies if the math expression consists of just a simple number or -number
    ''' </summary>
    Public ReadOnly IsSimpleNumber As Boolean

    ''' <summary>
    ''' Constructs a MathExpression object given the expression as a string and 
    ''' also tokenizes and converts the expression into reverse polish notation expression.
    ''' </summary>
    ''' <param name="expression">math expression string</param>
    ''' <param name="varNames">variable names in the math expression</param>
    Public Sub New(expression As String, ParamArray varNames() As String)

        Me.RawExpression = expression

        'set up local symbol table
        SymbolTable = New List(Of TokenDefinition)

        'fill out the symbol table dimension
        Dim maxIndex = 0
        For Each tDummy As tokentype In [Enum].GetValues(GetType(tokentype))
            If tDummy > maxIndex And tDummy <> tokentype.variableStart Then
                maxIndex = tDummy
            End If
        Next
        For i = 0 To maxIndex
            SymbolTable.Add(New TokenDefinition)
        Next

        '***KEEP ORDER SAME AS 'tokentype'                  pos seq in tokentype,
        '***                                      'type  used to be called 'seq'
        SymbolTable(0) = New TokenDefinition("", tokenusage.binaryoperator, 0, 0, 0) 'pos
        SymbolTable(1) = New TokenDefinition("", tokenusage.operand, 0, 0, 0)       'number
        SymbolTable(2) = New TokenDefinition("+", tokenusage.binaryoperator, 1, -1, 2)
        SymbolTable(3) = New TokenDefinition("-", tokenusage.binaryoperator, 1, -1, 2)
        SymbolTable(4) = New TokenDefinition("*", tokenusage.binaryoperator, 2, -1, 2)
        SymbolTable(5) = New TokenDefinition("/", tokenusage.binaryoperator, 2, -1, 2)
        SymbolTable(6) = New TokenDefinition("^", tokenusage.binaryoperator, 4, +1, 2)
        SymbolTable(7) = New TokenDefinition("+", tokenusage.unaryprefixoperator, 3, 0, 1)
        SymbolTable(8) = New TokenDefinition("-", tokenusage.unaryprefixoperator, 3, 0, 1)
        SymbolTable(9) = New TokenDefinition("(", tokenusage.leftbracket, 0, 0, 0)
        SymbolTable(10) = New TokenDefinition(")", tokenusage.rightbracket, 0, 0, 0)
        SymbolTable(11) = New TokenDefinition(";", tokenusage.argumentseparator, 0, 0, 0)
        SymbolTable(12) = New TokenDefinition("sin", tokenusage.functn, 0, 0, 1)
        SymbolTable(13) = New TokenDefinition("cos", tokenusage.functn, 0, 0, 1)
        SymbolTable(14) = New TokenDefinition("tan", tokenusage.functn, 0, 0, 1)
        SymbolTable(15) = New TokenDefinition("asin", tokenusage.functn, 0, 0, 1)
        SymbolTable(16) = New TokenDefinition("acos", tokenusage.functn, 0, 0, 1)
        SymbolTable(17) = New TokenDefinition("atan", tokenusage.functn, 0, 0, 1)
        SymbolTable(18) = New TokenDefinition("log", tokenusage.functn, 0, 0, 1)
        SymbolTable(19) = New TokenDefinition("pi", tokenusage.operand, 0, 0, 0)
        SymbolTable(20) = New TokenDefinition("e", tokenusage.operand, 0, 0, 0)
        SymbolTable(21) = New TokenDefinition("abs", tokenusage.functn, 0, 0, 1)
        SymbolTable(22) = New TokenDefinition("sqrt", tokenusage.functn, 0, 0, 1)
        SymbolTable(23) = New TokenDefinition("atan2", tokenusage.functn, 0, 0, 2)
        SymbolTable(24) = New TokenDefinition("heaviside", tokenusage.functn, 0, 0, 1)
        SymbolTable(25) = New TokenDefinition("unittriangle", tokenusage.functn, 0, 0, 2)
        SymbolTable(26) = New TokenDefinition("max", tokenusage.functn, 0, 0, 2)
        SymbolTable(27) = New TokenDefinition("min", tokenusage.functn, 0, 0, 2)


        ReDim ErrorPositions(expression.Length - 1)
        Me._HasError = False


        'add variable names to symbol table 
        'must be in the same position as the corresponding arg in EvaluateSomeVars
        For Each v In varNames
            SymbolTable.Add(New TokenDefinition(v, tokenusage.operand, 0, 0, 0))
        Next


        InfixToRPN(Tokenize())

        If Not HasError Then

            Dim dummy1 As Double
            Dim noVariables = Double.TryParse(expression, dummy1)

            '2 locally simplified numeric expressions (all cases where no variables):
            IsSimpleNumber = noVariables AndAlso RPNExpression.Count = 1 AndAlso
                RPNExpression(0).type = tokentype.number AndAlso RPNExpression(0).Value = dummy1 _
                OrElse
                RPNExpression.Count = 2 AndAlso
                RPNExpression(0).type = tokentype.number AndAlso
                RPNExpression(0).Value() = -dummy1 AndAlso
                RPNExpression(1).type = tokentype.unaryminus _
                OrElse
                expression.Trim = ""
        Else
            IsSimpleNumber = False
        End If

    End Sub

    ''' <summary>
    ''' Sets variable value of tokens that mathematical expression includes.
    ''' </summary>
    ''' <param name="varID">ID for variable starting at 1</param>
    ''' <param name="value">variable value</param>
    Private Sub SetVariable(varID As Integer, value As Double)

        'get the variable's entry in the symbol table
        Dim td = SymbolTable(tokentype.variableStart + varID - 1)

        td.Value = value

        SymbolTable(tokentype.variableStart + varID - 1) = td
    End Sub

    Public Function HasVariable(varID As Integer) As Boolean

        For Each t0 In RPNExpression
            If CInt(t0.type) = tokentype.variableStart + varID - 1 Then
                Return True
            End If
        Next

        'else
        Return False
    End Function


    Public Function SubstituteVariable(oldVar As String, newVar As String, ByRef success As Boolean) As String

        'positions of all instances of oldvar 
        'SortedSet collection type for easy descending order enumeration, must be a set to avoid duplicates
        Dim occurrences As New SortedSet(Of Integer)

        'locate all instances of oldvar
        For Each thetoken In RPNExpression
            If thetoken.type >= tokentype.variableStart Then
                If SymbolTable(CInt(thetoken.type)).Symbol = oldVar Then
                    occurrences.Add(thetoken.startPosition)
                    success = True
                End If
            End If
        Next

        'replace with newvar
        Dim s = New System.Text.StringBuilder(RawExpression)
        Dim nOldVar = oldVar.Length
        Dim nNewVar = newVar.Length

        For Each position In occurrences.Reverse
            s.Remove(position, nOldVar)
            s.Insert(position, newVar)
        Next

        Return s.ToString
    End Function

    ''' <summary>
    ''' Evaluates the math expression that includes variable(s), return the value for the math expression.
    ''' </summary>
    ''' <param name="variableValues">variable values that math expression includes</param>
    ''' <returns>the value of the math expression</returns>
    Public Function Evaluate(ParamArray variableValues() As Double) As Double
        Dim hasVarIds As Integer() = New Integer(variableValues.GetUpperBound(0)) {}
        For i As Integer = 0 To hasVarIds.GetUpperBound(0)
            hasVarIds(i) = i + 1
        Next
        Return EvaluateSomeVars(hasVarIds, variableValues)
    End Function

    ''' <summary>
    ''' Evaluates the math expression which has variable(s), return the value for the math expression.
    ''' </summary>
    ''' <param name="variableValues">variable values that math expression includes</param>
    ''' <returns>the value of the math expression</returns>
    Public Function EvaluateSomeVars(hasVarIds As IList(Of Integer), ParamArray variableValues() As Double) As Double

        Dim operandStack As New Stack
        Dim operand, operand2, fnValue As Double

        'set variable values of those present in the expression
        For Each i In hasVarIds
            SetVariable(i, variableValues(i - 1))
        Next

        'evaluate rpn expression
        Dim rpnToken As MathToken
        For Each rpnToken0 In RPNExpression

            rpnToken = New MathToken(tokentype.none, 0, SymbolTable)

            Select Case rpnToken0.Usage

                Case tokenusage.operand
                    operandStack.Push(rpnToken0)

                Case Else
                    If operandStack.Count >= SymbolTable(CInt(rpnToken0.type)).NumberOfOperands Then
                        Select Case SymbolTable(CInt(rpnToken0.type)).NumberOfOperands
                            Case 1
                                operand = CType(operandStack.Pop, MathToken).Value
                            Case 2
                                operand2 = CType(operandStack.Pop, MathToken).Value 'swap sequence for 2 operands
                                operand = CType(operandStack.Pop, MathToken).Value
                        End Select

                        'Now we have the operands, do the math
                        Select Case rpnToken0.type 'tokenType
                            Case tokentype.plus
                                rpnToken = New MathToken(operand + operand2, 0, SymbolTable)
                            Case tokentype.minus
                                rpnToken = New MathToken(operand - operand2, 0, SymbolTable)
                            Case tokentype.times
                                rpnToken = New MathToken(operand * operand2, 0, SymbolTable)
                            Case tokentype.divide
                                rpnToken = New MathToken(operand / operand2, 0, SymbolTable)
                            Case tokentype.exponent
                                rpnToken = New MathToken(operand ^ operand2, 0, SymbolTable)
                            Case tokentype.unaryplus
                                rpnToken = New MathToken(operand, 0, SymbolTable)
                            Case tokentype.unaryminus
                                rpnToken = New MathToken(-operand, 0, SymbolTable)

                            'trigonometry
                            Case tokentype.sin
                                rpnToken = New MathToken(System.Math.Sin(operand), 0, SymbolTable)
                            Case tokentype.cos
                                rpnToken = New MathToken(System.Math.Cos(operand), 0, SymbolTable)
                            Case tokentype.tan
                                rpnToken = New MathToken(System.Math.Tan(operand), 0, SymbolTable)
                            Case tokentype.asin
                                rpnToken = New MathToken(System.Math.Asin(operand), 0, SymbolTable)
                            Case tokentype.acos
                                rpnToken = New MathToken(System.Math.Acos(operand), 0, SymbolTable)
                            Case tokentype.atan
                                rpnToken = New MathToken(System.Math.Atan(operand), 0, SymbolTable)

                            Case tokentype.ln
                                rpnToken = New MathToken(System.Math.Log(operand), 0, SymbolTable)

                            Case tokentype.abs
                                rpnToken = New MathToken(System.Math.Abs(operand), 0, SymbolTable)

                            Case tokentype.sqrt
                                rpnToken = New MathToken(System.Math.Sqrt(operand), 0, SymbolTable)

                            Case tokentype.atan2
                                'atan2(opposite,adjacent)
                                rpnToken = New MathToken(System.Math.Atan2(operand, operand2), 0, SymbolTable)

                            Case tokentype.heaviside
                                Dim fn As Double = 0
                                fn = 0.5
                                If operand < 0 Then fn = 0
                                If operand > 0 Then fn = 1
                                rpnToken = New MathToken(fn, 0, SymbolTable)

                            Case tokentype.unittriangle
                                'convenient defs: support single node elements
                                fnValue = 0
                                If operand <= 0 Then
                                    fnValue = Double.NaN
                                ElseIf System.Math.Abs(operand2) > operand / 2 Then
                                    fnValue = 0
                                Else
                                    fnValue = -4.0 / (operand ^ 2) * System.Math.Abs(operand2) + 2 / operand
                                End If
                                rpnToken = New MathToken(fnValue, 0, SymbolTable)


                            Case tokentype.max
                                rpnToken = New MathToken(System.Math.Max(operand, operand2), 0, SymbolTable)

                            Case tokentype.min
                                rpnToken = New MathToken(System.Math.Min(operand, operand2), 0, SymbolTable)

                        End Select

                        operandStack.Push(rpnToken)
                    Else
                        'Some binary operator lacks right operand
                        SetError(rpnToken0.startPosition)
                    End If

            End Select

        Next

        Dim retVal As Double
        If operandStack.Count = 1 Then
            'successful evaluation
            retVal = CType(operandStack.Peek, MathToken).Value
        Else
            'set error flags true on all characters in the math expression 
            For i As Integer = 0 To ErrorPositions.Length - 1
                SetError(i)
            Next
        End If

        Return If(HasError, 0, retVal)

    End Function


    ''' <summary>
    ''' Generates a string containing tokens, including number and operators, separate by SPACE.
    ''' </summary>
    ''' <remarks>for debug only</remarks>
    ''' <returns>string contains all tokens that generated</returns>
    Public Function GenerateString() As String
        'for debug only
        Dim rpnString As String

        For Each t In RPNExpression
            rpnString += " "
            Select Case t.type
                Case tokentype.none
                    rpnString += "?"
                Case tokentype.number
                    rpnString += CStr(t.Value)
                Case Else
                    If t.type = tokentype.unaryminus Then
                        rpnString += "_"
                    ElseIf t.type = tokentype.unaryplus Then
                        rpnString += "#"
                    Else
                        rpnString += SymbolTable(CInt(t.type)).Symbol
                    End If

            End Select
        Next
        Return rpnString
    End Function


    Public Function IsCharAnError(charPos As Integer) As Boolean
        If ErrorPositions Is Nothing OrElse charPos >= ErrorPositions.Length Then
            Return False
        Else
            Return ErrorPositions(charPos)
        End If
    End Function

End Class
