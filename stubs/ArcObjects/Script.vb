' Part of the ArcObjects stand-in: the Visual Basic Script subset that the field calculator and
' map algebra evaluate: numbers, [field] references, variables, + - * /, unary minus, parentheses,
' = <> < > <= >=, And, Atn, Sin, Cos, Round(x, digits), SetNull(condition, x); Dim, assignment
' and If / ElseIf / Else / End If; ' starts a comment.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace ESRI.ArcGIS.GeoDatabaseUI
    Friend NotInheritable Class Script
        ''' <summary>Thrown where a reference holds Null, so that the whole result is Null.</summary>
        Friend Class NullValue
            Inherits Exception
        End Class

        Friend Class Scope
            Friend ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Friend Reference As Func(Of String, Object)
        End Class

        Private Shared ReadOnly s_token As New Regex("\r\n|\n|\r|'[^\r\n]*|\[[^\]]*\]|(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?|[A-Za-z_]\w*|<>|<=|>=|\S")
        Private ReadOnly m_tokens As New List(Of String)
        Private m_pos As Integer

        Private Sub New(ByVal text As String)
            For Each m As Match In s_token.Matches(If(text, ""))
                If m.Value.StartsWith("'") Then Continue For
                m_tokens.Add(If(m.Value.Trim(ChrW(13), ChrW(10)) = "", vbLf, m.Value))
            Next
        End Sub

        Friend Shared Function CompileStatements(ByVal text As String) As Action(Of Scope)
            Dim script As New Script(text)
            Dim block As List(Of Action(Of Scope)) = script.ParseBlock()
            If script.Peek() <> "" Then Throw script.Unexpected()
            Return Sub(s) Run(block, s)
        End Function

        Friend Shared Function CompileExpression(ByVal text As String) As Func(Of Scope, Object)
            Dim script As New Script(text)
            Dim expression As Func(Of Scope, Object) = script.ParseExpression()
            While script.Accept(vbLf)
            End While
            If script.Peek() <> "" Then Throw script.Unexpected()
            Return expression
        End Function

        Private Shared Sub Run(ByVal block As List(Of Action(Of Scope)), ByVal s As Scope)
            For Each statement As Action(Of Scope) In block
                statement(s)
            Next
        End Sub

        Private Function Peek() As String
            Return If(m_pos < m_tokens.Count, m_tokens(m_pos), "")
        End Function

        Private Function Take() As String
            If m_pos >= m_tokens.Count Then Throw Unexpected()
            m_pos += 1
            Return m_tokens(m_pos - 1)
        End Function

        Private Function Accept(ByVal word As String) As Boolean
            If Not String.Equals(Peek(), word, StringComparison.OrdinalIgnoreCase) Then Return False
            m_pos += 1
            Return True
        End Function

        Private Sub Expect(ByVal word As String)
            If Not Accept(word) Then Throw Unexpected()
        End Sub

        Private Function Unexpected() As Exception
            Return New FormatException("Syntax error at '" & If(Peek() = vbLf, "end of line", Peek()) & "'")
        End Function

        Private Function ParseBlock(ByVal ParamArray ends() As String) As List(Of Action(Of Scope))
            Dim block As New List(Of Action(Of Scope))
            Do
                While Accept(vbLf)
                End While
                Dim word As String = Peek()
                If word = "" OrElse Array.Exists(ends, Function(e) String.Equals(e, word, StringComparison.OrdinalIgnoreCase)) Then Return block
                block.Add(ParseStatement())
            Loop
        End Function

        Private Function ParseStatement() As Action(Of Scope)
            If Accept("Dim") Then
                Dim names As New List(Of String)
                Do
                    names.Add(Take())
                    If Accept("As") Then Take()
                Loop While Accept(",")
                ' Dim sets each name to 0.0 and skips an As clause, whereas VBScript starts a new
                ' variable as Empty and treats As as a syntax error.
                Return Sub(s) names.ForEach(Sub(n) s.Variables(n) = 0.0)
            End If
            If Accept("If") Then
                Dim conditions As New List(Of Func(Of Scope, Object))
                Dim blocks As New List(Of List(Of Action(Of Scope)))
                Do
                    conditions.Add(ParseExpression())
                    Expect("Then")
                    blocks.Add(ParseBlock("ElseIf", "Else", "End"))
                Loop While Accept("ElseIf")
                Dim otherwise As New List(Of Action(Of Scope))
                If Accept("Else") Then otherwise = ParseBlock("End")
                Expect("End")
                Expect("If")
                Return Sub(s)
                           For i As Integer = 0 To conditions.Count - 1
                               If CBool(conditions(i)(s)) Then
                                   Run(blocks(i), s)
                                   Return
                               End If
                           Next
                           Run(otherwise, s)
                       End Sub
            End If
            Dim name As String = Take()
            If Not Char.IsLetter(name(0)) Then Throw Unexpected()
            Expect("=")
            Dim value As Func(Of Scope, Object) = ParseExpression()
            Return Sub(s) s.Variables(name) = value(s)
        End Function

        Private Function ParseExpression() As Func(Of Scope, Object)
            Dim left As Func(Of Scope, Object) = ParseComparison()
            While Accept("And")
                Dim l As Func(Of Scope, Object) = left, r As Func(Of Scope, Object) = ParseComparison()
                ' CBool turns both sides into Booleans, so 6 And 3 gives True here, where
                ' VBScript's And works bit by bit on numbers and gives 2.
                left = Function(s) CBool(l(s)) And CBool(r(s))
            End While
            Return left
        End Function

        Private Function ParseComparison() As Func(Of Scope, Object)
            Dim l As Func(Of Scope, Object) = ParseSum()
            Dim op As String = Peek()
            ' Only one comparison is parsed at this level, so a = b = c stops with a syntax error,
            ' which VBScript would accept.
            If Array.IndexOf(New String() {"=", "<>", "<", ">", "<=", ">="}, op) < 0 Then Return l
            m_pos += 1
            Dim r As Func(Of Scope, Object) = ParseSum()
            Return Function(s)
                       Dim a As Double = CDbl(l(s)), b As Double = CDbl(r(s))
                       Select Case op
                           Case "=" : Return a = b
                           Case "<>" : Return a <> b
                           Case "<" : Return a < b
                           Case ">" : Return a > b
                           Case "<=" : Return a <= b
                           Case Else : Return a >= b
                       End Select
                   End Function
        End Function

        Private Function ParseSum() As Func(Of Scope, Object)
            Dim left As Func(Of Scope, Object) = ParseProduct()
            Do
                Dim l As Func(Of Scope, Object) = left
                If Accept("+") Then
                    Dim r As Func(Of Scope, Object) = ParseProduct()
                    ' Both sides always go through CDbl, so two strings are added as numbers,
                    ' where VBScript's + joins them.
                    left = Function(s) CDbl(l(s)) + CDbl(r(s))
                ElseIf Accept("-") Then
                    Dim r As Func(Of Scope, Object) = ParseProduct()
                    left = Function(s) CDbl(l(s)) - CDbl(r(s))
                Else
                    Return left
                End If
            Loop
        End Function

        Private Function ParseProduct() As Func(Of Scope, Object)
            Dim left As Func(Of Scope, Object) = ParseUnary()
            Do
                Dim l As Func(Of Scope, Object) = left
                If Accept("*") Then
                    Dim r As Func(Of Scope, Object) = ParseUnary()
                    left = Function(s) CDbl(l(s)) * CDbl(r(s))
                ElseIf Accept("/") Then
                    Dim r As Func(Of Scope, Object) = ParseUnary()
                    left = Function(s) CDbl(l(s)) / CDbl(r(s))
                Else
                    Return left
                End If
            Loop
        End Function

        Private Function ParseUnary() As Func(Of Scope, Object)
            If Accept("-") Then
                Dim operand As Func(Of Scope, Object) = ParseUnary()
                Return Function(s) -CDbl(operand(s))
            End If
            Return ParsePrimary()
        End Function

        Private Function ParsePrimary() As Func(Of Scope, Object)
            Dim token As String = Take()
            If token = "(" Then
                Dim inner As Func(Of Scope, Object) = ParseExpression()
                Expect(")")
                Return inner
            End If
            If token.StartsWith("[") Then
                Dim name As String = token.Substring(1, token.Length - 2)
                Return Function(s)
                           Dim value As Object = s.Reference(name)
                           ' Reading a Null field throws NullValue, which makes the whole result
                           ' Null even inside an If condition, while VBScript passes Null through
                           ' arithmetic and comparisons and takes the Else branch when an If
                           ' condition is Null.
                           If value Is Nothing OrElse TypeOf value Is DBNull Then Throw New NullValue
                           Return value
                       End Function
            End If
            If Char.IsDigit(token(0)) OrElse token(0) = "."c Then
                Dim number As Double = Double.Parse(token, CultureInfo.InvariantCulture)
                Return Function(s) number
            End If
            If Not (Char.IsLetter(token(0)) OrElse token(0) = "_"c) Then
                m_pos -= 1
                Throw Unexpected()
            End If
            If Accept("(") Then
                Dim args As New List(Of Func(Of Scope, Object))
                Do
                    args.Add(ParseExpression())
                Loop While Accept(",")
                Expect(")")
                Select Case token.ToLowerInvariant()
                    Case "atn" : Return Function(s) Math.Atan(CDbl(args(0)(s)))
                    Case "sin" : Return Function(s) Math.Sin(CDbl(args(0)(s)))
                    Case "cos" : Return Function(s) Math.Cos(CDbl(args(0)(s)))
                    Case "round" : Return Function(s) Math.Round(CDbl(args(0)(s)), If(args.Count > 1, CInt(args(1)(s)), 0))
                    Case "setnull" ' map algebra: NoData where the condition holds
                        Return Function(s)
                                   If CBool(args(0)(s)) Then Throw New NullValue
                                   Return args(1)(s)
                               End Function
                End Select
                Throw New FormatException("Unknown function: " & token)
            End If
            Return Function(s)
                       Dim value As Object = Nothing
                       If Not s.Variables.TryGetValue(token, value) Then Throw New FormatException("Variable not defined: " & token)
                       Return value
                   End Function
        End Function
    End Class
End Namespace
