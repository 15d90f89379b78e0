Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Tests in the xUnit collection Workbook never run in parallel with one another, so only one of
''' them at a time drives the shared workbook host and the settings files.
''' </summary>
<Collection("Workbook")>
Public Class SessionTests
    <Fact>
    Public Sub LogonThroughTheDialogsConnectsAndShowsTheSapRibbon()
        Using w As New Workbench()
            Assert.True(w.Ribbon.btnLogon.Enabled)
            Assert.False(w.Ribbon.grpSAP.Visible)
            ' Two frmLogonR3 answers are queued and used in turn. The first fills in a wrong
            ' password, so the logon shows the dialog again, and the second answer only types the
            ' right password. The caption check at the end therefore relies on the user typed the
            ' first time being kept.
            w.Answer("frmLogonR3", Sub(f)
                                       Workbench.Fill(f, "txtUser", "DEMO")
                                       Workbench.Fill(f, "txtPassword", "wrong")
                                       Workbench.Press(f, "btnOK")
                                   End Sub)
            w.Answer("frmLogonR3", Sub(f)
                                       Workbench.Fill(f, "txtPassword", "demo")
                                       Workbench.Press(f, "btnOK")
                                   End Sub)
            w.Answer("frmLogon", Sub(f)
                                     Workbench.Press(f, "btLogon")
                                 End Sub)
            w.Ribbon.btnLogon.PerformClick()
            ' If no answers are left, every queued answer was used, which shows that the wrong
            ' password really made the dialog appear a second time.
            Assert.Empty(w.Unanswered)
            Assert.True(w.Workbook.IsConnected)
            Assert.True(w.Ribbon.grpSAP.Visible)
            Assert.True(w.Ribbon.tabConsolidation.Visible)
            Assert.Equal("Logoff", w.Ribbon.btnLogoff.Label)
            Assert.Contains("DEMO", w.Session.Application.Caption)
        End Using
    End Sub
    <Fact>
    Public Sub LogonMacroConnectsToR3AndToAccess()
        Using w As New Workbench()
            w.Session.RunMacro("Logon", "R/3", "DEV", "", "DEMO", "demo", "EN", "", "100", "", "")
            Assert.True(w.Workbook.IsConnected)
            Assert.Contains("DEMO @ DEV", w.Session.Application.Caption)
            Dim lDataSet As String = SAPConsBase.CSapSystem.DefaultDataSetFile
            ' The Access logon passes the data set file where the R/3 call passes an empty string,
            ' and the caption then names that file after the user, as in PLANNER @ file.
            w.Session.RunMacro("Logon", "MS Access", "PLANNER", "plan2024", lDataSet, "", "", "", "", "", "")
            Assert.True(w.Workbook.IsConnected)
            Assert.Contains("PLANNER @ " & lDataSet, w.Session.Application.Caption)
            Assert.True(w.Ribbon.tabConsolidation.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub LogonFromATraceFileConnectsToTheSystemAndUserItRecords()
        Using w As New Workbench()
            ' With TraceTo(True), an R/3 trace with the extension trc is also written beside the
            ' log. The logon and the logoff fill those files and leave the workbook disconnected,
            ' ready for the logon from file.
            Dim lFile As String = w.TraceTo(True)
            w.Session.RunMacro("Logon", "R/3", "QAS", "", "PLANNER", "plan2024", "EN", "", "200", "", "")
            w.Ribbon.btnLogoff.PerformClick()
            ' The main log first, which holds no R/3 trace, then the trace beside it; the file name box is the dialog's last plain combo box.
            Dim lMessages As New List(Of String)
            ' Each pass queues one file dialog answer and one message box answer. Only one message
            ' is expected at the end, so the box answer queued on the second pass is not used once
            ' the trace opens.
            For Each lPick As String In {lFile, IO.Path.ChangeExtension(lFile, "trc")}
                w.Answer("SAPConsR3", Sub(f)
                                          Workbench.Controls(Of ComboBox)(f).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = lPick
                                          Workbench.Press(f, "Open")
                                      End Sub)
                w.Answer("MessageBoxForm", Sub(m)
                                               lMessages.Add(Workbench.MessageText(m))
                                               Workbench.Press(m, "OK")
                                           End Sub)
            Next
            ' The first press of btFileLogon picks the plain log, which is refused with a message,
            ' and the second press picks the trace. If the dialog has not ended with OK it is
            ' closed here, so the click below cannot wait for ever.
            w.Answer("frmLogon", Sub(f)
                                     Workbench.Press(f, "btFileLogon")
                                     Workbench.Press(f, "btFileLogon")
                                     If f.DialogResult <> DialogResult.OK Then f.Close()
                                 End Sub)
            w.Ribbon.btnLogon.PerformClick()
            ' The refusal joins the database error and the rejected path with a line break.
            Assert.Equal({"Could not connect to database." & Environment.NewLine & lFile & " is not a trace of SAPConsR3"}, lMessages)
            Assert.True(w.Workbook.IsConnected)
            Assert.Contains("PLANNER @ QAS", w.Session.Application.Caption)
        End Using
    End Sub

    <Fact>
    Public Sub LogonIsLeftWithoutConnectionForAnUnknownBackendOrACancelledDialog()
        Using w As New Workbench()
            ' No answer is queued yet, so this logon to an unknown backend has to return without
            ' opening any dialog.
            w.Session.RunMacro("Logon", "Oracle", "DEV", "", "DEMO", "demo", "EN", "", "100", "", "")
            Assert.False(w.Workbook.IsConnected)
            ' The wrong password brings up frmLogonR3, and Cancel there abandons the logon. The
            ' ribbon stays in its logged-off state, with Logon still enabled.
            w.Answer("frmLogonR3", Sub(f) Workbench.Press(f, "btnCancel"))
            w.Session.RunMacro("Logon", "R/3", "DEV", "", "DEMO", "wrong", "EN", "", "100", "", "")
            Assert.Empty(w.Unanswered)
            Assert.False(w.Workbook.IsConnected)
            Assert.False(w.Ribbon.grpSAP.Visible)
            Assert.True(w.Ribbon.btnLogon.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SavedConnectionsAreAddedEditedAndDeletedInTheSettings()
        Using w As New Workbench()
            Dim lDataSet As String = SAPConsBase.CSapSystem.DefaultDataSetFile
            Dim lTitles As New List(Of String())
            ' lStore reads the saved logon entries back from the settings file and records their
            ' titles, so the state after each button press can be compared with the state before
            ' it.
            Dim lStore As Action = Sub() lTitles.Add(SAPConsBase.Configuration.CSettings.LoadLogonSettingsConfig().LogonSettings.Cast(Of SAPConsBase.Configuration.CLogonConfigElement)().Select(Function(e) e.Title).ToArray())
            ' btNewAccess uses the first frmLogonAccess answer, which sets a new user and the data
            ' set file. btEdit uses the second, which changes only the user. The Yes answer closes
            ' the one message box that the sequence raises.
            w.Answer("frmLogonAccess", Sub(f)
                                           Workbench.Fill(f, "User", "DEMO")
                                           Workbench.Fill(f, "Database", lDataSet)
                                           Workbench.Press(f, "btOK")
                                       End Sub)
            w.Answer("frmLogonAccess", Sub(f)
                                           Workbench.Fill(f, "User", "PLANNER")
                                           Workbench.Press(f, "btOK")
                                       End Sub)
            w.Answer("MessageBoxForm", Sub(m) Workbench.Press(m, "Yes"))
            w.Answer("frmLogon", Sub(f)
                                     Workbench.Press(f, "btNewAccess")
                                     lStore()
                                     Workbench.Press(f, "btEdit")
                                     lStore()
                                     Workbench.Press(f, "btDelete")
                                     lStore()
                                     Workbench.Press(f, "btClose")
                                 End Sub)
            w.Ribbon.btnLogon.PerformClick()
            Assert.Empty(w.Unanswered)
            Assert.False(w.Workbook.IsConnected)
            ' The first snapshot holds the new entry beside a preset DEV entry. After the edit the
            ' title shows PLANNER in place of DEMO, and the delete leaves exactly one title fewer
            ' than the first snapshot.
            Dim lNew As String = "DEMO @ " & lDataSet
            Assert.Contains(lNew, lTitles(0))
            Assert.Contains("DEV Development", lTitles(0))
            Assert.Contains("PLANNER @ " & lDataSet, lTitles(1))
            Assert.DoesNotContain(lNew, lTitles(1))
            Assert.Equal(lTitles(0).Length - 1, lTitles(2).Length)
        End Using
    End Sub

    <Fact>
    Public Sub LogoffShowsTheDisconnectedRibbon()
        Using w As New Workbench()
            w.LogonDemo()
            w.Ribbon.btnLogoff.PerformClick()
            Assert.False(w.Workbook.IsConnected)
            Assert.False(w.Ribbon.grpSAP.Visible)
            Assert.False(w.Ribbon.tabConsolidation.Visible)
            ' Logoff disables actions that need a connection, such as creating a data matrix, and
            ' enables Logon again. The caption loses the user name.
            Assert.False(w.Ribbon.btnLogoff.Enabled)
            Assert.False(w.Ribbon.btnDataMatrixNew.Enabled)
            Assert.True(w.Ribbon.btnLogon.Enabled)
            Assert.DoesNotContain("DEMO", w.Session.Application.Caption)
        End Using
    End Sub

    <Fact>
    Public Sub LoggedOffAMacroAsksToLogOnFirst()
        Using w As New Workbench()
            Dim lMessage As String = Nothing
            w.Answer("MessageBoxForm", Sub(m)
                                           lMessage = Workbench.MessageText(m)
                                           Workbench.Press(m, "OK")
                                       End Sub)
            ' SnapshotWorkbook needs a connection. Run while logged off, it only shows a message
            ' box, whose text is captured by the answer above.
            w.Session.RunMacro("SnapshotWorkbook")
            Assert.Empty(w.Unanswered)
            Assert.Equal("Please log on first.", lMessage)
        End Using
    End Sub

    <Fact>
    Public Sub LogonListsTheCharacteristicsAddedToAMatrixInTheMessageLog()
        Using w As New Workbench()
            ' The matrix exists before the logon, so the logon checks it against the system. The
            ' log shows one node per matrix, with one child per characteristic, four here, the
            ' same count that the header holds afterwards.
            w.Workbook.MatrixHeaders.NewMatrix(BelriRen.WorksheetExtensions.GetCodeName(w.Sheet), "M1", "SA")
            w.LogonDemo()
            Dim lTree As TreeView = Workbench.Find(Of TreeView)(w.OpenForm("frmMessageLog"), "lstTxtError")
            Assert.Equal("M1", lTree.Nodes(0).Text)
            Assert.Equal(4, lTree.Nodes(0).Nodes.Count)
            Assert.Equal(4, w.Workbook.MatrixHeaders.GetMatrixHeaders(False).Single().Characteristics.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LogonToASystemWithoutTheMatrixsAspectLogsItAsDeactivated()
        Using w As New Workbench()
            w.Workbook.MatrixHeaders.NewMatrix(BelriRen.WorksheetExtensions.GetCodeName(w.Sheet), "M1", "CSX01")
            ' A copy of the default data set without aspect CSX01 is saved to the working folder,
            ' so the Access logon sees a system that lacks the matrix's aspect.
            Dim lData As XElement = XElement.Load(SAPConsBase.CSapSystem.DefaultDataSetFile)
            lData.Elements("Aspect").Single(Function(a) CStr(a.Attribute("id")) = "CSX01").Remove()
            Dim lDataSet As String = IO.Path.Combine(Environment.CurrentDirectory, "NoCSX01.xml")
            lData.Save(lDataSet)
            ' A box instead of the log is the fault; it is closed so that the test ends.
            w.Answer("MessageBoxForm", Sub(m) Workbench.Press(m, "OK"))
            w.Session.RunMacro("Logon", "MS Access", "PLANNER", "plan2024", lDataSet, "", "", "", "", "", "")
            Dim lTree As TreeView = Workbench.Find(Of TreeView)(w.OpenForm("frmMessageLog"), "lstTxtError")
            Assert.Equal("M1", lTree.Nodes(0).Text)
            Assert.Equal("The definition of the aspect could not be read; the matrix has been deactivated.", lTree.Nodes(0).Nodes(0).Text)
            ' The box answer queued above must still be waiting, which shows that the deactivation
            ' was reported in the log and no message box appeared.
            Assert.Single(w.Unanswered)
        End Using
    End Sub
End Class
