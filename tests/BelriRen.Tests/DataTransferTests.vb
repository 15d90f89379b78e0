Imports System.Windows.Forms
Imports BelriRen
Imports SAPConsBase
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>Reading data from SAP into matrices and writing it back.</summary>
<Collection("Workbook")>
Public Class DataTransferTests
    ''' <summary>
    ''' Fixed values for every characteristic that is neither row key nor column key. SetUpMatrix
    ''' writes them into each matrix it builds, and Expected filters the records by the same pairs,
    ''' so a cell and its expected figure always refer to the same slice of the data set. Changing
    ''' one entry changes both sides together.
    ''' </summary>
    Private Shared ReadOnly m_Hidden As New Dictionary(Of String, String) From {{"VERSION", "000"}, {"COAREA", "1000"}, {"ACCOUNT", "430000"}, {"KEYFIG", "AMOUNT"}}

    ''' <summary>
    ''' Stops the test at the logon when the workbook did not connect, so later assertions do not
    ''' fail for an unrelated reason.
    ''' </summary>
    Private Shared Sub Logon(w As Workbench)
        w.LogonDemo()
        Assert.True(w.Workbook.IsConnected)
    End Sub

    ''' <summary>
    ''' A CS matrix as frmNewMatrix creates it: cost centers as row keys from aRow down in column A,
    ''' periods as column keys in aRow-1 from column B, the other characteristics as values.
    ''' </summary>
    Private Shared Function SetUpMatrix(w As Workbench, aName As String, aRow As Integer, aCenters As String(), aPeriods As String(), Optional aDataEntry As Boolean = False) As CMatrixHeader
        Dim lSheet As Excel.Worksheet = w.Sheet
        ' The header has to exist before CreateRange is called below, because both key ranges are
        ' attached to it.
        Dim lHeader As CMatrixHeader = w.Workbook.MatrixHeaders.NewMatrix(lSheet.GetCodeName(), aName, "CS")
        lHeader.IsDataEntry = aDataEntry
        For i As Integer = 0 To aCenters.Length - 1
            ' Cost center i goes to row aRow + i of column A. For example, aRow = 3 with two
            ' centers fills A3 and A4.
            lSheet.GetCell(aRow + i, 1).Formula = New CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = aCenters(i)}.BuildFormula()
        Next
        For i As Integer = 0 To aPeriods.Length - 1
            ' Period i goes to row aRow - 1, column 2 + i. For example, two periods at aRow = 3
            ' fill B2 and C2, which makes B3:C4 the data area.
            lSheet.GetCell(aRow - 1, 2 + i).Formula = New CSapCellFormula With {.CharId = "PERIOD", .ValueId = aPeriods(i)}.BuildFormula()
        Next
        ' The address covers exactly the key cells. For aRow = 3 and two centers it ends in
        ' $A$3:$A$4. Both ranges pass the same four flags.
        CSapRange.CreateRange(String.Format("'{0}'!$A${1}:$A${2}", lSheet.Name, aRow, aRow + aCenters.Length - 1), "COSTCENTER", lHeader, True, True, False, True)
        ' The period range runs from column B to column 1 + n of the row above the data. For two
        ' periods that is B2:C2.
        CSapRange.CreateRange(String.Format("'{0}'!{1}", lSheet.Name, w.Workbook.GetAppRangeAddress(lSheet.GetCell(aRow - 1, 2), lSheet.GetCell(aRow - 1, 1 + aPeriods.Length))), "PERIOD", lHeader, True, True, False, True)
        ' Only characteristics listed in m_Hidden are filled. COSTCENTER and PERIOD are not in it,
        ' so they keep the ranges created above.
        For Each lChar As CCharacteristic In lHeader.Characteristics
            If m_Hidden.ContainsKey(lChar.CharId) Then lChar.Value = m_Hidden(lChar.CharId)
        Next
        ' Called after the ranges and the fixed values are set, so the header range is rebuilt
        ' from the finished definition.
        lHeader.RecreateHeaderRange()
        ' The matrix name goes into the corner cell above the row keys, which is A2 for aRow = 3.
        lSheet.GetCell(aRow - 1, 1).Value = aName
        ' Makes the new matrix the sheet's active one, which the ribbon's "active matrix" commands
        ' act on. The ribbon is refreshed after that.
        w.Workbook.ActiveMatrixes.SetActiveMatrixName(lSheet.GetCodeName(), aName)
        w.Workbook.UpdateRibbon()
        Return lHeader
    End Function

    ''' <summary>The data set's figure for a cost center and period (the matrix' fixed values for the rest) (0 without records).</summary>
    Private Shared Function Expected(aCenter As String, aPeriod As String) As Double
        ' Adds up the "value" attribute of every CS record that matches the center, the period and
        ' all m_Hidden pairs. Values are parsed with the invariant culture, so the decimal point
        ' does not depend on the machine's locale. With no matching record the sum of an empty
        ' sequence is 0. Several matching records add up, for example 100.5 and 20 give 120.5.
        Return CSapSystem.Current.Records("CS").Where(Function(r) CStr(r.Attribute("COSTCENTER")) = aCenter AndAlso CStr(r.Attribute("PERIOD")) = aPeriod AndAlso m_Hidden.All(Function(h) CStr(r.Attribute(h.Key)) = h.Value)).Sum(Function(r) Double.Parse(CStr(r.Attribute("value")), Globalization.CultureInfo.InvariantCulture))
    End Function

    Private Shared Function CellValue(w As Workbench, aRow As Integer, aCol As Integer) As Object
        ' Value2 returns the raw cell content. An empty cell gives Nothing, which the Assert.Null
        ' checks rely on.
        Return w.Sheet.GetCell(aRow, aCol).Value2
    End Function

    Private Shared Function MessageText(f As Form) As String
        ' Reads the text through the private field msgbox_text by reflection. A form type without
        ' that field falls back to its caption.
        Dim lField = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(lField Is Nothing, f.Text, CStr(lField.GetValue(f)))
    End Function

    ''' <summary>Answers the next message box titled aTitle with aButton, keeping its text in aTexts.</summary>
    Private Shared Sub Reply(w As Workbench, aTitle As String, aButton As String, Optional aTexts As List(Of String) = Nothing)
        ' The text is captured before the button is pressed. When aTexts is Nothing, the text is
        ' simply not kept.
        w.Answer(aTitle, Sub(f)
                             If aTexts IsNot Nothing Then aTexts.Add(MessageText(f))
                             Workbench.Press(f, aButton)
                         End Sub)
    End Sub

    Private Shared Function SapCalls(aPrefix As String) As Integer
        ' Counts logged calls by prefix. "SetData" counts test runs and real posts together, while
        ' "SetData CS test=False" counts only real posts.
        Return CSapSystem.Current.Calls.Where(Function(c) c.StartsWith(aPrefix)).Count()
    End Function

    <Fact>
    Public Sub ImportActiveMatrixFillsTheDataAreaFromTheDataSet()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' Two centers times two periods makes four lines, which is what "GetData CS lines=4"
            ' expects.
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            Assert.Contains(CSapSystem.Current.Calls, Function(c) c.StartsWith("GetData CS lines=4"))
            For r As Integer = 0 To 1
                For c As Integer = 0 To 1
                    ' Index r picks the center (row 3 + r) and c picks the period (column 2 + c),
                    ' so all four cells of B3:C4 are compared with the data set.
                    Assert.Equal(Expected({"4711", "4712"}(r), {"001", "002"}(c)), CellValue(w, 3 + r, 2 + c))
                Next
            Next
            ' Pins B3 to a fixed figure, so the test cannot pass with an empty data set where both
            ' the cell and Expected would be 0.
            Assert.Equal(12500.0, CellValue(w, 3, 2))
        End Using
    End Sub

    <Fact>
    Public Sub DataEntryMatrixAsksBeforeOverwriting()
        Using w As New Workbench()
            Logon(w)
            ' A data-entry matrix. A typed value in B3 makes its data area non-empty, so the
            ' import asks first, in a box titled "<sheet code name>:M1".
            Dim lHeader As CMatrixHeader = SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"}, True)
            w.Sheet.GetCell(3, 2).Value = 5
            Dim lTitle As String = lHeader.SheetCodeName & ":M1"
            Dim lTexts As New List(Of String)
            ' Answering No must stop the import before any read, leaving the typed 5 in place.
            Reply(w, lTitle, "No", lTexts)
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            Assert.Equal(Declaration.R3Text("OWU"), lTexts.Single())
            Assert.Equal(0, SapCalls("GetData"))
            Assert.Equal(5.0, CellValue(w, 3, 2))
            ' The same question answered Yes lets the import overwrite B3 and puts the matrix into
            ' Loaded mode.
            Reply(w, lTitle, "Yes")
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            ' An empty Unanswered list shows that the registered answer was used, which means the
            ' question was asked again.
            Assert.Empty(w.Unanswered)
            Assert.Equal(Expected("4711", "001"), CellValue(w, 3, 2))
            Assert.Equal(MatrixModeType.Loaded, lHeader.InteractiveMode)
        End Using
    End Sub

    <Fact>
    Public Sub WriteWorksheetPostsTheTypedValuesAndAnImportReadsThemBack()
        Using w As New Workbench()
            Logon(w)
            Dim lHeader As CMatrixHeader = SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"}, True)
            ' The first import is answered Yes, so the typed values land in a loaded matrix.
            Reply(w, lHeader.SheetCodeName & ":M1", "Yes")
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            ' B3 is the cell for 4711/001 and C4 the cell for 4712/002, matching the two Expected
            ' checks below.
            w.Sheet.GetCell(3, 2).Value = -1234.5
            w.Sheet.GetCell(4, 3).Value = 77
            w.Answer("frmUpload", Sub(f)
                                      ' Clearing chkTestrun makes this a real post, which is
                                      ' logged as "SetData CS test=False".
                                      Workbench.Find(Of CheckBox)(f, "chkTestrun").Checked = False
                                      Workbench.Press(f, "cmdOK")
                                  End Sub)
            Dim lTexts As New List(Of String)
            ' The outcome box is titled with the matrix name, and its text must contain the USY
            ' text.
            Reply(w, "M1", "OK", lTexts)
            w.Ribbon.btnWriteDataWorksheet.PerformClick()
            Assert.Empty(w.Unanswered)
            Assert.Contains(Declaration.R3Text("USY"), lTexts.Single())
            Assert.Equal(1, SapCalls("SetData CS test=False"))
            ' After the post, the data set's total for each cell equals the typed value.
            Assert.Equal(-1234.5, Expected("4711", "001"))
            Assert.Equal(77.0, Expected("4712", "002"))
            ' B3 is zeroed before the second import, so the -1234.5 can only come from the data
            ' set.
            w.Sheet.GetCell(3, 2).Value = 0
            Reply(w, lHeader.SheetCodeName & ":M1", "Yes")
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            Assert.Equal(-1234.5, CellValue(w, 3, 2))
        End Using
    End Sub

    Private Shared Function SheetAt(w As Workbench, aIndex As Integer) As Excel.Worksheet
        ' Excel interop worksheet indexes start at 1.
        Return CType(w.Workbook.Worksheets(aIndex), Excel.Worksheet)
    End Function

    <Fact>
    Public Sub RefreshImportsEveryMatrixOfTheVisibleSheets()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' The cast to _Worksheet is needed because Worksheet exposes both an Activate method
            ' and an Activate event. This call reaches the method.
            CType(SheetAt(w, 2), Excel._Worksheet).Activate()
            SetUpMatrix(w, "M2", 3, {"4712", "4713"}, {"001", "002"})
            CType(SheetAt(w, 3), Excel._Worksheet).Activate()
            ' M3 lives on sheet 3, which is hidden next, so the refresh has to skip it.
            SetUpMatrix(w, "M3", 3, {"4713", "4711"}, {"003", "002"})
            SheetAt(w, 3).Visible = Excel.XlSheetVisibility.xlSheetHidden
            CType(SheetAt(w, 1), Excel._Worksheet).Activate()
            ' Two reads are expected for the two visible sheets. Sheet 3's B3 stays empty, and
            ' sheet 1 must be active again afterwards.
            w.Ribbon.btnRefresh.PerformClick()
            Assert.Equal(2, SapCalls("GetData"))
            Assert.Equal(Expected("4711", "001"), SheetAt(w, 1).GetCell(3, 2).Value2)
            Assert.Equal(Expected("4712", "001"), SheetAt(w, 2).GetCell(3, 2).Value2)
            Assert.Null(SheetAt(w, 3).GetCell(3, 2).Value2)
            Assert.Equal(SheetAt(w, 1).Name, w.Sheet.Name)
        End Using
    End Sub

    <Fact>
    Public Sub LogonRefreshesLoadedMatricesWhenAutomaticRefreshIsOn()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' Loads the matrix first. The checkbox toggles, so it is clicked only when automatic
            ' refresh is still off.
            w.Ribbon.btnImportDataWorkbook.PerformClick()
            If Not w.Workbook.CanRefreshDataAutomatically Then w.Ribbon.chboxRefreshValuesAutomatically.PerformClick()
            ' Overwrites B3 with 1, so only a read after the logon can restore the data set's
            ' figure. Exactly one read is expected.
            w.Sheet.GetCell(3, 2).Value = 1
            w.Workbook.Logoff()
            Logon(w)
            Assert.Equal(1, SapCalls("GetData"))
            Assert.Equal(Expected("4711", "001"), CellValue(w, 3, 2))
        End Using
    End Sub

    <Fact>
    Public Sub ImportWorksheetReadsOnlyTheActiveSheetsMatrices()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' A second matrix on the same sheet at row 7 (keys in A7:A8, periods in B6:C6), so the
            ' worksheet import has to read both.
            SetUpMatrix(w, "M2", 7, {"4712", "4713"}, {"001", "002"})
            CType(SheetAt(w, 2), Excel._Worksheet).Activate()
            SetUpMatrix(w, "M3", 3, {"4713", "4711"}, {"003", "002"})
            CType(SheetAt(w, 1), Excel._Worksheet).Activate()
            w.Ribbon.btnImportDataWorksheet.PerformClick()
            ' Two reads, one each for M1 and M2. M3 on sheet 2 is never read.
            Assert.Equal(2, SapCalls("GetData"))
            Assert.Equal(Expected("4711", "001"), CellValue(w, 3, 2))
            Assert.Equal(Expected("4712", "001"), CellValue(w, 7, 2))
            Assert.Null(SheetAt(w, 2).GetCell(3, 2).Value2)
        End Using
    End Sub

    <Fact>
    Public Sub ImportSelectedRangeReadsOnlyTheSelectedCells()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4711", "4712", "4713"}, {"001", "002", "003"})
            ' In the 3x3 matrix at B3:D5, C4:D5 covers centers 4712 and 4713 and periods 002 and
            ' 003. That is 2 x 2 = 4 lines, and B3 and B4 lie outside the selection.
            w.Sheet.Range("C4:D5").Select()
            w.Ribbon.btnImportDataSelectedRange.PerformClick()
            Assert.Contains("GetData CS lines=4", CSapSystem.Current.Calls)
            Assert.Equal(Expected("4712", "002"), CellValue(w, 4, 3))
            Assert.Equal(Expected("4713", "003"), CellValue(w, 5, 4))
            Assert.Null(CellValue(w, 3, 2))
            Assert.Null(CellValue(w, 4, 2))
        End Using
    End Sub

    <Fact>
    Public Sub SelectionTooSmallOrOfSeveralAreasIsRefused()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' Each pair holds a selection and the R3Text code its message must equal: a single
            ' cell, a one-row range, and a selection of two areas.
            For Each lSel As String() In {({"C4", "S44"}), ({"B3:C3", "S44"}), ({"B3:C4,B6:C7", "S1A"})}
                w.Sheet.Range(lSel(0)).Select()
                Dim lTexts As New List(Of String)
                Reply(w, Declaration.R3Text("SAX"), "OK", lTexts)
                w.Ribbon.btnImportDataSelectedRange.PerformClick()
                Assert.Equal(Declaration.R3Text(lSel(1)), lTexts.Single())
            Next
            ' None of the three selections may reach SAP.
            Assert.Equal(0, SapCalls("GetData"))
        End Using
    End Sub

    <Fact>
    Public Sub ReloadStructuresThenImportsIfTheUserAgrees()
        Using w As New Workbench()
            Logon(w)
            Dim lHeader As CMatrixHeader = SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' A dynamic hierarchy block as frmValue writes it: the node SERVICES with its subtree.
            Dim lStructure As CStructure = w.Workbook.Structures.GetNewStructure(lHeader.SheetCodeName)
            ' Ties the structure to M1, so the structure import knows which matrix to fill.
            lStructure.AssignToMatrix("M1")
            ' The dynamic block is the node SERVICES of hierarchy STD for COSTCENTER.
            lStructure.AddValue("COSTCENTER", ObjectType.otHierarchy, String.Empty, "STD", "SERVICES")
            lStructure.IsDynamic = True
            For i As Integer = 0 To 1
                ' A3 holds the node and A4 the leaf 4711. Both carry the structure's ObjectID,
                ' which links the cells to the block.
                w.Sheet.GetCell(3 + i, 1).Formula = New CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = {"SERVICES", "4711"}(i), .HierId = "STD", .IsNode = (i = 0), .ObjectId = lStructure.ObjectID}.BuildFormula()
            Next
            w.Workbook.UpdateRibbon()
            ' Both answers see the same REL question, and A5 becomes 4712 each time. Only the read
            ' depends on the answer, and the count is cumulative: 0 after No, 1 after Yes.
            For Each lStep In {New With {.Answer = "No", .Gets = 0}, New With {.Answer = "Yes", .Gets = 1}}
                Dim lTexts As New List(Of String)
                Reply(w, Declaration.R3Text("SAX"), lStep.Answer, lTexts)
                w.Ribbon.btnImportDataStructure.PerformClick()
                Assert.Equal(Declaration.R3Text("REL"), lTexts.Single())
                Assert.Equal(lStep.Gets, SapCalls("GetData"))
                Assert.Equal("4712", CSapCellFormula.ParseFormula(CStr(w.Sheet.GetCell(5, 1).Formula)).ValueId)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ScheduledWorkbookImportRunsFromTheSchedulerTimer()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' Two silent workbook downloads are requested. Neither runs at once, so no read has
            ' happened yet when the next check runs.
            w.Session.RunMacro("DownloadDataWKB", True, True)
            w.Session.RunMacro("DownloadDataWKB", True, True)
            Assert.Equal(0, SapCalls("GetData"))
            WaitForGetData(1)
            ' The second silent request found the first one queued and was dropped.
            Assert.Equal(1, SapCalls("GetData"))
            Assert.Equal(Expected("4711", "001"), CellValue(w, 3, 2))
        End Using
    End Sub

    ''' <summary>Lets the scheduler's timer run until the SAP stand-in has served aCount data reads (10 s at most).</summary>
    Private Shared Sub WaitForGetData(aCount As Integer)
        ' Gives up after 10 seconds without failing. The assertions that follow report a missing
        ' read.
        Dim lWait As Date = Date.Now.AddSeconds(10)
        While SapCalls("GetData") < aCount AndAlso Date.Now < lWait
            ' Pump lets this thread process the timer's messages, and the short sleep keeps the
            ' loop from spinning.
            Workbench.Pump()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    <Fact>
    Public Sub TypingOverASapCellKeyReloadsTheMatrixFromTheScheduler()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4713", "4711"}, {"001", "002"})
            ' Rewrites A3 as the compound key 4713 in controlling area 1000.
            w.Sheet.Range("A3").Formula = New CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = "4713", .CompoundChar = "1000", .CompCharId = "COAREA"}.BuildFormula()
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            ' The checkbox toggles, so it is clicked only when automatic refresh is off.
            If Not w.Workbook.CanRefreshDataAutomatically Then w.Ribbon.chboxRefreshValuesAutomatically.PerformClick()
            w.Sheet.Range("A3").Select()
            ' Typing a plain 4712 over the key cell triggers a reload. Two reads are awaited: the
            ' import above plus the reload.
            w.Sheet.Range("A3").Value = "4712"
            WaitForGetData(2)
            Assert.Equal(Expected("4712", "001"), CellValue(w, 3, 2))
        End Using
    End Sub

    ''' <summary>Imports the data-entry matrix M1 (answering OWU) and types aValue into its first data cell.</summary>
    Private Shared Sub ImportAndType(w As Workbench, aHeader As CMatrixHeader, aValue As Double)
        ' The title "<sheet code name>:<matrix name>" is the overwrite question. B3 is typed only
        ' after the import so the import does not overwrite it.
        Reply(w, aHeader.SheetCodeName & ":" & aHeader.MatrixName, "Yes")
        w.Ribbon.btnImportDataActiveMatrix.PerformClick()
        w.Sheet.GetCell(3, 2).Value = aValue
    End Sub

    Private Shared Sub AnswerUpload(w As Workbench, aTestRun As Boolean, Optional aButton As String = "cmdOK")
        ' Sets the test-run checkbox first, then presses aButton. cmdCancel is used to abandon the
        ' upload.
        w.Answer("frmUpload", Sub(f)
                                  Workbench.Find(Of CheckBox)(f, "chkTestrun").Checked = aTestRun
                                  Workbench.Press(f, aButton)
                              End Sub)
    End Sub

    <Fact>
    Public Sub TestRunAndCancelPostNothing_PostedValuesSurviveARestart()
        ' The GUID in "N" format (32 hex digits, no hyphens) keeps the file name unique between
        ' runs.
        Dim lFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "belriren-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Dim lStore As String
        Using w As New Workbench()
            Logon(w)
            Dim lHeader As CMatrixHeader = SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"}, True)
            ImportAndType(w, lHeader, 4321)
            ' Cancelling must log no SetData at all.
            AnswerUpload(w, True, "cmdCancel")
            w.Ribbon.btnWriteDataWorksheet.PerformClick()
            Assert.Equal(0, SapCalls("SetData"))
            ' A test run logs exactly one test=True call and no real post, and it leaves the data
            ' set unchanged.
            AnswerUpload(w, True)
            w.Ribbon.btnWriteDataWorksheet.PerformClick()
            Assert.Equal(1, SapCalls("SetData CS test=True"))
            Assert.Equal(0, SapCalls("SetData CS test=False"))
            Assert.NotEqual(4321.0, Expected("4711", "001"))
            ' Only this real post changes the data set, and its outcome box is answered with OK.
            AnswerUpload(w, False)
            Reply(w, "M1", "OK")
            w.Ribbon.btnWriteDataWorksheet.PerformClick()
            Assert.Empty(w.Unanswered)
            Assert.Equal(4321.0, Expected("4711", "001"))
            ' The store path is read while the first session is still alive, and it is used after
            ' that session is disposed.
            lStore = CSapSystem.Current.StoreFile
            w.Session.Workbook.SaveAs(lFile)
        End Using
        Using w As New Workbench(lFile)
            ' The store file is copied into BELRIREN_HOME before the logon, so the reopened
            ' workbook reads the figures posted by the first session.
            IO.File.Copy(lStore, IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), IO.Path.GetFileName(lStore)))
            Logon(w)
            ' Zeroed so that only a fresh read can show 4321.
            w.Sheet.GetCell(3, 2).Value = 0
            Reply(w, w.Sheet.GetCodeName() & ":M1", "Yes")
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            Assert.Equal(4321.0, CellValue(w, 3, 2))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedValuesGivePartialOutcomeAndTheMessageLog()
        Using w As New Workbench()
            Logon(w)
            ' The second center is 9999, so the B4 row holds the line that ends up refused.
            Dim lHeader As CMatrixHeader = SetUpMatrix(w, "M1", 3, {"4711", "9999"}, {"001", "002"}, True)
            ImportAndType(w, lHeader, 500)
            Dim lLocked As New List(Of String)
            ' Typing into B4 must raise exactly one SAX box, which is answered Yes and whose text
            ' is kept in lLocked.
            Reply(w, Declaration.R3Text("SAX"), "Yes", lLocked)
            w.Sheet.GetCell(4, 2).Value = 600
            Assert.Single(lLocked)
            AnswerUpload(w, False)
            Reply(w, "M1", "OK")
            Dim lTexts As New List(Of String)
            ' The USY box reports the refused line, whose text names 9999, while 4711's 500 is
            ' still posted. That is the partial outcome.
            Reply(w, Declaration.R3Text("USY"), "OK", lTexts)
            w.Ribbon.btnWriteDataWorksheet.PerformClick()
            ' Lets pending messages run, so the message log form is open before it is looked up.
            Workbench.Pump()
            Assert.Empty(w.Unanswered)
            Assert.Contains("9999", lTexts.Single())
            Assert.Equal(500.0, Expected("4711", "001"))
            Dim lLog As frmMessageLog = Application.OpenForms.OfType(Of frmMessageLog)().Single()
            Assert.True(lLog.HasMessages)
            ' A double-click on the refused line's message jumps to its data cell (the 9999 row).
            Dim lTree As TreeView = Workbench.Find(Of TreeView)(lLog, "lstTxtError")
            lTree.SelectedNode = lTree.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Tag IsNot Nothing)
            ' OnDoubleClick is protected, so it is invoked through reflection to act like a user's
            ' double-click. The active cell must then be in row 4.
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lTree, {EventArgs.Empty})
            Assert.Equal(4, w.Session.Application.ActiveCell.Row)
        End Using
    End Sub

    <Fact>
    Public Sub WriteWorkbookPostsTheMatricesOfEverySheet()
        Using w As New Workbench()
            Logon(w)
            ' M1 on sheet 1 gets 111 in B3 (4711/001). M2 on sheet 2 gets 222 in its B3
            ' (4713/003).
            ImportAndType(w, SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"}, True), 111)
            CType(SheetAt(w, 2), Excel._Worksheet).Activate()
            ImportAndType(w, SetUpMatrix(w, "M2", 3, {"4713", "4712"}, {"003", "002"}, True), 222)
            CType(SheetAt(w, 1), Excel._Worksheet).Activate()
            AnswerUpload(w, False)
            ' One outcome box per matrix, each titled with its matrix name.
            Reply(w, "M1", "OK")
            Reply(w, "M2", "OK")
            w.Ribbon.btnWriteDataWorkbook.PerformClick()
            Assert.Empty(w.Unanswered)
            ' Two real posts, one per sheet, and sheet 1 must be active again afterwards.
            Assert.Equal(2, SapCalls("SetData CS test=False"))
            Assert.Equal(111.0, Expected("4711", "001"))
            Assert.Equal(222.0, Expected("4713", "003"))
            Assert.Equal(SheetAt(w, 1).Name, w.Sheet.Name)
        End Using
    End Sub

    <Fact>
    Public Sub ScalingAndSignOfTheMatrixApplyBothWays()
        Using w As New Workbench()
            Logon(w)
            Dim lHeader As CMatrixHeader = SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"}, True)
            ' Reading divides by 1000 and inverts the sign: a figure of 830 shows as -0.83.
            ' Writing reverses both, so the typed -2.5 is posted as 2500.
            lHeader.ScalingFactor = 1000
            lHeader.SignHandling = SignHandlingType.Invert
            ImportAndType(w, lHeader, -2.5)
            Assert.Equal(-Expected("4712", "001") / 1000, CellValue(w, 4, 2))
            AnswerUpload(w, False)
            Reply(w, "M1", "OK")
            w.Ribbon.btnWriteDataWorksheet.PerformClick()
            Assert.Equal(2500.0, Expected("4711", "001"))
        End Using
    End Sub

    <Fact>
    Public Sub KeyCellsAsHierarchyNodesReadTheSumOfTheirLeaves()
        Using w As New Workbench()
            Logon(w)
            SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' Replaces A4 with the node SERVICES of hierarchy STD. The expected B4 is the sum of
            ' 4711 and 4712 for period 001, which are the node's leaves by this assertion.
            w.Sheet.GetCell(4, 1).Formula = New CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = "SERVICES", .HierId = "STD", .IsNode = True}.BuildFormula()
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            Assert.Equal(Expected("4711", "001") + Expected("4712", "001"), CellValue(w, 4, 2))
        End Using
    End Sub

    <Fact>
    Public Sub MissingRequiredCharacteristicStopsTheImport()
        Using w As New Workbench()
            Logon(w)
            Dim lHeader As CMatrixHeader = SetUpMatrix(w, "M1", 3, {"4711", "4712"}, {"001", "002"})
            ' Emptying the KEYFIG value leaves a required characteristic without a value. The
            ' import must show VNS and never read.
            lHeader.Characteristics.Single(Function(c) c.CharId = "KEYFIG").Value = String.Empty
            Dim lTexts As New List(Of String)
            Reply(w, Declaration.R3Text("SAX"), "OK", lTexts)
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            Assert.StartsWith(Declaration.R3Text("VNS"), lTexts.Single())
            Assert.Equal(0, SapCalls("GetData"))
        End Using
    End Sub
End Class
