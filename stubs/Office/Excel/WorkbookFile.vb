' Stand-in for Excel's workbook file (Microsoft.Office.Interop.Excel): Save/SaveAs write, and Workbooks.Open reads
' back, one XML document with the sheets (cells, formulas, cached values, formats, rows, columns), code names,
' names, styles, custom document properties, the VSTO cached data and the pivot tables (name, place, fields).
Imports System.Globalization
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel
    Friend NotInheritable Class CWorkbookFile
        Private Sub New()
        End Sub

        Private Shared Function Att(aName As String, aValue As Object) As XAttribute
            Return If(aValue Is Nothing, Nothing, New XAttribute(aName, Convert.ToString(aValue, CultureInfo.InvariantCulture)))
        End Function

        ''' <summary>A value with its type letter: n(umber), s(tring), b(oolean), d(ate), e(rror), i(nteger).</summary>
        Private Shared Function TypedValue(aValue As Object, aIsError As Boolean) As XAttribute()
            If aValue Is Nothing Then Return {}
            Dim t As String = If(aIsError, "e", If(TypeOf aValue Is Double, "n", If(TypeOf aValue Is Boolean, "b", If(TypeOf aValue Is Date, "d", If(TypeOf aValue Is Integer OrElse TypeOf aValue Is Long, "i", "s")))))
            Dim v As String = If(t = "d", CDate(aValue).ToString("o", CultureInfo.InvariantCulture), If(t = "n", CDbl(aValue).ToString("R", CultureInfo.InvariantCulture), Convert.ToString(aValue, CultureInfo.InvariantCulture)))
            Return {New XAttribute("t", t), New XAttribute("v", v)}
        End Function

        Private Shared Function ReadValue(aElement As XElement) As Object
            Dim v As String = CStr(aElement.Attribute("v"))
            If v Is Nothing Then Return Nothing
            Select Case CStr(aElement.Attribute("t"))
                Case "n" : Return Double.Parse(v, CultureInfo.InvariantCulture)
                Case "b" : Return Boolean.Parse(v)
                Case "d" : Return Date.Parse(v, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
                Case "e" : Return Integer.Parse(v, CultureInfo.InvariantCulture)
                Case "i"
                    Dim l As Long = Long.Parse(v, CultureInfo.InvariantCulture)
                    Return If(l >= Integer.MinValue AndAlso l <= Integer.MaxValue, CObj(CInt(l)), l)
                Case Else : Return v
            End Select
        End Function

        Private Shared Function Lines(aTag As String, aInfo As Dictionary(Of Integer, CLineInfo)) As IEnumerable(Of XElement)
            Return aInfo.Select(Function(kv) New XElement(aTag, New XAttribute("i", kv.Key), Att("size", kv.Value.Size), New XAttribute("hidden", kv.Value.Hidden), New XAttribute("level", kv.Value.Level)))
        End Function

        Friend Shared Sub Write(aBook As Workbook, aPath As String)
            Dim lRoot As New XElement("workbook", Att("password", aBook.m_Password), New XAttribute("active", aBook.m_Sheets.IndexOf(aBook.m_ActiveSheet)))
            For Each s As Object In aBook.m_Sheets
                Dim ws As Worksheet = TryCast(s, Worksheet)
                If ws Is Nothing Then
                    Dim ch As Chart = DirectCast(s, Chart)
                    ' Charts are stored with only their name, type, visibility and source range,
                    ' so anything else set on a chart is lost on save; an Excel file keeps the
                    ' full chart.
                    lRoot.Add(New XElement("chart", New XAttribute("name", ch.Name), New XAttribute("type", CInt(ch.ChartType)), New XAttribute("visible", CInt(ch.Visible)),
                        If(ch.m_Source Is Nothing, Nothing, New XAttribute("source", ch.m_Source.Address(External:=False)))))
                    Continue For
                End If
                Dim lSheet As New XElement("sheet", New XAttribute("name", ws.Name), New XAttribute("codename", ws.CodeName), New XAttribute("visible", CInt(ws.Visible)), Att("password", ws.m_Password),
                    New XAttribute("selection", ws.m_Selection.Address()), New XAttribute("activecell", ws.m_ActiveCell.Address()),
                    New XAttribute("summaryrow", CInt(ws.Outline.SummaryRow)), New XAttribute("summarycolumn", CInt(ws.Outline.SummaryColumn)))
                For Each kv In ws.m_Cells.OrderBy(Function(x) x.Key)
                    Dim c As CCell = kv.Value
                    lSheet.Add(New XElement("c", New XAttribute("r", kv.Key \ MaxCols + 1), New XAttribute("c", kv.Key Mod MaxCols + 1), Att("f", c.Formula), TypedValue(c.Value, c.IsError),
                        Att("nf", c.NumberFormat), Att("style", c.Style), New XAttribute("locked", c.Locked), Att("color", c.Color), Att("ci", c.ColorIndex), Att("ha", c.HAlign), Att("va", c.VAlign),
                        Att("dv", c.Validation), Att("cm", c.Comment),
                        If(c.Refs Is Nothing OrElse c.Refs.Count = 0, Nothing, New XAttribute("refs", String.Join("|", c.Refs.Where(Function(r) Not r.m_Sheet.m_Deleted).Select(Function(r) QuoteSheet(r.m_Sheet.Name) & "!" & r.Address()))))))
                Next
                lSheet.Add(Lines("row", ws.m_RowInfo), Lines("col", ws.m_ColInfo))
                For Each pt As PivotTable In ws.m_PivotTables
                    lSheet.Add(New XElement("pivot", New XAttribute("name", pt.Name), New XAttribute("r", pt.m_Row), New XAttribute("c", pt.m_Col), New XAttribute("range", pt.TableRange2.Address()),
                        pt.m_Fields.Select(Function(f) New XElement("field", New XAttribute("source", f.SourceName), New XAttribute("name", f.m_Name), New XAttribute("orientation", CInt(f.m_Orientation)), New XAttribute("position", f.m_Position), Att("nf", f.m_Format)))))
                Next
                lRoot.Add(lSheet)
            Next
            For Each n As Name In aBook.m_Names.m_List
                lRoot.Add(New XElement("name", New XAttribute("name", n.Name), New XAttribute("refersTo", n.RefersTo), New XAttribute("visible", n.Visible)))
            Next
            For Each st As Style In aBook.m_Styles
                lRoot.Add(New XElement("style", New XAttribute("name", st.Name), New XAttribute("locked", st.Locked), Att("color", st.m_Color), New XAttribute("bold", st.m_Bold)))
            Next
            For Each p As Object In CType(aBook.CustomDocumentProperties, IEnumerable)
                lRoot.Add(New XElement("property", New XAttribute("name", p.Name), New XAttribute("type", CInt(p.Type)), TypedValue(p.Value, False)))
            Next
            For Each kv In aBook.CachedData
                lRoot.Add(New XElement("cached", New XAttribute("key", kv.Key), kv.Value))
            Next
            Dim lDir As String = IO.Path.GetDirectoryName(aPath)
            If lDir <> "" AndAlso Not IO.Directory.Exists(lDir) Then Throw XlError("Cannot access '" & aPath & "'.")
            Try
                ' The XML is written whatever the extension of the path is, where Excel writes the
                ' format that the extension or FileFormat names.
                lRoot.Save(aPath)
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Throw XlError("Cannot access '" & aPath & "'. " & ex.Message)
            End Try
        End Sub

        Private Shared Sub ReadLines(aSheet As XElement, aTag As String, aInfo As Dictionary(Of Integer, CLineInfo))
            For Each e As XElement In aSheet.Elements(aTag)
                Dim lSize As String = CStr(e.Attribute("size"))
                aInfo(CInt(e.Attribute("i"))) = New CLineInfo() With {.Size = If(lSize Is Nothing, Nothing, CObj(Double.Parse(lSize, CultureInfo.InvariantCulture))), .Hidden = CBool(e.Attribute("hidden")), .Level = CInt(e.Attribute("level"))}
            Next
        End Sub

        Friend Shared Sub Read(aBook As Workbook, aPath As String)
            Dim lRoot As XElement
            Try
                ' Any file that is not this XML layout, including a real Excel workbook, fails
                ' here and gives the "file format is not valid" error.
                lRoot = XElement.Load(aPath)
            Catch ex As Xml.XmlException
                Throw XlError("Excel cannot open the file '" & IO.Path.GetFileName(aPath) & "' because the file format is not valid.")
            End Try
            aBook.m_Password = CStr(lRoot.Attribute("password"))
            For Each st As XElement In lRoot.Elements("style")
                Dim lStyle As Style = aBook.m_Styles.Get(CStr(st.Attribute("name")))
                lStyle.Locked = CBool(st.Attribute("locked")) : lStyle.m_Bold = CBool(st.Attribute("bold"))
                If st.Attribute("color") IsNot Nothing Then lStyle.m_Color = CInt(st.Attribute("color"))
            Next
            Dim lRefs As New List(Of Tuple(Of Worksheet, CCell, String))
            For Each e As XElement In lRoot.Elements().Where(Function(x) x.Name = "sheet" OrElse x.Name = "chart")
                If e.Name = "chart" Then
                    aBook.m_Sheets.Add(New Chart(aBook, CStr(e.Attribute("name"))) With {.ChartType = CType(CInt(e.Attribute("type")), XlChartType), .Visible = CType(CInt(e.Attribute("visible")), XlSheetVisibility)})
                    Continue For
                End If
                Dim ws As New Worksheet(aBook, CStr(e.Attribute("name")), CStr(e.Attribute("codename"))) With {.Visible = CType(CInt(e.Attribute("visible")), XlSheetVisibility), .m_Password = CStr(e.Attribute("password"))}
                ws.Outline.SummaryRow = CType(CInt(e.Attribute("summaryrow")), XlSummaryRow)
                ws.Outline.SummaryColumn = CType(CInt(e.Attribute("summarycolumn")), XlSummaryColumn)
                For Each x As XElement In e.Elements("c")
                    Dim c As New CCell() With {.Formula = CStr(x.Attribute("f")), .Value = ReadValue(x), .IsError = CStr(x.Attribute("t")) = "e", .NumberFormat = If(CStr(x.Attribute("nf")), "General"),
                        .Style = If(CStr(x.Attribute("style")), "Normal"), .Locked = CBool(x.Attribute("locked")), .Validation = CStr(x.Attribute("dv")), .Comment = CStr(x.Attribute("cm"))}
                    If x.Attribute("color") IsNot Nothing Then c.Color = CInt(x.Attribute("color"))
                    If x.Attribute("ci") IsNot Nothing Then c.ColorIndex = CInt(x.Attribute("ci"))
                    If x.Attribute("ha") IsNot Nothing Then c.HAlign = CInt(x.Attribute("ha"))
                    If x.Attribute("va") IsNot Nothing Then c.VAlign = CInt(x.Attribute("va"))
                    If x.Attribute("refs") IsNot Nothing Then lRefs.Add(Tuple.Create(ws, c, CStr(x.Attribute("refs"))))
                    ws.m_Cells(Worksheet.Key(CInt(x.Attribute("r")), CInt(x.Attribute("c")))) = c
                Next
                ReadLines(e, "row", ws.m_RowInfo)
                ReadLines(e, "col", ws.m_ColInfo)
                aBook.m_Sheets.Add(ws)
            Next
            For Each e As XElement In lRoot.Elements("sheet")
                Dim ws As Worksheet = DirectCast(aBook.FindSheet(CStr(e.Attribute("name"))), Worksheet)
                ws.m_Selection = aBook.Application.TryParseRange(aBook, ws, CStr(e.Attribute("selection")))
                ws.m_ActiveCell = aBook.Application.TryParseRange(aBook, ws, CStr(e.Attribute("activecell")))
                For Each p As XElement In e.Elements("pivot")
                    ' A pivot table is rebuilt from its name, position, drawn range and fields on
                    ' a new external cache. No source data is read back, unlike Excel, which
                    ' stores the pivot cache with the file.
                    Dim pt As New PivotTable(New PivotCaches(aBook).Create(XlPivotTableSourceType.xlExternal), ws, CInt(p.Attribute("r")), CInt(p.Attribute("c")), CStr(p.Attribute("name"))) With {.m_Drawn = ws.Range(CStr(p.Attribute("range"))).Bounds}
                    pt.m_Fields.AddRange(p.Elements("field").Select(Function(f) New PivotField(pt, CStr(f.Attribute("source"))) With {.m_Name = CStr(f.Attribute("name")), .m_Orientation = CType(CInt(f.Attribute("orientation")), XlPivotFieldOrientation), .m_Position = CInt(f.Attribute("position")), .m_Format = CStr(f.Attribute("nf"))}))
                    ws.m_PivotTables.Add(pt)
                Next
            Next
            For Each e As XElement In lRoot.Elements("chart").Where(Function(x) x.Attribute("source") IsNot Nothing)
                DirectCast(aBook.FindSheet(CStr(e.Attribute("name"))), Chart).m_Source = aBook.Application.TryParseRange(aBook, Nothing, CStr(e.Attribute("source")))
            Next
            For Each r In lRefs
                r.Item2.Refs = r.Item3.Split("|"c).Select(Function(x) aBook.Application.TryParseRange(aBook, r.Item1, x)).Where(Function(x) x IsNot Nothing).ToList()
            Next
            Dim lActive As Integer = CInt(lRoot.Attribute("active"))
            aBook.m_ActiveSheet = If(lActive >= 0 AndAlso lActive < aBook.m_Sheets.Count, aBook.m_Sheets(lActive), aBook.m_Sheets.FirstOrDefault())
            For Each e As XElement In lRoot.Elements("name")
                aBook.m_Names.Add(CStr(e.Attribute("name")), CStr(e.Attribute("refersTo")), CBool(e.Attribute("visible")))
            Next
            Dim lProps As Object = aBook.CustomDocumentProperties
            For Each e As XElement In lRoot.Elements("property")
                lProps.Add(CStr(e.Attribute("name")), False, CInt(e.Attribute("type")), ReadValue(e))
            Next
            For Each e As XElement In lRoot.Elements("cached")
                aBook.CachedData(CStr(e.Attribute("key"))) = e.Value
            Next
        End Sub
    End Class
End Namespace
