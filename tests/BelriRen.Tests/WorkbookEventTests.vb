Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>Security, origin of data, job manager, the cell menu and Excel's events.</summary>
<Collection("Workbook")>
Public Class WorkbookEventTests

    ''' <summary>
    ''' Runs the Logon macro with a fixed set of arguments and checks the connection at once, so a
    ''' test that needs a connected workbook fails here rather than at a later, less telling
    ''' assertion.
    ''' </summary>
    Private Shared Sub LogOn(w As Workbench)
        w.Session.RunMacro("Logon", "R/3", "DEV", "", "DEMO", "demo", "EN", "", "100")
        Assert.True(w.Workbook.IsConnected)
    End Sub

    ''' <summary>The text of a message box (Mono keeps it in a private field).</summary>
    Private Shared Function BoxText(aForm As Form) As String
        ' Mono's message box form keeps its text in the private field msgbox_text; when the form
        ' type has no such field, the caption is returned instead.
        Dim lField As FieldInfo = aForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(lField Is Nothing, aForm.Text, CStr(lField.GetValue(aForm)))
    End Function

    ''' <summary>
    ''' Registers a single answer for the next lock dialog, so it must be called before the click
    ''' that opens that dialog. The second password box is filled only when it is enabled, so the
    ''' same helper serves a dialog that asks for the password twice and one that asks once. aRepeat
    ''' lets a test give a different second password; Nothing means it repeats aPassword.
    ''' </summary>
    Friend Shared Sub LockDialog(w As Workbench, aPassword As String, Optional aRepeat As String = Nothing)
        w.Answer("frmLockUnlock", Sub(f)
                                      Workbench.Fill(f, "txtPwd1", aPassword)
                                      If Workbench.Find(Of TextBox)(f, "txtPwd2").Enabled Then Workbench.Fill(f, "txtPwd2", If(aRepeat, aPassword))
                                      Workbench.Press(f, "cmdLock")
                                      ' Closing after the press makes the modal dialog return even
                                      ' when the press leaves it open, as with mismatched
                                      ' passwords, so the ribbon click that opened it can finish.
                                      f.Close()
                                  End Sub)
    End Sub

    <Fact>
    Public Sub LockThenUnlockWithTheRightPasswordOnly()
        Using w As New Workbench()
            LogOn(w)
            ' The button label is recorded before locking, because locking must change it and
            ' unlocking must bring back this exact text.
            Dim lLockLabel As String = w.Ribbon.btnSecurityLockUnlock.Label
            ' The answer is registered before the click: the click shows a modal dialog and does
            ' not return until it closes, so only Workbench's timer can reach the dialog.
            w.Answer("frmLockUnlock", Sub(f)
                                          Workbench.Fill(f, "txtBoxComment", "month end")
                                          Workbench.Fill(f, "txtPwd1", "secret")
                                          Workbench.Fill(f, "txtPwd2", "secret")
                                          Workbench.Press(f, "cmdLock")
                                          f.Close()
                                      End Sub)
            w.Ribbon.btnSecurityLockUnlock.PerformClick()
            ' An empty Unanswered list proves the lock dialog really opened and its answer was
            ' used; each answer is removed once it runs.
            Assert.Empty(w.Unanswered)
            Assert.True(w.Session.Workbook.ProtectStructure)
            Assert.True(w.Sheet.ProtectContents)
            Assert.Equal("month end", w.Workbook.LockInfo.Comment)
            ' "DEMO" is the user given by LogOn, so the lock record holds the logged-on user.
            Assert.Equal("DEMO", w.Workbook.LockInfo.User)
            Assert.NotEqual(lLockLabel, w.Ribbon.btnSecurityLockUnlock.Label)

            Dim lMessage As String = Nothing
            LockDialog(w, "guess")
            ' The wrong password is expected to raise a message box while the lock dialog's answer
            ' is still running; Workbench's main timer finds it because each answer runs from a
            ' timer of its own.
            w.Answer("MessageBoxForm", Sub(f)
                                           lMessage = BoxText(f)
                                           f.Close()
                                       End Sub)
            w.Ribbon.btnSecurityLockUnlock.PerformClick()
            Assert.Empty(w.Unanswered)
            ' Only the presence of the message is checked, not its wording.
            Assert.NotNull(lMessage)
            Assert.True(w.Sheet.ProtectContents)

            ' With the correct password the unlock goes through; if the dialog's repeat box is
            ' disabled, LockDialog fills only the first box.
            LockDialog(w, "secret")
            w.Ribbon.btnSecurityLockUnlock.PerformClick()
            Assert.False(w.Sheet.ProtectContents)
            Assert.False(w.Session.Workbook.ProtectStructure)
            Assert.False(w.Workbook.HasMyPassword)
            ' After unlocking, the label is back to its text from before the lock.
            Assert.Equal(lLockLabel, w.Ribbon.btnSecurityLockUnlock.Label)
        End Using
    End Sub

    <Fact>
    Public Sub DifferentPasswordsKeepTheDialogOpen()
        Using w As New Workbench()
            LogOn(w)
            Dim lOpenAfter As Boolean
            w.Answer("frmLockUnlock", Sub(f)
                                          Workbench.Fill(f, "txtPwd1", "one")
                                          Workbench.Fill(f, "txtPwd2", "two")
                                          Workbench.Press(f, "cmdLock")
                                          ' Visibility is read right after the press and before
                                          ' the answer closes the form; True means the press
                                          ' itself did not close the dialog.
                                          lOpenAfter = f.Visible
                                          f.Close()
                                      End Sub)
            ' The message box is dismissed by closing it, not by pressing a button; the test only
            ' needs it out of the way.
            w.Answer("MessageBoxForm", Sub(f) f.Close())
            w.Ribbon.btnSecurityLockUnlock.PerformClick()
            Assert.Empty(w.Unanswered)
            Assert.True(lOpenAfter)
            ' Neither the password nor the sheet protection may be set after the failed lock.
            Assert.False(w.Workbook.HasMyPassword)
            Assert.False(w.Sheet.ProtectContents)

            ' A sheet the user protected cancels the lock, and no lock record is written.
            w.Sheet.Protect("own")
            ' Here both passwords match, so the user's own sheet protection is what stops the
            ' lock, and a message box is expected for it.
            LockDialog(w, "secret")
            w.Answer("MessageBoxForm", Sub(f) f.Close())
            w.Ribbon.btnSecurityLockUnlock.PerformClick()
            Assert.Empty(w.Unanswered)
            Assert.False(w.Workbook.HasMyPassword)
            ' An empty user in LockInfo shows that no lock record was written.
            Assert.True(String.IsNullOrEmpty(w.Workbook.LockInfo.User))
        End Using
    End Sub

    <Fact>
    Public Sub SaveStoresTheStateAndTheReopenedFileLoadsIt()
        ' A unique name in the temp folder keeps parallel or repeated runs from opening each
        ' other's files.
        Dim lFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "belriren-" & Guid.NewGuid().ToString("N") & ".xlsm")
        Using w As New Workbench()
            LogOn(w)
            LockDialog(w, "secret")
            w.Ribbon.btnSecurityLockUnlock.PerformClick()
            ' The new workbook has no path yet, so Save asks for a file name through this handler;
            ' returning lFile answers that question without a dialog.
            w.Session.Application.SaveAsFilenameHandler = Function(aName, aFilter) lFile
            w.Session.Workbook.Save()
            Assert.True(IO.File.Exists(lFile))
        End Using
        ' The second Workbench gets a new settings folder and reset globals, so whatever it shows
        ' can only come from the saved file.
        Using w As New Workbench(lFile)
            Assert.True(w.Workbook.IsOpened)
            Assert.True(w.Workbook.HasMyPassword)
            ' The lock record, including the user, must be read back from the file.
            Assert.Equal("DEMO", w.Workbook.LockInfo.User)
            Assert.True(w.Ribbon.btnLogon.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CancelledSaveAsWritesNothing()
        Using w As New Workbench()
            Dim lAsked As String = Nothing
            ' The handler records the file filter it was offered and returns Nothing, the cancel
            ' answer.
            w.Session.Application.SaveAsFilenameHandler = Function(aName, aFilter)
                                                              lAsked = aFilter
                                                              Return Nothing
                                                          End Function
            w.Session.Workbook.Save()
            ' The filter offered for the save must mention the macro-enabled xlsm format.
            Assert.Contains("xlsm", lAsked)
            ' An empty path shows the workbook was never written to disk.
            Assert.True(String.IsNullOrEmpty(w.Session.Workbook.Path))
        End Using
    End Sub

    <Fact>
    Public Sub CloseRunsTheCloseMacroAndShutdownLogsOff()
        Using w As New Workbench()
            LogOn(w)
            ' The macro module is swapped after start-up, so the close macro is looked up in
            ' lMacros and recorded in its Ran list.
            Dim lMacros As New CustomerMacros()
            w.Session.Application.MacroModule = lMacros
            ' Close returns True when the workbook actually closed; the close macro must have run
            ' and the workbook must be both closed and disconnected.
            Assert.True(w.Session.Close())
            Assert.Contains("sap_customer_auto_close", lMacros.Ran)
            Assert.False(w.Workbook.IsOpened)
            Assert.False(w.Workbook.IsConnected)
        End Using
    End Sub

    <Fact>
    Public Sub ActivateAndDeactivateRunTheCustomerMacros()
        Using w As New Workbench()
            Dim lMacros As New CustomerMacros()
            w.Session.Application.MacroModule = lMacros
            ' Activating another workbook first makes this workbook run its deactivate macro;
            ' activating this one again then runs the activate macro.
            Dim lOther As Excel.Workbook = w.Session.Application.Workbooks.Add()
            lOther.RaiseActivate()
            w.Session.Workbook.RaiseActivate()
            ' Assert.Equal on the sequence checks both the count and the order: exactly one
            ' deactivate followed by one activate.
            Assert.Equal({"sap_customer_workbook_deactivate", "sap_customer_workbook_activate"}, lMacros.Ran)
        End Using
    End Sub

    <Fact>
    Public Sub NewSheetsGetUniqueCodeNames()
        Using w As New Workbench()
            ' Two added sheets must each get a code name that is neither empty nor shared with
            ' another sheet.
            w.Session.Workbook.Worksheets.Add()
            w.Session.Workbook.Worksheets.Add()
            Dim lCodes As List(Of String) = w.Session.Workbook.Worksheets.Cast(Of Excel.Worksheet)().Select(Function(s) s.CodeName).ToList()
            Assert.DoesNotContain("", lCodes)
            ' Comparison ignores case, so two code names differing only in case count as the same.
            Assert.Equal(lCodes.Count, lCodes.Distinct(StringComparer.OrdinalIgnoreCase).Count())
        End Using
    End Sub

    <Fact>
    Public Sub EditingALockedCellAsksFirst()
        Using w As New Workbench()
            ' The SAPLocked style marks the cell as locked; writing to it must first ask the user.
            Dim lCell As Excel.Range = w.Sheet.Range("C3")
            lCell.Style = "SAPLocked"
            ' Answering No must discard the typed value, leaving the cell empty.
            w.Answer("MessageBoxForm", Sub(f) Workbench.Press(f, "No"))
            lCell.Value = "typed"
            Assert.Null(lCell.Value)
            ' A new answer is registered for the second attempt, since the first was used up; Yes
            ' keeps the value and switches the cell to the SAPUnLocked style.
            w.Answer("MessageBoxForm", Sub(f) Workbench.Press(f, "Yes"))
            lCell.Value = "typed"
            Assert.Empty(w.Unanswered)
            Assert.Equal("typed", CStr(lCell.Value))
            Assert.Equal("SAPUnLocked", CType(lCell.Style, Excel.Style).Name)
        End Using
    End Sub

    ''' <summary>The open non-modal form of that type, after its messages ran.</summary>
    Private Shared Function OpenForm(Of T As Form)() As T
        ' Pumping first lets the non-modal form finish showing; Single then throws unless exactly
        ' one form of type T is open.
        Workbench.Pump()
        Return Application.OpenForms.OfType(Of T)().Single()
    End Function

    ''' <summary>Right-clicks aAddress and returns the visible buttons of the cell menu.</summary>
    Private Shared Function RightClick(w As Workbench, aAddress As String) As List(Of Microsoft.Office.Core.CommandBarButton)
        ' The range is selected before the event is raised, as a real right-click would do, and
        ' the menu is then read from the "Cell" command bar.
        Dim lRange As Excel.Range = w.Sheet.Range(aAddress)
        lRange.Select()
        w.Session.Workbook.RaiseBeforeRightClick(lRange)
        ' Only popups that are both visible and enabled count, and only their visible buttons are
        ' returned; buttons placed directly on the bar are not collected.
        Return w.Session.Application.CommandBars("Cell").Controls.OfType(Of Microsoft.Office.Core.CommandBarPopup)().Where(Function(p) p.Visible AndAlso p.Enabled).
            SelectMany(Function(p) p.Controls.OfType(Of Microsoft.Office.Core.CommandBarButton)()).Where(Function(b) b.Visible).ToList()
    End Function

    Private Shared Function MenuButton(aButtons As List(Of Microsoft.Office.Core.CommandBarButton), aTag As String, Optional aCaption As String = Nothing) As Microsoft.Office.Core.CommandBarButton
        ' Tags are matched by their ending; aCaption narrows the choice when several buttons share
        ' a tag ending. First throws when no button matches.
        Return aButtons.First(Function(b) b.Tag.EndsWith(aTag) AndAlso (aCaption Is Nothing OrElse b.Caption = aCaption))
    End Function

    <Fact>
    Public Sub OriginOfTheActiveMatrixIsShownAndPrinted()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' F10 is selected before the origin form opens; the print below is then checked in
            ' column G from row 10 on.
            w.Sheet.Range("F10").Select()
            w.Ribbon.btnOriginOfDataActiveMatrix.PerformClick()
            Dim lForm As Form = OpenForm(Of BelriRen.frmDoc)()
            Dim lList As ListView = Workbench.Find(Of ListView)(lForm, "lvCharID")
            ' The second column of the characteristic list must contain "000" for at least one
            ' row.
            Assert.Contains("000", lList.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text))
            Workbench.Press(lForm, "cmdPrint")
            Assert.Equal("Matrix1", CStr(w.Sheet.Range("G10").Value))
            Assert.Equal("CS", CStr(w.Sheet.Range("G11").Value))
            ' Cells G12:G30 are joined with "|" so a single Contains finds the range address in
            ' whichever of those cells it was written.
            Assert.Contains("$B$3:$B$5", String.Join("|", w.Sheet.Range("G12:G30").Cells.Cast(Of Excel.Range)().Select(Function(c) CStr(c.Value2))))
        End Using
    End Sub

    <Fact>
    Public Sub PrintOverOccupiedCellsAsksAndNoWritesNothing()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' A1 already holds the matrix, so printing there would write over occupied cells.
            w.Sheet.Range("A1").Select()
            w.Ribbon.btnOriginOfDataActiveMatrix.PerformClick()
            Dim lForm As Form = OpenForm(Of BelriRen.frmDoc)()
            ' Answering No to the overwrite question must write nothing: A1 keeps the matrix name
            ' and A2 stays empty.
            w.Answer("MessageBoxForm", Sub(f) Workbench.Press(f, "No"))
            Workbench.Press(lForm, "cmdPrint")
            Assert.Empty(w.Unanswered)
            Assert.Equal("Matrix1", CStr(w.Sheet.Range("A1").Value))
            Assert.Null(w.Sheet.Range("A2").Value)
        End Using
    End Sub

    <Fact>
    Public Sub TraceSourceExplainsADataCell()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            w.Sheet.Range("C4").Select()
            w.Ribbon.btnOriginOfDataCell.PerformClick()
            ' C4 is a data cell of the matrix; its trace must show exactly one root node.
            Dim lTree As TreeView = Workbench.Find(Of TreeView)(OpenForm(Of BelriRen.frmTraceSource)(), "trvList")
            Assert.Single(lTree.Nodes)
            Dim lLines As String = String.Join("|", lTree.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            ' The root's child lines must mention the cost centre 4712 and the account 400000 used
            ' by that cell.
            Assert.Contains("4712", lLines)
            Assert.Contains("400000", lLines)
        End Using
    End Sub

    <Fact>
    Public Sub RightClickShowsTheMatrixCommandsAndTracesTheSource()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            Dim lButtons As List(Of Microsoft.Office.Core.CommandBarButton) = RightClick(w, "B3")
            Assert.Contains(lButtons, Function(b) b.Tag.EndsWith("@ShortText"))
            ' A tag ending in "@" together with the given caption picks the trace command out of
            ' the menu for B3.
            MenuButton(lButtons, "@", BelriRen.Declaration.R3Text("CEL")).Execute()
            Dim lTree As TreeView = Workbench.Find(Of TreeView)(OpenForm(Of BelriRen.frmTraceSource)(), "trvList")
            ' The trace for B3 must name its cost centre 4711 among the top-level nodes.
            Assert.Contains("4711", String.Join("|", lTree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text)))
            ' The short-text command appears for the key cell B3 but not for F3.
            Assert.DoesNotContain(RightClick(w, "F3"), Function(b) b.Tag.EndsWith("@ShortText"))
        End Using
    End Sub

    <Fact>
    Public Sub APlainCellsMenuHasNoEmptyEntry()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' A3 lies beside the matrix's key cells; its menu must hold at least one visible
            ' button.
            Assert.NotEmpty(RightClick(w, "A3"))
            ' Every visible popup of the cell menu must hold at least one visible button, so no
            ' submenu opens empty.
            Assert.All(w.Session.Application.CommandBars("Cell").Controls.OfType(Of Microsoft.Office.Core.CommandBarPopup)().Where(Function(p) p.Visible),
                       Sub(p) Assert.Contains(p.Controls.OfType(Of Microsoft.Office.Core.CommandBarButton)(), Function(b) b.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub ShortTextWritesTextFormulasBesideTheKeys()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' The short text is run for the selected key cells B3:B5, and C3, beside the first
            ' key, must then hold a SAPCell formula.
            MenuButton(RightClick(w, "B3:B5"), "@ShortText").Execute()
            Assert.Contains("SAPCell(", CStr(w.Sheet.Range("C3").Formula))
        End Using
    End Sub

    <Fact>
    Public Sub AssignACharacteristicNamesTheRange()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            w.Sheet.Range("F3").Value = "001"
            ' The range question is answered Yes, which allows the name to be created.
            w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
            MenuButton(RightClick(w, "F3"), "@VERSION").Execute()
            ' The name is built the same way the workbook builds it, from the characteristic, the
            ' sheet code name and the matrix name, and must refer to F3.
            Dim lName As String = New BelriRen.CSapRangeName("VERSION", w.Sheet.CodeName, "Matrix1").BuildName()
            Assert.Equal("$F$3", CStr(w.Workbook.GetAppRange(lName).Address))
        End Using
    End Sub

    <Fact>
    Public Sub AssigningACharacteristicThatDependsOnAnotherAsksForItsValue()
        Using w As New Workbench()
            ' COSTCENTER depends on COAREA, so assigning it to B6 must first ask for the area
            ' value in the dependencies dialog.
            Dim lHeader As BelriRen.CMatrixHeader = w.NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "000"}, {"COAREA", "1000"}, {"KEYFIG", "AMOUNT"}, {"COSTCENTER", "4712"}, {"ACCOUNT", "430000"}})
            w.Sheet.Range("B6").Value = "4711"
            Dim lOkEnabled As Boolean
            w.Answer("frmDependencies", Sub(f)
                                            Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridDependencies")
                                            ' Making the value cell current has to put the grid
                                            ' into edit mode; otherwise EditingControl is Nothing
                                            ' and the next line fails.
                                            lGrid.CurrentCell = lGrid.Rows(0).Cells("gridcolCharValue")
                                            Dim lCombo As ComboBox = CType(lGrid.EditingControl, ComboBox)
                                            lCombo.SelectedValue = "1000"
                                            ' Setting SelectedValue in code does not raise
                                            ' SelectionChangeCommitted in WinForms, so the handler
                                            ' is raised directly, as a user's pick would raise it.
                                            Workbench.Raise(lCombo, "OnSelectionChangeCommitted")
                                            ' The OK button's state is read before pressing it; it
                                            ' must be enabled once a dependency value is chosen.
                                            lOkEnabled = Workbench.Find(Of Button)(f, "btOK").Enabled
                                            Workbench.Press(f, "btOK")
                                            f.Close()
                                        End Sub)
            w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
            MenuButton(RightClick(w, "B6"), "@COSTCENTER").Execute()
            Assert.Empty(w.Unanswered)
            Assert.True(lOkEnabled)
            Dim lCell As BelriRen.CSapCellFormula = BelriRen.CSapCellFormula.ParseFormula(CStr(w.Sheet.Range("B6").Formula))
            ' The formula written to B6 must carry the cost centre, its value and the chosen area
            ' with its characteristic.
            Assert.Equal({"COSTCENTER", "4711", "1000", "COAREA"}, {lCell.CharId, lCell.ValueId, lCell.CompoundChar, lCell.CompCharId})
            Dim lName As String = New BelriRen.CSapRangeName("COSTCENTER", w.Sheet.CodeName, lHeader.MatrixName).BuildName()
            Assert.Equal("$B$6", CStr(w.Workbook.GetAppRange(lName).Address))
        End Using
    End Sub

    ''' <summary>Chooses the job's characteristic on the wizard's first page and goes on to its values.</summary>
    Private Shared Sub ChooseCharacteristic(f As Form, aCharId As String)
        ' The combo's items are lookup entries keyed by characteristic; FindIndex yields -1 for an
        ' unknown id, which leaves nothing selected.
        Dim lChars As ComboBox = Workbench.Find(Of ComboBox)(f, "cboChar")
        lChars.SelectedIndex = lChars.Items.Cast(Of BelriRen.CLookupData(Of BelriRen.CCharacteristic, String))().ToList().FindIndex(Function(i) i.Key.CharId = aCharId)
        ' ValidateChildren runs the validation a user triggers by leaving the combo, before the
        ' wizard moves on.
        f.ValidateChildren()
        Workbench.Press(f, "cmdNext")
    End Sub

    <Fact>
    Public Sub AJobDefinedInTheManagerRunsForEachValue()
        Using w As New Workbench()
            ' F1 and C2 are the cells the matrix's VERSION and ACCOUNT formulas point to; B3:B4
            ' receive SAP cell formulas for cost centres 4711 and 4712 of area 1000.
            w.Sheet.Range("F1").Value = "000"
            w.Sheet.Range("C2").Value = "430000"
            For i As Integer = 0 To 1
                w.Sheet.Range("B" & (3 + i)).Formula = New BelriRen.CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = CStr(4711 + i), .CompoundChar = "1000", .CompCharId = "COAREA"}.BuildFormula()
            Next
            w.NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "=F1"}, {"COAREA", "1000"}, {"KEYFIG", "AMOUNT"}, {"PERIOD", "001"}, {"COSTCENTER", "=B3:B4"}, {"ACCOUNT", "=C2"}})
            ' The JobManager macro opens the manager as a non-modal form, so it is fetched with
            ' OpenForm after pumping messages.
            w.Session.RunMacro("JobManager")
            Dim lManager As Form = OpenForm(Of BelriRen.frmJobManager)()
            ' The trailing space matters: AnswerDialogs puts a space after the type name, so
            ' "frmJob " matches the job wizard but not frmJobManager.
            w.Answer("frmJob ", Sub(f)
                                    ChooseCharacteristic(f, "VERSION")
                                    Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridValues")
                                    ' Every listed value row is selected, so the job runs for all
                                    ' of them.
                                    For Each lRow As DataGridViewRow In lGrid.Rows
                                        lRow.Selected = True
                                    Next
                                    Workbench.Press(f, "cmdNext")
                                    ' VERSION comes from F1, so that cell is offered as the
                                    ' target, and printing the workbook is the operation
                                    ' preselected.
                                    Assert.Equal("$F$1", Workbench.Find(Of TextBox)(f, "inpTarget").Text)
                                    Assert.Equal(BelriRen.CJob.OperationType.PrintWorkbook, Workbench.Find(Of ComboBox)(f, "cboOperation").SelectedValue)
                                    Workbench.Press(f, "cmdNext")
                                    Workbench.Press(f, "cmdNext")
                                End Sub)
            ' cmdNew opens the wizard modally; the answer registered above works through it and
            ' finishes it.
            Workbench.Press(lManager, "cmdNew")
            Assert.Empty(w.Unanswered)
            Dim lJob As BelriRen.CJob = w.Workbook.JobCollection.Jobs.Single()
            Assert.Equal(1, Workbench.Find(Of DataGridView)(lManager, "gridJobs").Rows.Count)
            ' With all rows selected, the job holds the two listed versions, 000 and 100.
            Assert.Equal({"000", "100"}, lJob.ValueIds.OrderBy(Function(v) v))
            ' GetData calls and printed pages are counted before the run, so the run's own effect
            ' can be measured as a difference.
            Dim lReads As Integer = SAPConsBase.CSapSystem.Current.Calls.Where(Function(c) c.StartsWith("GetData")).Count()
            Dim lPrinted As Integer = w.Session.Application.PrintedPages.Count
            w.Session.RunMacro("ExecuteJob", lJob.Name)
            Assert.Equal(lReads + 2, SAPConsBase.CSapSystem.Current.Calls.Where(Function(c) c.StartsWith("GetData")).Count())
            ' Two values mean two reads and two prints of every worksheet: with one sheet that is
            ' 2 more GetData calls and 2 more pages.
            Assert.Equal(lPrinted + 2 * w.Session.Workbook.Worksheets.Count, w.Session.Application.PrintedPages.Count)
            ' The pass for 000 reads version 000, not 0: F1 shows 000 and cost centre 4711 its figure of that version.
            Assert.Contains(w.Session.Application.PrintedPages.Skip(lPrinted), Function(p) p.Contains(vbTab & "000" & Environment.NewLine) AndAlso p.Contains(vbTab & "4711" & vbTab & "12500" & vbTab))
            ' After the run F1 holds the last value; both sides go through CDbl because Excel may
            ' store "100" as a number.
            Assert.Equal(CDbl(lJob.ValueIds.Last()), CDbl(w.Sheet.Range("F1").Value))
        End Using
    End Sub

    <Fact>
    Public Sub AJobForADependentCharacteristicTakesItsValuesFromTheChosenDependency()
        Using w As New Workbench()
            ' Area 1000 gets six cost centres more, so that its nine values are listed in groups of two.
            Dim lData As XElement = XElement.Load(SAPConsBase.CSapSystem.DefaultDataSetFile)
            ' The six new values 4801 to 4806 are added to area 1000, giving it 4711, 4712, 4713
            ' and these six: nine values in all.
            lData.Elements("Char").Single(Function(c) CStr(c.Attribute("id")) = "COSTCENTER").Add(Enumerable.Range(4801, 6).Select(Function(i) New XElement("Value", New XAttribute("id", i), New XAttribute("compound", "1000"))))
            ' The file goes into the test's own BELRIREN_HOME folder, created fresh by Workbench,
            ' so other tests never see it.
            Dim lFile As String = IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), "data.xml")
            lData.Save(lFile)
            w.Session.RunMacro("Logon", "MS Access", "DEMO", "demo", lFile)
            Dim lOptions As SAPConsBase.Configuration.COptionsConfigSection = SAPConsBase.Configuration.CSettings.LoadOptionsSettings()
            ' A maximum list length of 2 is saved to the settings, so the wizard lists area 1000's
            ' nine values grouped two by two.
            lOptions.MaxListLength.Value = 2
            lOptions.CurrentConfiguration.Save(Configuration.ConfigurationSaveMode.Minimal)
            w.Sheet.Range("F1").Value = "000"
            w.Sheet.Range("C2").Value = "430000"
            ' D3:D4 give the matrix two areas, and B3:B4 one cost centre in each.
            w.Sheet.Range("D3").Value = "1000"
            w.Sheet.Range("D4").Value = "2000"
            w.Sheet.Range("B3").Formula = New BelriRen.CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = "4711", .CompoundChar = "1000", .CompCharId = "COAREA"}.BuildFormula()
            w.Sheet.Range("B4").Formula = New BelriRen.CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = "5100", .CompoundChar = "2000", .CompCharId = "COAREA"}.BuildFormula()
            w.NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "=F1"}, {"COAREA", "=D3:D4"}, {"KEYFIG", "AMOUNT"}, {"PERIOD", "001"}, {"COSTCENTER", "=B3:B4"}, {"ACCOUNT", "=C2"}})
            w.Session.RunMacro("JobManager")
            Dim lManager As Form = OpenForm(Of BelriRen.frmJobManager)()
            Dim lShown As New List(Of String)
            ' Reads the first column of the value grid as a comma-separated list, to record what
            ' the wizard shows at each step.
            Dim lRows As Func(Of Form, String) = Function(f) String.Join(",", Workbench.Find(Of DataGridView)(f, "gridValues").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
            w.Answer("frmJob ", Sub(f)
                                    ' The single cell F1 of VERSION is its target; COSTCENTER, chosen instead, has none.
                                    ChooseCharacteristic(f, "VERSION")
                                    ' Going back and choosing COSTCENTER replaces VERSION, so the
                                    ' job is left without a target cell.
                                    Workbench.Press(f, "cmdBack")
                                    ChooseCharacteristic(f, "COSTCENTER")
                                    ' The user picks an area and leaves the list, then picks another.
                                    Dim lArea As ComboBox = Workbench.Find(Of ComboBox)(f, "_cboDependency_0")
                                    For Each lAreaId As String In {"2000", "1000"}
                                        ' Each area is chosen and then left, as a user would;
                                        ' raising OnLeave is what makes the grid reload for that
                                        ' area.
                                        lArea.SelectedValue = lAreaId
                                        Workbench.Raise(lArea, "OnLeave")
                                        ' Area 2000 lists only 5100; area 1000 lists the first
                                        ' value of each group of two: 4711, 4713, 4802, 4804 and
                                        ' 4806.
                                        lShown.Add(lRows(f))
                                    Next
                                    ' The first group row opens into its two values, and both are chosen.
                                    Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridValues")
                                    lGrid.CurrentCell = lGrid.Rows(0).Cells(0)
                                    ' Clicking the first group row expands it in place: 4711 is
                                    ' followed by 4712, giving 4711,4712,4713,4802,4804,4806.
                                    PivotTests.Raise(lGrid, "OnCellClick", New DataGridViewCellEventArgs(0, 0))
                                    lShown.Add(lRows(f))
                                    lGrid.ClearSelection()
                                    ' After the expansion rows 0 and 1 hold 4711 and 4712, the two
                                    ' values the job is saved with.
                                    lGrid.Rows(0).Selected = True
                                    lGrid.Rows(1).Selected = True
                                    Workbench.Press(f, "cmdNext")
                                    Workbench.Press(f, "cmdNext")
                                    Workbench.Press(f, "cmdNext")
                                End Sub)
            Workbench.Press(lManager, "cmdNew")
            Assert.Empty(w.Unanswered)
            Assert.Equal({"5100", "4711,4713,4802,4804,4806", "4711,4712,4713,4802,4804,4806"}, lShown)
            Dim lJob As BelriRen.CJob = w.Workbook.JobCollection.Jobs.Single()
            ' COSTCENTER has no single target cell, so the saved target is an empty string.
            Assert.Equal("", lJob.Target)
            ' The dependency saved is the area last picked, 1000, not the first one, 2000.
            Assert.Equal({"COAREA 1000"}, lJob.Dependencies.Select(Function(d) d.CharId & " " & d.ValueId))
            Assert.Equal({"4711", "4712"}, lJob.ValueIds.OrderBy(Function(v) v))
            ' Editing the job lists the values of the area it was saved with.
            w.Answer("frmJob ", Sub(f)
                                    ' Editing opens the same wizard; Next moves to the values
                                    ' page, which must be listed for the area saved with the job.
                                    Workbench.Press(f, "cmdNext")
                                    lShown.Add(lRows(f))
                                    Workbench.Press(f, "cmdCancel")
                                End Sub)
            Workbench.Press(lManager, "cmdEdit")
            Assert.Empty(w.Unanswered)
            ' The list is the grouped view of area 1000 again, the same as before any group was
            ' opened.
            Assert.Equal("4711,4713,4802,4804,4806", lShown.Last())
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownJobIsReported()
        Using w As New Workbench()
            LogOn(w)
            Dim lMessage As String = Nothing
            w.Answer("MessageBoxForm", Sub(f)
                                           lMessage = BoxText(f)
                                           f.Close()
                                       End Sub)
            ' Running a job name that does not exist must show a message box that names the job.
            w.Session.RunMacro("ExecuteJob", "nojob")
            Assert.Contains("nojob", lMessage)
        End Using
    End Sub

    <Fact>
    Public Sub AnOvertypedSapCellIsRepaired()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            Dim lCell As Excel.Range = w.Sheet.Range("B4")
            ' B4 holds the SAP cell formula for 4712; typing a plain value over it must give back
            ' the same formula with only the value id changed.
            Dim lFormula As String = CStr(lCell.Formula)
            ' The cell is selected before typing, as in a user's edit.
            lCell.Select()
            lCell.Value = "4713"
            Assert.Equal(lFormula.Replace("""4712""", """4713"""), CStr(lCell.Formula))
        End Using
    End Sub

    <Fact>
    Public Sub ActivatingASheetPurgesMatricesOfDeletedSheets()
        Using w As New Workbench()
            Dim lFirst As Excel.Worksheet = w.Sheet
            Dim lSecond As Excel.Worksheet = CType(w.Session.Workbook.Worksheets.Add(), Excel.Worksheet)
            lSecond.Activate()
            w.NewCostCentreMatrix()
            ' The code name is read before the sheet is deleted, since a deleted sheet can no
            ' longer be asked for it.
            Dim lCode As String = lSecond.CodeName
            ' With alerts off, Delete does not ask for confirmation.
            w.Session.Application.DisplayAlerts = False
            lSecond.Delete()
            lFirst.Activate()
            ' Activating the remaining sheet must drop the matrices of the deleted sheet, found by
            ' its old code name.
            Assert.Empty(w.Workbook.MatrixHeaders.GetMatrixHeaders(lCode, False))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheLibraryVersion()
        Using w As New Workbench()
            Dim lText As String = Nothing
            w.Answer("frmAbout", Sub(f)
                                     lText = String.Join(" ", Workbench.Controls(Of Control)(f).Select(Function(c) c.Text))
                                     f.Close()
                                 End Sub)
            w.Ribbon.btnAbout.PerformClick()
            Assert.Empty(w.Unanswered)
            Dim lLibrary As Assembly = GetType(VisCarrSE_NET.VCTVisCarr.VersionInfo).Assembly
            Assert.Contains(lLibrary.GetCustomAttribute(Of AssemblyCopyrightAttribute)().Copyright, lText)
        End Using
    End Sub

    ''' <summary>Writes the cost centre hierarchy STD, nodes before or after their children, into B3:B7 as frmValue does and makes a matrix of it.</summary>
    Private Shared Sub NewHierarchyMatrix(w As Workbench, aNodesFirst As Boolean)
        ' Each entry is a value id and its hierarchy level; the node EUROPE is level 0 with
        ' SERVICES and 4713 below it, and 4711 and 4712 under SERVICES.
        Dim lNodes As String() = {"EUROPE 0", "SERVICES 1", "4711 2", "4712 2", "4713 1"}
        ' The same hierarchy with each node after its children, the order used when summaries are
        ' below.
        If Not aNodesFirst Then lNodes = {"4711 2", "4712 2", "SERVICES 1", "4713 1", "EUROPE 0"}
        For i As Integer = 0 To 4
            Dim lNode As String() = lNodes(i).Split(" "c)
            ' Values that are not numeric are written as hierarchy nodes; every cell belongs to
            ' hierarchy STD in area 1000.
            w.Sheet.Range("B" & (3 + i)).Formula = New BelriRen.CSapCellFormula With {.CharId = "COSTCENTER", .ValueId = lNode(0), .HierLevel = CInt(lNode(1)), .HierId = "STD", .IsNode = Not IsNumeric(lNode(0)), .CompoundChar = "1000", .CompCharId = "COAREA"}.BuildFormula()
        Next
        w.Sheet.Range("C2").Value = "400000"
        w.NewMatrix("A1", "CS", New Dictionary(Of String, String) From {{"VERSION", "000"}, {"COAREA", "1000"}, {"KEYFIG", "AMOUNT"}, {"COSTCENTER", "=B3:B7"}, {"ACCOUNT", "=C2"}})
    End Sub

    <Fact>
    Public Sub GroupAndUngroupTheHierarchyFromTheMenu()
        Using w As New Workbench()
            ' Summaries below (Excel's default): the nodes follow their children.
            NewHierarchyMatrix(w, False)
            ' Grouping turns each hierarchy level into outline level plus one: levels 2, 2, 1, 1,
            ' 0 give 3, 3, 2, 2, 1.
            MenuButton(RightClick(w, "B3:B7"), "Hierarchy@True").Execute()
            Assert.Equal({3, 3, 2, 2, 1}, Enumerable.Range(3, 5).Select(Function(r) CInt(w.Sheet.Range("B" & r).EntireRow.OutlineLevel)))
            MenuButton(RightClick(w, "B3:B7"), "Hierarchy@False").Execute()
            ' Ungrouping returns all five rows to outline level 1.
            Assert.Equal({1, 1, 1, 1, 1}, Enumerable.Range(3, 5).Select(Function(r) CInt(w.Sheet.Range("B" & r).EntireRow.OutlineLevel)))
        End Using
    End Sub

    <Fact>
    Public Sub GroupingAgainRebuildsTheLevelsWhenTheTopNodeComesFirst()
        Using w As New Workbench()
            NewHierarchyMatrix(w, True)
            ' Summaries above, as frmValue sets them for a hierarchy written with its nodes first.
            w.Sheet.Outline.SummaryRow = Excel.XlSummaryRow.xlSummaryAbove
            ' Grouping twice must rebuild the levels, not stack them: levels 0, 1, 2, 2, 1 end as
            ' 1, 2, 3, 3, 2.
            MenuButton(RightClick(w, "B3:B7"), "Hierarchy@True").Execute()
            MenuButton(RightClick(w, "B3:B7"), "Hierarchy@True").Execute()
            Assert.Equal({1, 2, 3, 3, 2}, Enumerable.Range(3, 5).Select(Function(r) CInt(w.Sheet.Range("B" & r).EntireRow.OutlineLevel)))
            MenuButton(RightClick(w, "B3:B7"), "Hierarchy@False").Execute()
            Assert.Equal({1, 1, 1, 1, 1}, Enumerable.Range(3, 5).Select(Function(r) CInt(w.Sheet.Range("B" & r).EntireRow.OutlineLevel)))
        End Using
    End Sub

    <Fact>
    Public Sub HierarchyFormulaSumsTheChildrenOfEachNode()
        Using w As New Workbench()
            NewHierarchyMatrix(w, True)
            MenuButton(RightClick(w, "B3:B7"), "Hierarchy@", BelriRen.Declaration.R3Text("M23")).Execute()
            ' EUROPE in row 3 sums its direct children only: SERVICES one row down and 4713 four
            ' rows down.
            Assert.Equal("=SUM(R[1]C,R[4]C)", CStr(w.Sheet.Range("C3").FormulaR1C1))
            ' SERVICES in row 4 sums 4711 and 4712 in the two rows below it; a leaf such as 4711
            ' in C5 gets no SUM.
            Assert.Equal("=SUM(R[1]C,R[2]C)", CStr(w.Sheet.Range("C4").FormulaR1C1))
            Assert.DoesNotContain("SUM", CStr(w.Sheet.Range("C5").Formula))
            ' A row without a hierarchy formula keeps its place: the rows below it stay children.
            w.Sheet.Range("B5").Value = "4711"
            MenuButton(RightClick(w, "B3:B7"), "Hierarchy@", BelriRen.Declaration.R3Text("M23")).Execute()
            Assert.Equal("=SUM(R[1]C,R[4]C)", CStr(w.Sheet.Range("C3").FormulaR1C1))
            ' SERVICES now sums only 4712, two rows down; EUROPE is unchanged because its children
            ' are still in rows 4 and 7.
            Assert.Equal("=SUM(R[2]C)", CStr(w.Sheet.Range("C4").FormulaR1C1))
        End Using
    End Sub

    <Fact>
    Public Sub F4FromTheMenuReplacesTheCellsValue()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ValueTests.Choose(w, {"4713"})
            MenuButton(RightClick(w, "B3"), "MatrixCell@", BelriRen.Declaration.R3Text("SNL")).Execute()
            ' The loop keeps messages running for about 300 ms, so forms and timers started by the
            ' menu command can finish before the assertions.
            For i As Integer = 1 To 30
                Workbench.Pump()
                Threading.Thread.Sleep(10)
            Next
            Assert.Empty(w.Unanswered)
            ' The value picked, 4713, must replace the value id in B3's formula.
            Assert.Equal("4713", BelriRen.CSapCellFormula.ParseFormula(CStr(w.Sheet.Range("B3").Formula)).ValueId)
        End Using
    End Sub

    <Fact>
    Public Sub F4HierarchiesOnAHierarchyNodeWritesTheChosenHierarchy()
        Using w As New Workbench()
            NewHierarchyMatrix(w, True)
            Dim lErrors As New List(Of String)
            w.Answer("frmValue", Sub(f) Workbench.Press(f, "cmdOK"))
            ' Message boxes matching this text are recorded as errors and dismissed; the test
            ' expects none of them.
            w.Answer(BelriRen.Declaration.R3Text("SAX"), Sub(f)
                                                             ' Reads Mono's private message box text directly;
                                                             ' unlike BoxText there is no fallback to the caption
                                                             ' here.
                                                             lErrors.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                                             Workbench.Press(f, "OK")
                                                         End Sub)
            w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
            ' The hierarchy command on the node cell B4 writes the chosen hierarchy downward from
            ' that cell.
            MenuButton(RightClick(w, "B4"), "MatrixCell@H").Execute()
            For i As Integer = 1 To 30
                Workbench.Pump()
                Threading.Thread.Sleep(10)
            Next
            Assert.Empty(lErrors)
            ' B4 to B6 must start with the hierarchy's nodes EUROPE and SERVICES, followed by the
            ' cost centre 4711.
            Assert.Equal({"EUROPE", "SERVICES", "4711"}, {"B4", "B5", "B6"}.Select(Function(c) BelriRen.CSapCellFormula.ParseFormula(CStr(w.Sheet.Range(c).Formula)).ValueId))
        End Using
    End Sub

    <Fact>
    Public Sub AssignGloballyNamesTheRangeForEachMatrixOfTheAspect()
        Using w As New Workbench()
            w.NewCostCentreMatrix()
            ' A second matrix of the same aspect is placed at A10, so a global assignment has two
            ' matrices to name.
            w.NewMatrix("A10", "CS", New Dictionary(Of String, String) From {{"VERSION", "100"}, {"COAREA", "1000"}, {"KEYFIG", "QUANTITY"}, {"COSTCENTER", "4711"}, {"ACCOUNT", "430000"}})
            w.Sheet.Range("F3").Value = "001"
            w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
            ' Two answers are registered, one range question for each of the two matrices.
            w.Answer("Characteristic range", Sub(f) Workbench.Press(f, "Yes"))
            ' The returned buttons are not used; the right-click only builds the cell menu for F3.
            RightClick(w, "F3")
            Dim lGlobal As String = BelriRen.Declaration.R3Text("AXL") & " (" & BelriRen.Declaration.R3Text("WKB") & ")"
            ' Single on both levels requires exactly one global popup and exactly one VERSION
            ' button inside it.
            w.Session.Application.CommandBars("Cell").Controls.OfType(Of Microsoft.Office.Core.CommandBarPopup)().Single(Function(p) p.Caption = lGlobal).
                Controls.OfType(Of Microsoft.Office.Core.CommandBarButton)().Single(Function(b) b.Tag.EndsWith("@VERSION")).Execute()
            For Each lMatrix As String In {"Matrix1", "Matrix2"}
                ' Each matrix gets its own name for VERSION, and both names must refer to F3.
                Assert.Equal("$F$3", CStr(w.Workbook.GetAppRange(New BelriRen.CSapRangeName("VERSION", w.Sheet.CodeName, lMatrix).BuildName()).Address))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StartupRunsTheWorkbooksAutoOpenMacro()
        ' The macros are passed to the constructor, so the auto-open macro runs while the workbook
        ' starts.
        Dim lMacros As New CustomerMacros()
        Using w As New Workbench(aMacros:=lMacros)
            ' The auto-open macro must be the first one recorded.
            Assert.Equal("sap_customer_auto_open", lMacros.Ran.First())
            Assert.True(w.Workbook.IsOpened)
        End Using
    End Sub

    ''' <summary>A workbook macro module with the customer's macros.</summary>
    Public Class CustomerMacros
        Inherits ExcelHost.CMacroModule
        ''' <summary>
        ''' Each macro appends its own name, so tests can check which macros ran and in what order.
        ''' </summary>
        Public ReadOnly Ran As New List(Of String)
        Public Sub sap_customer_auto_open()
            Ran.Add("sap_customer_auto_open")
        End Sub
        Public Sub sap_customer_auto_close()
            Ran.Add("sap_customer_auto_close")
        End Sub
        Public Sub sap_customer_workbook_activate()
            Ran.Add("sap_customer_workbook_activate")
        End Sub
        Public Sub sap_customer_workbook_deactivate()
            Ran.Add("sap_customer_workbook_deactivate")
        End Sub
    End Class
End Class
