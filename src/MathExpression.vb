''' <summary>
''' Parses and evaluates infix arithmetic with + - * / ^, unary signs, brackets, trig and log
''' functions, pi, e and caller-named variables. The caller constructs it with the text, calls
''' AddVariable, and then calls Parse. Parse tokenizes by longest symbol match with a number-parsing
''' fallback, then turns the tokens into reverse Polish order with a shunting-yard pass. SetVariable
''' and Evaluate can then run any number of times, because variable tokens read their values from
''' the shared symbol table only when evaluated. The symbol table is an ArrayList of TokenDefinition
''' rows indexed by tokentype value, and every MathToken keeps a reference to it. Most syntax
''' problems are not thrown; they set flags in a per-character array that callers read with
''' IsCharAnError, and GenerateString renders the reverse Polish form as text.
''' </summary>
Public Class MathExpression

    ''' <summary>
    ''' Values double as SymbolTable indexes: none=0 through e=20 match the constructor's fixed
    ''' rows, and variableStart=21 is the row of the first added variable. Later variable tokens
    ''' carry type values above every named member.
    ''' </summary>
    Enum tokentype
        none
        number
        plus
        minus
        times
        divide
        exponent
        unaryplus
        unaryminus
        openbracket
        closebracket
        argumentseperator
        sin
        cos
        tan
        asin
        acos
        atan
        ln
        pi
        e
        variableStart
    End Enum

    ''' <summary>
    ''' Role a token plays in InfixToRPN and Evaluate; numbers, pi, e and variables are all
    ''' operands.
    ''' </summary>
    Enum tokenusage
        operand
        binaryoperator
        unaryprefixoperator
        leftbracket
        rightbracket
        functn
        argumentseperator
    End Enum

    ''' <summary>
    ''' One SymbolTable row. Associativity is -1 for left-associative and +1 for right-associative
    ''' binary operators, 0 otherwise. NumberOfOperands tells Evaluate how many stack values to pop.
    ''' </summary>
    Private Structure TokenDefinition
        Public ReadOnly Symbol As String
        Public ReadOnly Usage As tokenusage
        Public ReadOnly Precedence As Integer
        Public ReadOnly Associativity As Integer
        Public ReadOnly NumberOfOperands As Integer
        ''' <summary>
        ''' Only meaningful for variable rows, and the one field that is not ReadOnly, so
        ''' SetVariable can change it on a copy.
        ''' </summary>
        Public Value As Double

        Public Sub New(ByVal theSymbol As String, ByVal theUsage As tokenusage, ByVal thePrecedence As Integer, ByVal theAssociativity As Integer, ByVal theNumOperands As Integer)
            Me.Symbol = theSymbol
            Me.Usage = theUsage
            Me.Precedence = thePrecedence
            Me.Associativity = theAssociativity
            Me.NumberOfOperands = theNumOperands
            Me.Value = 0.0
        End Sub
    End Structure 'TokenDefinition

    ''' <summary>
    ''' A token's type indexes SymbolTable, _value holds a number literal, and startPosition is the
    ''' character index used to flag errors.
    ''' </summary>
    Private Structure MathToken
        Public ReadOnly type As tokentype
        Private _value As Double
        Public ReadOnly startPosition As Integer
        ''' <summary>
        ''' The same ArrayList the expression owns, so SetVariable calls made after Parse are seen
        ''' by tokens created during Parse.
        ''' </summary>
        Private SymbolTable As ArrayList
        Public Sub New(ByVal newType As tokentype, ByVal position As Integer, ByRef symbols As ArrayList)
            Me.type = newType
            Me.startPosition = position
            Me.SymbolTable = symbols
        End Sub

        Public Sub New(ByVal newValue As Double, ByVal position As Integer, ByRef symbols As ArrayList)
            Me.type = tokentype.number
            Me._value = newValue
            Me.startPosition = position
            Me.SymbolTable = symbols
        End Sub

        ''' <summary>
        ''' Usage, Precedence and Associativity are read from the table row for this type rather
        ''' than stored in the token.
        ''' </summary>
        Public Function Usage() As tokenusage
            Return CType(Me.SymbolTable.Item(Me.type), TokenDefinition).Usage
        End Function

        Public Function Precedence() As Integer
            Return CType(Me.SymbolTable.Item(Me.type), TokenDefinition).Precedence
        End Function

        Public Function Associativity() As Integer
            Return CType(Me.SymbolTable.Item(Me.type), TokenDefinition).Associativity
        End Function

        Public ReadOnly Property Value() As Double
            Get
                ' Numbers return their parsed literal; e and pi return the Math constants.
                Select Case Me.type
                    Case tokentype.number
                        Return Me._value
                    Case tokentype.e
                        Return Math.E
                    Case tokentype.pi
                        Return Math.PI
                End Select
                ' Variables read the current table value, so the result reflects the latest
                ' SetVariable when Evaluate runs, not the value at Parse time.
                If Me.type >= tokentype.variableStart Then
                    Return CType(Me.SymbolTable.Item(Me.type), TokenDefinition).Value
                End If
                ' Operators, functions, brackets and none have no value.
                Throw New Exception("E237854")
            End Get
        End Property
    End Structure 'MathToken

    Private OriginalExpression As String
    ''' <summary>
    ''' One flag per character of OriginalExpression, set by Tokenize, InfixToRPN and Evaluate.
    ''' After construction flags are only ever set to True, so they accumulate across Parse and
    ''' Evaluate calls.
    ''' </summary>
    Private ErrorPositions As Boolean()
    ''' <summary>
    ''' Output of InfixToRPN; it stays Nothing until Parse runs, so Evaluate and GenerateString need
    ''' Parse first.
    ''' </summary>
    Private RPNExpression As ArrayList
    Private SymbolTable As ArrayList = New ArrayList()

    'Creates a new MathExpression based on a user-specified string
    Public Sub New(ByVal Expression As String)
        ' Finds the highest named type other than variableStart (20, for e). This creates exactly
        ' 21 placeholder rows, so the first AddVariable lands at index 21, equal to variableStart.
        Dim maxID As Integer = 0
        For Each mtt As tokentype In System.Enum.GetValues(GetType(tokentype))
            If mtt > maxID And mtt <> tokentype.variableStart Then maxID = mtt
        Next
        For J As Integer = 0 To maxID
            Me.SymbolTable.Add(Nothing)
        Next
        Me.SymbolTable.Item(0) = New TokenDefinition("", tokenusage.binaryoperator, 0, 0, 0)     'errors
        Me.SymbolTable.Item(1) = New TokenDefinition("", tokenusage.operand, 0, 0, 0)     'number
        ' Precedence is 1 for + and -, 2 for * and /, 3 for unary signs, and 4 for ^. Only ^ is
        ' right-associative, so 2^3^2 becomes 2 3 2 ^ ^, which is 2^9 = 512.
        Me.SymbolTable.Item(2) = New TokenDefinition("+", tokenusage.binaryoperator, 1, -1, 2)     'plus
        Me.SymbolTable.Item(3) = New TokenDefinition("-", tokenusage.binaryoperator, 1, -1, 2)     'minus
        Me.SymbolTable.Item(4) = New TokenDefinition("*", tokenusage.binaryoperator, 2, -1, 2)     'times
        Me.SymbolTable.Item(5) = New TokenDefinition("/", tokenusage.binaryoperator, 2, -1, 2)     'divided by
        Me.SymbolTable.Item(6) = New TokenDefinition("^", tokenusage.binaryoperator, 4, +1, 2)     'exponent
        ' Unary signs share their text with binary + and -. Tokenize always matches the binary row
        ' first and then decides between the two from the previous token.
        Me.SymbolTable.Item(7) = New TokenDefinition("+", tokenusage.unaryprefixoperator, 3, 0, 1)   'unary plus
        Me.SymbolTable.Item(8) = New TokenDefinition("-", tokenusage.unaryprefixoperator, 3, 0, 1)   'unary minus
        Me.SymbolTable.Item(9) = New TokenDefinition("(", tokenusage.leftbracket, 0, 0, 0)  'left bracket
        Me.SymbolTable.Item(10) = New TokenDefinition(")", tokenusage.rightbracket, 0, 0, 0) 'right bracket
        Me.SymbolTable.Item(11) = New TokenDefinition(";", tokenusage.argumentseperator, 0, 0, 0)  'argument seperator
        Me.SymbolTable.Item(12) = New TokenDefinition("sin", tokenusage.functn, 0, 0, 1) 'function sin()
        Me.SymbolTable.Item(13) = New TokenDefinition("cos", tokenusage.functn, 0, 0, 1) 'function cos()
        Me.SymbolTable.Item(14) = New TokenDefinition("tan", tokenusage.functn, 0, 0, 1) 'function tan()
        Me.SymbolTable.Item(15) = New TokenDefinition("asin", tokenusage.functn, 0, 0, 1)  'function asin()
        Me.SymbolTable.Item(16) = New TokenDefinition("acos", tokenusage.functn, 0, 0, 1)  'function acos()
        Me.SymbolTable.Item(17) = New TokenDefinition("atan", tokenusage.functn, 0, 0, 1)  'function atan()
        ' The natural logarithm is written log and computed with Math.Log in Evaluate; the trig
        ' functions work in radians.
        Me.SymbolTable.Item(18) = New TokenDefinition("log", tokenusage.functn, 0, 0, 1)  'function ln()
        Me.SymbolTable.Item(19) = New TokenDefinition("pi", tokenusage.operand, 0, 0, 0)
        Me.SymbolTable.Item(20) = New TokenDefinition("e", tokenusage.operand, 0, 0, 0)
        Me.OriginalExpression = Expression
        ' One error flag per character; an empty expression gives an empty array.
        ReDim Me.ErrorPositions(Me.OriginalExpression.Length - 1)

    End Sub

    ''' <summary>
    ''' Appends a row, so the first added variable is varID 1 for SetVariable, the second is varID
    ''' 2, and so on. The name is lowercased to match the lowercased expression. Variables must be
    ''' added before Parse to be recognised.
    ''' </summary>
    Public Sub AddVariable(ByVal varName As String)
        Me.SymbolTable.Add(New TokenDefinition(varName.ToLower(), tokenusage.operand, 0, 0, 0))
    End Sub

    Public Sub SetVariable(ByVal varID As Integer, ByVal value As Double)
        ' varID is 1-based: varID 1 maps to row variableStart, which is 21.
        Dim BIBO As TokenDefinition = CType(Me.SymbolTable.Item(tokentype.variableStart + varID - 1), TokenDefinition)
        BIBO.Value = value
        ' The row is a Structure boxed in the ArrayList, so CType yields a copy; writing the copy
        ' back is what makes the new value stick.
        Me.SymbolTable.Item(tokentype.variableStart + varID - 1) = BIBO
    End Sub

    ''' <summary>
    ''' Must run before Evaluate or GenerateString. It rebuilds RPNExpression but does not clear
    ''' earlier error flags.
    ''' </summary>
    Public Sub Parse()
        Me.InfixToRPN(Me.Tokenize())
    End Sub

    'Evaluate a previously parsed mathematical expression contained in an array of tokens
    Public Function Evaluate() As Double
        ' Stack machine over RPNExpression: operands are pushed, and operators and functions pop
        ' their operands and push a number token holding the result.
        Dim paramStack As New Stack()
        Dim thisToken As MathToken
        Dim O1 As Double
        Dim O2 As Double
        Dim result As MathToken

        ' Each MathToken arrives as an unboxed copy, so RPNExpression is left untouched and
        ' Evaluate can be repeated after new SetVariable calls.
        For Each thisToken In Me.RPNExpression
            result = New MathToken(tokentype.none, 0, Me.SymbolTable)
            If thisToken.Usage() = tokenusage.operand Then
                paramStack.Push(thisToken)
            Else
                ' With too few operands the operator's character is flagged and the operator is
                ' skipped without pushing anything. For example, 2+ becomes 2 + and returns 2 with
                ' the + flagged.
                If paramStack.Count >= CType(Me.SymbolTable.Item(thisToken.type), TokenDefinition).NumberOfOperands Then
                    Select Case CType(Me.SymbolTable.Item(thisToken.type), TokenDefinition).NumberOfOperands
                        Case 1
                            result = CType(paramStack.Pop(), MathToken)
                            O1 = result.Value
                        Case 2
                            ' The right operand is on top, so it is popped into O2 first: for 8 2
                            ' / this gives O1=8, O2=2 and a result of 4.
                            result = CType(paramStack.Pop(), MathToken)
                            O2 = result.Value
                            result = CType(paramStack.Pop(), MathToken)
                            O1 = result.Value
                    End Select

                    Select Case thisToken.type
                        Case tokentype.plus
                            result = New MathToken(O1 + O2, 0, Me.SymbolTable)
                        Case tokentype.minus
                            result = New MathToken(O1 - O2, 0, Me.SymbolTable)
                        Case tokentype.times
                            result = New MathToken(O1 * O2, 0, Me.SymbolTable)
                        Case tokentype.divide
                            result = New MathToken(O1 / O2, 0, Me.SymbolTable)
                        Case tokentype.exponent
                            result = New MathToken(O1 ^ O2, 0, Me.SymbolTable)
                        Case tokentype.unaryplus
                            result = New MathToken(O1, 0, Me.SymbolTable)
                        Case tokentype.unaryminus
                            result = New MathToken(-O1, 0, Me.SymbolTable)
                        Case tokentype.sin
                            result = New MathToken(Math.Sin(O1), 0, Me.SymbolTable)
                        Case tokentype.cos
                            result = New MathToken(Math.Cos(O1), 0, Me.SymbolTable)
                        Case tokentype.tan
                            result = New MathToken(Math.Tan(O1), 0, Me.SymbolTable)
                        Case tokentype.asin
                            result = New MathToken(Math.Asin(O1), 0, Me.SymbolTable)
                        Case tokentype.acos
                            result = New MathToken(Math.Acos(O1), 0, Me.SymbolTable)
                        Case tokentype.atan
                            result = New MathToken(Math.Atan(O1), 0, Me.SymbolTable)
                        Case tokentype.ln
                            result = New MathToken(Math.Log(O1), 0, Me.SymbolTable)
                    End Select
                    paramStack.Push(result)
                Else
                    'error
                    Me.ErrorPositions(thisToken.startPosition) = True
                End If
            End If
        Next
        ' Exactly one value left is the answer. Its Value also resolves pi, e or a variable when
        ' the whole expression was that single operand.
        If paramStack.Count = 1 Then
            result = CType(paramStack.Peek(), MathToken)
            Return result.Value
        End If
        ' Zero or several leftover values, as with an empty text or 2 3, flag every character. The
        ' function then ends without Return, giving the Double default 0.
        For J As Integer = 0 To Me.ErrorPositions.Length - 1
            Me.ErrorPositions(J) = True
        Next
    End Function

    ''' <summary>
    ''' Renders RPNExpression with a space before each token. Unary minus and plus appear as _ and #
    ''' so they differ from the binary forms; for example, -2^2 gives " 2 2 ^ _".
    ''' </summary>
    Public Function GenerateString() As String
        ' Starts as Nothing; VB string concatenation treats it as empty, and an empty
        ' RPNExpression returns Nothing.
        Dim e As String
        Dim thisToken As MathToken
        Dim thisTK As TokenDefinition

        For Each thisToken In Me.RPNExpression
            e += " "
            Select Case thisToken.type
                Case tokentype.none
                    e += "?"
                Case tokentype.number
                    e += CType(thisToken.Value, String)
                Case Else
                    If thisToken.type = tokentype.unaryminus Then
                        e += "_"
                    ElseIf thisToken.type = tokentype.unaryplus Then
                        e += "#"
                    Else
                        thisTK = CType(Me.SymbolTable.Item(thisToken.type), TokenDefinition)
                        e += thisTK.Symbol
                    End If
            End Select
        Next

        Return e
    End Function

    ''' <summary>
    ''' Returns False for positions beyond the array or before ErrorPositions exists; flags stay set
    ''' until a new object is built.
    ''' </summary>
    Public Function IsCharAnError(ByVal charPos As Integer) As Boolean

        If Not Me.ErrorPositions Is Nothing AndAlso _
            charPos < Me.ErrorPositions.Length AndAlso ErrorPositions(charPos) Then
            Return True
        Else
            Return False
        End If

    End Function


    'Turns the user passed string into an array of MathTokens, adding operands
    Private Function Tokenize() As ArrayList
        Dim NewTokens As New ArrayList()
        Dim thisSymbol As String
        Dim thisNumber As Double
        Dim numOfCharsMatched As Integer
        Dim thisTokenType As tokentype
        Dim topToken As MathToken
        Dim currentToken As MathToken

        'change to lowercase
        Dim trimmedExpression As String = Me.OriginalExpression.ToLower()
        ' Typed semicolons are flagged even though they still tokenize as separators; commas,
        ' replaced next, are the accepted argument separator.
        For J As Integer = 0 To trimmedExpression.Length - 1
            If trimmedExpression.Chars(J) = ";" Then Me.ErrorPositions(J) = True
        Next

        'Replace commas with semicolons
        trimmedExpression = trimmedExpression.Replace(",", ";")

        'Loop through all chars in string
        Dim positionPointer As Integer = 0
        'Skip spaces and tabs
        While positionPointer <> trimmedExpression.Length AndAlso _
            (trimmedExpression.Substring(positionPointer, 1) = " " Or trimmedExpression.Substring(positionPointer, 1) = vbTab)
            ' positionPointer always stays an index into the original text, so every token's
            ' startPosition can flag the character it began at.
            positionPointer += 1
        End While
        While positionPointer < trimmedExpression.Length
            thisTokenType = tokentype.none
            numOfCharsMatched = 0

            'search for usual symbols, like +, -, /..
            'Look for longest symbol
            For J As Integer = 0 To Me.SymbolTable.Count - 1
                ' Longest match over every row, variables included. The strict > keeps the
                ' earliest row on ties, so + and - match binary rows 2 and 3, and a variable named
                ' like a built-in never wins. A variable named pix still beats pi because it is
                ' longer.
                thisSymbol = CType(Me.SymbolTable.Item(J), TokenDefinition).Symbol
                If Not thisSymbol Is Nothing AndAlso
                trimmedExpression.Length - positionPointer >= thisSymbol.Length() AndAlso
                    trimmedExpression.Substring(positionPointer, thisSymbol.Length()) = thisSymbol AndAlso
                    thisSymbol.Length() > numOfCharsMatched Then
                    thisTokenType = CType(J, tokentype)
                    numOfCharsMatched = thisSymbol.Length()
                End If
            Next

            '...and numbers
            If thisTokenType = tokentype.none Then
                ' Only runs when no symbol matched. It takes the longest substring, up to 40
                ' characters, that Double.TryParse accepts; in 1e5*2 it takes 1e5 as 100000. Signs
                ' never join the number because + and - match as symbols first.
                For J As Integer = System.Math.Min(40, trimmedExpression.Length - positionPointer) To 1 Step -1
                    If Double.TryParse(trimmedExpression.Substring(positionPointer, J), thisNumber) Then
                        thisTokenType = tokentype.number
                        numOfCharsMatched = J
                        Exit For
                    End If
                Next
            End If

            'Did the search go wrong?
            If thisTokenType = tokentype.none Then
                ' Nothing matched: flag this one character and skip it, adding no token.
                numOfCharsMatched = 1
                Me.ErrorPositions(positionPointer) = True
            End If

            'Differentiate between unary and binary minus+plus
            Dim lastToken As MathToken
            ' A minus becomes binary only after an operand or a close bracket, as in 2-3 or (1)-3.
            ' At the start, or after (, an operator, a function or a separator, it is unary, as in
            ' -x or 2*-3.
            If thisTokenType = tokentype.minus Or thisTokenType = tokentype.unaryminus Then
                thisTokenType = tokentype.unaryminus
                If NewTokens.Count > 0 Then
                    topToken = CType(NewTokens.Item(NewTokens.Count - 1), MathToken)
                    If topToken.Usage() = tokenusage.operand Or topToken.Usage() = tokenusage.rightbracket Then
                        thisTokenType = tokentype.minus
                    End If
                End If
            End If
            ' Same rule as for minus, applied to plus.
            If thisTokenType = tokentype.plus Or thisTokenType = tokentype.unaryplus Then
                thisTokenType = tokentype.unaryplus
                If NewTokens.Count > 0 Then
                    lastToken = CType(NewTokens.Item(NewTokens.Count - 1), MathToken)
                    If lastToken.Usage() = tokenusage.operand Or lastToken.Usage() = tokenusage.rightbracket Then
                        thisTokenType = tokentype.plus
                    End If
                End If
            End If

            'add the token to the list
            If thisTokenType = tokentype.number Then
                ' thisNumber still holds the TryParse result, and positionPointer is this token's
                ' first character.
                NewTokens.Add(New MathToken(thisNumber, positionPointer, Me.SymbolTable))
            ElseIf thisTokenType <> tokentype.none Then
                NewTokens.Add(New MathToken(thisTokenType, positionPointer, Me.SymbolTable))
            End If

            ' Advance past the match, then past any spaces and tabs.
            positionPointer += numOfCharsMatched

            'Skip spaces and tabs
            While positionPointer <> trimmedExpression.Length AndAlso _
                (trimmedExpression.Substring(positionPointer, 1) = " " Or trimmedExpression.Substring(positionPointer, 1) = vbTab)
                positionPointer += 1
            End While
        End While
        Return NewTokens
    End Function

    ''' <summary>
    ''' Shunting-yard conversion: operands go straight to the output, while operators, functions and
    ''' brackets wait on paramStack. Mismatches flag the offending token's position instead of
    ''' throwing.
    ''' </summary>
    Private Sub InfixToRPN(ByVal InfixTokens As ArrayList)
        Dim tempToken As MathToken
        Dim paramStack As Stack = New Stack()

        Me.RPNExpression = New ArrayList
        Me.RPNExpression.Clear()

        For Each thisToken As MathToken In InfixTokens
            Select Case thisToken.Usage()
                Case tokenusage.operand
                    Me.RPNExpression.Add(thisToken)
                Case tokenusage.functn
                    paramStack.Push(thisToken)
                Case tokenusage.argumentseperator
                    ' Moves operators back to the nearest open bracket so the current argument is
                    ' complete. If the stack empties first, the separator lies outside any bracket
                    ' and is flagged.
                    If paramStack.Count > 0 Then
                        tempToken = CType(paramStack.Peek(), MathToken)
                        While (tempToken.type <> tokentype.openbracket) And (paramStack.Count > 0)
                            tempToken = CType(paramStack.Pop(), MathToken)
                            Me.RPNExpression.Add(tempToken)
                            If paramStack.Count > 0 Then
                                tempToken = CType(paramStack.Peek(), MathToken)
                            Else
                                Me.ErrorPositions(thisToken.startPosition) = True
                            End If
                        End While
                    Else
                        'error
                        Me.ErrorPositions(thisToken.startPosition) = True
                    End If
                ' Unary signs are pushed without popping, so in 2*-3 the minus waits above * and
                ' applies to 3 only.
                Case tokenusage.unaryprefixoperator
                    paramStack.Push(thisToken)
                Case tokenusage.binaryoperator
                    If paramStack.Count > 0 Then
                        tempToken = CType(paramStack.Peek(), MathToken)
                        ' Pops waiting operators that bind at least as tightly for
                        ' left-associative tokens, or strictly tighter for the right-associative
                        ' ^. For -2^2, unary minus (3) is not above ^ (4), so the output is 2 2 ^
                        ' _, which is -4. For -2*3, unary minus (3 >= 2) is popped first.
                        While ((tempToken.Usage() = tokenusage.binaryoperator) Or (tempToken.Usage() = tokenusage.unaryprefixoperator)) And _
                            (((thisToken.Associativity() = -1) And (tempToken.Precedence >= thisToken.Precedence)) Or _
                            ((thisToken.Associativity() = +1) And (tempToken.Precedence > thisToken.Precedence))) And _
                            (paramStack.Count > 0)
                            Me.RPNExpression.Add(paramStack.Pop())
                            If paramStack.Count > 0 Then
                                tempToken = CType(paramStack.Peek(), MathToken)
                            End If
                        End While
                    End If
                    paramStack.Push(thisToken)
                Case tokenusage.leftbracket
                    paramStack.Push(thisToken)
                Case tokenusage.rightbracket
                    ' Pops to the output until the matching ( is popped and discarded. An empty
                    ' stack means no matching bracket, which is flagged at the ).
                    Do
                        If paramStack.Count > 0 Then
                            tempToken = CType(paramStack.Pop(), MathToken)
                            If tempToken.type <> tokentype.openbracket Then
                                Me.RPNExpression.Add(tempToken)
                            End If
                        Else
                            'error
                            Me.ErrorPositions(thisToken.startPosition) = True
                        End If
                    Loop Until (tempToken.type = tokentype.openbracket) Or (paramStack.Count = 0)
                    If tempToken.type <> tokentype.openbracket Then
                        'error
                        Me.ErrorPositions(thisToken.startPosition) = True
                    End If
                    ' A function directly under the bracket owns it, so sin(x) gives x sin.
                    If paramStack.Count > 0 Then
                        tempToken = CType(paramStack.Peek(), MathToken)
                        If tempToken.Usage() = tokenusage.functn Then
                            tempToken = CType(paramStack.Pop(), MathToken)
                            Me.RPNExpression.Add(tempToken)
                        End If
                    End If
            End Select
        Next

        ' Leftover operators go to the output; a leftover ( has no closing bracket and is flagged
        ' at its own position.
        While paramStack.Count > 0
            tempToken = CType(paramStack.Pop(), MathToken)
            If tempToken.type = tokentype.openbracket Or tempToken.type = tokentype.closebracket Then
                'error
                Me.ErrorPositions(tempToken.startPosition) = True
            Else
                Me.RPNExpression.Add(tempToken)
            End If
        End While
    End Sub

End Class
