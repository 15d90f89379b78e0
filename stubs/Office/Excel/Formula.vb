' Stand-in for Excel's formula calculation (Microsoft.Office.Interop.Excel): evaluates references, defined names,
' literals, & + - * /, SUM and calls of the functions that the workbook's macro module holds.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel
    ''' <summary>An Excel error value (#NAME?, #VALUE!, ...) met while evaluating.</summary>
    Friend Class CFormulaError
        Inherits Exception
        Public ReadOnly Code As Integer
        Public Sub New(aCode As Integer)
            Code = aCode
        End Sub
    End Class

    Friend Class CFormula
        Private Const ErrName As Integer = 2029, ErrValue As Integer = 2015, ErrRef As Integer = 2023, ErrDiv0 As Integer = 2007
        Private Shared ReadOnly m_CellRx As New Regex("^\$?[A-Za-z]{1,3}\$?\d+$|^\$?[A-Za-z]{1,3}$|^\$?\d+$")
        Private ReadOnly m_Text As String
        Private ReadOnly m_Sheet As Worksheet
        Private ReadOnly m_Refs As List(Of Range)
        Private m_Pos As Integer

        Private Sub New(aSheet As Worksheet, aText As String, aRefs As List(Of Range))
            m_Sheet = aSheet : m_Text = aText : m_Refs = aRefs
        End Sub

        ''' <summary>Evaluates formula text (without the leading "="); the ranges it reads go into aRefs; aKeepRange gives a reference as its Range.</summary>
        Friend Shared Function Evaluate(aSheet As Worksheet, aText As String, aRefs As List(Of Range), Optional aKeepRange As Boolean = False) As Object
            Dim f As New CFormula(aSheet, aText, aRefs)
            Dim v As Object = f.ParseExpr()
            If Not (aKeepRange AndAlso TypeOf v Is Range) Then v = f.Deref(v)
            f.SkipSpace()
            If f.m_Pos < f.m_Text.Length Then Throw New CFormulaError(ErrName)
            If TypeOf v Is Range Then Return v
            If v Is Nothing Then Return 0.0
            If TypeOf v Is String OrElse TypeOf v Is Boolean OrElse TypeOf v Is Date OrElse TypeOf v Is Double Then Return v
            If TypeOf v Is IConvertible Then Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            Return v.ToString()
        End Function

        ''' <summary>Moves the relative A1 references of a formula by the given rows and columns (outside string literals).</summary>
        Friend Shared Function Shift(aFormula As String, aRows As Integer, aCols As Integer) As String
            ' Row numbers are not checked against the sheet's edges here, so shifting $A1 by -1
            ' rows gives $A0, where Excel yields a #REF! reference.
            Return MapRefs(aFormula, A1Pattern, Function(m) m.Groups(1).Value & If(m.Groups(1).Value = "", ColName(ColNumber(m.Groups(2).Value) + aCols), m.Groups(2).Value) & m.Groups(3).Value & If(m.Groups(3).Value = "", CStr(CInt(m.Groups(4).Value) + aRows), m.Groups(4).Value))
        End Function

        ''' <summary>Rewrites the A1 references of a formula as R1C1 seen from the cell (constants stay).</summary>
        Friend Shared Function ToR1C1(aFormula As String, aRow As Integer, aCol As Integer) As String
            If Not aFormula.StartsWith("=") Then Return aFormula
            ' Whole-column and whole-row references such as A:A or 1:1 have no letter-digit pair,
            ' so they stay in A1 form here, while Excel rewrites them in R1C1 form too.
            Return MapRefs(aFormula, A1Pattern, Function(m) "R" & If(m.Groups(3).Value = "$", m.Groups(4).Value, Rel(CInt(m.Groups(4).Value) - aRow)) & "C" & If(m.Groups(1).Value = "$", CStr(ColNumber(m.Groups(2).Value)), Rel(ColNumber(m.Groups(2).Value) - aCol)))
        End Function

        Friend Shared Function FromR1C1(aFormula As String, aRow As Integer, aCol As Integer) As String
            If Not aFormula.StartsWith("=") Then Return aFormula
            Return MapRefs(aFormula, "(?<![A-Za-z0-9_.])R(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?(?![A-Za-z0-9_(])", Function(m) AbsPart(m.Groups(2).Value, aCol, True) & AbsPart(m.Groups(1).Value, aRow, False))
        End Function

        Private Const A1Pattern As String = "(?<![A-Za-z0-9_.])(\$?)([A-Za-z]{1,3})(\$?)(\d+)(?![A-Za-z0-9_(])"

        Private Shared Function Rel(aDelta As Integer) As String
            Return If(aDelta = 0, "", "[" & aDelta & "]")
        End Function

        Private Shared Function AbsPart(aPart As String, aBase As Integer, aIsCol As Boolean) As String
            Dim n As Integer = If(aPart = "", aBase, If(aPart.StartsWith("["), aBase + CInt(aPart.Trim("["c, "]"c)), CInt(aPart)))
            Return If(aPart <> "" AndAlso Not aPart.StartsWith("["), "$", "") & If(aIsCol, ColName(n), CStr(n))
        End Function

        ''' <summary>Applies the replacement to the parts of a formula outside string literals.</summary>
        Private Shared Function MapRefs(aFormula As String, aPattern As String, aMap As MatchEvaluator) As String
            ' Only double-quoted text is protected. A cell-like word in a single-quoted sheet
            ' name, such as Q1 in 'Q1 data'!A1, is rewritten as well, which Excel does not do.
            Dim lParts As String() = aFormula.Split(""""c)
            For i As Integer = 0 To lParts.Length - 1 Step 2
                lParts(i) = Regex.Replace(lParts(i), aPattern, aMap)
            Next
            Return String.Join("""", lParts)
        End Function

        Private Sub SkipSpace()
            While m_Pos < m_Text.Length AndAlso Char.IsWhiteSpace(m_Text(m_Pos))
                m_Pos += 1
            End While
        End Sub

        Private Function Peek(aToken As String) As Boolean
            SkipSpace()
            If String.CompareOrdinal(m_Text, m_Pos, aToken, 0, aToken.Length) <> 0 Then Return False
            m_Pos += aToken.Length
            Return True
        End Function

        ''' <summary>
        ''' Only &amp;, binary and unary + and -, * and / are parsed. Excel's ^, %, comparison
        ''' operators and array constants have no branch here, so formulas using them end in #NAME?
        ''' instead of a value.
        ''' </summary>
        Private Function ParseExpr() As Object
            Dim v As Object = ParseAdd()
            While Peek("&")
                v = ToText(Deref(v)) & ToText(Deref(ParseAdd()))
            End While
            Return v
        End Function

        Private Function ParseAdd() As Object
            Dim v As Object = ParseMul()
            Do
                If Peek("+") Then
                    v = ToNumber(Deref(v)) + ToNumber(Deref(ParseMul()))
                ElseIf Peek("-") Then
                    v = ToNumber(Deref(v)) - ToNumber(Deref(ParseMul()))
                Else
                    Return v
                End If
            Loop
        End Function

        Private Function ParseMul() As Object
            Dim v As Object = ParseUnary()
            Do
                If Peek("*") Then
                    v = ToNumber(Deref(v)) * ToNumber(Deref(ParseUnary()))
                ElseIf Peek("/") Then
                    Dim d As Double = ToNumber(Deref(ParseUnary()))
                    If d = 0 Then Throw New CFormulaError(ErrDiv0)
                    v = ToNumber(Deref(v)) / d
                Else
                    Return v
                End If
            Loop
        End Function

        Private Function ParseUnary() As Object
            If Peek("-") Then Return -ToNumber(Deref(ParseUnary()))
            If Peek("+") Then Return ParseUnary()
            Return ParsePrimary()
        End Function

        Private Function ParsePrimary() As Object
            SkipSpace()
            If m_Pos >= m_Text.Length Then Throw New CFormulaError(ErrName)
            Dim ch As Char = m_Text(m_Pos)
            If Peek("(") Then
                Dim v As Object = ParseExpr()
                If Not Peek(")") Then Throw New CFormulaError(ErrName)
                Return v
            End If
            If ch = """"c Then
                Dim sb As New System.Text.StringBuilder()
                m_Pos += 1
                Do
                    If m_Pos >= m_Text.Length Then Throw New CFormulaError(ErrName)
                    If m_Text(m_Pos) = """"c Then
                        If m_Pos + 1 < m_Text.Length AndAlso m_Text(m_Pos + 1) = """"c Then
                            sb.Append(""""c) : m_Pos += 2
                        Else
                            m_Pos += 1 : Return sb.ToString()
                        End If
                    Else
                        sb.Append(m_Text(m_Pos)) : m_Pos += 1
                    End If
                Loop
            End If
            If ch = "'"c Then
                Dim lEnd As Integer = m_Pos + 1
                While lEnd < m_Text.Length AndAlso (m_Text(lEnd) <> "'"c OrElse lEnd + 1 < m_Text.Length AndAlso m_Text(lEnd + 1) = "'"c)
                    lEnd += If(m_Text(lEnd) = "'"c, 2, 1)
                End While
                Dim lSheet As String = m_Text.Substring(m_Pos + 1, lEnd - m_Pos - 1).Replace("''", "'")
                m_Pos = lEnd + 1
                If Not Peek("!") Then Throw New CFormulaError(ErrName)
                Return ParseRef(lSheet)
            End If
            If Char.IsDigit(ch) OrElse ch = "."c Then
                Dim m As Match = Regex.Match(m_Text.Substring(m_Pos), "^\d*\.?\d+(?:[eE][+-]?\d+)?")
                If m_Text.Substring(m_Pos).StartsWith(m.Value & ":") Then Return ParseRef(Nothing)
                m_Pos += m.Length
                Return Double.Parse(m.Value, CultureInfo.InvariantCulture)
            End If
            Dim lId As String = ReadId()
            If lId = "" Then Throw New CFormulaError(ErrName)
            If Peek("!") Then Return ParseRef(lId)
            ' Besides SUM, only functions that FindMacro returns can be called. Built-in worksheet
            ' functions such as IF or VLOOKUP give #NAME? here unless a macro of that name exists,
            ' whereas Excel evaluates them natively.
            If Peek("(") Then Return CallFunction(lId)
            If m_CellRx.IsMatch(lId) AndAlso (lId.Any(AddressOf Char.IsDigit) OrElse m_Pos < m_Text.Length AndAlso m_Text(m_Pos) = ":"c) Then
                m_Pos -= lId.Length
                Return ParseRef(Nothing)
            End If
            If String.Equals(lId, "TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(lId, "FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
            Dim lName As Name = m_Sheet.m_Book.m_Names.Find(lId, m_Sheet)
            If lName Is Nothing Then Throw New CFormulaError(ErrName)
            If lName.Target IsNot Nothing Then Return Track(lName.Target)
            If lName.IsRefError Then Throw New CFormulaError(ErrRef)
            Return Evaluate(m_Sheet, lName.Formula.Substring(1), m_Refs, True)
        End Function

        Private Function ReadId() As String
            SkipSpace()
            Dim lStart As Integer = m_Pos
            While m_Pos < m_Text.Length AndAlso (Char.IsLetterOrDigit(m_Text(m_Pos)) OrElse "_.$\".IndexOf(m_Text(m_Pos)) >= 0)
                m_Pos += 1
            End While
            Return m_Text.Substring(lStart, m_Pos - lStart)
        End Function

        ''' <summary>Reads "A1", "$A$1:$B$2", "A:A" or "1:2" on the named (or formula's) sheet.</summary>
        Private Function ParseRef(aSheetName As String) As Object
            Dim lSheet As Worksheet = If(aSheetName Is Nothing, m_Sheet, TryCast(m_Sheet.m_Book.FindSheet(aSheetName), Worksheet))
            Dim lText As String = ReadId()
            If Peek(":") Then lText &= ":" & ReadId()
            Dim lRect As CellRect
            If lSheet Is Nothing OrElse Not TryParseRect(lText, lRect) Then Throw New CFormulaError(ErrRef)
            Return Track(New Range(lSheet, lRect))
        End Function

        Private Function Track(aRange As Range) As Range
            m_Refs.Add(aRange)
            Return aRange
        End Function

        ''' <summary>Calls the macro module's function; reference arguments are passed as Range.</summary>
        Private Function CallFunction(aName As String) As Object
            Dim lArgs As New List(Of Object)
            If Not Peek(")") Then
                Do
                    SkipSpace()
                    lArgs.Add(If(m_Pos < m_Text.Length AndAlso (m_Text(m_Pos) = ","c OrElse m_Text(m_Pos) = ")"c), System.Reflection.Missing.Value, ParseExpr()))
                    If Peek(")") Then Exit Do
                    If Not Peek(",") Then Throw New CFormulaError(ErrName)
                Loop
            End If
            Dim lMethod As System.Reflection.MethodInfo = m_Sheet.Application.FindMacro(aName)
            If lMethod Is Nothing AndAlso String.Equals(aName, "SUM", StringComparison.OrdinalIgnoreCase) Then Return lArgs.Sum(Function(a) SumOf(a))
            If lMethod Is Nothing Then Throw New CFormulaError(ErrName)
            Try
                Return m_Sheet.Application.InvokeMacro(lMethod, lArgs.ToArray())
            Catch ex As CFormulaError
                Throw
            Catch ex As Exception
                Throw New CFormulaError(ErrValue)
            End Try
        End Function

        ''' <summary>Excel's SUM of one argument: the numbers of a range (text and empty cells count nothing).</summary>
        Private Function SumOf(aArg As Object) As Double
            Dim r As Range = TryCast(aArg, Range)
            If r Is Nothing Then Return If(TypeOf aArg Is System.Reflection.Missing, 0, ToNumber(aArg))
            Dim lSum As Double = 0
            For Each p As Integer() In r.Positions()
                Dim c As CCell = r.m_Sheet.GetCell(p(0), p(1), False)
                If c Is Nothing Then Continue For
                If c.IsError Then Throw New CFormulaError(CInt(c.Value) + 2146828288)
                If TypeOf c.Value Is Double Then lSum += CDbl(c.Value)
            Next
            Return lSum
        End Function

        Private Function Deref(aValue As Object) As Object
            Dim r As Range = TryCast(aValue, Range)
            If r Is Nothing Then Return aValue
            ' A range of several cells yields its first cell's value here. Excel instead uses
            ' implicit intersection with the formula's row or column, or returns the whole range
            ' as an array.
            Dim c As CCell = r.FirstCell(False)
            If c Is Nothing Then Return Nothing
            If c.IsError Then Throw New CFormulaError(CInt(c.Value) + 2146828288)
            Return c.Value
        End Function

        Private Shared Function ToNumber(aValue As Object) As Double
            If aValue Is Nothing Then Return 0
            If TypeOf aValue Is Boolean Then Return If(CBool(aValue), 1, 0)
            Dim d As Double
            If TypeOf aValue Is String Then
                If Double.TryParse(CStr(aValue), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
                Throw New CFormulaError(ErrValue)
            End If
            Return Convert.ToDouble(aValue, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function ToText(aValue As Object) As String
            If aValue Is Nothing Then Return ""
            If TypeOf aValue Is Boolean Then Return If(CBool(aValue), "TRUE", "FALSE")
            If TypeOf aValue Is Double Then Return CDbl(aValue).ToString("G15", CultureInfo.InvariantCulture)
            ' A Date becomes date text here, while Excel joins a date cell's serial day number
            ' when concatenating.
            Return Convert.ToString(aValue, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
