Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Tests in one xUnit collection run one after another, not in parallel, so these tests never drive
''' the shared Excel session at the same time.
''' </summary>
<Collection("Workbook")>
Public Class PivotTests
    ''' <summary>btnNewPivot at aCell; frmPivot asks for the aspect (frmAspect) when the workbook has none.</summary>
    Private Shared Function OpenNewPivot(w As Workbench, aCell As String, Optional aAspect As String = Nothing) As BelriRen.frmPivot
        ' The frmAspect answer is registered only when an aspect is named. Callers pass Nothing
        ' when the workbook already has an aspect, or when no form should open, so no unused
        ' answer is left to fail the Unanswered check.
        If aAspect IsNot Nothing Then
            w.Answer("frmAspect", Sub(f)
                                      Dim lTree As TreeView = Workbench.Find(Of TreeView)(f, "lvAspects")
                                      ' Nodes.Find with searchAllChildren True searches the whole
                                      ' tree by key, where keys are "@" plus the aspect id. Single
                                      ' throws on no match or on several matches, which fails the
                                      ' test instead of picking a wrong node.
                                      lTree.SelectedNode = lTree.Nodes.Find("@" & aAspect, True).Single()
                                      Workbench.Press(f, "cmdOK")
                                  End Sub)
        End If
        ' The selected cell is where the pivot is placed: with B2, the name lands in B2, the
        ' aspect line in row 3 and the table from row 7.
        w.Sheet.Range(aCell).Select()
        w.Ribbon.btnNewPivot.PerformClick()
        ' PivotForm returns Nothing when no frmPivot opened, which is how a refused New Pivot is
        ' detected.
        Return PivotForm()
    End Function

    Private Shared Function PivotForm() As BelriRen.frmPivot
        ' Pending UI work is processed before the lookup, so forms opened or closed by the last
        ' click show up correctly in OpenForms.
        Workbench.Pump()
        ' SingleOrDefault gives Nothing with no open frmPivot and throws if two are open, so a
        ' test must close a form it left open before looking for the next one.
        Return Application.OpenForms.OfType(Of BelriRen.frmPivot)().SingleOrDefault()
    End Function

    ''' <summary>Clicks the value button of a characteristic's row and picks rows of frmValueSelector (0 empty, 1 "*", 2.. values).</summary>
    Private Shared Sub PickValues(w As Workbench, aForm As BelriRen.frmPivot, aCharDesc As String, ParamArray aRows As Integer())
        ' The answer is registered before the click below, because that click is what opens
        ' frmValueSelector.
        w.Answer("frmValueSelector", Sub(f)
                                         Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridData")
                                         ' ClearSelection drops any preselected row, so exactly
                                         ' the rows in aRows are selected when OK is pressed.
                                         lGrid.ClearSelection()
                                         For Each i As Integer In aRows
                                             lGrid.Rows(i).Selected = True
                                         Next
                                         Workbench.Press(f, "btnOk")
                                     End Sub)
        Dim lChars As DataGridView = Workbench.Find(Of DataGridView)(aForm, "gridChar")
        ' First throws if no row carries this description, so a misspelt characteristic fails at
        ' once.
        Dim lRow As DataGridViewRow = lChars.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("ColumnCharDesc").Value) = aCharDesc)
        ' OnCellClick is protected, so it is invoked through Raise with the button column and row
        ' index, the same arguments a real click on that cell produces.
        Raise(lChars, "OnCellClick", New DataGridViewCellEventArgs(lChars.Columns("ColumnButton").Index, lRow.Index))
    End Sub

    ''' <summary>Clicks a characteristic's cell of a combo box column (Usage, Position) and picks item aIndex of its drop-down.</summary>
    Private Shared Sub PickItem(aForm As BelriRen.frmPivot, aCharDesc As String, aColumn As String, aIndex As Integer)
        Dim lChars As DataGridView = Workbench.Find(Of DataGridView)(aForm, "gridChar")
        ' The cast below needs the grid to be in edit mode after CurrentCell moves to the combo
        ' box cell; otherwise EditingControl is Nothing and the cast fails.
        lChars.CurrentCell = lChars.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("ColumnCharDesc").Value) = aCharDesc).Cells(aColumn)
        Dim lCombo As ComboBox = CType(lChars.EditingControl, ComboBox)
        lCombo.SelectedIndex = aIndex
        ' Setting SelectedIndex in code does not fire SelectionChangeCommitted, which WinForms
        ' raises only for user changes, so the event is raised by hand.
        Raise(lCombo, "OnSelectionChangeCommitted", EventArgs.Empty)
    End Sub

    Friend Shared Sub Raise(aControl As Control, aMethod As String, aArgs As EventArgs)
        ' Both the NonPublic and Instance flags and the exact parameter type, taken from the
        ' runtime type of aArgs, pick the protected On… overload that matches. If none matches,
        ' GetMethod returns Nothing and the Invoke call throws.
        aControl.GetType().GetMethod(aMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {aArgs.GetType()}, Nothing).Invoke(aControl, {aArgs})
    End Sub

    Private Shared Sub Finish(aForm As BelriRen.frmPivot, aName As String)
        ' The second tab is selected before filling and pressing OK. The name is filled only when
        ' one is given, so Nothing keeps whatever the form holds, as in the change test where
        ' inpPVTName is disabled.
        Workbench.Find(Of TabControl)(aForm, "tabPivot").SelectedIndex = 1
        If aName IsNot Nothing Then Workbench.Fill(aForm, "inpPVTName", aName)
        Workbench.Press(aForm, "cmdOK")
        ' Pumping after OK lets the pivot build and the form close before any assert reads the
        ' sheet.
        Workbench.Pump()
    End Sub

    ''' <summary>A pivot of aspect SA (no mass interface) at aCell: Version 000, every customer, key figure AMOUNT.</summary>
    Private Shared Sub CreateSalesPivot(w As Workbench, aCell As String, aName As String)
        ' An aspect is answered only while the workbook has none, so the second pivot at J2 reuses
        ' SA without a frmAspect prompt.
        Dim lForm As BelriRen.frmPivot = OpenNewPivot(w, aCell, If(String.IsNullOrEmpty(w.Workbook.AspectId), "SA", Nothing))
        PickValues(w, lForm, "Version", 2)
        PickValues(w, lForm, "Customer", 1)
        PickValues(w, lForm, "Key figure", 2)
        Finish(lForm, aName)
    End Sub

    Private Shared Function Text(w As Workbench, aRow As Integer, aFirstCol As Integer, aLastCol As Integer) As String
        ' The cell count is aLastCol - aFirstCol + 1, and empty cells become empty strings. For
        ' example, columns 2 to 5 of row 2 with only B2 set give "SALES|||".
        Return String.Join("|", Enumerable.Range(aFirstCol, aLastCol - aFirstCol + 1).Select(Function(c) CStr(CType(w.Sheet.Cells(aRow, c), Excel.Range).Value)))
    End Function

    Private Shared Function MessageText(aForm As Form) As String
        ' The message text is read from the private field msgbox_text. A form without that field
        ' makes GetField return Nothing, and GetValue then throws.
        Return CStr(aForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(aForm))
    End Function

    Private Shared Function Pivots(w As Workbench) As String()
        ' Names come in the order of the sheet's PivotTables collection, which the two-pivot test
        ' compares with creation order.
        Return CType(w.Sheet.PivotTables(), Excel.PivotTables).Cast(Of Excel.PivotTable)().Select(Function(p) p.Name).ToArray()
    End Function

    <Fact>
    Public Sub NewPivotReadsTheAspectAndCreatesATableWithItsDefinition()
        Using w As New Workbench()
            w.LogonDemo()
            CreateSalesPivot(w, "B2", "SALES")
            ' An empty Unanswered list shows that the frmAspect answer and all three selector
            ' answers were used.
            Assert.Empty(w.Unanswered)
            Assert.Null(PivotForm())
            Assert.Equal({"SALES"}, Pivots(w))
            Assert.Equal("SALES|||", Text(w, 2, 2, 5))
            Assert.Equal("Aspect:|SA|Sales statistics|", Text(w, 3, 2, 5))
            ' Table at B2 + 5 rows: data field, field names, then one line per customer.
            Assert.Equal("Sum of PivotData|||||", Text(w, 7, 2, 7))
            Assert.Equal("Version|Customer|Key figure||Grand Total|", Text(w, 8, 2, 7))
            Assert.Equal("000 - Actual data|C100 - Alpha Trading Ltd|AMOUNT - Amount in company currency|11500|11500|", Text(w, 9, 2, 7))
            ' The line count is 1 version × 2 customers ("*") × 1 key figure = 2.
            Assert.Contains("GetData SA lines=2", SAPConsBase.CSapSystem.Current.Calls)
            Dim lDef = w.Workbook.PivotTableStorage.PivotTables.Single()
            Assert.Equal("SA", lDef.AspectId)
            Assert.Equal({"VERSION", "CUSTOMER", "KEYFIG"}, lDef.PivotChars.Select(Function(c) c.CharId).ToArray())
            ' Choosing "*" is stored as the explicit customer list, not as a wildcard.
            Assert.Equal({"C100", "C200"}, lDef.PivotChars(1).PivotTableValues.Select(Function(v) v.ValueID).ToArray())
            Assert.True(w.Ribbon.btnRefreshPivot.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub UsageAndPositionChosenInTheGridShapeThePivot()
        Using w As New Workbench()
            w.LogonDemo()
            Dim lForm As BelriRen.frmPivot = OpenNewPivot(w, "B2", "CS")
            ' Usage item 1 for Cost centre and Position item 1 for Key figure are set before
            ' values are picked, so the selectors open with that usage already applied.
            PickItem(lForm, "Cost centre", "ColumnUsageType", 1)
            PickItem(lForm, "Key figure", "ColumnPosition", 1)
            PickValues(w, lForm, "Version", 2)
            PickValues(w, lForm, "Controlling area", 2)
            PickValues(w, lForm, "Cost centre", 2)
            PickValues(w, lForm, "Cost element", 1)
            PickValues(w, lForm, "Key figure", 1)
            Finish(lForm, "OVERHEAD")
            Assert.Empty(w.Unanswered)
            ' Set OVERHEAD (4711, 4712) x 3 cost elements x 2 key figures, the key figures as columns.
            Assert.Contains("GetData CS lines=12", SAPConsBase.CSapSystem.Current.Calls)
            Assert.Equal("Version|Controlling area|Cost centre|Cost element|AMOUNT - Amount in company currency|QUANTITY - Quantity in base unit|Grand Total", Text(w, 8, 2, 8))
            Assert.Equal("000 - |1000 - |4712 - IT services Europe|430000 - Salaries and wages|9400||9400", Text(w, 12, 2, 8))
            ' The grand total adds the two key figure columns: 37580.75 + 4.5 = 37585.25.
            Assert.Equal("Grand Total||||37580.75|4.5|37585.25", Text(w, 13, 2, 8))
        End Using
    End Sub

    <Fact>
    Public Sub ChangePivotOpensTheStoredDefinitionAndReadsAgain()
        Using w As New Workbench()
            w.LogonDemo()
            CreateSalesPivot(w, "B2", "SALES")
            ' C9 is a data row of SALES, so Change Pivot finds that table without asking which
            ' one.
            w.Sheet.Range("C9").Select()
            w.Ribbon.btnChangePivot.PerformClick()
            Dim lForm As BelriRen.frmPivot = PivotForm()
            Assert.Contains("SALES", lForm.Text)
            ' On change, the name field is disabled, so Finish is called with Nothing.
            Assert.False(Workbench.Find(Of Control)(lForm, "inpPVTName").Enabled)
            ' Row 3 is the second value, C200, which replaces the "*" selection of the stored
            ' definition.
            PickValues(w, lForm, "Customer", 3)
            Finish(lForm, Nothing)
            Assert.Null(PivotForm())
            ' Only one customer is left, so the re-read asks for 1 × 1 × 1 = 1 line, and Last
            ' confirms it was the final call.
            Assert.Equal("GetData SA lines=1", SAPConsBase.CSapSystem.Current.Calls.Last())
            ' A single value loaded from the definition carries its description.
            Assert.Equal("000 - Actual data|C200 - Beta Handels GmbH|AMOUNT - Amount in company currency|0|0|", Text(w, 9, 2, 7))
            Assert.Equal({"C200"}, w.Workbook.PivotTableStorage.PivotTables.Single().PivotChars(1).PivotTableValues.Select(Function(v) v.ValueID).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub RefreshPivotReadsTheDataAgain()
        Using w As New Workbench()
            w.LogonDemo()
            CreateSalesPivot(w, "B2", "SALES")
            Dim lRecord As XElement = SAPConsBase.CSapSystem.Current.Records("SA").First(Function(r) CStr(r.Attribute("PERIOD")) = "002")
            ' The change is made in the demo system's records after creation, so only a new read
            ' can show it in the table.
            lRecord.SetAttributeValue("value", "600.00")
            w.Sheet.Range("C9").Select()
            w.Ribbon.btnRefreshPivot.PerformClick()
            Assert.Null(PivotForm())
            ' Two identical calls are counted: the first from creation and the second from the
            ' refresh, which reuses the stored selection.
            Assert.Equal(2, SAPConsBase.CSapSystem.Current.Calls.Where(Function(c) c = "GetData SA lines=2").Count())
            Assert.Equal("000 - Actual data|C100 - Alpha Trading Ltd|AMOUNT - Amount in company currency|6000|6000|", Text(w, 9, 2, 7))
        End Using
    End Sub

    <Fact>
    Public Sub APivotOfTheReopenedWorkbookIsRefreshed()
        ' BELRIREN_HOME must be set; Path.Combine throws ArgumentNullException when the variable
        ' is missing.
        Dim lFile As String = IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), "pivot.xlsx")
        Using w As New Workbench()
            w.LogonDemo()
            CreateSalesPivot(w, "B2", "SALES")
            ' The workbook is saved inside the first Using block, before that workbench is
            ' disposed.
            CType(w.Workbook.InnerObject, Excel.Workbook).SaveAs(lFile)
        End Using
        ' The second workbench opens the saved file, so the refresh can only work from the
        ' definition stored in the workbook.
        Using w As New Workbench(lFile)
            w.LogonDemo()
            w.Sheet.Range("C9").Select()
            w.Ribbon.btnRefreshPivot.PerformClick()
            Assert.Contains("GetData SA lines=2", SAPConsBase.CSapSystem.Current.Calls)
            Assert.Equal("000 - Actual data|C100 - Alpha Trading Ltd|AMOUNT - Amount in company currency|11500|11500|", Text(w, 9, 2, 7))
        End Using
    End Sub

    <Fact>
    Public Sub DeletePivotClearsItsRangeAndRemovesItsDefinition()
        Using w As New Workbench()
            w.LogonDemo()
            CreateSalesPivot(w, "B2", "SALES")
            ' The confirmation box must name the pivot being deleted before Yes is pressed.
            w.Answer("BelriRen", Sub(f)
                                                  Assert.Contains("SALES", MessageText(f))
                                                  Workbench.Press(f, "Yes")
                                              End Sub)
            w.Sheet.Range("C9").Select()
            w.Ribbon.btnDeletePivot.PerformClick()
            Assert.Empty(w.Unanswered)
            Assert.Equal("||||", Text(w, 9, 2, 6))
            ' The table rows are cleared while the name cell B2 keeps its text.
            Assert.Equal("SALES", w.Sheet.Range("B2").Value)
            Assert.Empty(w.Workbook.PivotTableStorage.PivotTables)
        End Using
    End Sub

    <Fact>
    Public Sub ACellOutsideSeveralPivotsLetsTheUserChooseOne()
        Using w As New Workbench()
            w.LogonDemo()
            CreateSalesPivot(w, "B2", "FIRST")
            ' J2 places the second table to the right of the first, so A30 lies outside both
            ' tables.
            CreateSalesPivot(w, "J2", "SECOND")
            Assert.Equal({"FIRST", "SECOND"}, Pivots(w))
            Dim lListed As String() = Nothing
            Dim lLeft As String() = Nothing
            w.Answer("frmRefreshPvt", Sub(f)
                                          Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridPivotTableNames")
                                          lListed = lGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
                                          ' Row 1 is SECOND, the pivot chosen for deletion.
                                          lGrid.CurrentCell = lGrid.Rows(1).Cells(0)
                                          Workbench.Press(f, "cmdOK")
                                          ' The grid is read again after OK: the chosen name has
                                          ' left the list and FIRST remains.
                                          lLeft = lGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
                                      End Sub)
            w.Answer("BelriRen", Sub(f) Workbench.Press(f, "Yes"))
            w.Sheet.Range("A30").Select()
            w.Ribbon.btnDeletePivot.PerformClick()
            Assert.Empty(w.Unanswered)
            Assert.Equal({"FIRST", "SECOND"}, lListed)
            Assert.Equal({"FIRST"}, lLeft)
            Assert.Equal({"FIRST"}, w.Workbook.PivotTableStorage.PivotTables.Select(Function(p) p.Name).ToArray())
            ' J9:K9, where SECOND's first data row was, is now empty.
            Assert.Equal("|", Text(w, 9, 10, 11))
        End Using
    End Sub

    <Fact>
    Public Sub MultiValuedCharacteristicsGiveTheirCrossProductScaledByDecimals()
        Using w As New Workbench()
            w.LogonDemo()
            Dim lForm As BelriRen.frmPivot = OpenNewPivot(w, "B2", "SA")
            PickValues(w, lForm, "Version", 2)
            PickValues(w, lForm, "Customer", 1)
            PickValues(w, lForm, "Key figure", 1)
            Finish(lForm, "CROSS")
            ' 2 customers x 2 key figures, the last one changing fastest; 3 decimals for QUANTITY.
            Assert.Contains("GetData SA lines=4", SAPConsBase.CSapSystem.Current.Calls)
            Assert.Equal("000 - Actual data|C100 - Alpha Trading Ltd|AMOUNT - Amount in company currency|11500|11500", Text(w, 9, 2, 6))
            Assert.Equal("000 - Actual data|C100 - Alpha Trading Ltd|QUANTITY - Quantity in base unit|0|0", Text(w, 10, 2, 6))
            Assert.Equal("000 - Actual data|C200 - Beta Handels GmbH|QUANTITY - Quantity in base unit|120|120", Text(w, 12, 2, 6))
        End Using
    End Sub

    <Fact>
    Public Sub MassAspectKeepsOnlyLinesWithDataAndCanAddAChart()
        Using w As New Workbench()
            w.LogonDemo()
            Dim lForm As BelriRen.frmPivot = OpenNewPivot(w, "B2", "CS")
            Dim lLegend As String() = Nothing
            w.Answer("frmLegend", Sub(f)
                                      ' The handler records the legend's image keys and closes the
                                      ' form itself, since the legend has no OK button to press.
                                      lLegend = Workbench.Find(Of ListView)(f, "lvLegend").Items.Cast(Of ListViewItem)().Select(Function(i) i.ImageKey).ToArray()
                                      f.Close()
                                  End Sub)
            Dim lChars As DataGridView = Workbench.Find(Of DataGridView)(lForm, "gridChar")
            ' A header click has row index -1, and the ColumnIcon column index selects the icon
            ' header that opens frmLegend.
            Raise(lChars, "OnColumnHeaderMouseClick", New DataGridViewCellMouseEventArgs(lChars.Columns("ColumnIcon").Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
            Assert.Equal({"row", "column", "cell", "value", "space"}, lLegend)
            PickValues(w, lForm, "Version", 2)
            PickValues(w, lForm, "Controlling area", 2)
            PickValues(w, lForm, "Cost centre", 1)
            PickValues(w, lForm, "Cost element", 1)
            PickValues(w, lForm, "Key figure", 2)
            Workbench.Find(Of TabControl)(lForm, "tabPivot").SelectedIndex = 1
            ' The chart option lives on the second tab, which is selected first.
            Workbench.Find(Of CheckBox)(lForm, "chkPivotChart").Checked = True
            Finish(lForm, "COSTS")
            Assert.Empty(w.Unanswered)
            ' 3 cost centres x 3 cost elements in one read; only the 5 lines with data become records.
            Assert.Contains("GetData CS lines=9", SAPConsBase.CSapSystem.Current.Calls)
            ' The table data is read from the first worksheet, which the later assert shows is
            ' very hidden.
            Dim lSheet As Excel.Worksheet = CType(w.Workbook.Worksheets(1), Excel.Worksheet)
            ' lRow joins columns D to H (4 to 8) of row r.
            Dim lRow = Function(r As Integer) String.Join("|", Enumerable.Range(4, 5).Select(Function(c) CStr(CType(lSheet.Cells(r, c), Excel.Range).Value)))
            Assert.Equal("4711 - Administration Europe|470000 - Rent and leasing|AMOUNT - |2100.5|2100.5", lRow(10))
            Assert.Equal("4713 - Sales office Europe|430000 - Salaries and wages|AMOUNT - |7200|7200", lRow(13))
            ' Row 15 is empty, so no line follows the total at G14.
            Assert.Equal("||||", lRow(15))
            Assert.Equal(44780.75, CType(lSheet.Cells(14, 7), Excel.Range).Value)
            Assert.Equal(Excel.XlSheetVisibility.xlSheetVeryHidden, lSheet.Visible)
            Assert.Equal(1, w.Workbook.Charts.Count)
        End Using
    End Sub

    <Fact>
    Public Sub NewPivotIsRefusedWithoutValuesOrWithTheWorkbooksOwnPassword()
        Using w As New Workbench()
            w.LogonDemo()
            Dim lForm As BelriRen.frmPivot = OpenNewPivot(w, "B2", "SA")
            Dim lMessage As String = Nothing
            w.Answer("BelriRen", Sub(f)
                                                  lMessage = MessageText(f)
                                                  Workbench.Press(f, "OK")
                                              End Sub)
            PickValues(w, lForm, "Version", 2)
            ' Only Version has a value, so OK is refused and the message box is answered with OK.
            Finish(lForm, Nothing)
            Assert.Empty(w.Unanswered)
            Assert.StartsWith(BelriRen.Declaration.R3Text("VNS"), lMessage)
            ' After the refusal the form stays open, and it is closed so the next PivotForm lookup
            ' cannot find two forms.
            Assert.True(lForm.Visible)
            lForm.Close()
            Assert.Empty(Pivots(w))

            w.Workbook.LockWorkbook("secret")
            w.Answer("BelriRen", Sub(f)
                                                  lMessage = MessageText(f)
                                                  Workbench.Press(f, "OK")
                                              End Sub)
            ' With the workbook locked, New Pivot shows its message and no frmPivot, so
            ' OpenNewPivot returns Nothing.
            Assert.Null(OpenNewPivot(w, "E2"))
            Assert.Empty(w.Unanswered)
            Assert.Equal(BelriRen.Declaration.R3Text("NPD"), lMessage)
        End Using
    End Sub
End Class
