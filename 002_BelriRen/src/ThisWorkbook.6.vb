' Runs the workbook's data transfer commands: it downloads the matrices on every visible sheet,
' uploads data-entry matrices from the active sheet or from the whole workbook, and passes ribbon
' and cell requests on to m_SapHelper. Each command checks IsConnected and sets the wait cursor.
' The transfers also freeze Excel, and a Finally block restores the cursor and unfreezes Excel
' even after an exception or an early exit. Uploads first collect the qualifying headers into a
' list of CUploadMatrixInfo. They then pass that whole list, with the current index, to
' Main.UpDownloadMatrix for each entry. A CSapWorkbookException is shown with its own icon, and
' only when that icon is not None; other exceptions are logged and shown as errors.
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports SAPConsBase
Imports Excel = Microsoft.Office.Interop.Excel
Imports BelriRen.Globals

Partial Public NotInheritable Class ThisWorkbook

    ''' <summary>
    ''' Downloads every matrix on each visible sheet, or hands the whole job to the scheduler when
    ''' aUseScheduler is True; aSilent is passed on to both paths.
    ''' </summary>
    Public Sub DownloadDataWKB(Optional aSilent As Boolean = False, Optional aUseScheduler As Boolean = False)
        If IsConnected = False Then
            MessageBox.Show(R3Text("ZCL", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim startDownload As Date = DateTime.Now
        m_Log.Perf("DownloadDataWKB - BEGIN")
        AppCursor = Excel.XlMousePointer.xlWait
        ' FreezeExcel and AutoUnlock are undone by UnFreezeExcel and AutoLock in the Finally
        ' block, so every exit path, including an exception, restores them.
        Globals.ThisWorkbook.FreezeExcel(True)
        Globals.ThisWorkbook.AutoUnlock()

        Try
            ' The scheduler path skips the sheet loop, the post-processing macro and the
            ' reactivation of the starting sheet.
            If aUseScheduler = True Then
                Globals.ThisWorkbook.SheduleOperationGetWKB(aSilent)
            Else
                ' Captured before any matrix is loaded so the user's sheet can be activated again
                ' once all downloads finish.
                Dim activeSheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet

                For Each sheetInfo As Excel.Worksheet In Globals.ThisWorkbook.Worksheets
                    ' Both hidden and very hidden sheets are skipped, so only matrices on visible
                    ' sheets are downloaded.
                    If (sheetInfo.Visible = Excel.XlSheetVisibility.xlSheetHidden) Or (sheetInfo.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden) Then
                        Continue For
                    End If

                    ' Headers are looked up by the sheet's code name, one sheet at a time.
                    For Each matrixInfo As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(sheetInfo.GetCodeName, False)
                        Dim started As DateTime = DateTime.Now
                        Main.DownloadMatrix(matrixInfo, False, aSilent)
                        Dim duration As TimeSpan = DateTime.Now.Subtract(started)
                        ' Each matrix is timed on its own; the total for the whole command is
                        ' logged in the Finally block.
                        m_Log.Perf("DownloadDataWKB - " & matrixInfo.MatrixName & ", duration: " & duration.ToString)
                    Next matrixInfo
                Next sheetInfo

                ' invoke custom user's macro - if it exists.
                Try
                    ' Runs the named workbook macro after all sheets are loaded; any failure here,
                    ' including a macro that does not exist, is only logged and does not abort the
                    ' download or skip the sheet reactivation.
                    Globals.ThisWorkbook.Application.Run(MACRO_POSTPROCESS_IMPORTED_DATA_NAME)

                Catch ex As Exception
                    m_Log.Error("Exception when calling user macro 'sap_customer_postprocess_imported_data'.", ex)

                End Try

                If (activeSheet Is Nothing = False) Then
                    activeSheet.Activate()
                End If
            End If
        Catch ex As Exception
            m_Log.Error("DownloadDataWKB", ex)
            ' ex.ToString includes the exception type and stack trace, not just the message.
            MessageBox.Show(ex.ToString, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = Excel.XlMousePointer.xlDefault
            Globals.ThisWorkbook.UnFreezeExcel()
            Globals.ThisWorkbook.AutoLock()

            Dim duration As TimeSpan = DateTime.Now.Subtract(startDownload)
            ' Reads ActiveWorksheet at the end, which may differ from the sheet that was active at
            ' the start; an empty name is logged when there is none.
            m_Log.Perf("DownloadDataWKB - " & If(ActiveWorksheet Is Nothing, String.Empty, ActiveWorksheet.GetCodeName) & " - END, duration: " & duration.ToString)

        End Try
    End Sub 'DownloadDataWKB

    ''' <summary>
    ''' Uploads the data-entry matrices of the active sheet; aTest is used only in silent mode,
    ''' otherwise the upload dialog supplies the test-run and validation flags.
    ''' </summary>
    Public Sub UploadDataWks(Optional aTest As Boolean = True, Optional aSilent As Boolean = False)
        Dim uploadList As New List(Of CUploadMatrixInfo)

        If (IsConnected = False) Then
            MessageBox.Show(R3Text("ZCL", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Returns before the wait cursor and freeze are set, so no cleanup is needed on this path.
        If (ActiveWorksheet Is Nothing) Then
            ' nothing to import.
            Exit Sub
        End If

        Dim startupload As Date = DateTime.Now

        m_Log.Perf("UploadDataWks - " & ActiveWorksheet.GetCodeName & " - BEGIN")
        AppCursor = Excel.XlMousePointer.xlWait
        Globals.ThisWorkbook.FreezeExcel(True)

        Try
            Dim canValidate As Boolean
            Dim isTestrun As Boolean

            ' In silent mode canValidate keeps its default of False; only the test-run flag comes
            ' from the caller.
            If aSilent Then
                isTestrun = aTest
            Else
                Using uploadDialog = New frmUpload()
                    uploadDialog.Initialize()
                    If uploadDialog.ShowDialog() <> DialogResult.OK Then
                        ' Exit Sub inside the Try still runs the Finally block, which restores the
                        ' cursor and unfreezes Excel.
                        Exit Sub
                    End If
                    canValidate = uploadDialog.CanValidate
                    isTestrun = uploadDialog.IsTestrun

                    ' The Using block disposes the dialog after it is closed.
                    uploadDialog.Close()
                End Using 'uploadDialog
            End If

            ' collectes all the matrices  - if the import of a matrix ends, the matrix will be marked as 'downloaded'.

            For Each header As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(ActiveWorksheet.GetCodeName, False)
                ' Only headers flagged for data entry and set to insert or modify mode are queued;
                ' all others are left out of the upload.
                If Not header.IsDataEntry Then
                    Continue For
                End If

                If (header.InteractiveMode = MatrixModeType.eInsert) OrElse
                              (header.InteractiveMode = MatrixModeType.eModify) Then
                    ' Each queued matrix gets its own new CHeaderMessage.
                    uploadList.Add(New CUploadMatrixInfo(header, New CHeaderMessage))
                End If
            Next 'header

            Dim duration As TimeSpan = DateTime.Now.Subtract(startupload)
            m_Log.Perf("UploadDataWks - matrix preparation duration: " & duration.ToString)

            ' The full list and the current index are passed so UpDownloadMatrix can see the other
            ' queued matrices; a False result ends the loop, so with three queued matrices and
            ' False at index 1, the matrix at index 2 is never processed.
            For index As Integer = 0 To uploadList.Count - 1
                Dim started As Date = DateTime.Now

                'validate is handled by UploadData()
                If Main.UpDownloadMatrix(uploadList(index).MatrixHeader, True, canValidate, isTestrun, uploadList, index, False) = False Then
                    ' stop processing if a matrix is missing from the template.
                    Exit For
                End If

                duration = DateTime.Now.Subtract(started)
                m_Log.Perf("UploadDataWks - " & uploadList(index).MatrixHeader.MatrixName & ", duration: " & duration.ToString)
            Next

            ' display any messages in case warnings are present.
            Dim messageForm As frmMessageLog = CType(Globals.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmMessageLog), Nothing), frmMessageLog)
            ' The message log form comes from GetInstanceOfNonModalForm and is shown non-modally
            ' only when it holds messages.
            If messageForm.HasMessages Then
                messageForm.Show()
            End If

        Catch ex As CSapWorkbookException
            ' An icon of None means the exception is swallowed without a message box or log entry.
            If (ex.MessageIcon <> MessageBoxIcon.None) Then
                MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)
            End If

        Catch ex As Exception
            m_Log.Error("UploadDataWks", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = Excel.XlMousePointer.xlDefault
            Globals.ThisWorkbook.UnFreezeExcel()
            Dim duration As TimeSpan = DateTime.Now.Subtract(startupload)
            m_Log.Perf("UploadDataWks - " & ActiveWorksheet.GetCodeName & " - END, duration: " & duration.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as UploadDataWks, but it has no active-sheet check and calls
    ''' GetMatrixHeaders without a sheet code name, then activates the starting sheet again
    ''' afterwards.
    ''' </summary>
    Public Sub UploadDataWkb(Optional aTest As Boolean = True, Optional aSilent As Boolean = False)
        Dim uploadList As New List(Of CUploadMatrixInfo)

        If (IsConnected = False) Then
            MessageBox.Show(R3Text("ZCL", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim startupload As Date = DateTime.Now
        m_Log.Perf("UploadDataWkb - BEGIN")
        AppCursor = Excel.XlMousePointer.xlWait
        Globals.ThisWorkbook.FreezeExcel(True)

        Try
            Dim canValidate As Boolean
            Dim isTestrun As Boolean

            If aSilent Then
                isTestrun = aTest
            Else
                Using uploaddialog = New frmUpload()
                    uploaddialog.Initialize()
                    If uploaddialog.ShowDialog() <> DialogResult.OK Then
                        Exit Sub
                    End If
                    canValidate = uploaddialog.CanValidate
                    isTestrun = uploaddialog.IsTestrun

                    uploaddialog.Close()
                End Using 'uploaddialog
            End If

            ' Captured after the dialog and before any upload, so the sheet the user started on
            ' can be activated again.
            Dim activeSheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet

            ' collectes all the matrices  - if the import of a matrix ends, the matrix will be marked as 'downloaded'.
            For Each headerInfo As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
                If (headerInfo.IsDataEntry = False) Then
                    Continue For
                End If

                If (headerInfo.InteractiveMode = MatrixModeType.eInsert) OrElse
                              (headerInfo.InteractiveMode = MatrixModeType.eModify) Then

                    uploadList.Add(New CUploadMatrixInfo(headerInfo, New CHeaderMessage))
                End If
            Next 'headerInfo

            Dim duration As TimeSpan = DateTime.Now.Subtract(startupload)
            m_Log.Perf("UploadDataWkb - matrix preparation duration: " & duration.ToString)

            For index As Integer = 0 To uploadList.Count - 1
                Dim started As Date = DateTime.Now

                'validate is handled by UploadData()
                If Main.UpDownloadMatrix(uploadList(index).MatrixHeader, True, canValidate, isTestrun, uploadList, index, False) = False Then
                    ' stop processing if a matrix is missing from the template.
                    Exit For
                End If

                duration = DateTime.Now.Subtract(started)
                m_Log.Perf("UploadDataWkb - " & uploadList(index).MatrixHeader.MatrixName & ", duration: " & duration.ToString)
            Next

            ' Activated before the message log is shown, so the log appears over the original
            ' sheet.
            If (activeSheet Is Nothing = False) Then
                activeSheet.Activate()
            End If

            ' display any messages in case warnings are present.
            Dim messageForm As frmMessageLog = CType(Globals.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmMessageLog), Nothing), frmMessageLog)
            If messageForm.HasMessages Then
                messageForm.Show()
            End If

        Catch ex As CSapWorkbookException
            If (ex.MessageIcon <> MessageBoxIcon.None) Then
                MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)
            End If

        Catch ex As Exception
            m_Log.Error("UploadDataWkb", ex)
            MessageBox.Show(ex.ToString, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = Excel.XlMousePointer.xlDefault
            Globals.ThisWorkbook.UnFreezeExcel()
            Dim duration As TimeSpan = System.DateTime.Now.Subtract(startupload)
            m_Log.Perf("UploadDataWkb - END, duration: " & duration.ToString)

        End Try

    End Sub 'UploadDataWkb

    ''' <summary>
    ''' Passes the structure operation to m_SapHelper and refreshes the ribbon only when it
    ''' succeeds; Excel is not frozen here.
    ''' </summary>
    Friend Sub StructureOperation()
        If IsConnected = False Then
            MessageBox.Show(R3Text("ZCL", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.StructureOperation()
            UpdateRibbon()

        Catch ex As CSapWorkbookException
            If (ex.MessageIcon <> MessageBoxIcon.None) Then
                MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)
            End If

        Catch ex As Exception
            m_Log.Error("StructureOperation", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = Excel.XlMousePointer.xlDefault

        End Try
    End Sub 'StructureOperation

    ''' <summary>
    ''' No connection check is made, and UpdateRibbon sits in Finally so the ribbon is refreshed
    ''' even when setting the active matrix fails.
    ''' </summary>
    Friend Sub RibbonMatrixDropdownChanged(aMatrixName As String)
        AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.SetActiveMatrix(aMatrixName)

        Catch ex As CSapWorkbookException
            If (ex.MessageIcon <> MessageBoxIcon.None) Then
                MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)
            End If

        Catch ex As Exception
            m_Log.Error("RibbonMatrixDropdownChanged", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = Excel.XlMousePointer.xlDefault
            UpdateRibbon()

        End Try
    End Sub 'RibbonMatrixDropdownChanged

    ''' <summary>
    ''' Converts the loosely typed optional arguments into nullable typed values and passes them to
    ''' m_SapHelper.ModifySAPCell; returns its result, or an empty string if any step throws.
    ''' </summary>
    Public Function ModifySAPCell(Optional ByVal aTemplate As String = "", Optional ByVal aCharId As String = "", Optional ByVal aValueOrReference As Object = Nothing, Optional ByVal aIndent As Object = Nothing, Optional ByVal aIsSet As Object = Nothing, Optional ByVal aTextType As Object = Nothing, Optional ByVal aCompoundChar As String = "") As String
        Dim returnvalue As String = String.Empty

        ' Saves the caller's cursor instead of resetting to the default, so a call made while
        ' another command shows the wait cursor leaves that cursor in place.
        Dim backupCursor As Excel.XlMousePointer = AppCursor
        AppCursor = Excel.XlMousePointer.xlWait
        Try
            Dim indentNum As Integer? = Nothing
            If Not (aIndent Is Nothing) Then
                ' An omitted indent stays null, while a value CInt cannot convert throws and is
                ' reported by the catch below.
                indentNum = CInt(aIndent)
            End If

            Dim isSetValue As Boolean? = Nothing
            If Not (aIsSet Is Nothing) Then
                ' Only the exact string "1" counts as True: "1" gives True, while "0", "true" or
                ' "True" give False, and Nothing leaves the value null.
                isSetValue = (String.Compare(CStr(aIsSet), "1", StringComparison.InvariantCulture) = 0)
            End If

            Dim textTypeValue As TextType? = Nothing
            If Not (aTextType Is Nothing) Then
                ' The argument is converted to an integer first and then cast to the TextType
                ' enum.
                textTypeValue = CType(CInt(aTextType), TextType)
            End If

            returnvalue = m_SapHelper.ModifySAPCell(aTemplate, aCharId, aValueOrReference, indentNum, isSetValue, textTypeValue, aCompoundChar)

        Catch ex As Exception
            m_Log.Error("ModifySAPCell", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = backupCursor
        End Try

        Return returnvalue
    End Function 'ModifySAPCell

    ''' <summary>
    ''' Adds the ribbon icons before the ribbon texts.
    ''' </summary>
    Private Sub BuildRibbon()
        AddRibbonIcons()
        AddRibbonTexts()
    End Sub 'BuildRibbon
End Class 'ThisWorkbook
