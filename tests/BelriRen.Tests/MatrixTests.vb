Imports System.Windows.Forms
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class Workbench
    ''' <summary>
    ''' Logs on as DEMO (DEV/100, LogonDemo) when not connected, sets the workbook's aspect, selects aCell and creates a matrix
    ''' through btnDataMatrixNew and frmNewMatrix. aValues gives each characteristic either a constant ("1000")
    ''' or, starting with "=", the cells picked for it ("=B3:B5"); the others keep their global parameter.
    ''' Returns the stored definition.
    ''' </summary>
    Friend Function NewMatrix(aCell As String, aAspectId As String, aValues As IDictionary(Of String, String)) As BelriRen.CMatrixHeader
        ' Logs on only when not connected, so callers that have already logged on are not logged
        ' on twice.
        If Not Workbook.IsConnected Then LogonDemo()
        Workbook.AspectId = aAspectId
        Sheet.Range(aCell).Select()
        ' Filled by the handler from inpName while the form is open, and used after the click to
        ' look up the stored header.
        Dim lName As String = Nothing
        ' The answer is registered before the button click so it is ready when frmNewMatrix
        ' appears.
        Answer("frmNewMatrix", Sub(f)
                                   Dim lGrid As DataGridView = Find(Of DataGridView)(f, "gridCharacteristics")
                                   lName = Find(Of Control)(f, "inpName").Text
                                   For Each lRow As DataGridViewRow In lGrid.Rows
                                       ' Each grid row is bound to a CObjectView wrapper, and its
                                       ' Object property holds the CCharUI.
                                       Dim lChar As BelriRen.frmNewMatrix.CCharUI = CType(CType(lRow.DataBoundItem, BelriRen.CObjectView(Of BelriRen.frmNewMatrix.CCharUI)).Object, BelriRen.frmNewMatrix.CCharUI)
                                       Dim lValue As String = Nothing
                                       ' Characteristics missing from aValues are skipped, so they
                                       ' keep their global parameter.
                                       If Not aValues.TryGetValue(lChar.CharId, lValue) Then Continue For
                                       ' A leading "=" marks picked cells. The row's first cell is
                                       ' made current, the address without "=" goes into RefEdit,
                                       ' and cmdConfirm applies it.
                                       If lValue.StartsWith("=") Then
                                           lGrid.CurrentCell = lRow.Cells(0)
                                           Find(Of BelriRen.CRefEdit)(f, "RefEdit").Address = lValue.Substring(1)
                                           Press(f, "cmdConfirm")
                                       Else
                                           ' A constant is typed into the ColumnValueId cell.
                                           ' BeginEdit(True) selects the cell's text so the new
                                           ' value replaces it, and EndEdit commits it.
                                           lGrid.CurrentCell = lRow.Cells("ColumnValueId")
                                           lGrid.BeginEdit(True)
                                           lGrid.EditingControl.Text = lValue
                                           lGrid.EndEdit()
                                       End If
                                   Next
                                   Press(f, "cmdOK")
                               End Sub)
        Ribbon.btnDataMatrixNew.PerformClick()
        ' Looks the definition up by the sheet's code name and the name the form proposed.
        Return Workbook.MatrixHeaders.GetMatrixHeader(Sheet.CodeName, lName)
    End Function

    ''' <summary>
    ''' Aspect CS: cost centres 4711..4713 of area 1000 as SAPCell formulas in B3:B5 (rows), accounts 400000 and
    ''' 430000 in C2:D2 (columns), version 000, area 1000, key figure AMOUNT; the matrix name goes into A1.
    ''' </summary>
    Friend Function NewCostCentreMatrix() As BelriRen.CMatrixHeader
        ' B3, B4 and B5 get 4711, 4712 and 4713 as CStr(4711 + i), each a compound key in area
        ' 1000.
        For i As Integer = 0 To 2
            Sheet.Range("B" & (3 + i)).Formula = New BelriRen.CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = CStr(4711 + i), .CompoundChar = "1000", .CompCharId = "COAREA"}.BuildFormula()
        Next
        ' The accounts are plain values, not SAPCell formulas.
        Sheet.Range("C2").Value = "400000"
        Sheet.Range("D2").Value = "430000"
        ' "=B3:B5" and "=C2:D2" are picked ranges. The other three entries are constants.
        Return NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "000"}, {"COAREA", "1000"}, {"KEYFIG", "AMOUNT"}, {"COSTCENTER", "=B3:B5"}, {"ACCOUNT", "=C2:D2"}})
    End Function

    ''' <summary>Makes the row of aCharId current in the characteristics grid and confirms aValue (an address or a constant) for it.</summary>
    Public Shared Sub Choose(aForm As Form, aCharId As String, aValue As String)
        Dim lGrid As DataGridView = Find(Of DataGridView)(aForm, "gridCharacteristics")
        ' DataBoundItem is typed Object, so CallByName reads Object and then CharID late-bound.
        ' First throws when no row has aCharId.
        lGrid.CurrentCell = lGrid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(CallByName(CallByName(r.DataBoundItem, "Object", CallType.Get), "CharID", CallType.Get)) = aCharId).Cells(0)
        ' An empty aValue is confirmed as well. That is how a characteristic's value is cleared.
        Find(Of BelriRen.CRefEdit)(aForm, "RefEdit").Address = aValue
        Press(aForm, "cmdConfirm")
    End Sub

    ''' <summary>Key and text of all nodes of the form's tree view.</summary>
    Public Shared Function TreeText(aForm As Form, Optional aTree As String = "tvMain") As String
        ' Visits the nodes depth-first, each node before its children, and writes one "Name Text"
        ' line per node.
        Dim lTexts As New List(Of String)
        ' Declared as Nothing first so the lambda below can call itself through lAdd.
        Dim lAdd As Action(Of TreeNodeCollection) = Nothing
        lAdd = Sub(n)
                   For Each lNode As TreeNode In n
                       lTexts.Add(lNode.Name & " " & lNode.Text)
                       lAdd(lNode.Nodes)
                   Next
               End Sub
        lAdd(Find(Of TreeView)(aForm, aTree).Nodes)
        Return String.Join(Environment.NewLine, lTexts)
    End Function

    ''' <summary>Clicks a cell of a grid as the user does: it becomes current, then CellClick is raised.</summary>
    Public Shared Sub ClickCell(aGrid As DataGridView, aRow As Integer, aColumn As Integer)
        aGrid.CurrentCell = aGrid.Rows(aRow).Cells(aColumn)
        ' OnCellClick is protected and only runs through reflection. DataGridViewCellEventArgs
        ' takes the column first, then the row.
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(aGrid, {New DataGridViewCellEventArgs(aColumn, aRow)})
    End Sub


    ''' <summary>Deletes the active matrix through Delete matrix; returns the matrix box that the dialog showed.</summary>
    Friend Function DeleteMatrix() As String
        ' Pumps after the click so the dialog is open. Single fails when there is none or more
        ' than one.
        Ribbon.btnDeleteMatrix.PerformClick()
        Pump()
        Dim f As Form = Application.OpenForms.OfType(Of BelriRen.frmDeleteMatrix)().Single()
        ' The box address is read before deleting, while it still shows the matrix.
        Dim lBox As String = Find(Of BelriRen.CRefEdit)(f, "RefMatrix").Address
        Press(f, "tsbDelete")
        Pump()
        Return lBox
    End Function

    ''' <summary>Drops the answers still waiting (e.g. for a dialog that must not open).</summary>
    Public Sub ForgetAnswers()
        ' Needed when a registered dialog never opens, so the stale answer cannot catch a later
        ' form.
        m_Answers.Clear()
    End Sub
End Class

''' <summary>
''' Shares the "Workbook" collection with DataTransferTests, so tests of the two classes are not run
''' together.
''' </summary>
<Collection("Workbook")>
Public Class MatrixTests
    <Fact>
    Public Sub NewMatrixStoresTheDefinitionWritesItsNamesAndBecomesActive()
        Using w As New Workbench()
            ' The first matrix is named Matrix1, and that name is written into A1.
            Dim lHeader As BelriRen.CMatrixHeader = w.NewCostCentreMatrix()
            Assert.Empty(w.Unanswered)
            Assert.Equal("Matrix1", CStr(w.Sheet.Range("A1").Value))
            Assert.Equal("CS", lHeader.AspectId)
            Assert.Equal("000", lHeader.Characteristics.Single(Function(c) c.CharId = "VERSION").Value)
            Dim lCostCentres As String = lHeader.Characteristics.Single(Function(c) c.CharId = "COSTCENTER").Value
            ' The COSTCENTER value is a name that resolves to the picked cells B3:B5.
            Assert.Equal("$B$3:$B$5", CStr(w.Workbook.GetAppRange(lCostCentres).Address))
            Assert.NotNull(w.Workbook.TryGetExcelName(lHeader.HeaderRangeName))
            Assert.Equal("Matrix1", w.Ribbon.ddActiveMatrix.SelectedItem.Label)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeMatrixTakesAPickedRangeAndAConstant()
        Using w As New Workbench()
            Dim lHeader As BelriRen.CMatrixHeader = w.NewCostCentreMatrix()
            ' A third account in E2 lets the picked range grow to C2:E2.
            w.Sheet.Range("E2").Value = "470000"
            w.Ribbon.btnDataMatrixChange.PerformClick()
            Workbench.Pump()
            Dim f As Form = Application.OpenForms.OfType(Of BelriRen.frmChangeMatrix)().Single()
            Workbench.Choose(f, "ACCOUNT", "C2:E2")
            Workbench.Choose(f, "VERSION", "100")
            Workbench.Press(f, "cmdSave")
            Workbench.Pump()
            Dim lAccounts As String = lHeader.Characteristics.Single(Function(c) c.CharId = "ACCOUNT").Value
            Assert.Equal("$C$2:$E$2", CStr(w.Workbook.GetAppRange(lAccounts).Address))
            Assert.Equal("100", lHeader.Characteristics.Single(Function(c) c.CharId = "VERSION").Value)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeMatrixShowsTheSignAndAllRowsAfterTheSettingsTabAndCancelCloses()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            w.Ribbon.btnDataMatrixChange.PerformClick()
            Workbench.Pump()
            Dim f As Form = Application.OpenForms.OfType(Of BelriRen.frmChangeMatrix)().Single()
            Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridCharacteristics")
            Dim lTabs As TabControl = Workbench.Find(Of TabControl)(f, "TabControlChangeMatrix")
            ' The Settings tab is shown and cboSign focused before its text is checked against
            ' SN+.
            lTabs.SelectedTab = Workbench.Find(Of TabPage)(f, "Tab3_Settings")
            Workbench.Pump()
            Dim lSign As ComboBox = Workbench.Find(Of ComboBox)(f, "cboSign")
            lSign.Focus()
            Assert.Equal(BelriRen.Declaration.R3Text("SN+"), lSign.Text)
            lTabs.SelectedTab = Workbench.Find(Of TabPage)(f, "Tab1_Characteristics")
            Workbench.Pump()
            ' After switching back, every row of the characteristics grid must be visible.
            Assert.Equal(lGrid.Rows.Count, lGrid.DisplayedRowCount(False))
            ' Clicking the last row puts its value, AMOUNT, into RefEdit.
            Workbench.ClickCell(lGrid, lGrid.Rows.Count - 1, 0)
            Assert.Equal("AMOUNT", Workbench.Find(Of BelriRen.CRefEdit)(f, "RefEdit").Address)
            Workbench.Press(f, "cmdCancel")
            Workbench.Pump()
            Assert.Empty(Application.OpenForms.OfType(Of BelriRen.frmChangeMatrix)())
        End Using
    End Sub

    <Fact>
    Public Sub CheckListsADanglingNameAndAMissingStyleAndRepairMendsThem()
        Using w As New Workbench()
            Dim lHeader As BelriRen.CMatrixHeader = w.NewCostCentreMatrix()
            ' A name following the matrix name pattern but unused by any matrix, pointing at F1.
            Dim lUnused As String = "SAPRangeACCOUNT_" & lHeader.SheetCodeName & "_Gone"
            w.Workbook.Names.Add(lUnused, "=Sheet1!$F$1")
            ' Deleting ACCOUNT's name leaves its characteristic pointing at nothing, and deleting
            ' the SAPKey style leaves a style missing.
            w.Workbook.TryGetExcelName(lHeader.Characteristics.Single(Function(c) c.CharId = "ACCOUNT").Value).Delete()
            w.Workbook.GetStyle(BelriRen.ThisWorkbook.CellStyle.SAPKey).Delete()
            Dim lFirst As String = Nothing, lSecond As String = Nothing
            Dim lFile As String = IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), "check.xml")
            ' The handler reads the tree before and after cmdRepair. It then registers the save
            ' dialog and the confirmation box before pressing cmdPrint, because both appear during
            ' that press.
            w.Answer("frmCheckData", Sub(f)
                                         lFirst = Workbench.TreeText(f)
                                         Assert.True(Workbench.Find(Of Button)(f, "cmdRepair").Enabled)
                                         Workbench.Press(f, "cmdRepair")
                                         lSecond = Workbench.TreeText(f)
                                         w.Answer("DialogForm", Sub(d)
                                                                    ' The editable combo of the save dialog (DropDown
                                                                    ' style) takes the target path.
                                                                    Workbench.Controls(Of ComboBox)(d).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = lFile
                                                                    Workbench.Press(d, "Save")
                                                                End Sub)
                                         w.Answer("BelriRen", Sub(m) Workbench.Press(m, "OK"))
                                         Workbench.Press(f, "cmdPrint")
                                         Workbench.Press(f, "cmdClose")
                                     End Sub)
            w.Ribbon.btnDataMatrixCheck.PerformClick()
            Assert.Empty(w.Unanswered)
            ' 3: dangling reference (ACCOUNT), 6: unused name, 1: added object (the style)
            Assert.Contains(" 3: ", lFirst)
            Assert.Contains(" 6: ", lFirst)
            Assert.Contains(" 1: ", lFirst)
            Assert.DoesNotContain(" 3: ", lSecond)
            ' The printed file writes the entry as ">6: ".
            Assert.Contains(">6: ", IO.File.ReadAllText(lFile))
            Assert.Null(w.Workbook.TryGetExcelName(lUnused))
            ' Repair empties the dangling ACCOUNT value, removes the unused name and restores the
            ' style.
            Assert.Equal("", lHeader.Characteristics.Single(Function(c) c.CharId = "ACCOUNT").Value)
            Assert.NotNull(w.Workbook.GetStyle(BelriRen.ThisWorkbook.CellStyle.SAPKey))
        End Using
    End Sub

    <Fact>
    Public Sub CheckAddsTheF4NameOnceAndThenShowsOk()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' Deletes the workbook name SAPFuncF4Help so the first check finds it missing.
            w.Session.Workbook.Names.Item("SAPFuncF4Help").Delete()
            Dim lTrees As New List(Of String)
            ' The check runs twice. Repair stays disabled both times, because the first check adds
            ' the name itself.
            For i As Integer = 1 To 2
                w.Answer("frmCheckData", Sub(f)
                                             lTrees.Add(Workbench.TreeText(f))
                                             Assert.False(Workbench.Find(Of Button)(f, "cmdRepair").Enabled)
                                             Workbench.Press(f, "cmdClose")
                                         End Sub)
                w.Ribbon.btnDataMatrixCheck.PerformClick()
            Next
            Assert.Empty(w.Unanswered)
            ' The first tree lists the addition, and afterwards the name refers to =SAPF4Help().
            Assert.Contains(" 1: ", lTrees(0))
            Assert.Equal("=SAPF4Help()", CStr(w.Workbook.TryGetExcelName("SAPFuncF4Help").RefersTo))
            ' The second check shows only two lines, the second starting with "OK ".
            Dim lLines As String() = lTrees(1).Split({Environment.NewLine}, StringSplitOptions.None)
            Assert.Equal(2, lLines.Length)
            Assert.StartsWith("OK ", lLines(1))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteMatrixRemovesItsNamesAndSheetContent()
        Using w As New Workbench()
            Dim lHeader As BelriRen.CMatrixHeader = w.NewCostCentreMatrix()
            ' The box spans the account row 2 and the key cells, from B2 to D5.
            Assert.Equal("$B$2:$D$5", w.DeleteMatrix())
            Assert.Equal(0, w.Workbook.MatrixHeaders.Count())
            Assert.Null(w.Workbook.TryGetExcelName(lHeader.HeaderRangeName))
            Assert.Null(w.Sheet.Range("B3").Value)
            ' After deletion no matrix is left, its name and the B3 key are gone, and the sheet
            ' has no active matrix.
            Assert.Equal("", w.Workbook.ActiveMatrixes.GetActiveMatrixName(lHeader.SheetCodeName))
        End Using
    End Sub

    <Fact>
    Public Sub BuildUpListsTheKeyFiguresOfEveryValueOfTheDynamicCharacteristic()
        Using w As New Workbench()
            ' Only the accounts are typed. B3:B4 stays empty, so Build Up has to supply the keys.
            w.Sheet.Range("C2").Value = "400000"
            w.Sheet.Range("D2").Value = "430000"
            Dim lHeader As BelriRen.CMatrixHeader = w.NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "000"}, {"COAREA", "1000"}, {"KEYFIG", "AMOUNT"}, {"COSTCENTER", "=B3:B4"}, {"ACCOUNT", "=C2:D2"}})
            ' Build Up is disabled until COSTCENTER is made dynamic on Tab5_DBListing through cell
            ' (0, 1) of gridDynamic.
            Assert.False(w.Ribbon.btnDataMatrixBuildUp.Enabled)
            w.Ribbon.btnDataMatrixChange.PerformClick()
            Workbench.Pump()
            Dim f As Form = Application.OpenForms.OfType(Of BelriRen.frmChangeMatrix)().Single()
            Workbench.Find(Of TabControl)(f, "TabControlChangeMatrix").SelectedTab = Workbench.Find(Of TabPage)(f, "Tab5_DBListing")
            Workbench.ClickCell(Workbench.Find(Of DataGridView)(f, "gridDynamic"), 0, 1)
            Workbench.Press(f, "cmdSave")
            Workbench.Pump()
            Assert.True(lHeader.Characteristics.Single(Function(c) c.CharId = "COSTCENTER").IsDynamic)
            Assert.True(w.Ribbon.btnDataMatrixBuildUp.Enabled)
            w.Ribbon.btnDataMatrixBuildUp.PerformClick()
            ' Build Up writes four keys into B3:B6 and extends the COSTCENTER range to match.
            Dim lKeys As String() = (From r In {3, 4, 5, 6} Select CStr(w.Sheet.Range("B" & r).Value)).ToArray()
            Assert.Equal({"4711", "4712", "4713", "5100"}, lKeys)
            ' Pins two filled figures, and the last logged call has to be the CS read.
            Assert.Equal(25250.0, CDbl(w.Sheet.Range("D3").Value))
            Assert.Equal(830.25, CDbl(w.Sheet.Range("C4").Value))
            Assert.Contains("GetData CS", SAPConsBase.CSapSystem.Current.Calls.Last())
            Assert.Equal("$B$3:$B$6", CStr(w.Workbook.GetAppRange(lHeader.Characteristics.Single(Function(c) c.CharId = "COSTCENTER").Value).Address))
        End Using
    End Sub

    <Fact>
    Public Sub DeletingTheActiveMatrixMovesTheActiveMatrixOn()
        Using w As New Workbench()
            Dim lFirst As BelriRen.CMatrixHeader = w.NewCostCentreMatrix()
            ' The second matrix at F1 picks F3:F4 as cost centers and G2 as its only account.
            w.Sheet.Range("G2").Value = "470000"
            Dim lSecond As BelriRen.CMatrixHeader = w.NewMatrix("F1", "CS", New Dictionary(Of String, String) From {{"VERSION", "000"}, {"COAREA", "1000"}, {"KEYFIG", "AMOUNT"}, {"COSTCENTER", "=F3:F4"}, {"ACCOUNT", "=G2"}})
            Assert.Equal("Matrix2", w.Workbook.ActiveMatrixes.GetActiveMatrixName(lSecond.SheetCodeName))
            w.Ribbon.btnDeleteMatrix.PerformClick()
            Workbench.Pump()
            Dim f As Form = Application.OpenForms.OfType(Of BelriRen.frmDeleteMatrix)().Single()
            ' Index 1 selects Matrix2 in the dialog's list, and RefMatrix then shows its box
            ' $F$3:$G$4.
            Workbench.Find(Of ListBox)(f, "lstMatrixName").SelectedIndex = 1
            Assert.Equal("$F$3:$G$4", Workbench.Find(Of BelriRen.CRefEdit)(f, "RefMatrix").Address)
            Workbench.Press(f, "tsbDelete")
            Workbench.Pump()
            ' After the active Matrix2 is deleted, Matrix1 becomes active again. Its names and the
            ' key in B4 stay.
            Assert.Equal("Matrix1", w.Workbook.ActiveMatrixes.GetActiveMatrixName(lFirst.SheetCodeName))
            Assert.Equal("Matrix1", w.Ribbon.ddActiveMatrix.SelectedItem.Label)
            Assert.Null(w.Workbook.TryGetExcelName(lSecond.HeaderRangeName))
            Assert.NotNull(w.Workbook.TryGetExcelName(lFirst.HeaderRangeName))
            Assert.Equal(4712.0, CDbl(w.Sheet.Range("B4").Value))
            Workbench.Press(f, "btnClose")
        End Using
    End Sub

    <Fact>
    Public Sub MatrixDefinitionsSurviveSaveAndReopen()
        Dim lFile As String
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' The file is saved into BELRIREN_HOME, and the second Workbench reopens it to read
            ' the definitions back.
            lFile = IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), "matrix.xlsx")
            CType(w.Workbook.InnerObject, Excel.Workbook).SaveAs(lFile)
        End Using
        Using w As New Workbench(lFile)
            Dim lHeader As BelriRen.CMatrixHeader = w.Workbook.MatrixHeaders.GetMatrixHeader(w.Sheet.CodeName, "Matrix1")
            Assert.Equal("CS", lHeader.AspectId)
            Assert.Equal("AMOUNT", lHeader.Characteristics.Single(Function(c) c.CharId = "KEYFIG").Value)
            Assert.Equal("$B$3:$B$5", CStr(w.Workbook.GetAppRange(lHeader.Characteristics.Single(Function(c) c.CharId = "COSTCENTER").Value).Address))
            Assert.Equal("Matrix1", w.Workbook.ActiveMatrixes.GetActiveMatrixName(w.Sheet.CodeName))
        End Using
    End Sub

    <Fact>
    Public Sub NewMatrixNamesItsCharacteristicsByTheirDescriptionAlsoAfterReopen()
        Dim lFile As String
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            lFile = IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), "names.xlsx")
            w.Ribbon.btnDataMatrixChange.PerformClick()
            Workbench.Pump()
            Dim f As Form = Application.OpenForms.OfType(Of BelriRen.frmChangeMatrix)().Single()
            ' Column 0 shows each characteristic's description, so "Cost centre" appears instead
            ' of the id.
            Dim lNames As String = String.Join("|", Workbench.Find(Of DataGridView)(f, "gridCharacteristics").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).FormattedValue)))
            Workbench.Press(f, "cmdCancel")
            Assert.Contains("Cost centre", lNames)
            CType(w.Workbook.InnerObject, Excel.Workbook).SaveAs(lFile)
        End Using
        Using w As New Workbench(lFile)
            w.LogonDemo()
            ' After reopening and logging on, the origin-of-data dialog lists characteristics by
            ' description, for example "Version".
            w.Ribbon.btnOriginOfDataActiveMatrix.PerformClick()
            Workbench.Pump()
            Dim f As Form = Application.OpenForms.OfType(Of BelriRen.frmDoc)().Single()
            Assert.Contains("Version", Workbench.Find(Of ListView)(f, "lvCharID").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        End Using
    End Sub

    <Fact>
    Public Sub LogonToAReopenedLockedWorkbookOffersItsMatrixBackupsForUndoOnly()
        Dim lFile As String
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' Locks the workbook with a password before saving it as released.
            WorkbookEventTests.LockDialog(w, "secret")
            w.Ribbon.btnSecurityLockUnlock.PerformClick()
            lFile = IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), "released.xlsx")
            CType(w.Workbook.InnerObject, Excel.Workbook).SaveAs(lFile)
        End Using
        ' A matrix as it was released offers nothing to undo.
        Using w As New Workbench(lFile)
            ' Without changes the undo dialog never opens, so its answer is left over in
            ' Unanswered.
            w.Answer("frmUndo", Sub(f) Workbench.Press(f, "cmdOK"))
            w.LogonDemo()
            Assert.Equal({"frmUndo"}, w.Unanswered)
        End Using
        Using w As New Workbench(lFile)
            ' Changing the scaling makes Matrix1 differ from its released backup, so the logon
            ' offers it in frmUndo.
            w.Workbook.MatrixHeaders.GetMatrixHeader(w.Sheet.CodeName, "Matrix1").ScalingFactor += 3
            Dim lTree As String = Nothing
            Dim lCanAccept As Boolean = True
            w.Answer("frmUndo", Sub(f)
                                    lTree = Workbench.TreeText(f, "tvList")
                                    ' btnAccept must not be available, which means the backup can
                                    ' only be used for undo. The logon still completes.
                                    lCanAccept = Workbench.Controls(Of ToolStrip)(f).Single().Items("btnAccept").Available
                                    Workbench.Press(f, "cmdOK")
                                End Sub)
            w.LogonDemo()
            Assert.Empty(w.Unanswered)
            Assert.Contains("Matrix1", lTree)
            Assert.False(lCanAccept)
            Assert.True(w.Workbook.IsConnected)
        End Using
    End Sub

    <Fact>
    Public Sub SnapshotWorksheetSavesAValuesOnlyCopy()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            Dim lFile As String = IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), "snap.xlsx")
            ' The text shown in B3 is kept to compare with the snapshot copy.
            Dim lShown As String = CStr(w.Sheet.Range("B3").Value)
            w.Answer("DialogForm", Sub(d)
                                       Workbench.Controls(Of ComboBox)(d).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = lFile
                                       Workbench.Press(d, "Save")
                                   End Sub)
            w.Ribbon.btnSnapshotWorksheet.PerformClick()
            Assert.Empty(w.Unanswered)
            Dim lCopy As Excel.Workbook = w.Session.Application.Workbooks.Open(lFile)
            Dim lSheet As Excel.Worksheet = CType(lCopy.Worksheets(1), Excel.Worksheet)
            Assert.Equal(w.Sheet.Name, lSheet.Name)
            Assert.Equal(lShown, CStr(lSheet.Range("B3").Value))
            ' The copy holds values only, so B3's formula does not start with "=".
            Assert.False(CStr(lSheet.Range("B3").Formula).StartsWith("="))
            Assert.Equal("Matrix1", CStr(lSheet.Range("A1").Value))
        End Using
    End Sub

    <Fact>
    Public Sub SnapshotWorkbookLeavesAValuesOnlyCopyOpen()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            Dim lShown As String = CStr(w.Sheet.Range("B4").Value)
            Dim lName As String = w.Sheet.Name
            w.Ribbon.btnSnapshotWorkbook.PerformClick()
            Dim lApp As Excel.Application = w.Session.Application
            ' The copy is taken as the last workbook opened in the application, and it must not be
            ' the source workbook.
            Dim lCopy As Excel.Workbook = lApp.Workbooks(lApp.Workbooks.Count)
            Assert.NotSame(w.Workbook.InnerObject, lCopy)
            Dim lSheet As Excel.Worksheet = CType(lCopy.Worksheets(lName), Excel.Worksheet)
            Assert.Equal(lShown, CStr(lSheet.Range("B4").Value))
            Assert.False(CStr(lSheet.Range("B4").Formula).StartsWith("="))
        End Using
    End Sub

    <Fact>
    Public Sub NewMatrixOnAFilledCellAsksBeforeOverwriting()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' A1 already holds Matrix1. Answering No to the "Cell:A1" question must stop before
            ' frmNewMatrix opens.
            w.Sheet.Range("A1").Select()
            w.Answer("Cell:A1", Sub(m) Workbench.Press(m, "No"))
            w.Answer("frmNewMatrix", Sub(f) Workbench.Press(f, "cmdCancel"))
            w.Ribbon.btnDataMatrixNew.PerformClick()
            Assert.Equal({"frmNewMatrix"}, w.Unanswered)
            ' Drops the unused frmNewMatrix answer so it cannot catch the form opened next.
            w.ForgetAnswers()
            Assert.Equal(1, w.Workbook.MatrixHeaders.Count())
            ' Answering Yes lets the new matrix take A1, where its name Matrix2 replaces
            ' Matrix1's.
            w.Answer("Cell:A1", Sub(m) Workbench.Press(m, "Yes"))
            Dim lHeader As BelriRen.CMatrixHeader = w.NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "100"}, {"COAREA", "1000"}, {"KEYFIG", "QUANTITY"}, {"COSTCENTER", "4711"}, {"ACCOUNT", "430000"}})
            Assert.Equal("Matrix2", lHeader.MatrixName)
            Assert.Equal("Matrix2", CStr(w.Sheet.Range("A1").Value))
            Assert.Equal(2, w.Workbook.MatrixHeaders.Count())
        End Using
    End Sub

    <Fact>
    Public Sub AMatrixOfFixedValuesOnlyImportsItsFigureBesideItsNameAndDeletesIt()
        Using w As New Workbench()
            w.NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "000"}, {"PERIOD", "001"}, {"COAREA", "1000"}, {"KEYFIG", "AMOUNT"}, {"COSTCENTER", "4711"}, {"ACCOUNT", "430000"}})
            ' An error box would wait for the user; it is closed, so that the check below fails instead.
            w.Answer("MessageBoxForm", Sub(m) m.Close())
            w.Ribbon.btnImportDataActiveMatrix.PerformClick()
            ' The only figure is written into B1, beside the name in A1, and deleting the matrix
            ' clears it again.
            Assert.Equal(12500.0, w.Sheet.Range("B1").Value2)
            w.ForgetAnswers()
            Assert.Equal("$B$1", w.DeleteMatrix())
            Assert.Equal(0, w.Workbook.MatrixHeaders.Count())
            Assert.Null(w.Sheet.Range("B1").Value)
        End Using
    End Sub

    <Fact>
    Public Sub NewMatrixRefusesARequiredCharacteristicWithoutValue()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            Dim lMessage As String = Nothing
            ' The message box answer is registered inside the form's handler before cmdOK is
            ' pressed, since the box appears while the form is open. It then presses OK and
            ' cancels the form.
            w.Answer("frmNewMatrix", Sub(f)
                                         w.Answer("BelriRen", Sub(m)
                                                                               lMessage = Workbench.MessageText(m)
                                                                               Workbench.Press(m, "OK")
                                                                               Workbench.Press(f, "cmdCancel")
                                                                           End Sub)
                                         Workbench.Press(f, "cmdOK")
                                     End Sub)
            w.Sheet.Range("F1").Select()
            w.Ribbon.btnDataMatrixNew.PerformClick()
            Assert.Empty(w.Unanswered)
            ' The message starts with the VNS text followed by ": ", and no second matrix is
            ' stored.
            Assert.StartsWith(BelriRen.Declaration.R3Text("VNS") & ": ", lMessage)
            Assert.Equal(1, w.Workbook.MatrixHeaders.Count())
        End Using
    End Sub

    <Fact>
    Public Sub ChangeWithoutActiveMatrixShowsItsMessage()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' Sheet2 has no matrix, so the change button is disabled and a direct MatrixChange
            ' call shows its message instead of the form.
            CType(w.Workbook.Worksheets("Sheet2"), Excel.Worksheet).Activate()
            Assert.False(w.Ribbon.btnDataMatrixChange.Enabled)
            Dim lMessage As String = Nothing
            w.Answer("BelriRen", Sub(m)
                                                  lMessage = Workbench.MessageText(m)
                                                  Workbench.Press(m, "OK")
                                              End Sub)
            w.Workbook.MatrixChange()
            Assert.Equal("There is no active matrix to be edited.", lMessage)
            Assert.Empty(Application.OpenForms.OfType(Of BelriRen.frmChangeMatrix)())
        End Using
    End Sub

    <Fact>
    Public Sub BuildUpWithARequiredCharacteristicWithoutValueShowsItsMessage()
        Using w As New Workbench()
            Dim lHeader As BelriRen.CMatrixHeader = w.NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "000"}, {"COAREA", "1000"}, {"KEYFIG", "AMOUNT"}, {"COSTCENTER", "=B3:B4"}, {"ACCOUNT", "430000"}})
            w.Ribbon.btnDataMatrixChange.PerformClick()
            Workbench.Pump()
            Dim f As Form = Application.OpenForms.OfType(Of BelriRen.frmChangeMatrix)().Single()
            ' Clears KEYFIG, then makes COSTCENTER dynamic and saves, so Build Up becomes
            ' available while a required value is missing.
            Workbench.Choose(f, "KEYFIG", "")
            Workbench.Find(Of TabControl)(f, "TabControlChangeMatrix").SelectedTab = Workbench.Find(Of TabPage)(f, "Tab5_DBListing")
            Workbench.ClickCell(Workbench.Find(Of DataGridView)(f, "gridDynamic"), 0, 1)
            Workbench.Press(f, "cmdSave")
            Workbench.Pump()
            Dim lMessage As String = Nothing
            w.Answer("BelriRen", Sub(m)
                                                  lMessage = Workbench.MessageText(m)
                                                  Workbench.Press(m, "OK")
                                              End Sub)
            ' The call count is recorded so only reads after this point are checked.
            Dim lCalls As Integer = SAPConsBase.CSapSystem.Current.Calls.Count
            w.Ribbon.btnDataMatrixBuildUp.PerformClick()
            ' The message names KEYFIG by its description, and Build Up reads nothing.
            Assert.Equal(BelriRen.Declaration.R3Text("VNS") & ": " & lHeader.Characteristics.Single(Function(c) c.CharId = "KEYFIG").CharDesc, lMessage)
            Assert.False(SAPConsBase.CSapSystem.Current.Calls.Skip(lCalls).Any(Function(c) c.StartsWith("GetData")))
        End Using
    End Sub
End Class
