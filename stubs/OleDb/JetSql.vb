' Stand-in for System.Data.OleDb (see OleDbConnection.vb): Jet SQL to SQLite SQL, values to and from the
' storage forms, and the Jet functions the code's SQL calls that SQLite lacks.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Friend NotInheritable Class JetSql

        Private Const IsoFormat As String = "yyyy-MM-dd HH:mm:ss"
        Private Shared ReadOnly US As CultureInfo = CultureInfo.GetCultureInfo("en-US")
        Private Shared ReadOnly GuidPattern As New Regex("^\{*([0-9A-Fa-f]{8}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{12})\}*$")
        Private Shared ReadOnly DatePattern As New Regex("^(\d{1,2}/\d{1,2}/\d{4}|\d{4}-\d{2}-\d{2})([ T]\d{1,2}:\d{2}(:\d{2}(\.\d+)?)?( ?[AP]M)?)?$", RegexOptions.IgnoreCase)
        Private Shared ReadOnly IsoPattern As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$")
        Private Shared ReadOnly JetGuid As New Regex("\G\{\s*guid\s*\{+([^{}]*)\}+\s*\}|\G\{([0-9A-Fa-f-]{36})\}", RegexOptions.IgnoreCase)
        Private Shared ReadOnly NotFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"AND", "OR", "NOT", "IN", "ON", "WHERE", "SELECT", "EXISTS", "WHEN", "THEN", "ELSE", "AS", "FROM", "BY", "HAVING", "VALUES", "SET", "LIKE", "BETWEEN", "IS"}
        Private Shared ReadOnly TextFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"MID", "CSTR", "FORMAT"}

        Public Shared Sub RegisterFunctions()
            For Each functionType As Type In {GetType(JetIsNull), GetType(JetSwitch), GetType(JetFormat), GetType(JetCStr), GetType(JetMid), GetType(JetNoCase)}
                SqliteFunction.RegisterFunction(functionType)
            Next
        End Sub

        ' A parameter value in its storage form.
        Public Shared Function ToStorage(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Date Then Return CDate(value).ToString(IsoFormat, CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(CBool(value), -1, 0)
            If TypeOf value Is Guid Then Return "{" & value.ToString().ToUpperInvariant() & "}"
            ' A Decimal is bound as a Double, so digits beyond Double precision are lost. Jet
            ' keeps Currency and Decimal values exact.
            If TypeOf value Is Decimal Then Return CDbl(value)
            If TypeOf value Is String AndAlso GuidPattern.IsMatch(CStr(value)) Then Return "{" & GuidPattern.Match(CStr(value)).Groups(1).Value.ToUpperInvariant() & "}"
            Return value
        End Function

        ' A text value of an expression column: stored dates come back as DateTime.
        Public Shared Function FromStorage(ByVal value As Object) As Object
            If TypeOf value Is String AndAlso IsoPattern.IsMatch(CStr(value)) Then Return Date.ParseExact(CStr(value), IsoFormat, CultureInfo.InvariantCulture)
            Return value
        End Function

        ' A text value of an expression column (no declared type): stored GUIDs come back as Guid, dates as DateTime.
        Public Shared Function FromExpression(ByVal value As String) As Object
            Dim guidValue As Guid
            If value.StartsWith("{") AndAlso Guid.TryParseExact(value, "B", guidValue) Then Return guidValue
            Return FromStorage(value)
        End Function

        Private Shared Function Literal(ByVal content As String) As String
            Dim guidMatch As Match = GuidPattern.Match(content)
            If guidMatch.Success Then Return "'{" & guidMatch.Groups(1).Value.ToUpperInvariant() & "}'"
            Dim value As Date
            If DatePattern.IsMatch(content) AndAlso Date.TryParse(content, US, DateTimeStyles.None, value) Then Return "'" & value.ToString(IsoFormat, CultureInfo.InvariantCulture) & "'"
            Return "'" & content.Replace("'", "''") & "'"
        End Function

        Public Shared Function Translate(ByVal sql As String, ByVal connection As OleDbConnection) As String
            Dim translation As New Tokens(sql, connection)
            translation.Rewrite()
            Return translation.ToString()
        End Function

        ' Kinds: W space, S string/date/guid literal, N number, I identifier (dotted, [bracketed]), Q ?, P other.
        Private Class Tokens
            Private ReadOnly _connection As OleDbConnection
            Private ReadOnly _kind As New List(Of Char)
            Private ReadOnly _text As New List(Of String)
            Private ReadOnly _out As New List(Of String)
            Private ReadOnly _at As New List(Of Integer) ' indexes of the tokens that are not spaces
            Private ReadOnly _wrapped As New HashSet(Of Integer)
            Private ReadOnly _typed As New Dictionary(Of Integer, String) ' a date-like quoted text as typed, by token index

            Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
                _connection = connection
                Dim i As Integer = 0
                Dim parameterCount As Integer = 0
                While i < sql.Length
                    Dim c As Char = sql(i)
                    Dim start As Integer = i
                    Dim closing As Integer = If(c = "#"c, sql.IndexOf("#"c, i + 1), -1)
                    Dim dateValue As Date
                    If Char.IsWhiteSpace(c) Then
                        While i < sql.Length AndAlso Char.IsWhiteSpace(sql(i))
                            i += 1
                        End While
                        Add("W"c, sql.Substring(start, i - start))
                    ElseIf c = "'"c OrElse c = """"c Then
                        Dim content As New StringBuilder()
                        i += 1
                        While i < sql.Length AndAlso Not (sql(i) = c AndAlso Not (i + 1 < sql.Length AndAlso sql(i + 1) = c))
                            content.Append(sql(i))
                            i += If(sql(i) = c, 2, 1)
                        End While
                        i += 1
                        If DatePattern.IsMatch(content.ToString()) Then _typed(_kind.Count) = "'" & content.ToString().Replace("'", "''") & "'"
                        Add("S"c, Literal(content.ToString()))
                    ElseIf closing > 0 AndAlso Date.TryParse(sql.Substring(i + 1, closing - i - 1), US, DateTimeStyles.None, dateValue) Then
                        i = closing + 1
                        Add("S"c, "'" & dateValue.ToString(IsoFormat, CultureInfo.InvariantCulture) & "'")
                    ElseIf c = "{"c AndAlso JetGuid.Match(sql, i).Success Then
                        Dim guidMatch As Match = JetGuid.Match(sql, i)
                        i += guidMatch.Length
                        Add("S"c, Literal(guidMatch.Groups(1).Value & guidMatch.Groups(2).Value))
                    ElseIf c = "["c OrElse c = "_"c OrElse Char.IsLetter(c) Then
                        Do
                            If sql(i) = "["c Then
                                i = sql.IndexOf("]"c, i) + 1
                                If i = 0 Then i = sql.Length
                            Else
                                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c)
                                    i += 1
                                End While
                            End If
                            If i + 1 >= sql.Length OrElse sql(i) <> "."c OrElse Not (sql(i + 1) = "["c OrElse sql(i + 1) = "_"c OrElse sql(i + 1) = "*"c OrElse Char.IsLetter(sql(i + 1))) Then Exit Do
                            i += 1
                            If sql(i) = "*"c Then
                                i += 1
                                Exit Do
                            End If
                        Loop
                        Add("I"c, sql.Substring(start, i - start))
                    ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < sql.Length AndAlso Char.IsDigit(sql(i + 1))) Then
                        While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "."c)
                            i += 1
                        End While
                        Add("N"c, sql.Substring(start, i - start))
                    ElseIf c = "?"c Then
                        i += 1
                        Add("Q"c, "@p" & parameterCount)
                        parameterCount += 1
                    Else
                        i += If(i + 1 < sql.Length AndAlso {"<>", "<=", ">=", "||", "!="}.Contains(sql.Substring(i, 2)), 2, 1)
                        Add("P"c, sql.Substring(start, i - start))
                    End If
                End While
            End Sub

            Private Sub Add(ByVal kind As Char, ByVal text As String)
                If kind <> "W"c Then _at.Add(_kind.Count)
                _kind.Add(kind)
                _text.Add(text)
                _out.Add(text)
            End Sub

            Public Overrides Function ToString() As String
                Return String.Concat(_out)
            End Function

            ' Helpers over the k-th token that is not a space.
            Private Function Kind(ByVal k As Integer) As Char
                Return If(k >= 0 AndAlso k < _at.Count, _kind(_at(k)), " "c)
            End Function

            Private Function Text(ByVal k As Integer) As String
                Return If(k >= 0 AndAlso k < _at.Count, _text(_at(k)), "")
            End Function

            Private Function Word(ByVal k As Integer) As String
                Return If(Kind(k) = "I"c, Text(k).ToUpperInvariant(), "")
            End Function

            Private Sub SetOut(ByVal k As Integer, ByVal value As String)
                _out(_at(k)) = value
            End Sub

            Private Function GetOut(ByVal k As Integer) As String
                Return _out(_at(k))
            End Function

            Private Function Matching(ByVal k As Integer, ByVal direction As Integer) As Integer
                Dim depth As Integer = 0
                Do
                    If Text(k) = "(" Then depth += direction
                    If Text(k) = ")" Then depth -= direction
                    If depth = 0 OrElse k <= 0 OrElse k >= _at.Count - 1 Then Return k
                    k += direction
                Loop
            End Function

            ' Operand before / after the operator at k: one token, a (group), or a function call.
            Private Function PreviousOperand(ByVal k As Integer) As Integer()
                Dim last As Integer = k - 1
                If Text(last) <> ")" Then Return {last, last}
                Dim first As Integer = Matching(last, -1)
                If Kind(first - 1) = "I"c AndAlso Not NotFunctions.Contains(Text(first - 1)) Then first -= 1
                Return {first, last}
            End Function

            Private Function NextOperand(ByVal k As Integer) As Integer()
                Dim first As Integer = k + 1
                If Text(first) = "(" Then Return {first, Matching(first, 1)}
                If Kind(first) = "I"c AndAlso Text(first + 1) = "(" Then Return {first, Matching(first + 1, 1)}
                Return {first, first}
            End Function

            Private Function ColumnType(ByVal operand() As Integer) As String
                If operand(0) <> operand(1) OrElse Kind(operand(0)) <> "I"c Then Return ""
                Dim name As String = Text(operand(0))
                name = name.Substring(name.LastIndexOf("."c) + 1).Trim("["c, "]"c)
                Return _connection.ColumnType(name)
            End Function

            Private Function IsText(ByVal operand() As Integer) As Boolean
                If operand(0) = operand(1) AndAlso Kind(operand(0)) = "S"c Then Return True
                If Kind(operand(0)) = "I"c AndAlso Text(operand(0) + 1) = "(" Then Return TextFunctions.Contains(Text(operand(0)))
                Dim type As String = ColumnType(operand)
                Return type.Contains("CHAR") OrElse type.Contains("TEXT") OrElse type.Contains("MEMO")
            End Function

            Private Sub Wrap(ByVal operand() As Integer, ByVal before As String, ByVal after As String)
                SetOut(operand(0), before & GetOut(operand(0)))
                SetOut(operand(1), GetOut(operand(1)) & after)
            End Sub

            Public Sub Rewrite()
                Dim count As Integer = _at.Count
                For k As Integer = 0 To count - 1
                    Select Case Word(k)
                        Case "TRUE"
                            SetOut(k, "-1")
                        Case "FALSE"
                            SetOut(k, "0")
                        Case "DISTINCTROW"
                            SetOut(k, "DISTINCT")
                        Case "DELETE"
                            ' DELETE T.col FROM T (Jet names fields there) -> DELETE FROM T.
                            Dim j As Integer = k + 1
                            While j < count AndAlso Word(j) <> "FROM"
                                SetOut(j, "")
                                j += 1
                            End While
                        Case "ISNULL"
                            If Text(k + 1) = "(" Then SetOut(k, "jet_isnull")
                        Case "NOW"
                            If Text(k + 1) = "(" AndAlso Text(k + 2) = ")" Then
                                SetOut(k, "datetime('now','localtime')")
                                SetOut(k + 1, "")
                                SetOut(k + 2, "")
                            End If
                        Case "TOP"
                            ' SELECT TOP n ... -> SELECT ... LIMIT n, at the end of the enclosing (query) or statement.
                            If {"SELECT", "DISTINCT", "DISTINCTROW"}.Contains(Word(k - 1)) AndAlso Kind(k + 1) = "N"c Then
                                Dim limit As String = " LIMIT " & Text(k + 1) & " "
                                SetOut(k, "")
                                SetOut(k + 1, "")
                                Dim depth As Integer = 0
                                Dim j As Integer = k + 2
                                While j < count AndAlso Not (depth = 0 AndAlso (Text(j) = ")" OrElse Text(j) = ";"))
                                    If Text(j) = "(" Then depth += 1
                                    If Text(j) = ")" Then depth -= 1
                                    j += 1
                                End While
                                If j < count Then SetOut(j, limit & GetOut(j)) Else SetOut(count - 1, GetOut(count - 1) & limit)
                            End If
                        Case "SET"
                            ' UPDATE T AS a SET a.col = ..., T.col = ... WHERE: SQLite takes bare column names.
                            If Word(0) = "UPDATE" Then
                                Dim depth As Integer = 0
                                Dim j As Integer = k + 1
                                Dim target As Boolean = True
                                While j < count AndAlso Not (depth = 0 AndAlso Word(j) = "WHERE")
                                    If target AndAlso Kind(j) = "I"c Then SetOut(j, Text(j).Substring(Text(j).LastIndexOf("."c) + 1))
                                    target = depth = 0 AndAlso Text(j) = ","
                                    If Text(j) = "(" Then depth += 1
                                    If Text(j) = ")" Then depth -= 1
                                    j += 1
                                End While
                            End If
                    End Select
                Next
                For k As Integer = 1 To count - 2
                    If Text(k) = "&" Then
                        ' Jet & joins text, a Null side counting as empty.
                        SetOut(k, "||")
                        For Each operand As Integer() In {PreviousOperand(k), NextOperand(k)}
                            If Kind(operand(0)) <> "S"c AndAlso Kind(operand(0)) <> "N"c AndAlso _wrapped.Add(operand(0)) Then Wrap(operand, "ifnull(", ",'')")
                        Next
                    ElseIf Text(k) = "=" OrElse Text(k) = "<>" Then
                        ' A date-like text set into or compared with a text column stays as typed (Jet keeps text as it is).
                        For Each pair As Integer() In {New Integer() {k + 1, k - 1}, New Integer() {k - 1, k + 1}}
                            If _typed.ContainsKey(_at(pair(0))) AndAlso Kind(pair(1)) = "I"c AndAlso IsText({pair(1), pair(1)}) Then SetOut(pair(0), _typed(_at(pair(0))))
                        Next
                    ElseIf Text(k) = "+" AndAlso ("ISNQ".Contains(Kind(k - 1)) OrElse Text(k - 1) = ")") Then
                        Dim left As Integer() = PreviousOperand(k), right As Integer() = NextOperand(k)
                        Dim leftType As String = ColumnType(left)
                        If leftType.Contains("DATE") OrElse leftType.Contains("TIME") Then
                            ' date + days
                            SetOut(left(0), "datetime(" & GetOut(left(0)))
                            SetOut(k, ", (")
                            SetOut(right(1), GetOut(right(1)) & ") || ' days')")
                        ElseIf IsText(left) OrElse IsText(right) Then
                            SetOut(k, "||")
                        End If
                    End If
                Next
            End Sub
        End Class

        Private Shared Function IsNull(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is DBNull
        End Function

        ' ISNULL(x) of Jet: -1/0 (with two arguments, SQL Server's: the first that is not Null).
        <SqliteFunction(Name:="jet_isnull", Arguments:=-1, FuncType:=FunctionType.Scalar)>
        Private Class JetIsNull
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If args.Length > 1 Then Return If(IsNull(args(0)), args(1), args(0))
                Return If(IsNull(args(0)), -1, 0)
            End Function
        End Class

        <SqliteFunction(Name:="SWITCH", Arguments:=-1, FuncType:=FunctionType.Scalar)>
        Private Class JetSwitch
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                For i As Integer = 0 To args.Length - 2 Step 2
                    If Not IsNull(args(i)) AndAlso CDbl(args(i)) <> 0 Then Return args(i + 1)
                Next
                Return DBNull.Value
            End Function
        End Class

        ''' <summary>
        ''' FORMAT is registered for exactly two arguments. A call that also passes Jet's optional
        ''' first-day-of-week or first-week-of-year arguments finds no matching function in SQLite,
        ''' while Jet accepts those arguments.
        ''' </summary>
        <SqliteFunction(Name:="FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)>
        Private Class JetFormat
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If IsNull(args(0)) Then Return DBNull.Value
                Return Strings.Format(FromStorage(args(0)), CStr(args(1)))
            End Function
        End Class

        <SqliteFunction(Name:="CSTR", Arguments:=1, FuncType:=FunctionType.Scalar)>
        Private Class JetCStr
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If IsNull(args(0)) Then Return DBNull.Value
                Return CStr(FromStorage(args(0)))
            End Function
        End Class

        <SqliteFunction(Name:="MID", Arguments:=-1, FuncType:=FunctionType.Scalar)>
        Private Class JetMid
            Inherits SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If IsNull(args(0)) Then Return DBNull.Value
                If args.Length > 2 Then Return Strings.Mid(CStr(args(0)), CInt(args(1)), CInt(args(2)))
                Return Strings.Mid(CStr(args(0)), CInt(args(1)))
            End Function
        End Class

        ' NOCASE as Jet compares text: case-insensitive, trailing spaces ignored (replaces SQLite's NOCASE on
        ' each connection; same order otherwise, as it folds ASCII to lower case like SQLite's).
        <SqliteFunction(Name:="NOCASE", FuncType:=FunctionType.Collation)>
        Private Class JetNoCase
            Inherits SqliteFunction
            Public Overrides Function Compare(ByVal param1 As String, ByVal param2 As String) As Integer
                Return String.CompareOrdinal(AsciiLower(param1.TrimEnd(" "c)), AsciiLower(param2.TrimEnd(" "c)))
            End Function
        End Class

        ''' <summary>
        ''' Only A to Z are folded, so NOCASE here still tells accented capitals from their
        ''' lower-case forms. Jet's text comparison ignores case for those letters too.
        ''' </summary>
        Private Shared Function AsciiLower(ByVal value As String) As String
            Dim chars() As Char = value.ToCharArray()
            For i As Integer = 0 To chars.Length - 1
                If chars(i) >= "A"c AndAlso chars(i) <= "Z"c Then chars(i) = ChrW(AscW(chars(i)) + 32)
            Next
            Return New String(chars)
        End Function

    End Class

End Namespace
