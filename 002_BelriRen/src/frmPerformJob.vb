' Shows a progress dialog that runs a list of workbook jobs, which the caller supplies through the
' Jobs property along with a Timer that is stopped once the dialog is shown. On Shown the dialog
' checks that the workbook can be edited, turns off automatic data refresh and hands the jobs to a
' BackgroundWorker. The worker thread only orders the jobs and reports each one as progress. The
' deletes, refreshes and matrix downloads run in the ProgressChanged handler on the form's thread.
' When the worker completes, the refresh flag is restored and the form closes, leaving
' IsInEditMode and WasCancelled for the caller to read.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Threading
Imports BelriRen.CJobScheduler
Imports Microsoft.Office.Interop

Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging

Imports SAPR3
Imports SAPR3.Structures
Imports BelriRen.Main

Friend Class frmPerformJob
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmPerformJob))
    ''' <summary>
    ''' Handle captured by Utils.FocusChild in the constructor and handed back to Utils.FocusParent
    ''' when the form closes.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer
    Private m_IsInEditMode As Boolean 'Indicates that put at begin of update process that the algorithm cannot lock the workbook.
    ''' <summary>
    ''' Set only in RunWorkerCompleted, when the worker ended with e.Cancelled and no error.
    ''' </summary>
    Private m_WasCancelled As Boolean
    ''' <summary>
    ''' Value of CanRefreshDataAutomatically saved in Shown before it is forced to False, so
    ''' RunWorkerCompleted can put it back.
    ''' </summary>
    Private m_IsRefreshAvailable As Boolean

    Public Sub New()
        'This call is necessary by the Windows Form Designer.
        InitializeComponent()
        'Stores the current windows that has the focus and disable everything that would receive operations from user 
        m_OriginalParenthWnd = Utils.FocusChild(Handle)

        Utils.SetFontSettings(Me)

        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

        Text = R3Text("REF", Nothing)
        lblWorksheetFix.Text = R3Text("WKS", Nothing) & ":"
        lblMatrixFix.Text = R3Text("DMN", Nothing) & ":"
        lblWorksheet.Text = String.Empty
        lblMatrix.Text = String.Empty
        btnCancel.Text = R3Text("CNL", Nothing)
        ToolTip1.SetToolTip(btnCancel, R3Text("901", Nothing))
    End Sub

    Private Sub frmPerform_FormClosing(ByVal eventSender As System.Object,
                                        ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' Runs on every close path, including the early closes in Shown; a failure here is
            ' only logged so the form still closes.
            Utils.FocusParent(Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmPerform_FormClosing", ex)
        End Try
    End Sub

    Private Sub frmPerformJob_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' When the workbook cannot be edited, no job runs; the flag is raised so the caller can
        ' tell this case from a normal finish.
        If Not Globals.ThisWorkbook.CanEditWorkbook Then
            m_IsInEditMode = True
            Close()
            Return
        End If

        ' The timer is stopped only after the edit check, so on the edit-mode exit it keeps
        ' running.
        Timer.Stop()
        ' Null and empty lists close at once without starting the worker, so RunWorkerCompleted
        ' never runs and the refresh flag is left untouched.
        If Jobs Is Nothing OrElse Jobs.Count = 0 Then
            m_Log.Debug("doWork, no jobs, exiting")
            Close()
            Return
        End If

        'This is useful when a user close the form and sets to false and after the execution is ended is restored to initial value 
        Call Application.DoEvents() '(1)
        m_IsRefreshAvailable = Globals.ThisWorkbook.CanRefreshDataAutomatically '(3)
        Globals.ThisWorkbook.CanRefreshDataAutomatically = False '(1)

        BackgroundWorker1.RunWorkerAsync(Jobs)
    End Sub

    Public ReadOnly Property IsInEditMode As Boolean
        Get
            Return m_IsInEditMode
        End Get
    End Property

    Public ReadOnly Property WasCancelled As Boolean
        Get
            Return m_WasCancelled
        End Get
    End Property

    Public Property Jobs As IEnumerable(Of CJobItem)

    Public Property Timer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Runs on a pool thread and never touches Excel; it only reports each job through
    ''' ReportProgress so the handler does the real work on the form's thread.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        Dim jobList As IEnumerable(Of CJobItem) = DirectCast(e.Argument, IEnumerable(Of CJobItem))

        Dim getMatrixJobs As New List(Of CJobItem)(From p As CJobItem _
                                                            In jobList _
                                                            Where p.Operation = Operation.GetMatrix)
        ' This filter only excludes jobs whose Operation is zero; such jobs are neither counted
        ' nor processed.
        Dim otherJobs As New List(Of CJobItem)(From p As CJobItem _
                                                        In jobList _
                                                        Where CType(p.Operation, Operation) <> 0)

        ' In VB "/" divides as floating point and the result is rounded to Integer: with total 3,
        ' parts 1, 2 and 3 give 33, 67 and 100. When total is 0 both loops are empty, so nothing
        ' is divided.
        Dim total As Integer = getMatrixJobs.Count + otherJobs.Count
        Dim part As Integer = 0
        ' These jobs are reported without checking CancellationPending, so a cancel request only
        ' affects the GetMatrix loop.
        For Each job As CJobItem In otherJobs
            part += 1
            Dim percentOfProgress As Integer = part / total * 100
            worker.ReportProgress(percentOfProgress, job)
        Next
        For Each job As CJobItem In getMatrixJobs
            ' Jobs already reported before this point are still handled by ProgressChanged.
            If worker.CancellationPending Then
                e.Cancel = True
                Exit For
            Else
                part += 1
                Dim percentOfProgress As Integer = part / total * 100
                worker.ReportProgress(percentOfProgress, job)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs once per reported job, with the job in e.UserState; each branch updates the labels and
    ''' calls the workbook directly.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Dim job As CJobItem
        Dim started As Date
        Try
            job = CType(e.UserState, CJobItem)
            started = Date.Now
            m_Log.Perf("BackgroundWorker1_ProgressChanged.BEGIN")
            Select Case job.Operation
                Case Operation.Del
                    '********** DELETE MATRIX HEADER **********
                    Globals.ThisWorkbook.MatrixHeaders.DeleteMatrixHeader(job.MatrixHeader, False)
                Case Operation.RefreshObject
                    '********** REFRESH OBJECT **********
                    StructureHelper.RefreshObjects(New Integer() {job.ObjectId}, Nothing)
                Case Operation.GetMatrix
                    '********** GET ONE MATRIX **********
                    lblCaption.Text = R3Text("DWM", Nothing)
                    lblWorksheet.Text = job.MatrixHeader.SheetCodeName
                    lblMatrix.Text = job.MatrixHeader.MatrixName
                    DownloadMatrix(job.MatrixHeader, False, False)
                    ' The customer macro runs after each single matrix; a missing or failing macro
                    ' is logged and does not stop the job.
                    Try
                        Globals.ThisWorkbook.Application.Run("sap_customer_postprocess_imported_data")
                    Catch ex As Exception
                        m_Log.Error("Exception when calling user macro 'sap_customer_postprocess_imported_data'.", ex)
                    End Try
                Case Operation.GetWKB, Operation.GetWKB_Silent
                    '********** GET THE ENTIRE WORKBOOK **********
                    lblCaption.Text = R3Text("DWW", Nothing)
                    Dim silentMode As Boolean = (job.Operation = Operation.GetWKB_Silent)
                    ' The active sheet is remembered so it can be reactivated once all sheets are
                    ' processed and the workbook is locked again.
                    Dim n As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
                    ' AutoUnlock is paired with AutoLock in the Finally, so the workbook is
                    ' relocked even when a download throws.
                    Globals.ThisWorkbook.AutoUnlock()
                    Try
                        For Each sheet As Excel.Worksheet In Globals.ThisWorkbook.Worksheets
                            lblWorksheet.Text = sheet.Name
                            For Each matrixHeader As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(WorksheetExtensions.GetCodeName(sheet), False)
                                lblMatrix.Text = matrixHeader.MatrixName
                                ' DoEvents around each download lets pending messages, such as a
                                ' Cancel click, be handled during a long run.
                                Call Application.DoEvents()
                                DownloadMatrix(matrixHeader, False, silentMode)
                                Call Application.DoEvents()
                            Next
                            ' Cancellation is checked only between sheets, so the current sheet's
                            ' matrices all finish, and the macro and relock still run after an
                            ' early exit.
                            If BackgroundWorker1.CancellationPending Then
                                Exit For
                            End If
                        Next
                        Try
                            Globals.ThisWorkbook.Application.Run("sap_customer_postprocess_imported_data")
                        Catch ex As Exception
                            m_Log.Error("Exception when calling user macro 'sap_customer_postprocess_imported_data'.", ex)
                        End Try
                    Finally
                        Globals.ThisWorkbook.AutoLock()
                    End Try
                    If n IsNot Nothing Then
                        n.Activate()
                    End If
                Case Operation.GetWKS, Operation.GetWKS_Silent
                    '********** GET THE WORKSHEET **********
                    lblCaption.Text = R3Text("DWM", Nothing)
                    Dim silentMode As Boolean = (job.Operation = Operation.GetWKS_Silent)
                    Globals.ThisWorkbook.AutoUnlock()
                    Try
                        ' Unlike the workbook branch, this loop has no cancellation check and does
                        ' not restore the active sheet.
                        For Each matrixHeader As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(job.SheetCodeName, False)
                            Call Application.DoEvents()
                            DownloadMatrix(matrixHeader, False, silentMode)
                            Call Application.DoEvents()
                        Next
                        Try
                            Globals.ThisWorkbook.Application.Run("sap_customer_postprocess_imported_data")
                        Catch ex As Exception
                            m_Log.Error("Exception when calling user macro 'sap_customer_postprocess_imported_data'.", ex)
                        End Try
                    Finally
                        Globals.ThisWorkbook.AutoLock()
                    End Try
            End Select
        Catch ex As CSapWorkbookException
            ' Workbook exceptions whose MessageIcon is None are dropped silently; others are shown
            ' with their own icon.
            If ex.MessageIcon <> MessageBoxIcon.None Then
                System.Windows.Forms.MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)
            End If
        Catch ex As Exception
            m_Log.Error("BackgroundWorker1_ProgressChanged", ex)
            ' Other exceptions are logged and shown in full, and the handler returns normally so
            ' later reported jobs still run.
            System.Windows.Forms.MessageBox.Show(ex.ToString(), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Dim ellapsed As TimeSpan = Date.Now.Subtract(started)
            m_Log.Perf("BackgroundWorker1_ProgressChanged.END: " & ellapsed.ToString())
            '********** ************************************************************** **********
        End Try
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            ' Restored first, so the saved setting returns whether the run failed, was cancelled
            ' or finished.
            Globals.ThisWorkbook.CanRefreshDataAutomatically = m_IsRefreshAvailable '(3)
            If e.Error IsNot Nothing Then
                m_Log.Error("BackgroundWorker1_RunWorkerCompleted", e.Error)
                System.Windows.Forms.MessageBox.Show(e.Error.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf e.Cancelled Then
                m_WasCancelled = True
            End If
        Catch ex As Exception
            m_Log.Error("BackgroundWorker1_ProgressChanged", ex)
        Finally
            ' Closing in Finally ends the dialog in every case, and FormClosing then restores
            ' focus.
            Close()
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Only requests cancellation; DoWork and the workbook loop read it through
        ' CancellationPending.
        BackgroundWorker1.CancelAsync()
    End Sub

End Class
