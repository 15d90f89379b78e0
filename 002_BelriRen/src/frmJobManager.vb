Imports System.IO
Imports SAPConsBase.Logging
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Lists the jobs of the workbook; opens frmJob to define or change one, deletes and runs them.
''' </summary>
Friend Class frmJobManager
    ''' <summary>
    ''' Shared so that the shared RunJob can log as well as the dialog's handlers.
    ''' </summary>
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmJobManager))
    Private ReadOnly m_OriginalParenthWnd As Integer
    ''' <summary>
    ''' Working copy of the workbook's jobs; the grid's binding view wraps this same list object, so
    ''' RefreshJobs refills it in place rather than replacing it.
    ''' </summary>
    Private ReadOnly m_Jobs As New List(Of CJob)
    ''' <summary>
    ''' Set by Initialize and passed to frmJob, so new jobs are defined on its characteristics.
    ''' </summary>
    Private m_MatrixHeader As CMatrixHeader

    Public Sub New()
        InitializeComponent()
        m_OriginalParenthWnd = Utils.FocusChild(Handle)
        Utils.SetFontSettings(Me)

        Text = Declaration.R3Text("JOB", Nothing)
        AccessibleName = Text
        ColumnCharId.HeaderText = Declaration.R3Text("CHR", Nothing)
        cmdEdit.Text = Declaration.R3Text("EDT", Nothing)
        cmdDelete.Text = Declaration.R3Text("DEL", Nothing)
        cmdClose.Text = Declaration.R3Text("CLS", Nothing)
        BindingSourceJobs.DataSource = New CBindingListView(Of CJob)(m_Jobs)
    End Sub

    ''' <summary>
    ''' New jobs are defined on the characteristics of aMatrixHeader.
    ''' </summary>
    Public Sub Initialize(ByVal aMatrixHeader As CMatrixHeader)
        ' Initialize must run before the dialog is shown; EditJob relies on the header it stores.
        If aMatrixHeader Is Nothing Then
            Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing.")
        End If
        m_MatrixHeader = aMatrixHeader
        RefreshJobs()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the workbook's JobCollection after every change, so the grid always
    ''' shows the collection, not edits made here.
    ''' </summary>
    Private Sub RefreshJobs()
        m_Jobs.Clear()
        m_Jobs.AddRange(Globals.ThisWorkbook.JobCollection.Jobs)
        ' The view wraps m_Jobs, so it must be told to reread the list after Clear and AddRange.
        DirectCast(BindingSourceJobs.DataSource, CBindingListView(Of CJob)).Refresh()
        Dim lHasJob As Boolean = m_Jobs.Count > 0
        ' With no job listed, edit, delete and run are disabled; only new stays available.
        cmdEdit.Enabled = lHasJob
        cmdDelete.Enabled = lHasJob
        cmdRun.Enabled = lHasJob
    End Sub

    Private ReadOnly Property CurrentJob() As CJob
        Get
            ' Current is a view wrapper of the row; with no row selected it is Nothing and so is
            ' the job.
            Dim lView As CObjectView(Of CJob) = TryCast(BindingSourceJobs.Current, CObjectView(Of CJob))
            Return If(lView Is Nothing, Nothing, lView.Object)
        End Get
    End Property

    ''' <summary>
    ''' Runs the job aJobId: for each of its values (once when it has none or no target cell) the
    ''' value goes into the target cell, every matrix of the workbook is read again and the job's
    ''' operation is done.
    ''' </summary>
    Friend Shared Sub RunJob(ByVal aJobId As String)
        Dim lJob As CJob = Globals.ThisWorkbook.JobCollection.GetJob(aJobId)
        If lJob Is Nothing Then
            Throw New CSapWorkbookException("Job """ & aJobId & """ does not exist.", MessageBoxIcon.Error)
        End If
        m_Log.Info("RunJob " & aJobId & " BEGIN")
        Dim lTarget As Excel.Range = Nothing
        ' A target cell is used only for a cell job whose Target is filled; otherwise lTarget
        ' stays Nothing.
        If lJob.IsCell AndAlso Not String.IsNullOrEmpty(lJob.Target) Then
            lTarget = Globals.ThisWorkbook.GetAppRange(lJob.Target)
        End If
        ' Example: a cell job with ValueIds {"A","B"} loops twice, writing A and then B; with no
        ' target or no values the single Nothing entry runs the operation once and writes no cell.
        Dim lValueIds As IEnumerable(Of String) = If(lTarget IsNot Nothing AndAlso lJob.ValueIds.Count > 0, lJob.ValueIds, New String() {Nothing})
        Try
            For Each lValueId As String In lValueIds
                If lValueId IsNot Nothing Then
                    ' The sheet is unlocked only while the formula is written and the matrices
                    ' reloaded; the Finally locks it again even when a download fails.
                    Globals.ThisWorkbook.AutoUnlock()
                    Try
                        ' lTarget is set here, because a non-Nothing value id only comes from the
                        ' branch that required a target.
                        lTarget.Formula = New CSapCellFormula With {.ValueId = lValueId}.BuildFormula()
                        ' All matrices are reread so the operation below works on figures for the
                        ' value just written.
                        For Each lMatrixHeader As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
                            Main.DownloadMatrix(lMatrixHeader, False, True)
                        Next
                    Finally
                        Globals.ThisWorkbook.AutoLock()
                    End Try
                End If
                ' Runs after the downloads for each value, and once with Nothing when there are no
                ' values.
                RunOperation(lJob, lValueId)
            Next
        Finally
            ' END is logged even when a value or the operation throws.
            m_Log.Info("RunJob " & aJobId & " END")
        End Try
    End Sub

    Private Shared Sub RunOperation(ByVal aJob As CJob, ByVal aValueId As String)
        Select Case aJob.Operation
            Case CJob.OperationType.PrintWorkbook
                Globals.ThisWorkbook.PrintOut()
            Case CJob.OperationType.PrintWorksheet
                Dim lSheet As Excel.Worksheet = Globals.ThisWorkbook.GetSheetForCodeName(aJob.WorksheetName)
                If lSheet Is Nothing Then
                    Throw New CSapWorkbookException("Worksheet """ & aJob.WorksheetName & """ does not exist.", MessageBoxIcon.Error)
                End If
                lSheet.PrintOut()
            Case CJob.OperationType.PrintPages
                ' From and To are converted to whole page numbers.
                Globals.ThisWorkbook.PrintOut(From:=CInt(aJob.From), To:=CInt(aJob.To))
            Case CJob.OperationType.Save
                If aValueId Is Nothing Then
                    ' Without a value the workbook itself is saved under its own name.
                    Globals.ThisWorkbook.Save()
                Else
                    ' One copy per value, named after the workbook and the value.
                    Dim lFullName As String = Globals.ThisWorkbook.FullName
                    ' Example: workbook "Plan.xlsx" and value "A/B" gives "Plan_A_B.xlsx";
                    ' characters not allowed in file names split the value and are joined again
                    ' with "_".
                    Dim lName As String = Path.GetFileNameWithoutExtension(lFullName) & "_" & String.Join("_", aValueId.Split(Path.GetInvalidFileNameChars())) & Path.GetExtension(lFullName)
                    ' The copy goes into the workbook's folder; SaveCopyAs leaves the open
                    ' workbook's name unchanged.
                    Globals.ThisWorkbook.SaveCopyAs(Path.Combine(Globals.ThisWorkbook.Path, lName))
                End If
            Case CJob.OperationType.ExecuteMacro
                ' Runs the macro named in the job through the host application.
                Globals.ThisWorkbook.Application.Run(aJob.Macro)
        End Select
    End Sub

    ''' <summary>
    ''' Opens frmJob for aJob (Nothing defines a new job) and returns the job it saved, or Nothing.
    ''' </summary>
    Private Function EditJob(ByVal aJob As CJob) As CJob
        Using lForm As New frmJob
            lForm.Initialize(m_MatrixHeader, aJob)
            ' Modal and owned by this dialog.
            lForm.ShowDialog(Me)
            ' Job is read after the dialog closes but before Using disposes the form.
            Return lForm.Job
        End Using
    End Function

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNew.Click
        Try
            Dim lJob As CJob = EditJob(Nothing)
            If lJob IsNot Nothing Then
                ' A new job joins the workbook's collection only when frmJob returned one.
                Globals.ThisWorkbook.JobCollection.AddJob(lJob)
                RefreshJobs()
            End If
        Catch ex As Exception
            Utils.ShowError(m_Log, "cmdNew_Click", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also handles a double-click on a grid cell.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click, gridJobs.CellDoubleClick
        Try
            If CurrentJob IsNot Nothing Then
                ' The list is rebuilt from the workbook's collection after the dialog closes,
                ' whatever it returned.
                EditJob(CurrentJob)
                RefreshJobs()
            End If
        Catch ex As Exception
            Utils.ShowError(m_Log, "cmdEdit_Click", ex)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Try
            If CurrentJob IsNot Nothing Then
                Globals.ThisWorkbook.JobCollection.RemoveJob(CurrentJob)
                RefreshJobs()
            End If
        Catch ex As Exception
            Utils.ShowError(m_Log, "cmdDelete_Click", ex)
        End Try
    End Sub

    Private Sub cmdRun_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRun.Click
        Try
            If CurrentJob IsNot Nothing Then
                ' RunJob looks the job up again in the workbook's collection by its name.
                RunJob(CurrentJob.Name)
            End If
        Catch ex As Exception
            Utils.ShowError(m_Log, "cmdRun_Click", ex)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Private Sub frmJobManager_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Errors are only logged here, so restoring the focus never stops the dialog from
            ' closing.
            Utils.FocusParent(Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmJobManager_FormClosing", ex)
        End Try
    End Sub

End Class
