Imports System.Windows.Forms
Imports SAPConsBase.Configuration
Imports Xunit

<Collection("Workbook")>
Public Class SettingsTests
    <Fact>
    Public Sub AspectDialogGroupsAspectsStoresTheChoiceAndTheRibbonFollowsIt()
        Using w As New Workbench()
            w.LogonDemo()
            w.Ribbon.btnAspects.PerformClick()
            ' frmAspect is non-modal, so after the click it is taken from the open forms instead
            ' of being answered in advance.
            Dim f As Form = w.OpenForm("frmAspect")
            Dim lTree As TreeView = Workbench.Find(Of TreeView)(f, "lvAspects")
            ' Aspect nodes are keyed with an @ prefix and grouped under nodes such as @CSX, which
            ' holds only @CSX01. With a group selected, OK stays disabled until a single aspect is
            ' chosen.
            Dim lGroup As TreeNode = lTree.Nodes("@CSX")
            Assert.Equal("@CSX01", lGroup.Nodes.Cast(Of TreeNode)().Single().Name)
            lTree.SelectedNode = lGroup
            Assert.False(Workbench.Find(Of Button)(f, "cmdOK").Enabled)
            lTree.SelectedNode = lGroup.Nodes(0)
            Workbench.Press(f, "cmdOK")
            ' The choice is stored in the custom document property SAPAspectId without the @
            ' prefix of the node name.
            Assert.Equal("CSX01", w.Session.Workbook.CustomDocumentProperties("SAPAspectId").Value)
            Assert.False(w.Ribbon.mnuPivotTables.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndTheF4KeyMoves()
        Using w As New Workbench()
            w.LogonDemo()
            ' Ctrl+h is the F4 key before the options are changed.
            Assert.Equal("SAPF4HelpHotKey", w.Session.Application.OnKeyMacro("^{h}"))
            ' The workbook has no aspect yet, so the settings button first asks for one through
            ' frmAspect. The other settings tests set AspectId directly and queue no such answer.
            w.Answer("frmAspect", Sub(a)
                                      Dim lTree As TreeView = Workbench.Find(Of TreeView)(a, "lvAspects")
                                      lTree.SelectedNode = lTree.Nodes("@CS")
                                      Workbench.Press(a, "cmdOK")
                                  End Sub)
            w.Ribbon.btnSettings.PerformClick()
            Dim f As Form = w.OpenForm("frmOptions")
            Assert.Empty(w.Unanswered)
            ' Zoom, indent and F4 key are checked after OK in three different settings sections:
            ' FontZoom in the options, IndentBy in the hierarchy node colours, and the key on the
            ' workbook.
            Workbench.Find(Of NumericUpDown)(f, "inpZoom").Value = 120
            Workbench.Find(Of NumericUpDown)(f, "inpIndent").Value = 5
            Workbench.Fill(f, "inpF4", "j")
            Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridGlobalParameters")
            ' For aspect CS on DEV the grid lists six global parameter rows.
            Assert.Equal(6, lGrid.Rows.Count)
            Workbench.Press(f, "cmdOK")
            Assert.Equal(120, CInt(CSettings.LoadOptionsSettings().FontZoom.Value))
            Assert.Equal(5, CInt(CSettings.LoadHierNodeColorsSettings().IndentBy.Value))
            Assert.Equal("j", w.Workbook.F4Key)
            ' Moving the F4 key to j binds SAPF4HelpHotKey to Ctrl+j and removes the Ctrl+h
            ' binding, so OnKeyMacro returns Nothing for the old key.
            Assert.Equal("SAPF4HelpHotKey", w.Session.Application.OnKeyMacro("^{j}"))
            Assert.Null(w.Session.Application.OnKeyMacro("^{h}"))
            ' OK stores a global parameters entry for aspect CS on DEV even though no value was
            ' picked in the grid.
            Assert.NotNull(CSettings.LoadGlobalParametersSettings("DEV").GetAspect("CS", "DEV"))
        End Using
    End Sub

    <Fact>
    Public Sub GlobalParameterPickedInTheGridIsSaved()
        Using w As New Workbench()
            w.LogonDemo()
            w.Workbook.AspectId = "CS"
            w.Ribbon.btnSettings.PerformClick()
            Dim f As Form = w.OpenForm("frmOptions")
            Dim lGrid As DataGridView = Workbench.Find(Of DataGridView)(f, "gridGlobalParameters")
            Workbench.ShowTabOf(lGrid)
            Assert.Equal("Version", lGrid.Rows(0).Cells("ColumnCharDesc").FormattedValue)
            ' BeginEdit on the value cell creates a ComboBox editing control. Its item at index 1
            ' is shown as id and text joined by a dash, here 000 - Actual.
            lGrid.CurrentCell = lGrid.Rows(0).Cells("ColumnValueId")
            lGrid.BeginEdit(False)
            Dim lCombo As ComboBox = CType(lGrid.EditingControl, ComboBox)
            Assert.Equal("000 - Actual", lCombo.GetItemText(lCombo.Items(1)))
            lCombo.SelectedIndex = 1
            ' SelectionChangeCommitted is raised only by user actions, not by setting
            ' SelectedIndex, so the protected handler is invoked. Only then does the grid take the
            ' value and fill in the description cell.
            Workbench.Raise(lCombo, "OnSelectionChangeCommitted")
            Assert.Equal("Actual", lGrid.Rows(0).Cells("ColumnValueDesc").FormattedValue)
            Workbench.Press(f, "cmdOK")
            ' The saved characteristic keeps the id and the description apart: 000 and Actual.
            Dim lSaved = CSettings.LoadGlobalParametersSettings("DEV").GetAspect("CS", "DEV").GetCharacteristic("VERSION")
            Assert.Equal("000", lSaved.ValueId)
            Assert.Equal("Actual", lSaved.ValueDesc)
        End Using
    End Sub

    <Fact>
    Public Sub StyleButtonRecoloursTheWorkbookStyle()
        Using w As New Workbench()
            w.LogonDemo()
            w.Workbook.AspectId = "CS"
            w.Ribbon.btnSettings.PerformClick()
            Dim f As Form = w.OpenForm("frmOptions")
            Dim lBefore As Object = w.Workbook.GetStyle(BelriRen.ThisWorkbook.CellStyle.SAPOutput).Interior.Color
            Dim lPicked As Drawing.Color
            ' cmdStyle2 opens a colour dialog. It is answered by clicking the first palette cell
            ' whose colour differs from the current style colour, so the check that the colour
            ' changed cannot pass by chance.
            w.Answer("DialogForm", Sub(d)
                                       ' The first base colour that differs from the style's (a Mono colour cell keeps it in InternalColor).
                                       Dim lColor As Func(Of Control, Drawing.Color) = Function(c) CType(c.GetType().GetProperty("InternalColor").GetValue(c), Drawing.Color)
                                       ' Excel keeps colours as OLE integers, so each palette
                                       ' colour is converted with ColorTranslator.ToOle before it
                                       ' is compared with the style's current colour.
                                       Dim lCell As Control = Workbench.Controls(Of Control)(d).First(Function(c) c.GetType().Name = "SmallColorControl" AndAlso Drawing.ColorTranslator.ToOle(lColor(c)) <> CInt(lBefore))
                                       lPicked = lColor(lCell)
                                       Workbench.Raise(lCell, "OnClick")
                                       Workbench.Press(d, "OK")
                                   End Sub)
            ' cmdStyle2 sits on a tab page, which is selected before the button is pressed.
            Workbench.ShowTabOf(Workbench.Find(Of Button)(f, "cmdStyle2"))
            Workbench.Press(f, "cmdStyle2")
            Assert.Empty(w.Unanswered)
            Dim lAfter As Object = w.Workbook.GetStyle(BelriRen.ThisWorkbook.CellStyle.SAPOutput).Interior.Color
            Assert.NotEqual(lBefore, lAfter)
            Assert.Equal(Drawing.ColorTranslator.ToOle(lPicked), CInt(lAfter))
        End Using
    End Sub

    <Fact>
    Public Sub RefreshCheckBoxSetsTheWorkbookProperty()
        Using w As New Workbench()
            w.LogonDemo()
            Dim lBefore As Boolean = w.Workbook.CanRefreshDataAutomatically
            ' The test starts from whatever the current value is. The click must flip both the
            ' workbook flag and the custom property SAPCanRefreshDataAutomatically.
            w.Ribbon.chboxRefreshValuesAutomatically.PerformClick()
            Assert.Equal(Not lBefore, w.Workbook.CanRefreshDataAutomatically)
            Assert.Equal(Not lBefore, CBool(w.Session.Workbook.CustomDocumentProperties("SAPCanRefreshDataAutomatically").Value))
        End Using
    End Sub

    <Fact>
    Public Sub ActiveMatrixDropDownListsTheSheetsMatricesAndSetsTheActiveOne()
        Using w As New Workbench()
            w.LogonDemo()
            Dim lCode As String = BelriRen.WorksheetExtensions.GetCodeName(w.Sheet)
            w.Workbook.MatrixHeaders.NewMatrix(lCode, "M1", "CS")
            w.Workbook.MatrixHeaders.NewMatrix(lCode, "M2", "SA")
            ' M1 is made active and the ribbon is refreshed. The drop-down then lists both
            ' matrices of the sheet, in the order they were created, with each name in the item's
            ' Tag.
            w.Workbook.ActiveMatrixes.SetActiveMatrixName(lCode, "M1")
            w.Workbook.UpdateRibbon()
            Dim lDrop = w.Ribbon.ddActiveMatrix
            Assert.Equal({"M1", "M2"}, lDrop.Items.Select(Function(i) CStr(i.Tag)))
            ' Choosing the second item makes M2, of aspect SA, the sheet's active matrix, and the
            ' write data menu is then disabled.
            lDrop.PerformSelect(lDrop.Items(1))
            Assert.Equal("M2", w.Workbook.GetActiveMatrixHeader(lCode).MatrixName)
            Assert.False(w.Ribbon.mnuWriteData.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DebugOptionsTraceToTheChosenFileAtTheChosenLevel()
        Using w As New Workbench()
            ' TraceTo queues its frmDebug answer and runs ShowDebugOption, so an empty Unanswered
            ' shows that the dialog was shown and confirmed. The logon afterwards must write its
            ' entry into that file.
            Dim lFile As String = w.TraceTo(False)
            Assert.Empty(w.Unanswered)
            w.LogonDemo()
            Assert.Contains("Logon, workbook=", IO.File.ReadAllText(lFile))
        End Using
    End Sub

    <Fact>
    Public Sub DebugOptionsRefuseTracingWithoutAFile()
        Using w As New Workbench()
            Dim lMessage As String = Nothing
            Dim lStaysOpen As Boolean
            ' The message box answer is queued inside the frmDebug answer, just before OK, so it
            ' can only match the box raised by that press. The form is still visible afterwards,
            ' which shows OK was refused, and Cancel then closes it.
            w.Answer("frmDebug", Sub(f)
                                     Workbench.Find(Of CheckBox)(f, "chboxTrace").Checked = True
                                     w.Answer("MessageBoxForm", Sub(m)
                                                                    lMessage = Workbench.MessageText(m)
                                                                    Workbench.Press(m, "OK")
                                                                End Sub)
                                     Workbench.Press(f, "btnOk")
                                     lStaysOpen = f.Visible
                                     Workbench.Press(f, "btnCancel")
                                 End Sub)
            w.Session.RunMacro("ShowDebugOption")
            Assert.Empty(w.Unanswered)
            Assert.Equal("Select the log file.", lMessage)
            Assert.True(lStaysOpen)
            ' After Cancel the root logger level is still Off, so tracing was not switched on.
            Assert.Equal(SAPConsBase.Logging.Core.CLevel.Off, CSettings.LoadLoggerConfig().RootLogger.Level.Value)
        End Using
    End Sub

    <Fact>
    Public Sub DebugOptionsOpenWithEveryControlOnTheScreen()
        Using w As New Workbench()
            Dim lOnScreen As Boolean
            w.Answer("frmDebug", Sub(f)
                                     ' The client rectangle of each control, in screen
                                     ' coordinates, has to lie inside the working area of the
                                     ' screen that shows the form.
                                     lOnScreen = Workbench.Controls(Of Control)(f).All(Function(c) Screen.FromControl(f).WorkingArea.Contains(c.RectangleToScreen(c.ClientRectangle)))
                                     Workbench.Press(f, "btnCancel")
                                 End Sub)
            w.Session.RunMacro("ShowDebugOption")
            Assert.True(lOnScreen)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramVersion()
        Using w As New Workbench()
            Dim lVersion As String = Nothing
            w.Answer("frmAbout", Sub(f)
                                     lVersion = Workbench.Find(Of Label)(f, "lblVersion").Text
                                     Workbench.Press(f, "cmdOK")
                                 End Sub)
            w.Ribbon.btnAbout.PerformClick()
            Assert.Empty(w.Unanswered)
            ' The label starts with Version followed by the product version that the program
            ' reports.
            Assert.StartsWith("Version " & VisCarrSE_NET.VCTVisCarr.VersionInfo.product.ProductVersion, lVersion)
        End Using
    End Sub
End Class

Partial Public Class Workbench
    ''' <summary>Logs on to DEV as DEMO through the macro Logon, as a workbook macro does.</summary>
    Public Sub LogonDemo()
        Session.RunMacro("Logon", "R/3", "DEV", "", "DEMO", "demo", "EN", "", "100", "", "")
    End Sub

    ''' <summary>Turns tracing on at level Info into trace.log of the settings folder through frmDebug (ShowDebugOption); returns the file.</summary>
    Public Function TraceTo(aTraceR3 As Boolean) As String
        ' The file lies in the folder named by BELRIREN_HOME. If that variable is unset,
        ' Path.Combine gets Nothing and throws.
        Dim lFile As String = IO.Path.Combine(Environment.GetEnvironmentVariable("BELRIREN_HOME"), "trace.log")
        ' The answer is queued before ShowDebugOption runs, because the dialog is modal and blocks
        ' that call until it is answered.
        Answer("frmDebug", Sub(f)
                               Find(Of CheckBox)(f, "chboxTrace").Checked = True
                               Fill(f, "edTraceFile", lFile)
                               Find(Of ComboBox)(f, "cboxTraceLevel").SelectedIndex = 3
                               ' aTraceR3 decides whether the R/3 trace is also written beside the
                               ' log.
                               Find(Of CheckBox)(f, "chboxTraceR3").Checked = aTraceR3
                               Press(f, "btnOk")
                           End Sub)
        Session.RunMacro("ShowDebugOption")
        Return lFile
    End Function

    ''' <summary>The open (non-modal) form of the type named, after the pending messages ran.</summary>
    Public Function OpenForm(aTypeName As String) As Form
        ' Pump comes first, so that a form shown by the last click has been created and is listed
        ' in Application.OpenForms. First throws if no form of that type is open.
        Pump()
        Return Application.OpenForms.Cast(Of Form)().First(Function(f) f.GetType().Name = aTypeName)
    End Function

    ''' <summary>Raises a control's protected event method (On...) as the user's click or choice does.</summary>
    Public Shared Sub Raise(aControl As Control, aMethod As String)
        ' Only an overload that takes a single EventArgs matches. For a wrong name GetMethod
        ' returns Nothing, and Invoke then fails.
        aControl.GetType().GetMethod(aMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(aControl, {EventArgs.Empty})
    End Sub

    ''' <summary>Selects the tab page that holds a control, as the user does to reach it.</summary>
    Public Shared Sub ShowTabOf(aControl As Control)
        Dim lPage As Control = aControl
        ' Walks up the parents to the nearest TabPage. A control on no tab page reaches a Nothing
        ' parent, and the next step throws.
        Do Until TypeOf lPage Is TabPage
            lPage = lPage.Parent
        Loop
        CType(lPage.Parent, TabControl).SelectedTab = CType(lPage, TabPage)
        ' Pump lets the tab switch lay out the page before its controls are used.
        Pump()
    End Sub

    ''' <summary>The text of a message box (a Mono MessageBoxForm keeps it in a private field).</summary>
    Public Shared Function MessageText(aBox As Form) As String
        ' Works only on forms that declare this field; for other forms GetField returns Nothing
        ' and the call fails.
        Return CStr(aBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(aBox))
    End Function
End Class
