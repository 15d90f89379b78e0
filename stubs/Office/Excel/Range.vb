' Stand-in for Excel's Range (Microsoft.Office.Interop.Excel): one or more rectangular areas of one worksheet, with
' the values, formulas, formats, geometry, search and selection members that 002_BelriRen calls.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel
    Public Class Range
        Implements IEnumerable

        Friend ReadOnly m_Sheet As Worksheet
        Friend ReadOnly m_Areas As List(Of CellRect)
        ''' <summary>0 = cells, 1 = rows (Range.Rows), 2 = columns (Range.Columns): what Count, Item and For Each walk.</summary>
        Private ReadOnly m_Mode As Integer

        Friend Sub New(aSheet As Worksheet, aRect As CellRect, Optional aMode As Integer = 0)
            Me.New(aSheet, New List(Of CellRect) From {aRect}, aMode)
        End Sub

        Friend Sub New(aSheet As Worksheet, aAreas As List(Of CellRect), Optional aMode As Integer = 0)
            If aAreas.Any(Function(a) a.R1 < 1 OrElse a.C1 < 1 OrElse a.R2 > MaxRows OrElse a.C2 > MaxCols) Then Throw XlError("Application-defined or object-defined error.")
            m_Sheet = aSheet : m_Areas = aAreas : m_Mode = aMode
        End Sub

        Friend ReadOnly Property Bounds As CellRect
            Get
                Return m_Areas(0)
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return m_Sheet.Application
            End Get
        End Property

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return m_Sheet
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return m_Sheet
            End Get
        End Property

        Public ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As Object = Nothing, Optional External As Object = Nothing, Optional RelativeTo As Object = Nothing) As String
            Get
                Dim lRowAbs As Boolean = IsOmitted(RowAbsolute) OrElse CBool(RowAbsolute)
                Dim lColAbs As Boolean = IsOmitted(ColumnAbsolute) OrElse CBool(ColumnAbsolute)
                Dim lPrefix As String = ""
                If Not IsOmitted(External) AndAlso CBool(External) Then
                    lPrefix = "[" & m_Sheet.m_Book.Name & "]" & m_Sheet.Name
                    lPrefix = If(QuoteSheet(m_Sheet.Name).StartsWith("'") OrElse m_Sheet.m_Book.Name.IndexOfAny(" -()'".ToCharArray()) >= 0, "'" & lPrefix.Replace("'", "''") & "'", lPrefix) & "!"
                End If
                ' The R1C1 form always gives absolute references and ignores RowAbsolute,
                ' ColumnAbsolute and RelativeTo, while Excel gives relative R[n]C[n] references,
                ' measured from RelativeTo, when the absolute flags are False.
                If Not IsOmitted(ReferenceStyle) AndAlso CInt(ReferenceStyle) = XlReferenceStyle.xlR1C1 Then
                    Return String.Join(",", m_Areas.Select(Function(a) lPrefix & "R" & a.R1 & "C" & a.C1 & If(a.R1 = a.R2 AndAlso a.C1 = a.C2, "", ":R" & a.R2 & "C" & a.C2)))
                End If
                Return String.Join(",", m_Areas.Select(Function(a) lPrefix & RectAddress(a, lRowAbs, lColAbs)))
            End Get
        End Property

        Public ReadOnly Property AddressLocal(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As Object = Nothing, Optional External As Object = Nothing, Optional RelativeTo As Object = Nothing) As String
            Get
                ' Here AddressLocal is only Address. Excel's AddressLocal writes the reference in
                ' the user's language conventions.
                Return Address(RowAbsolute, ColumnAbsolute, ReferenceStyle, External, RelativeTo)
            End Get
        End Property

        Public ReadOnly Property Areas As Areas
            Get
                Return New Areas(Me)
            End Get
        End Property

        ''' <summary>Cells(r, c) is 1-based from the top-left and may lie outside the range; Cells(n) counts row by row.</summary>
        Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Dim b As CellRect = Bounds
                If IsOmitted(RowIndex) AndAlso IsOmitted(ColumnIndex) Then Return New Range(m_Sheet, m_Areas)
                If IsOmitted(ColumnIndex) Then
                    Dim n As Integer = CInt(RowIndex) - 1
                    Return CellAt(b.R1 + n \ b.Cols, b.C1 + n Mod b.Cols)
                End If
                Dim lCol As Integer = If(TypeOf ColumnIndex Is String AndAlso Not IsNumeric(ColumnIndex), ColNumber(CStr(ColumnIndex)), CInt(ColumnIndex))
                Return CellAt(b.R1 + If(IsOmitted(RowIndex), 1, CInt(RowIndex)) - 1, b.C1 + lCol - 1)
            End Get
        End Property

        Private Function CellAt(aRow As Integer, aCol As Integer) As Range
            Return New Range(m_Sheet, New CellRect(aRow, aCol, aRow, aCol))
        End Function

        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                If IsOmitted(ColumnIndex) AndAlso m_Mode = 1 Then Return Rows(RowIndex)
                If IsOmitted(ColumnIndex) AndAlso m_Mode = 2 Then Return Columns(RowIndex)
                Return Cells(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                Cells(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        Public ReadOnly Property Rows(Optional RowIndex As Object = Nothing) As Range
            Get
                If IsOmitted(RowIndex) Then Return New Range(m_Sheet, m_Areas, 1)
                Dim b As CellRect = Bounds, r As Integer = b.R1 + CInt(RowIndex) - 1
                Return New Range(m_Sheet, New CellRect(r, b.C1, r, b.C2), 1)
            End Get
        End Property

        Public ReadOnly Property Columns(Optional ColumnIndex As Object = Nothing) As Range
            Get
                If IsOmitted(ColumnIndex) Then Return New Range(m_Sheet, m_Areas, 2)
                Dim b As CellRect = Bounds
                Dim c As Integer = b.C1 + If(TypeOf ColumnIndex Is String AndAlso Not IsNumeric(ColumnIndex), ColNumber(CStr(ColumnIndex)), CInt(ColumnIndex)) - 1
                Return New Range(m_Sheet, New CellRect(b.R1, c, b.R2, c), 2)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                If m_Mode = 1 Then Return Bounds.Rows
                If m_Mode = 2 Then Return Bounds.Cols
                ' Beyond Integer.MaxValue this clamps the count. Excel's Count raises an overflow
                ' error there, for example on a whole sheet's Cells.
                Return CInt(Math.Min(m_Areas.Sum(Function(a) CLng(a.Rows) * a.Cols), Integer.MaxValue))
            End Get
        End Property

        Public ReadOnly Property CountLarge As Object
            Get
                If m_Mode <> 0 Then Return CLng(Count)
                Return m_Areas.Sum(Function(a) CLng(a.Rows) * a.Cols)
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return Bounds.R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Bounds.C1
            End Get
        End Property

        Public ReadOnly Property Offset(Optional RowOffset As Object = Nothing, Optional ColumnOffset As Object = Nothing) As Range
            Get
                Dim dr As Integer = If(IsOmitted(RowOffset), 0, CInt(RowOffset)), dc As Integer = If(IsOmitted(ColumnOffset), 0, CInt(ColumnOffset))
                Return New Range(m_Sheet, m_Areas.Select(Function(a) New CellRect(a.R1 + dr, a.C1 + dc, a.R2 + dr, a.C2 + dc)).ToList(), m_Mode)
            End Get
        End Property

        Public ReadOnly Property Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
            Get
                Dim b As CellRect = Bounds
                Return New Range(m_Sheet, New CellRect(b.R1, b.C1, b.R1 + If(IsOmitted(RowSize), b.Rows, CInt(RowSize)) - 1, b.C1 + If(IsOmitted(ColumnSize), b.Cols, CInt(ColumnSize)) - 1))
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(m_Sheet, m_Areas.Select(Function(a) New CellRect(a.R1, 1, a.R2, MaxCols)).ToList(), 1)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(m_Sheet, m_Areas.Select(Function(a) New CellRect(1, a.C1, MaxRows, a.C2)).ToList(), 2)
            End Get
        End Property

        ''' <summary>The cell positions of the range; very large areas give only the cells that hold something.</summary>
        Friend Iterator Function Positions() As IEnumerable(Of Integer())
            For Each a As CellRect In m_Areas
                If CLng(a.Rows) * a.Cols <= 250000 Then
                    For r As Integer = a.R1 To a.R2
                        For c As Integer = a.C1 To a.C2
                            Yield {r, c}
                        Next
                    Next
                Else
                    For Each k As Long In m_Sheet.m_Cells.Keys.OrderBy(Function(x) x).ToList()
                        Dim r As Integer = CInt(k \ MaxCols) + 1, c As Integer = CInt(k Mod MaxCols) + 1
                        If a.Contains(r, c) Then Yield {r, c}
                    Next
                End If
            Next
        End Function

        Friend Sub ForEachCell(aAction As Action(Of CCell), aCreate As Boolean)
            For Each p As Integer() In Positions().ToList()
                Dim c As CCell = m_Sheet.GetCell(p(0), p(1), aCreate)
                If c IsNot Nothing Then aAction(c)
            Next
        End Sub

        Friend Function FirstCell(aCreate As Boolean) As CCell
            Return m_Sheet.GetCell(Bounds.R1, Bounds.C1, aCreate)
        End Function

        Private Function CellValue(aRow As Integer, aCol As Integer) As Object
            Dim c As CCell = m_Sheet.GetCell(aRow, aCol, False)
            Return If(c Is Nothing, Nothing, c.Value)
        End Function

        ''' <summary>A single cell's value, or a 1-based 2-D array over the first area.</summary>
        Private Function Read(aFormula As Boolean) As Object
            Dim b As CellRect = Bounds
            If b.Rows = 1 AndAlso b.Cols = 1 Then
                Dim c As CCell = FirstCell(False)
                If aFormula Then Return If(c Is Nothing, "", c.FormulaText)
                Return If(c Is Nothing, Nothing, c.Value)
            End If
            Dim lArr As Array = Array.CreateInstance(GetType(Object), {b.Rows, b.Cols}, {1, 1})
            For r As Integer = 1 To b.Rows
                For c As Integer = 1 To b.Cols
                    Dim lCell As CCell = m_Sheet.GetCell(b.R1 + r - 1, b.C1 + c - 1, False)
                    lArr.SetValue(If(aFormula, If(lCell Is Nothing, "", lCell.FormulaText), If(lCell Is Nothing, Nothing, lCell.Value)), r, c)
                Next
            Next
            Return lArr
        End Function

        ''' <summary>Writes one value to every cell, or an array cell by cell, then raises SheetChange once.</summary>
        Private Sub Write(aValue As Object)
            If TypeOf aValue Is Range Then aValue = DirectCast(aValue, Range).Value
            Dim lArr As Array = TryCast(aValue, Array)
            Dim lCells As List(Of Integer()) = If(lArr Is Nothing, Positions(), New Range(m_Sheet, Bounds).Positions()).ToList()
            Application.m_Undo = lCells.Select(Function(p) Tuple.Create(m_Sheet, Worksheet.Key(p(0), p(1)), m_Sheet.GetCell(p(0), p(1), False)?.Clone())).ToList()
            If lArr IsNot Nothing Then
                Dim b As CellRect = Bounds
                For r As Integer = 0 To b.Rows - 1
                    For c As Integer = 0 To b.Cols - 1
                        Dim v As Object
                        If lArr.Rank = 2 Then
                            v = If(r < lArr.GetLength(0) AndAlso c < lArr.GetLength(1), lArr.GetValue(lArr.GetLowerBound(0) + r, lArr.GetLowerBound(1) + c), "#N/A")
                        Else
                            v = If(c < lArr.Length, lArr.GetValue(lArr.GetLowerBound(0) + c), "#N/A")
                        End If
                        m_Sheet.SetInput(b.R1 + r, b.C1 + c, v)
                    Next
                Next
            Else
                For Each p As Integer() In lCells
                    m_Sheet.SetInput(p(0), p(1), aValue)
                Next
            End If
            m_Sheet.m_Book.RaiseSheetChange(Me)
        End Sub

        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                Return Read(False)
            End Get
            Set(value As Object)
                Write(value)
            End Set
        End Property

        ''' <summary>
        ''' Value2 reads and writes exactly like Value, and Value ignores RangeValueDataType.
        ''' Excel's Value gives Date and Currency types for cells with such formats, where Value2
        ''' gives plain Doubles.
        ''' </summary>
        Public Property Value2 As Object
            Get
                Return Read(False)
            End Get
            Set(value As Object)
                Write(value)
            End Set
        End Property

        Public Property Formula As Object
            Get
                Return Read(True)
            End Get
            Set(value As Object)
                Write(value)
            End Set
        End Property

        ''' <summary>The formula in R1C1 notation, relative to each cell.</summary>
        Public Property FormulaR1C1 As Object
            Get
                Dim f As Object = Read(True)
                Dim lArr As Array = TryCast(f, Array)
                If lArr Is Nothing Then Return CFormula.ToR1C1(CStr(f), Row, Column)
                For r As Integer = 1 To lArr.GetLength(0)
                    For c As Integer = 1 To lArr.GetLength(1)
                        lArr.SetValue(CFormula.ToR1C1(CStr(lArr.GetValue(r, c)), Row + r - 1, Column + c - 1), r, c)
                    Next
                Next
                Return lArr
            End Get
            Set(value As Object)
                For Each p As Integer() In Positions().ToList()
                    m_Sheet.SetInput(p(0), p(1), CFormula.FromR1C1(CStr(value), p(0), p(1)))
                Next
                m_Sheet.m_Book.RaiseSheetChange(Me)
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                ' The getters here report the first cell only. When the cells of a multi-cell
                ' range differ, Excel gives Null for NumberFormat, Locked and the alignments.
                Dim c As CCell = FirstCell(False)
                Return If(c Is Nothing, "General", c.NumberFormat)
            End Get
            Set(value As Object)
                ForEachCell(Sub(c) c.NumberFormat = value, True)
            End Set
        End Property

        ''' <summary>Gets the Style object; takes a style name or a Style.</summary>
        Public Property Style As Object
            Get
                Dim c As CCell = FirstCell(False)
                Return m_Sheet.m_Book.GetStyle(If(c Is Nothing, "Normal", c.Style))
            End Get
            Set(value As Object)
                Dim lName As String = If(TypeOf value Is Style, DirectCast(value, Style).Name, CStr(value))
                Dim lLocked As Boolean = m_Sheet.m_Book.GetStyle(lName).Locked
                ForEachCell(Sub(c)
                                c.Style = lName : c.Locked = lLocked
                            End Sub, True)
            End Set
        End Property

        Public Property Locked As Object
            Get
                Dim c As CCell = FirstCell(False)
                Return c Is Nothing OrElse c.Locked
            End Get
            Set(value As Object)
                ForEachCell(Sub(c) c.Locked = CBool(value), True)
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Dim c As CCell = FirstCell(False)
                Return If(c Is Nothing, CInt(XlHAlign.xlHAlignGeneral), c.HAlign)
            End Get
            Set(value As Object)
                ForEachCell(Sub(c) c.HAlign = value, True)
            End Set
        End Property

        Public Property VerticalAlignment As Object
            Get
                Dim c As CCell = FirstCell(False)
                Return If(c Is Nothing, CInt(XlVAlign.xlVAlignBottom), c.VAlign)
            End Get
            Set(value As Object)
                ForEachCell(Sub(c) c.VAlign = value, True)
            End Set
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Comment As Comment
            Get
                Dim c As CCell = FirstCell(False)
                Return If(c Is Nothing OrElse c.Comment Is Nothing, Nothing, New Comment(Me))
            End Get
        End Property

        Public ReadOnly Property Validation As Validation
            Get
                Return New Validation(Me)
            End Get
        End Property

        ''' <summary>Whether the range stands for rows (else columns) in the row/column members.</summary>
        Private ReadOnly Property IsRows As Boolean
            Get
                Dim b As CellRect = Bounds
                If b.C1 = 1 AndAlso b.C2 = MaxCols Then Return True
                If b.R1 = 1 AndAlso b.R2 = MaxRows Then Return False
                Return m_Mode <> 2
            End Get
        End Property

        Private Iterator Function Lines() As IEnumerable(Of CLineInfo)
            Dim lRows As Boolean = IsRows
            For Each a As CellRect In m_Areas
                Dim lFrom As Integer = If(lRows, a.R1, a.C1), lTo As Integer = If(lRows, a.R2, a.C2)
                For Each i As Integer In If(lTo - lFrom < 100000, Enumerable.Range(lFrom, lTo - lFrom + 1), If(lRows, m_Sheet.m_RowInfo, m_Sheet.m_ColInfo).Keys.Where(Function(k) k >= lFrom AndAlso k <= lTo).ToList())
                    Yield m_Sheet.Line(lRows, i)
                Next
            Next
        End Function

        Public Property Hidden As Object
            Get
                Dim l As List(Of CLineInfo) = Lines().ToList()
                Return l.Count > 0 AndAlso l.All(Function(x) x.Hidden)
            End Get
            Set(value As Object)
                For Each l As CLineInfo In Lines()
                    l.Hidden = CBool(value)
                Next
            End Set
        End Property

        Public Property RowHeight As Object
            Get
                ' Only the first row's height is returned. Excel gives Null when the rows of the
                ' range have different heights, and ColumnWidth below behaves the same way.
                Dim li As CLineInfo = m_Sheet.Line(True, Bounds.R1)
                Return If(li.Size, 15.0)
            End Get
            Set(value As Object)
                For r As Integer = Bounds.R1 To Bounds.R2
                    m_Sheet.Line(True, r).Size = value
                Next
            End Set
        End Property

        Public Property ColumnWidth As Object
            Get
                Dim li As CLineInfo = m_Sheet.Line(False, Bounds.C1)
                Return If(li.Size, 8.43)
            End Get
            Set(value As Object)
                For c As Integer = Bounds.C1 To Bounds.C2
                    m_Sheet.Line(False, c).Size = value
                Next
            End Set
        End Property

        Public Property OutlineLevel As Object
            Get
                Return Lines().Select(Function(l) l.Level).DefaultIfEmpty(1).Max()
            End Get
            Set(value As Object)
                For Each l As CLineInfo In Lines()
                    l.Level = CInt(value)
                Next
            End Set
        End Property

        Public Function Group(Optional Start As Object = Nothing, Optional [End] As Object = Nothing, Optional By As Object = Nothing, Optional Periods As Object = Nothing) As Object
            For Each l As CLineInfo In Lines()
                If l.Level < 8 Then l.Level += 1
            Next
            Return True
        End Function

        Public Function Ungroup() As Object
            If Lines().All(Function(x) x.Level <= 1) Then Throw XlError("Ungroup method of Range class failed")
            For Each l As CLineInfo In Lines()
                If l.Level > 1 Then l.Level -= 1
            Next
            Return True
        End Function

        Public Function ClearOutline() As Object
            For Each l As CLineInfo In Lines()
                l.Level = 1
            Next
            Return True
        End Function

        ''' <summary>Sets the column widths (rows: heights) to fit the longest text in the used cells.</summary>
        Public Function AutoFit() As Object
            Dim lRows As Boolean = m_Mode = 1 OrElse Bounds.C1 = 1 AndAlso Bounds.C2 = MaxCols
            For Each a As CellRect In m_Areas
                For i As Integer = If(lRows, a.R1, a.C1) To Math.Min(If(lRows, a.R2, a.C2), If(lRows, MaxRows, MaxCols))
                    Dim lIndex As Integer = i
                    Dim lLen As Integer = m_Sheet.m_Cells.Where(Function(kv) If(lRows, CInt(kv.Key \ MaxCols) + 1, CInt(kv.Key Mod MaxCols) + 1) = lIndex).
                        Select(Function(kv) Convert.ToString(kv.Value.Value).Length).DefaultIfEmpty(0).Max()
                    ' The sizes come from character counts: rows always get 15 and columns get the
                    ' longest text length plus one. Excel measures the rendered text in its fonts.
                    m_Sheet.Line(lRows, i).Size = If(lRows, 15.0, Math.Max(8.43, lLen + 1.0))
                    If i >= m_Sheet.UsedRange.Bounds.C2 AndAlso Not lRows OrElse lRows AndAlso i >= m_Sheet.UsedRange.Bounds.R2 Then Exit For
                Next
            Next
            Return True
        End Function

        ''' <summary>Fills the destination with the source cells repeated; relative references in formulas move along.</summary>
        Public Function AutoFill(Destination As Range, Optional Type As XlAutoFillType = XlAutoFillType.xlFillDefault) As Object
            ' The Type argument is ignored, so the source is always copied in a repeating pattern.
            ' Excel's xlFillDefault extends series, so a source of 1 and 2 fills on with 3 and 4,
            ' not with 1 and 2 again.
            Dim s As CellRect = Bounds, d As CellRect = Destination.Bounds
            For r As Integer = d.R1 To d.R2
                For c As Integer = d.C1 To d.C2
                    Dim sr As Integer = s.R1 + (r - d.R1) Mod s.Rows, sc As Integer = s.C1 + (c - d.C1) Mod s.Cols
                    If sr = r AndAlso sc = c Then Continue For
                    Dim src As CCell = m_Sheet.GetCell(sr, sc, False)
                    Dim v As Object = Nothing
                    If src IsNot Nothing Then v = If(src.Formula IsNot Nothing, CFormula.Shift(src.Formula, r - sr, c - sc), src.Value)
                    Destination.m_Sheet.SetInput(r, c, v)
                    If src IsNot Nothing Then
                        Dim dst As CCell = Destination.m_Sheet.GetCell(r, c, True)
                        dst.NumberFormat = src.NumberFormat : dst.Style = src.Style : dst.Locked = src.Locked : dst.Color = src.Color
                    End If
                Next
            Next
            Destination.m_Sheet.m_Book.RaiseSheetChange(Destination)
            Return True
        End Function

        Public Function ClearContents() As Object
            For Each p As Integer() In Positions().Where(Function(x) m_Sheet.m_Cells.ContainsKey(Worksheet.Key(x(0), x(1)))).ToList()
                m_Sheet.CheckWritable(p(0), p(1))
            Next
            ForEachCell(Sub(c)
                            c.Formula = Nothing : c.Value = Nothing : c.IsError = False : c.Refs = Nothing
                        End Sub, False)
            For Each p As Integer() In Positions().Where(Function(x) m_Sheet.m_Cells.ContainsKey(Worksheet.Key(x(0), x(1)))).ToList()
                m_Sheet.m_Book.CellChanged(m_Sheet, p(0), p(1))
            Next
            m_Sheet.m_PivotTables.RemoveAll(Function(pt) m_Areas.Any(Function(a) a.Contains(pt.TableRange2.Row, pt.TableRange2.Column)))
            m_Sheet.m_Book.RaiseSheetChange(Me)
            Return True
        End Function

        Public Function ClearFormats() As Object
            ForEachCell(Sub(c)
                            c.NumberFormat = "General" : c.Style = "Normal" : c.Locked = True : c.Color = Nothing : c.ColorIndex = -4142 : c.HAlign = CInt(XlHAlign.xlHAlignGeneral) : c.VAlign = CInt(XlVAlign.xlVAlignBottom)
                        End Sub, False)
            Return True
        End Function

        Public Function Clear() As Object
            ClearFormats()
            Return ClearContents()
        End Function

        ''' <summary>Finds the next cell after After (wrapping) whose value (or formula) matches What; * and ? are wildcards.</summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing, Optional SearchDirection As XlSearchDirection = XlSearchDirection.xlNext, Optional MatchCase As Object = Nothing, Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing) As Range
            Dim lPattern As String = Regex.Escape(CStr(What)).Replace("~\*", ChrW(1)).Replace("~\?", ChrW(2)).Replace("\*", ".*").Replace("\?", ".").Replace(ChrW(1), "\*").Replace(ChrW(2), "\?")
            ' An omitted LookAt, LookIn or MatchCase falls back to a fixed default here. Excel
            ' reuses the setting from its previous Find. SearchOrder, MatchByte and SearchFormat
            ' are ignored, and the search always runs row by row.
            If Not IsOmitted(LookAt) AndAlso CInt(LookAt) = XlLookAt.xlWhole Then lPattern = "^" & lPattern & "$"
            Dim lOpt As RegexOptions = If(Not IsOmitted(MatchCase) AndAlso CBool(MatchCase), RegexOptions.None, RegexOptions.IgnoreCase)
            Application.m_LastFind = New Object() {New Regex(lPattern, lOpt Or RegexOptions.Singleline), Not IsOmitted(LookIn) AndAlso CInt(LookIn) = XlFindLookIn.xlFormulas, SearchDirection}
            Return FindNext(After)
        End Function

        Public Function FindNext(Optional After As Object = Nothing) As Range
            Dim lFind As Object() = Application.m_LastFind
            If lFind Is Nothing Then Return Nothing
            Dim lRx As Regex = DirectCast(lFind(0), Regex)
            Dim lCells As List(Of Integer()) = Positions().Where(Function(p) m_Sheet.m_Cells.ContainsKey(Worksheet.Key(p(0), p(1)))).ToList()
            If CType(lFind(2), XlSearchDirection) = XlSearchDirection.xlPrevious Then lCells.Reverse()
            Dim lAfter As Range = If(IsOmitted(After), CellAt(Bounds.R1, Bounds.C1), DirectCast(After, Range))
            Dim lStart As Integer = lCells.FindIndex(Function(p) p(0) = lAfter.Row AndAlso p(1) = lAfter.Column) + 1
            For i As Integer = 0 To lCells.Count - 1
                Dim p As Integer() = lCells((lStart + i) Mod lCells.Count)
                Dim c As CCell = m_Sheet.GetCell(p(0), p(1), False)
                Dim lText As String = If(CBool(lFind(1)), c.FormulaText, If(c.IsError, ErrText(c.Value), Convert.ToString(c.Value)))
                If lText <> "" AndAlso lRx.IsMatch(lText) Then Return CellAt(p(0), p(1))
            Next
            Return Nothing
        End Function

        ''' <summary>The formula (or constant) cells whose values are of the kinds given; throws when there is none.</summary>
        Public Function SpecialCells(Type As XlCellType, Optional Value As Object = Nothing) As Range
            Dim lScope As Range = If(Count = 1, m_Sheet.UsedRange, Me)
            Dim lKinds As Integer = If(IsOmitted(Value), 23, CInt(Value))
            Dim lFound As New List(Of CellRect)
            For Each p As Integer() In lScope.Positions()
                Dim c As CCell = m_Sheet.GetCell(p(0), p(1), False)
                ' Any Type other than xlCellTypeFormulas is treated as constants. Kinds such as
                ' xlCellTypeBlanks or xlCellTypeVisible therefore do not select the cells they
                ' select in Excel.
                If c Is Nothing OrElse c.IsEmpty OrElse (c.Formula IsNot Nothing) <> (Type = XlCellType.xlCellTypeFormulas) Then Continue For
                Dim lKind As Integer = If(c.IsError, 16, If(TypeOf c.Value Is Boolean, 4, If(TypeOf c.Value Is String OrElse c.Value Is Nothing, 2, 1)))
                If (lKind And lKinds) <> 0 Then lFound.Add(New CellRect(p(0), p(1), p(0), p(1)))
            Next
            If lFound.Count = 0 Then Throw XlError("No cells were found.")
            Return New Range(m_Sheet, lFound)
        End Function

        ''' <summary>The cells of this sheet whose formulas depend on the range, directly or not; throws when there is none.</summary>
        Public ReadOnly Property Dependents As Range
            Get
                Dim lFound As List(Of Integer()) = m_Sheet.m_Book.DependentsOf(Me).Where(Function(x) x.Item1 Is m_Sheet).Select(Function(x) New Integer() {x.Item2, x.Item3}).ToList()
                If lFound.Count = 0 Then Throw XlError("No cells were found.")
                Return New Range(m_Sheet, lFound.Select(Function(p) New CellRect(p(0), p(1), p(0), p(1))).ToList())
            End Get
        End Property

        Public Function Calculate() As Object
            ' The whole sheet is recalculated. Excel's Range.Calculate recalculates only the cells
            ' of the range.
            m_Sheet.m_Book.Recalculate(m_Sheet)
            Return True
        End Function

        ''' <summary>Selects the range on its sheet (activating the sheet) and raises SheetSelectionChange.</summary>
        Public Function [Select](Optional Replace As Object = Nothing) As Object
            ' The sheet is activated first. Excel's Select fails with an error when the range's
            ' sheet is not the active one.
            m_Sheet.Activate()
            m_Sheet.m_Selection = Me
            m_Sheet.m_ActiveCell = CellAt(Bounds.R1, Bounds.C1)
            m_Sheet.m_Book.RaiseSelectionChange(Me)
            Return True
        End Function

        Public Function Activate() As Object
            If m_Sheet.m_Selection.m_Areas.Any(Function(a) a.Contains(Row, Column)) AndAlso m_Sheet.m_Book.ActiveSheetObject Is m_Sheet Then
                m_Sheet.m_ActiveCell = CellAt(Row, Column)
                Return True
            End If
            Return [Select]()
        End Function

        Public ReadOnly Property PivotCell As PivotCell
            Get
                For Each pt As PivotTable In m_Sheet.m_PivotTables
                    If pt.TableRange2.m_Areas(0).Contains(Row, Column) Then Return New PivotCell(pt)
                Next
                Throw XlError("Unable to get the PivotCell property of the Range class")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Rows and Columns enumeration stops at the end of the used range. Excel walks every
            ' row or column of the range.
            If m_Mode = 1 Then Return Enumerable.Range(Bounds.R1, Math.Min(Bounds.R2, Math.Max(Bounds.R1, m_Sheet.UsedRange.Bounds.R2)) - Bounds.R1 + 1).Select(Function(r) Rows(r - Bounds.R1 + 1)).GetEnumerator()
            If m_Mode = 2 Then Return Enumerable.Range(Bounds.C1, Math.Min(Bounds.C2, Math.Max(Bounds.C1, m_Sheet.UsedRange.Bounds.C2)) - Bounds.C1 + 1).Select(Function(c) Columns(c - Bounds.C1 + 1)).GetEnumerator()
            Return Positions().Select(Function(p) CellAt(p(0), p(1))).GetEnumerator()
        End Function
    End Class

    Public Class Areas
        Implements IEnumerable
        Private ReadOnly m_Range As Range
        Friend Sub New(aRange As Range)
            m_Range = aRange
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_Range.m_Areas.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As Range
            Get
                Return New Range(m_Range.m_Sheet, m_Range.m_Areas(Index - 1))
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(1, Count).Select(Function(i) Item(i)).GetEnumerator()
        End Function
    End Class
End Namespace
