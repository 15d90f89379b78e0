''' <summary>
''' Connects the Excel ribbon's buttons, checkbox and dropdown to workbook-level operations. Nearly
''' every handler forwards its event to a method on Globals.ThisWorkbook, passing at most fixed
''' flags, the checkbox state or the dropdown's selected Tag, and keeps no state of its own apart
''' from the logger field. Control flows one way, from ribbon event to ThisWorkbook, so a change in
''' what a button does belongs in the workbook method it calls. Several controls share one target,
''' so changing that method changes every button that reaches it. The About button is the one
''' handler that does its own work, showing a modal dialog. ComVisible(False) hides the class from
''' COM clients.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class SAPRibbon

    ''' <summary>
    ''' The logger is created once per ribbon instance from the SAPRibbon type, so entries written
    ''' through it can be told apart from those of other classes.
    ''' </summary>
    Private m_Log As SAPConsBase.Logging.ILogger = SAPConsBase.Logging.CLogManager.GetLogger(GetType(SAPRibbon))

#Region "Ribbon"

    Private Sub btnLogon_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnLogon.Click
        ' Logon receives ten arguments, all given here as empty strings, so any prompting or
        ' defaulting for them happens inside ThisWorkbook.Logon.
        Globals.ThisWorkbook.Logon("", "", "", "", "", "", "", "", "", "")
    End Sub

    Private Sub btnLogoff_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnLogoff.Click
        Globals.ThisWorkbook.Logoff()
    End Sub

    Private Sub btnDeleteMatrix_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDeleteMatrix.Click
        Globals.ThisWorkbook.MatrixDelete()
    End Sub

    Private Sub btnRestoreMatrix_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnRestoreMatrix.Click
        Globals.ThisWorkbook.MatrixRestore()
    End Sub

    Private Sub btnAspects_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnAspects.Click
        Globals.ThisWorkbook.Aspect()
    End Sub

    Private Sub chboxRefreshValuesAutomatically_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles chboxRefreshValuesAutomatically.Click
        ' Checked is read inside the Click handler, after the toggle has taken effect, so the
        ' workbook receives the checkbox's new state, not the state it had before the click.
        Globals.ThisWorkbook.RefreshValuesAutomatically(chboxRefreshValuesAutomatically.Checked)
    End Sub

    Private Sub btnDeleteStructure_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        Globals.ThisWorkbook.DeleteStructure()
    End Sub

    Private Sub btnSnapshotWorksheet_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnSnapshotWorksheet.Click
        Globals.ThisWorkbook.SnapshotWorksheet()
    End Sub

    Private Sub btnSnapshotWorkbook_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnSnapshotWorkbook.Click
        Globals.ThisWorkbook.SnapshotWorkbook()
    End Sub

    Private Sub btnDataMatrixNew_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDataMatrixNew.Click
        ' btnDataMatrixNew and btnDataMatrixNew2 both call MatrixNew, so the two buttons always do
        ' the same thing, and a change to MatrixNew affects both.
        Globals.ThisWorkbook.MatrixNew()
    End Sub

    Private Sub btnDataMatrixNew2_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDataMatrixNew2.Click
        Globals.ThisWorkbook.MatrixNew()
    End Sub

    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnSettings.Click
        Globals.ThisWorkbook.ShowOptions()
    End Sub

    Private Sub btnOriginOfDataActiveMatrix_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnOriginOfDataActiveMatrix.Click
        Globals.ThisWorkbook.ShowFrmDoc()
    End Sub

    Private Sub btnOriginOfDataCell_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnOriginOfDataCell.Click
        Globals.ThisWorkbook.ShowCellSource()
    End Sub

    Private Sub btnSecurityLockUnlock_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnSecurityLockUnlock.Click
        Globals.ThisWorkbook.LockUnlock()
    End Sub

    Private Sub btnSecurityRelease_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnSecurityRelease.Click
        Globals.ThisWorkbook.SecurityRelease()
    End Sub

    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnAbout.Click
        ' ShowDialog blocks until the user closes the form, and the Using block then disposes the
        ' form, so each click builds a fresh frmAbout and does not keep the old one.
        Using af As New frmAbout
            af.ShowDialog()
        End Using
    End Sub

    Private Sub btnJobManager_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnJobManager.Click
        Globals.ThisWorkbook.JobManager()
    End Sub

    Private Sub btnDataMatrixChange_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDataMatrixChange.Click
        ' This handler and btnDataMatrixChange2_Click both call MatrixChange with no arguments, so
        ' the workbook cannot tell which of the two buttons was pressed.
        Globals.ThisWorkbook.MatrixChange()
    End Sub

    Private Sub btnDataMatrixChange2_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDataMatrixChange2.Click
        Globals.ThisWorkbook.MatrixChange()
    End Sub

    Private Sub btnDataMatrixCheck_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDataMatrixCheck.Click
        ' Like the New and Change pairs, both Check buttons reach the same MatrixCheckData call.
        Globals.ThisWorkbook.MatrixCheckData()
    End Sub

    Private Sub btnDataMatrixCheck2_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDataMatrixCheck2.Click
        Globals.ThisWorkbook.MatrixCheckData()
    End Sub

    Private Sub btnDataMatrixBuildUp_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDataMatrixBuildUp.Click
        Globals.ThisWorkbook.MatrixBuildUp()
    End Sub

    Private Sub btnImportDataActiveMatrix_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnImportDataActiveMatrix.Click
        ' Only the active matrix is downloaded here; the worksheet and workbook variants below
        ' call separate methods that take two flags.
        Globals.ThisWorkbook.DownloadData(False)
    End Sub

    Private Sub btnWriteDataWorksheet_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnWriteDataWorksheet.Click
        ' The worksheet upload and the workbook upload pass the same flag values (True, False) and
        ' differ only in which method they call.
        Globals.ThisWorkbook.UploadDataWks(True, False)
    End Sub

    Private Sub btnWriteDataWorkbook_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnWriteDataWorkbook.Click
        Globals.ThisWorkbook.UploadDataWkb(True, False)
    End Sub

    Private Sub btnImportDataWorkbook_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnImportDataWorkbook.Click
        ' btnImportDataWorkbook and btnRefresh both pass identical arguments to DownloadDataWKB,
        ' so the two buttons behave the same.
        Globals.ThisWorkbook.DownloadDataWKB(False, False)
    End Sub

    Private Sub btnImportDataWorksheet_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnImportDataWorksheet.Click
        Globals.ThisWorkbook.DownloadDataWKS(False, False)
    End Sub

    Private Sub btnImportDataStructure_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnImportDataStructure.Click
        Globals.ThisWorkbook.ReloadObjects(False)
    End Sub

    ''' <summary>
    ''' This handler is bound to btnImportDataSelectedRange by its Handles clause, and that binding
    ''' decides which button fires it, whatever the method's name says.
    ''' </summary>
    Private Sub btnImportDataSelectedOrder_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnImportDataSelectedRange.Click
        Globals.ThisWorkbook.DownloadActiveMatrixSelection()
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnRefresh.Click
        Globals.ThisWorkbook.DownloadDataWKB(False, False)
    End Sub

    Private Sub ddActiveMatrix_SelectionChanged(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ddActiveMatrix.SelectionChanged
        ' The sender is cast with CType, so any sender other than a RibbonDropDown would throw;
        ' here only ddActiveMatrix raises the event. SelectedItem.Tag is passed through CStr, so
        ' whatever Tag each item holds is the key the workbook receives.
        Globals.ThisWorkbook.RibbonMatrixDropdownChanged(CStr(CType(sender, Microsoft.Office.Tools.Ribbon.RibbonDropDown).SelectedItem.Tag))
    End Sub

    Private Sub btnNewPivot_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnNewPivot.Click
        ' Creating a pivot has its own method, while change, refresh and delete go through
        ' ProcessPivotAction.
        Globals.ThisWorkbook.PivotNew()
    End Sub

    Private Sub btnChangePivot_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnChangePivot.Click
        ' ProcessPivotAction takes a PivotAction value, so one workbook method serves the change,
        ' refresh and delete buttons, and the enum member passed is the only thing that differs
        ' between them.
        Globals.ThisWorkbook.ProcessPivotAction(PivotAction.Change)
    End Sub

    Private Sub btnRefreshPivot_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnRefreshPivot.Click
        Globals.ThisWorkbook.ProcessPivotAction(PivotAction.Refresh)
    End Sub

    Private Sub btnDeletePivot_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnDeletePivot.Click
        Globals.ThisWorkbook.ProcessPivotAction(PivotAction.Delete)
    End Sub

    Private Sub btnStructures_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnStructures.Click
        ' StructureOperation takes no arguments, so any choice between structure operations is
        ' made inside ThisWorkbook.
        Globals.ThisWorkbook.StructureOperation()
    End Sub

#End Region

End Class
