' Stand-in for Excel's pivot tables and charts (Microsoft.Office.Interop.Excel): a pivot cache over an ADODB
' recordset, pivot tables that sum the data field by row, column and page fields onto the sheet, and chart sheets.
Imports System.Globalization

Namespace Microsoft.Office.Interop.Excel
    Public Class PivotCaches
        Private ReadOnly m_Book As Workbook
        Friend Sub New(aBook As Workbook)
            m_Book = aBook
        End Sub
        ''' <summary>
        ''' SourceType and SourceData are ignored; the cache reads data only from its Recordset on
        ''' Refresh. Excel's Create with xlDatabase takes its rows from the SourceData range.
        ''' </summary>
        Public Function Create(SourceType As XlPivotTableSourceType, Optional SourceData As Object = Nothing, Optional Version As Object = Nothing) As PivotCache
            Dim pc As New PivotCache(m_Book)
            m_Book.m_PivotCaches.Add(pc)
            Return pc
        End Function
    End Class

    Public Class PivotCache
        Private ReadOnly m_Book As Workbook
        Friend m_Fields As New List(Of String)
        Friend m_Rows As New List(Of Object())
        Friend Sub New(aBook As Workbook)
            m_Book = aBook
        End Sub

        ''' <summary>The recordset (ADODB) the data is read from on Refresh.</summary>
        Public Property Recordset As Object

        ''' <summary>Reads all records of the recordset (late-bound: Fields, MoveFirst, EOF, MoveNext) and redraws its tables.</summary>
        Public Function Refresh() As Object
            m_Fields.Clear() : m_Rows.Clear()
            If Recordset IsNot Nothing Then
                For Each f As Object In Recordset.Fields
                    m_Fields.Add(CStr(f.Name))
                Next
                Recordset.MoveFirst()
                While Not CBool(Recordset.EOF)
                    m_Rows.Add(m_Fields.Select(Function(n) CObj(Recordset.Fields(n).Value)).ToArray())
                    Recordset.MoveNext()
                End While
            End If
            For Each pt As PivotTable In m_Book.m_Sheets.OfType(Of Worksheet)().SelectMany(Function(s) s.m_PivotTables).Where(Function(p) p.m_Cache Is Me).ToList()
                pt.SyncFields()
                pt.Render()
            Next
            Return True
        End Function

        Public Function CreatePivotTable(TableDestination As Object, Optional TableName As Object = Nothing, Optional ReadData As Object = Nothing, Optional DefaultVersion As Object = Nothing) As PivotTable
            Dim lDest As Range = DirectCast(TableDestination, Range)
            Dim lName As String = If(IsOmitted(TableName), "PivotTable" & (lDest.m_Sheet.m_PivotTables.Count + 1), CStr(TableName))
            Dim pt As New PivotTable(Me, lDest.m_Sheet, lDest.Row, lDest.Column, lName)
            lDest.m_Sheet.m_PivotTables.Add(pt)
            Refresh()
            Return pt
        End Function
    End Class

    Public Class PivotTable
        Friend ReadOnly m_Cache As PivotCache
        Private ReadOnly m_Sheet As Worksheet
        Friend ReadOnly m_Row, m_Col As Integer
        Friend ReadOnly m_Fields As New List(Of PivotField)
        Friend m_Drawn As CellRect

        Friend Sub New(aCache As PivotCache, aSheet As Worksheet, aRow As Integer, aCol As Integer, aName As String)
            m_Cache = aCache : m_Sheet = aSheet : m_Row = aRow : m_Col = aCol : Name = aName
            m_Drawn = New CellRect(aRow, aCol, aRow, aCol)
        End Sub

        Public Property Name As String

        Public Function PivotCache() As PivotCache
            Return m_Cache
        End Function

        Public Function PivotFields(Optional Index As Object = Nothing) As Object
            Dim lAll As New PivotFields(m_Fields)
            Return If(IsOmitted(Index), lAll, lAll.Item(Index))
        End Function

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return PivotFields(Index)
            End Get
        End Property

        ''' <summary>The whole report, page fields included.</summary>
        Public ReadOnly Property TableRange2 As Range
            Get
                Return New Range(m_Sheet, m_Drawn)
            End Get
        End Property

        ''' <summary>Puts the named fields (a name or an array of names) into rows, columns and pages.</summary>
        Public Function AddFields(Optional RowFields As Object = Nothing, Optional ColumnFields As Object = Nothing, Optional PageFields As Object = Nothing, Optional AddToTable As Object = Nothing) As Object
            If IsOmitted(AddToTable) OrElse Not CBool(AddToTable) Then
                For Each f As PivotField In m_Fields.Where(Function(x) x.m_Orientation <> XlPivotFieldOrientation.xlDataField)
                    f.m_Orientation = XlPivotFieldOrientation.xlHidden
                Next
            End If
            Dim lNext As Integer = m_Fields.Select(Function(x) x.m_Position).DefaultIfEmpty(0).Max() + 1
            For Each lGroup In {Tuple.Create(RowFields, XlPivotFieldOrientation.xlRowField), Tuple.Create(ColumnFields, XlPivotFieldOrientation.xlColumnField), Tuple.Create(PageFields, XlPivotFieldOrientation.xlPageField)}
                If IsOmitted(lGroup.Item1) Then Continue For
                For Each n As Object In If(TypeOf lGroup.Item1 Is Array, DirectCast(lGroup.Item1, IEnumerable), {lGroup.Item1})
                    Dim f As PivotField = DirectCast(PivotFields(n), PivotField)
                    f.m_Orientation = lGroup.Item2 : f.m_Position = lNext : lNext += 1
                Next
            Next
            Render()
            Return True
        End Function

        Public Sub ClearTable()
            For Each f As PivotField In m_Fields
                f.m_Orientation = XlPivotFieldOrientation.xlHidden
            Next
            Render()
        End Sub

        Friend Sub SyncFields()
            For Each n As String In m_Cache.m_Fields
                If Not m_Fields.Any(Function(f) f.SourceName.Equals(n)) Then m_Fields.Add(New PivotField(Me, n))
            Next
            m_Fields.RemoveAll(Function(f) Not m_Cache.m_Fields.Contains(CStr(f.SourceName)))
        End Sub

        ''' <summary>Writes the report: page fields above, then the sums of the data field by row and column values.</summary>
        Friend Sub Render()
            For r As Integer = m_Drawn.R1 To m_Drawn.R2
                For c As Integer = m_Drawn.C1 To m_Drawn.C2
                    m_Sheet.m_Cells.Remove(Worksheet.Key(r, c))
                Next
            Next
            Dim lBy = Function(o As XlPivotFieldOrientation) m_Fields.Where(Function(f) f.m_Orientation = o).OrderBy(Function(f) f.m_Position).ToList()
            Dim lRowF = lBy(XlPivotFieldOrientation.xlRowField), lColF = lBy(XlPivotFieldOrientation.xlColumnField), lPageF = lBy(XlPivotFieldOrientation.xlPageField), lData = lBy(XlPivotFieldOrientation.xlDataField)
            Dim lIdx = Function(f As PivotField) m_Cache.m_Fields.IndexOf(CStr(f.SourceName))
            Dim lKey = Function(row As Object(), fs As List(Of PivotField)) String.Join(ChrW(0), fs.Select(Function(f) Convert.ToString(row(lIdx(f)), CultureInfo.InvariantCulture)))
            Dim lTop As Integer = m_Row - If(lPageF.Count > 0, lPageF.Count + 1, 0)
            For i As Integer = 0 To lPageF.Count - 1
                m_Sheet.SetInput(lTop + i, m_Col, lPageF(i).Name) : m_Sheet.SetInput(lTop + i, m_Col + 1, "(All)")
            Next
            ' Row and column items are sorted as joined text here, so 10 comes before 9, while
            ' Excel sorts numeric items by value.
            Dim lRowKeys = m_Cache.m_Rows.Select(Function(x) lKey(x, lRowF)).Distinct().OrderBy(Function(k) k).ToList()
            Dim lColKeys = m_Cache.m_Rows.Select(Function(x) lKey(x, lColF)).Distinct().OrderBy(Function(k) k).ToList()
            Dim lLastRow As Integer = m_Row, lLastCol As Integer = m_Col
            If lData.Count > 0 OrElse lRowF.Count > 0 OrElse lColF.Count > 0 Then
                m_Sheet.SetInput(m_Row, m_Col, If(lData.Count > 0, lData(0).Name, ""))
                For i As Integer = 0 To lRowF.Count - 1
                    m_Sheet.SetInput(m_Row + 1, m_Col + i, lRowF(i).Name)
                Next
                Dim c0 As Integer = m_Col + Math.Max(1, lRowF.Count)
                For j As Integer = 0 To lColKeys.Count - 1
                    m_Sheet.SetInput(m_Row + 1, c0 + j, "'" & lColKeys(j).Replace(ChrW(0), " "))
                Next
                m_Sheet.SetInput(m_Row + 1, c0 + lColKeys.Count, "Grand Total")
                ' Rows are laid out flat, with one column per row field and a single grand total.
                ' Excel's default compact layout and per-item subtotals are not produced.
                For i As Integer = 0 To lRowKeys.Count
                    Dim r As Integer = m_Row + 2 + i
                    If i < lRowKeys.Count Then
                        Dim lParts As String() = lRowKeys(i).Split(ChrW(0))
                        For k As Integer = 0 To lRowF.Count - 1
                            m_Sheet.SetInput(r, m_Col + k, "'" & lParts(k))
                        Next
                    Else
                        m_Sheet.SetInput(r, m_Col, "Grand Total")
                    End If
                    If lData.Count = 0 Then Continue For
                    Dim lRowKey As String = If(i < lRowKeys.Count, lRowKeys(i), Nothing)
                    For j As Integer = 0 To lColKeys.Count
                        Dim lColKey As String = If(j < lColKeys.Count, lColKeys(j), Nothing)
                        Dim lMatch = m_Cache.m_Rows.Where(Function(x) (lRowKey Is Nothing OrElse lKey(x, lRowF) = lRowKey) AndAlso (lColKey Is Nothing OrElse lKey(x, lColF) = lColKey)).ToList()
                        If lMatch.Count = 0 Then Continue For
                        ' Only the first data field is summed, and non-numeric values count as 0,
                        ' while Excel shows a column for every data field.
                        m_Sheet.SetInput(r, c0 + j, lMatch.Sum(Function(x) If(IsNumeric(x(lIdx(lData(0)))), CDbl(x(lIdx(lData(0)))), 0)))
                        m_Sheet.GetCell(r, c0 + j, True).NumberFormat = If(lData(0).NumberFormat, "General")
                    Next
                Next
                lLastRow = m_Row + 2 + lRowKeys.Count : lLastCol = c0 + lColKeys.Count
            End If
            m_Drawn = New CellRect(lTop, m_Col, lLastRow, Math.Max(lLastCol, If(lPageF.Count > 0, m_Col + 1, m_Col)))
        End Sub
    End Class

    Public Class PivotFields
        Implements IEnumerable
        Private ReadOnly m_List As List(Of PivotField)
        Friend Sub New(aList As List(Of PivotField))
            m_List = aList
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As PivotField
            Get
                Dim f As PivotField = If(TypeOf Index Is String, m_List.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(CStr(x.SourceName), CStr(Index), StringComparison.OrdinalIgnoreCase)),
                    If(CInt(Index) >= 1 AndAlso CInt(Index) <= m_List.Count, m_List(CInt(Index) - 1), Nothing))
                If f Is Nothing Then Throw XlError("Unable to get the PivotFields property of the PivotTable class")
                Return f
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class PivotField
        Private ReadOnly m_Table As PivotTable
        Private ReadOnly m_Source As String
        Friend m_Name As String
        Friend m_Orientation As XlPivotFieldOrientation = XlPivotFieldOrientation.xlHidden
        Friend m_Position As Integer

        Friend Sub New(aTable As PivotTable, aSource As String)
            m_Table = aTable : m_Source = aSource : m_Name = aSource
        End Sub

        Public ReadOnly Property SourceName As Object
            Get
                Return m_Source
            End Get
        End Property

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
                m_Table.Render()
            End Set
        End Property

        Public Property Orientation As XlPivotFieldOrientation
            Get
                Return m_Orientation
            End Get
            Set(value As XlPivotFieldOrientation)
                ' The function is always Sum here, with the caption Sum of plus the source name,
                ' whereas Excel starts a field holding text as Count.
                If value = XlPivotFieldOrientation.xlDataField AndAlso m_Orientation <> value Then m_Name = "Sum of " & m_Source
                m_Orientation = value
                m_Position = m_Table.m_Fields.Select(Function(x) x.m_Position).Max() + 1
                m_Table.Render()
            End Set
        End Property

        Public Property NumberFormat As String
            Get
                Return m_Format
            End Get
            Set(value As String)
                m_Format = value
                m_Table.Render()
            End Set
        End Property
        Friend m_Format As String
    End Class

    Public Class PivotTables
        Implements IEnumerable
        Private ReadOnly m_Sheet As Worksheet
        Friend Sub New(aSheet As Worksheet)
            m_Sheet = aSheet
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_Sheet.m_PivotTables.Count
            End Get
        End Property
        ''' <summary>By name or 1-based index; throws COMException when there is none.</summary>
        Default Public ReadOnly Property Item(Index As Object) As PivotTable
            Get
                Dim pt As PivotTable = If(TypeOf Index Is String, m_Sheet.m_PivotTables.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase)),
                    If(CInt(Index) >= 1 AndAlso CInt(Index) <= Count, m_Sheet.m_PivotTables(CInt(Index) - 1), Nothing))
                If pt Is Nothing Then Throw XlError("Unable to get the PivotTables property of the Worksheet class")
                Return pt
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Sheet.m_PivotTables.ToList().GetEnumerator()
        End Function
    End Class

    Public Class PivotCell
        Friend Sub New(aTable As PivotTable)
            PivotTable = aTable
        End Sub
        Public ReadOnly Property PivotTable As PivotTable
    End Class

    ''' <summary>A chart sheet; its data is the range given to SetSourceData.</summary>
    Public Class Chart
        Private ReadOnly m_Book As Workbook
        Friend Sub New(aBook As Workbook, aName As String)
            m_Book = aBook : Name = aName
        End Sub
        Public Property Name As String
        Public Property ChartType As XlChartType = XlChartType.xlColumnClustered
        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
        Friend m_Source As Range

        Public ReadOnly Property Parent As Object
            Get
                Return m_Book
            End Get
        End Property

        ''' <summary>
        ''' Where is ignored and the same object comes back, with Name always renaming the chart.
        ''' Excel moves the chart to a new sheet, or for xlLocationAsObject embeds it in the
        ''' worksheet that Name gives.
        ''' </summary>
        Public Function Location(Where As XlChartLocation, Optional Name As Object = Nothing) As Chart
            If Not IsOmitted(Name) Then Me.Name = CStr(Name)
            Return Me
        End Function

        ''' <summary>
        ''' PlotBy is ignored here, while Excel uses it to take the series from rows or from
        ''' columns.
        ''' </summary>
        Public Sub SetSourceData(Source As Range, Optional PlotBy As Object = Nothing)
            m_Source = Source
        End Sub
    End Class
End Namespace
