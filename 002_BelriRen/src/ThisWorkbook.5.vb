' Command handlers on the workbook class that run SAP-backed actions for the active worksheet and
' report any failure to the user. Each handler first checks IsConnected and, if there is no
' connection, shows the "ZCL" text and returns. Otherwise it hands the work to m_SapHelper or
' DownloadMatrix inside a Try block. A CSapWorkbookException is shown only when it carries an
' icon, and any other exception is logged through m_Log and shown as an error. The download
' handlers also set the wait cursor and call FreezeExcel before the work, undo both in Finally,
' and run the user post-processing macro after a successful download.
Imports System.Drawing.Design
Imports SAPConsBase.Configuration.DebugAssert
Imports System.Reflection
Imports BelriRen.Main

Partial Public NotInheritable Class ThisWorkbook

    ''' <summary>
    ''' A CSapWorkbookException whose MessageIcon equals Nothing (the enum default) is swallowed
    ''' without any message or log entry, so the helper can abort quietly by throwing one.
    ''' </summary>
    Friend Sub ShowCellSource()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Try
            m_SapHelper.TraceSource()
        Catch ex As CSapWorkbookException
            If ex.MessageIcon <> Nothing Then
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
            End If
        Catch ex As Exception
            m_Log.Error("ShowCellSource", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' The disconnected early return happens before the Try, so UpdateRibbon is skipped in that
    ''' case. Once the Try is entered, the ribbon is refreshed whether the lock toggle succeeds or
    ''' throws.
    ''' </summary>
    Friend Sub LockUnlock()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Try
            m_SapHelper.LockUnlock()
        Catch ex As Exception
            m_Log.Error("LockUnlock", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            UpdateRibbon()
        End Try
    End Sub

    Friend Sub SecurityRelease()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The wait cursor is set only after the connection check, so the early return never leaves
        ' it stuck. Finally restores the default cursor on every path past this point.
        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.ShowRelease()
        Catch ex As Exception
            m_Log.Error("SecurityRelease", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    Public Sub JobManager()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Try
            ' The job manager is scoped to the matrix header that GetActiveMatrixHeader returns
            ' for the active sheet's code name.
            m_SapHelper.JobManager(GetActiveMatrixHeader(ActiveWorksheet.GetCodeName))
        Catch ex As Exception
            m_Log.Error("JobManager", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The job id is passed through unchanged; no validation happens here. Quiet
    ''' CSapWorkbookException handling matches ShowCellSource.
    ''' </summary>
    Public Sub ExecuteJob(ByVal aJobId As String)
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Try
            m_SapHelper.ExecuteJob(aJobId)
        Catch ex As CSapWorkbookException
            If ex.MessageIcon <> Nothing Then
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
            End If
        Catch ex As Exception
            m_Log.Error("ExecuteJob", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' aSilent is forwarded to DownloadMatrix as its third argument. The second argument is False
    ''' here, while DownloadActiveMatrixSelection passes True for the same call.
    ''' </summary>
    Public Sub DownloadData(Optional ByVal aSilent As Boolean = False)
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
        ' FreezeExcel is called before the Try so that the UnFreezeExcel in Finally always pairs
        ' with it, even when DownloadMatrix throws.
        Globals.ThisWorkbook.FreezeExcel(True)
        Try
            DownloadMatrix(GetActiveMatrixHeader(ActiveWorksheet.GetCodeName), False, aSilent)

            'Call user modified macro for the functionality of post-processing imported data.
            Try
                ' The macro runs only when DownloadMatrix returned without throwing.
                ' Application.Run takes the macro name plus 30 optional arguments, and
                ' Missing.Value leaves each of them omitted.
                Globals.ThisWorkbook.Application.Run(MACRO_POSTPROCESS_IMPORTED_DATA_NAME, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value)
            Catch ex As Exception
                ' The inner catch only logs. A missing or failing user macro therefore never
                ' reaches the outer handlers and produces no message box.
                m_Log.Error("Exception when calling user macro 'sap_customer_postprocess_imported_data'.", ex)
            End Try
        Catch ex As CSapWorkbookException
            If ex.MessageIcon <> Nothing Then
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
            End If
        Catch ex As Exception
            m_Log.Error("DownloadData", ex)
            ' Unlike the non-download handlers, this shows ex.ToString, which includes the
            ' exception type and stack trace, not just the message.
            MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
            Globals.ThisWorkbook.UnFreezeExcel()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as DownloadData, but always passes True as the second DownloadMatrix argument and
    ''' always False for silent mode.
    ''' </summary>
    Friend Sub DownloadActiveMatrixSelection()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
        Globals.ThisWorkbook.FreezeExcel(True)
        Try
            DownloadMatrix(GetActiveMatrixHeader(ActiveWorksheet.GetCodeName), True, False)
            'Call user modified macro for the functionality of post-processing imported data.
            Try
                Globals.ThisWorkbook.Application.Run(MACRO_POSTPROCESS_IMPORTED_DATA_NAME, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                     Missing.Value, Missing.Value)
            Catch ex As Exception
                m_Log.Error("Exception when calling user macro 'sap_customer_postprocess_imported_data'.", ex)
            End Try
        Catch ex As CSapWorkbookException
            If ex.MessageIcon <> Nothing Then
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
            End If
        Catch ex As Exception
            m_Log.Error("DownloadActiveMatrixSelection", ex)
            MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
            Globals.ThisWorkbook.UnFreezeExcel()
        End Try

    End Sub

    ''' <summary>
    ''' Downloads every matrix on the active worksheet, or schedules that download when
    ''' aUseScheduler is True. The whole run is wrapped in AutoUnlock/AutoLock and performance
    ''' logging.
    ''' </summary>
    Public Sub DownloadDataWKS(Optional ByVal aSilent As Boolean = False, Optional ByVal aUseScheduler As Boolean = False)
        Dim lBeginTime As DateTime
        Dim lStartTime As DateTime
        Dim lDuration As TimeSpan

        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' With no active worksheet the method exits silently. This happens before the cursor,
        ' freeze, unlock and timing steps, so none of them need undoing.
        If Me.ActiveWorksheet Is Nothing Then
            Exit Sub
        End If

        ' lBeginTime covers the whole call, including freezing, unlocking and scheduling.
        ' lStartTime is reset per matrix in the loop below.
        lBeginTime = DateTime.Now

        m_Log.Perf("DownloadDataWKS - " & Me.ActiveWorksheet.GetCodeName & " - BEGIN")

        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait
        Globals.ThisWorkbook.FreezeExcel(True)
        ' AutoUnlock runs before the Try and AutoLock runs in Finally, so the sheet is re-locked
        ' even when a download throws.
        Globals.ThisWorkbook.AutoUnlock()

        Try

            'If the Use Scheduler flag is true then we schedule a download operation.
            If aUseScheduler Then

                ' The scheduler path only queues the operation with the sheet code name and silent
                ' flag. Nothing is downloaded now, and the post-processing macro is not run on
                ' this path.
                Globals.ThisWorkbook.SheduleOperationGetWKS(Me.ActiveWorksheet.GetCodeName, aSilent)

            Else

                ' Matrices are downloaded in the order GetMatrixHeaders returns them. An exception
                ' from any one matrix skips the remaining matrices and the macro, jumping straight
                ' to the catch blocks.
                For Each lMatrixHeader As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(Me.ActiveWorksheet.GetCodeName, False)
                    lStartTime = DateTime.Now

                    DownloadMatrix(lMatrixHeader, False, aSilent)

                    ' Per-matrix elapsed time. For example, a matrix started at 10:00:00.0 and
                    ' finished at 10:00:02.5 logs "00:00:02.5000000".
                    lDuration = DateTime.Now.Subtract(lStartTime)

                    m_Log.Perf("DownloadDataWKS - " & lMatrixHeader.MatrixName & ", duration: " & lDuration.ToString)
                Next


                'Call user modified macro for the functionality of post-processing imported data.
                Try
                    ' Runs once after all matrices finish, not once per matrix, with the same 30
                    ' omitted arguments as in DownloadData.
                    Globals.ThisWorkbook.Application.Run(MACRO_POSTPROCESS_IMPORTED_DATA_NAME, _
                                                         Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                         Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                         Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                         Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                         Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                         Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                         Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                                                         Missing.Value, Missing.Value)
                Catch ex As Exception
                    m_Log.Error("Exception when calling user macro 'sap_customer_postprocess_imported_data'.", ex)
                End Try

            End If

        Catch ex As CSapWorkbookException
            If ex.MessageIcon <> Nothing Then
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
            End If
        Catch ex As Exception
            m_Log.Error("DownloadDataWKS", ex)
            MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault

            Globals.ThisWorkbook.UnFreezeExcel()
            Globals.ThisWorkbook.AutoLock()

            ' The total duration is computed in Finally, so the END entry is logged on success, on
            ' handled failure and on the scheduler path alike.
            lDuration = DateTime.Now.Subtract(lBeginTime)

            m_Log.Perf("DownloadDataWKS - " & Me.ActiveWorksheet.GetCodeName & " - END, duration: " & lDuration.ToString)

        End Try
    End Sub
End Class
