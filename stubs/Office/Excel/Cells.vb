' Stand-in for Excel's cell storage and A1 references (Microsoft.Office.Interop.Excel): the helpers behind Range.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel
    ''' <summary>One rectangular block of cells, 1-based and inclusive.</summary>
    Friend Structure CellRect
        Public R1, C1, R2, C2 As Integer
        Public Sub New(aR1 As Integer, aC1 As Integer, aR2 As Integer, aC2 As Integer)
            R1 = Math.Min(aR1, aR2) : R2 = Math.Max(aR1, aR2) : C1 = Math.Min(aC1, aC2) : C2 = Math.Max(aC1, aC2)
        End Sub
        Public ReadOnly Property Rows As Integer
            Get
                Return R2 - R1 + 1
            End Get
        End Property
        Public ReadOnly Property Cols As Integer
            Get
                Return C2 - C1 + 1
            End Get
        End Property
        Public Function Contains(aRow As Integer, aCol As Integer) As Boolean
            Return aRow >= R1 AndAlso aRow <= R2 AndAlso aCol >= C1 AndAlso aCol <= C2
        End Function
        Public Function Overlaps(aOther As CellRect) As Boolean
            Return aOther.R1 <= R2 AndAlso aOther.R2 >= R1 AndAlso aOther.C1 <= C2 AndAlso aOther.C2 >= C1
        End Function
    End Structure

    ''' <summary>What one cell holds.</summary>
    Friend Class CCell
        Public Formula As String
        Public Value As Object
        Public IsError As Boolean
        Public NumberFormat As Object = "General"
        Public Style As String = "Normal"
        Public Locked As Boolean = True
        Public Color As Object
        Public ColorIndex As Object = -4142
        Public HAlign As Object = CInt(XlHAlign.xlHAlignGeneral)
        Public VAlign As Object = CInt(XlVAlign.xlVAlignBottom)
        Public Validation As String
        Public Comment As String
        Public Refs As List(Of Range)

        Public Function Clone() As CCell
            Return DirectCast(MemberwiseClone(), CCell)
        End Function

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Formula Is Nothing AndAlso Value Is Nothing
            End Get
        End Property

        ''' <summary>The text that Range.Formula gives: the formula or the constant as typed.</summary>
        Public ReadOnly Property FormulaText As String
            Get
                If Formula IsNot Nothing Then Return Formula
                If Value Is Nothing Then Return ""
                If TypeOf Value Is Boolean Then Return If(CBool(Value), "TRUE", "FALSE")
                If TypeOf Value Is Double Then Return CDbl(Value).ToString("R", CultureInfo.InvariantCulture)
                Return Convert.ToString(Value, CultureInfo.InvariantCulture)
            End Get
        End Property
    End Class

    ''' <summary>A1 reference parsing and formatting, and the errors Excel raises.</summary>
    Friend Module XlRef
        Public Const MaxRows As Integer = 1048576
        Public Const MaxCols As Integer = 16384
        Private ReadOnly m_RectRx As New Regex("^(?:\$?([A-Z]{1,3})\$?(\d+)(?::\$?([A-Z]{1,3})\$?(\d+))?|\$?([A-Z]{1,3}):\$?([A-Z]{1,3})|\$?(\d+):\$?(\d+))$", RegexOptions.IgnoreCase)

        Public Function IsOmitted(aValue As Object) As Boolean
            Return aValue Is Nothing OrElse TypeOf aValue Is System.Reflection.Missing
        End Function

        Public Function XlError(aMessage As String) As COMException
            Return New COMException(aMessage, &H800A03EC)
        End Function

        ''' <summary>Excel's error values as the interop layer gives them (Int32 codes).</summary>
        Public Function ErrValue(aCode As Integer) As Integer
            Return CInt(-2146828288 + aCode)
        End Function

        Public Function ErrText(aValue As Object) As String
            ' Codes without their own case, such as #NULL! (2000), also come out as "#VALUE!"
            ' here, unlike Excel, which shows each error value with its own text.
            Select Case CInt(aValue) + 2146828288
                Case 2007 : Return "#DIV/0!"
                Case 2042 : Return "#N/A"
                Case 2029 : Return "#NAME?"
                Case 2023 : Return "#REF!"
                Case 2036 : Return "#NUM!"
                Case Else : Return "#VALUE!"
            End Select
        End Function

        Public Function ColName(aCol As Integer) As String
            Dim s As String = ""
            While aCol > 0
                s = ChrW(65 + (aCol - 1) Mod 26) & s
                aCol = (aCol - 1) \ 26
            End While
            Return s
        End Function

        Public Function ColNumber(aName As String) As Integer
            Dim n As Integer = 0
            For Each ch As Char In aName.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - 64)
            Next
            Return n
        End Function

        ''' <summary>Parses "B2", "$B$2:$D$9", "B:B" or "2:3" (no sheet part).</summary>
        Public Function TryParseRect(aText As String, ByRef aRect As CellRect) As Boolean
            Dim m As Match = m_RectRx.Match(aText.Trim())
            If Not m.Success Then Return False
            If m.Groups(1).Success Then
                Dim r1 As Integer = CInt(Math.Min(CLng(m.Groups(2).Value), Integer.MaxValue))
                Dim c1 As Integer = ColNumber(m.Groups(1).Value)
                aRect = If(m.Groups(3).Success, New CellRect(r1, c1, CInt(Math.Min(CLng(m.Groups(4).Value), Integer.MaxValue)), ColNumber(m.Groups(3).Value)), New CellRect(r1, c1, r1, c1))
            ElseIf m.Groups(5).Success Then
                aRect = New CellRect(1, ColNumber(m.Groups(5).Value), MaxRows, ColNumber(m.Groups(6).Value))
            Else
                aRect = New CellRect(CInt(m.Groups(7).Value), 1, CInt(m.Groups(8).Value), MaxCols)
            End If
            Return aRect.R1 >= 1 AndAlso aRect.R2 <= MaxRows AndAlso aRect.C1 >= 1 AndAlso aRect.C2 <= MaxCols
        End Function

        ''' <summary>Splits "'Plan Data'!B2" or "[Book.xlsx]Sheet1!B2" into the sheet name and the rest.</summary>
        Public Function SplitSheet(aText As String, ByRef aSheetName As String) As String
            aSheetName = Nothing
            Dim i As Integer = aText.LastIndexOf("!"c)
            If i < 0 Then Return aText
            Dim s As String = aText.Substring(0, i).Trim()
            If s.StartsWith("'") AndAlso s.EndsWith("'") AndAlso s.Length > 1 Then s = s.Substring(1, s.Length - 2).Replace("''", "'")
            If s.StartsWith("[") AndAlso s.Contains("]") Then s = s.Substring(s.IndexOf("]"c) + 1)
            aSheetName = s
            Return aText.Substring(i + 1)
        End Function

        Public Function QuoteSheet(aName As String) As String
            If Regex.IsMatch(aName, "^[A-Za-z_][A-Za-z0-9_.]*$") AndAlso Not Regex.IsMatch(aName, "^[A-Za-z]{1,3}\d+$") Then Return aName
            Return "'" & aName.Replace("'", "''") & "'"
        End Function

        Public Function RectAddress(aRect As CellRect, aRowAbs As Boolean, aColAbs As Boolean) As String
            Dim cd As String = If(aColAbs, "$", ""), rd As String = If(aRowAbs, "$", "")
            If aRect.R1 = 1 AndAlso aRect.R2 = MaxRows Then Return cd & ColName(aRect.C1) & ":" & cd & ColName(aRect.C2)
            If aRect.C1 = 1 AndAlso aRect.C2 = MaxCols Then Return rd & aRect.R1 & ":" & rd & aRect.R2
            Dim s As String = cd & ColName(aRect.C1) & rd & aRect.R1
            If aRect.R1 <> aRect.R2 OrElse aRect.C1 <> aRect.C2 Then s &= ":" & cd & ColName(aRect.C2) & rd & aRect.R2
            Return s
        End Function

        ''' <summary>Turns a constant typed or written into a cell into the value Excel keeps.</summary>
        Public Function ConvertInput(aValue As Object, aAsText As Boolean) As Object
            If TypeOf aValue Is String Then
                Dim s As String = CStr(aValue)
                If aAsText Then Return s
                Dim d As Double
                If (Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) OrElse Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, d)) AndAlso Not Double.IsNaN(d) AndAlso Not Double.IsInfinity(d) Then Return d
                If String.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
                If String.Equals(s, "FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
                Return s
            End If
            If TypeOf aValue Is Boolean OrElse TypeOf aValue Is Date Then Return aValue
            If TypeOf aValue Is Char Then Return CStr(aValue)
            If TypeOf aValue Is IConvertible Then Return Convert.ToDouble(aValue, CultureInfo.InvariantCulture)
            Return aValue.ToString()
        End Function
    End Module
End Namespace
