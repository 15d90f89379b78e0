' Turns each ribbon control event into one call on Globals.ThisWorkbook, so the ribbon holds no
' SAP, matrix or pivot logic of its own, and any change in behaviour belongs in the workbook
' class. Control flows one way: Office raises the event, the handler bound to it by its Handles
' clause runs, and the workbook method does the work, including any prompts or error handling.
' Several controls share one target, such as the paired New, Change and Check buttons and the
' refresh button, so changing a shared workbook method changes every button that calls it. The
' handlers share no state; only the drop-down and the check box pass a value along.
Imports Microsoft.Office.Tools.Ribbon
Imports SAPConsBase.Logging

Public Class SAPRibbon
    ' references
    Private m_Log As ILogger = CLogManager.GetLogger(GetType(SAPRibbon))

    ' event handlers
    Private Sub btnLogon_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnLogon.Click

        ' Logon is called with ten empty string arguments, so the ribbon supplies no connection
        ' details and what is used for them is decided inside ThisWorkbook.
        Globals.ThisWorkbook.Logon("", "", "", "", "", "", "", "", "", "")

    End Sub

    Private Sub btnLogoff_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnLogoff.Click

        Globals.ThisWorkbook.Logoff()

    End Sub

    Private Sub btnDeleteMatrix_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDeleteMatrix.Click
        Globals.ThisWorkbook.MatrixDelete()
    End Sub

    Private Sub btnRestoreMatrix_Click(sender As Object, e As RibbonControlEventArgs) Handles btnRestoreMatrix.Click
        Globals.ThisWorkbook.MatrixRestore()
    End Sub

    Private Sub btnAspects_Click(sender As Object, e As RibbonControlEventArgs) Handles btnAspects.Click
        Globals.ThisWorkbook.Aspect()
    End Sub

    Private Sub chboxRefreshValuesAutomatically_Click(sender As Object, e As RibbonControlEventArgs) Handles chboxRefreshValuesAutomatically.Click
        ' Checked is read inside the click, so the workbook receives the state the user has just
        ' set, and the ribbon keeps no copy of the setting itself.
        Globals.ThisWorkbook.RefreshValuesAutomatically(chboxRefreshValuesAutomatically.Checked)
    End Sub

    Private Sub btnDeleteStructure_Click(sender As Object, e As RibbonControlEventArgs)
        Globals.ThisWorkbook.DeleteStructure()
    End Sub

    Private Sub btnSnapshotWorksheet_Click(sender As Object, e As RibbonControlEventArgs) Handles btnSnapshotWorksheet.Click
        Globals.ThisWorkbook.SnapshotWorksheet()
    End Sub

    Private Sub btnSnapshotWorkbook_Click(sender As Object, e As RibbonControlEventArgs) Handles btnSnapshotWorkbook.Click
        Globals.ThisWorkbook.SnapshotWorkbook()
    End Sub

    Private Sub btnDataMatrixNew_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDataMatrixNew.Click
        Globals.ThisWorkbook.MatrixNew()
    End Sub

    ''' <summary>
    ''' This is a second button for the same action as btnDataMatrixNew; both must keep calling
    ''' MatrixNew so that they behave alike, and the Change2 and Check2 pairs below follow the same
    ''' pattern.
    ''' </summary>
    Private Sub btnDataMatrixNew2_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDataMatrixNew2.Click
        Globals.ThisWorkbook.MatrixNew()
    End Sub

    Private Sub btnSettings_Click(sender As Object, e As RibbonControlEventArgs) Handles btnSettings.Click
        Globals.ThisWorkbook.ShowOptions()
    End Sub

    Private Sub btnOriginOfDataActiveMatrix_Click(sender As Object, e As RibbonControlEventArgs) Handles btnOriginOfDataActiveMatrix.Click
        Globals.ThisWorkbook.ShowFrmDoc()
    End Sub

    Private Sub btnOriginOfDataCell_Click(sender As Object, e As RibbonControlEventArgs) Handles btnOriginOfDataCell.Click
        Globals.ThisWorkbook.ShowCellSource()
    End Sub

    Private Sub btnSecurityLockUnlock_Click(sender As Object, e As RibbonControlEventArgs) Handles btnSecurityLockUnlock.Click
        Globals.ThisWorkbook.LockUnlock()
    End Sub

    Private Sub btnSecurityRelease_Click(sender As Object, e As RibbonControlEventArgs) Handles btnSecurityRelease.Click
        Globals.ThisWorkbook.SecurityRelease()
    End Sub

    Private Sub btnAbout_Click(sender As Object, e As RibbonControlEventArgs) Handles btnAbout.Click
        ' The Using block disposes the About form as soon as ShowDialog returns, because a form
        ' shown modally is only hidden, not disposed, when the user closes it.
        Using afrmAbout As frmAbout = New frmAbout
            afrmAbout.ShowDialog()
        End Using
    End Sub

    Private Sub btnJobManager_Click(sender As Object, e As RibbonControlEventArgs) Handles btnJobManager.Click
        Globals.ThisWorkbook.JobManager()
    End Sub

    Private Sub btnDataMatrixChange_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDataMatrixChange.Click
        Globals.ThisWorkbook.MatrixChange()
    End Sub

    Private Sub btnDataMatrixChange2_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDataMatrixChange2.Click
        Globals.ThisWorkbook.MatrixChange()
    End Sub

    Private Sub btnDataMatrixCheck_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDataMatrixCheck.Click
        Globals.ThisWorkbook.MatrixCheckData()
    End Sub

    Private Sub btnDataMatrixCheck2_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDataMatrixCheck2.Click
        Globals.ThisWorkbook.MatrixCheckData()
    End Sub

    Private Sub btnDataMatrixBuildUp_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDataMatrixBuildUp.Click
        Globals.ThisWorkbook.MatrixBuildUp()
    End Sub

    Private Sub btnImportDataActiveMatrix_Click(sender As Object, e As RibbonControlEventArgs) Handles btnImportDataActiveMatrix.Click
        Globals.ThisWorkbook.DownloadData()
    End Sub

    Private Sub btnWriteDataWorksheet_Click(sender As Object, e As RibbonControlEventArgs) Handles btnWriteDataWorksheet.Click
        Globals.ThisWorkbook.UploadDataWks()
    End Sub

    Private Sub btnWriteDataWorkbook_Click(sender As Object, e As RibbonControlEventArgs) Handles btnWriteDataWorkbook.Click
        Globals.ThisWorkbook.UploadDataWkb()
    End Sub

    Private Sub btnImportDataWorkbook_Click(sender As Object, e As RibbonControlEventArgs) Handles btnImportDataWorkbook.Click
        Globals.ThisWorkbook.DownloadDataWKB()
    End Sub

    Private Sub btnImportDataWorksheet_Click(sender As Object, e As RibbonControlEventArgs) Handles btnImportDataWorksheet.Click
        Globals.ThisWorkbook.DownloadDataWKS()
    End Sub
    Private Sub btnImportDataStructure_Click(sender As Object, e As RibbonControlEventArgs) Handles btnImportDataStructure.Click
        ' A fixed False is passed, so this button reaches only one of the two modes that
        ' ReloadObjects' Boolean selects.
        Globals.ThisWorkbook.ReloadObjects(False)
    End Sub

    ''' <summary>
    ''' The Handles clause decides which control this serves, not the method name: it runs for
    ''' btnImportDataSelectedRange.
    ''' </summary>
    Private Sub btnImportDataSelectedOrder_Click(sender As Object, e As RibbonControlEventArgs) Handles btnImportDataSelectedRange.Click
        Globals.ThisWorkbook.DownloadActiveMatrixSelection()
    End Sub
    ''' <summary>
    ''' Refresh runs the same whole-workbook download as btnImportDataWorkbook, so both buttons
    ''' change together if DownloadDataWKB changes.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As RibbonControlEventArgs) Handles btnRefresh.Click
        Globals.ThisWorkbook.DownloadDataWKB()
    End Sub

    Private Sub ddActiveMatrix_SelectionChanged(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ddActiveMatrix.SelectionChanged

        Dim strTag As String

        ' The sender is cast to RibbonDropDown, and the selected item's Tag, rather than its
        ' label, is handed on. Every item placed in ddActiveMatrix therefore needs a Tag the
        ' workbook can map back to a matrix. The cast throws if this handler is ever attached to a
        ' control of another type.
        strTag = CStr(CType(sender, Microsoft.Office.Tools.Ribbon.RibbonDropDown).SelectedItem.Tag)

        Globals.ThisWorkbook.RibbonMatrixDropdownChanged(strTag)

    End Sub


    ''' <summary>
    ''' The four pivot buttons map one to one onto PivotNew, PivotChange, PivotRefresh and
    ''' PivotDelete. Nothing here enables or disables them according to whether a pivot exists, so
    ''' each workbook method must cope with being called when there is nothing to act on.
    ''' </summary>
    Private Sub btnNewPivot_Click(sender As Object, e As RibbonControlEventArgs) Handles btnNewPivot.Click
        Globals.ThisWorkbook.PivotNew()
    End Sub

    Private Sub btnChangePivot_Click(sender As Object, e As RibbonControlEventArgs) Handles btnChangePivot.Click
        Globals.ThisWorkbook.PivotChange()
    End Sub


    Private Sub btnRefreshPivot_Click(sender As Object, e As RibbonControlEventArgs) Handles btnRefreshPivot.Click
        Globals.ThisWorkbook.PivotRefresh()
    End Sub

    Private Sub btnDeletePivot_Click(sender As Object, e As RibbonControlEventArgs) Handles btnDeletePivot.Click
        Globals.ThisWorkbook.PivotDelete()
    End Sub

    Private Sub btnStructures_Click(sender As Object, e As RibbonControlEventArgs) Handles btnStructures.Click
        Globals.ThisWorkbook.StructureOperation()
    End Sub

End Class
