' Queues workbook refresh jobs (a matrix, an object id, the whole workbook or one sheet) and works
' them off from a one-second Windows Forms timer. Each Schedule method appends a CJobItem to
' m_SchedulerList, resets the tick counter and starts the timer. When the workbook can be edited,
' the tick handler passes that same list to a frmPerformJob dialog. After the dialog closes,
' unless it is still in edit mode, the queue is emptied and, if not cancelled, a customer macro
' runs once. Jobs left queued for 300 ticks are dropped with a warning.
Imports System.Windows.Forms
Imports SAPConsBase
Imports SAPConsBase.Logging

Friend Class CJobScheduler

#Region "Private and Static members ..."
    ''' <summary>
    ''' The constructor sets the interval to 1000 ms, so one tick is about one second.
    ''' </summary>
    Private ReadOnly m_Timer As Timer = New Timer()
    ''' <summary>
    ''' Counts ticks since the last job was scheduled; every Schedule method resets it to 0, and
    ''' Timer_Tick gives up when it reaches 300.
    ''' </summary>
    Private m_Counter As Integer

    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CJobScheduler))
    ''' <summary>
    ''' The job dialog receives this same list instance in Timer_Tick.
    ''' </summary>
    Private ReadOnly m_SchedulerList As System.Collections.Generic.List(Of CJobItem)
#End Region

    Public Sub New()
        m_SchedulerList = New List(Of CJobItem)
        m_Timer.Interval = 1000
        AddHandler m_Timer.Tick, AddressOf Timer_Tick
    End Sub

#Region "Schedule jobs ..."

    Public Sub SheduleOperationGetMatrix(aMatrixHeader As CMatrixHeader)
        ' Checked outside the Try so that the Finally logging never reads a null header.
        If aMatrixHeader Is Nothing Then Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing")
        Try
            m_Log.Debug("SheduleOperationGetMatrix: Matrix Name=" & aMatrixHeader.MatrixName & "  - BEGIN")

            'do not sheduled if MATRIX is disconnected
            If Not Globals.ThisWorkbook.IsConnected Then Return
            If Not Globals.ThisWorkbook.CanRefreshDataAutomatically Then Return 'cannot refresh DATA info automatically
            ' Only matrices in Edit interactive mode that are not data entry are queued; each
            ' early return still logs END through the Finally.
            If aMatrixHeader.InteractiveMode <> MatrixModeType.Edit Then Return
            If aMatrixHeader.IsDataEntry Then Return

            Dim lJob As CJobItem
            ' A matrix counts as already queued when a GetMatrix job has the same sheet code name
            ' and matrix name, compared case-sensitively with invariant culture; jobs without a
            ' header are skipped.
            For Each job As CJobItem In m_SchedulerList
                If job.MatrixHeader Is Nothing Then Continue For
                If String.Compare(job.MatrixHeader.SheetCodeName, aMatrixHeader.SheetCodeName, StringComparison.InvariantCulture) = 0 Then
                    If String.Compare(job.MatrixHeader.MatrixName, aMatrixHeader.MatrixName, StringComparison.InvariantCulture) = 0 Then
                        If job.Operation = Operation.GetMatrix Then
                            m_Log.Debug("SheduleOperation, current item is already scheduled, CANCEL.")
                            Return ' the current MATRIX is already scheduled
                        End If
                    End If
                End If
            Next

            lJob = New CJobItem
            lJob.MatrixHeader = aMatrixHeader
            lJob.Operation = Operation.GetMatrix
            m_SchedulerList.Add(lJob)
            ' Resetting the counter gives the whole queue a fresh 300-tick window.
            m_Counter = 0
            m_Timer.Start()
        Finally
            m_Log.Debug("SheduleOperationGetMatrix: Matrix Name=" & aMatrixHeader.MatrixName & "  - END")
        End Try
    End Sub

    Public Sub SheduleOperationRefreshObject(aObjectId As Integer)
        If aObjectId <= 0 Then Throw New ArgumentException("Parameter aObjectId does not represent correct object id.", "aObjectId")

        m_Log.Debug("SheduleOperationRefreshObject, ObjectID = " & aObjectId & "  - BEGIN")
        ' There is no duplicate check here, so the same object id can be queued more than once.
        Dim lJob As New CJobItem
        lJob.ObjectId = aObjectId
        lJob.Operation = Operation.RefreshObject
        m_SchedulerList.Add(lJob)
        m_Counter = 0
        m_Timer.Start()
        m_Log.Debug("SheduleOperationRefreshObject, ObjectID = " & aObjectId & "  - END")
    End Sub

    Public Sub ScheduleOperationGetWKB(Optional ByVal aSilent As Boolean = False)
        Try
            m_Log.Debug("ScheduleOperationGetWKB - BEGIN")
            ' Any queued workbook job blocks another one, silent or not, so the first request
            ' decides the mode: a silent call after a non-silent one is dropped.
            If m_SchedulerList.Any(Function(p) p.Operation = Operation.GetWKB OrElse p.Operation = Operation.GetWKB_Silent) Then
                m_Log.Debug("SheduleOperation, current GetWKB item is already scheduled, CANCEL.")
                Return
            End If
            Dim lJob As New CJobItem
            lJob.Operation = If(aSilent, Operation.GetWKB_Silent, Operation.GetWKB)
            m_SchedulerList.Add(lJob)
            m_Counter = 0
            m_Timer.Start()
        Finally
            m_Log.Debug("ScheduleOperationGetWKB - END")
        End Try
    End Sub

    Public Sub ScheduleOperationGetWKS(aSheetCodeName As String, Optional ByVal aSilent As Boolean = False)
        Try
            m_Log.Debug("ScheduleOperationGetWKS, Sheet = " & aSheetCodeName & "  - BEGIN")
            ' Duplicates are tracked per sheet code name, so requests for two different sheets
            ' queue two jobs.
            If m_SchedulerList.Any(Function(p) (p.Operation = Operation.GetWKS OrElse p.Operation = Operation.GetWKS_Silent) AndAlso
                                     String.Compare(p.SheetCodeName, aSheetCodeName, StringComparison.InvariantCulture) = 0) Then
                m_Log.Debug("SheduleOperation, current GetWKS item is already scheduled, CANCEL.")
                Return
            End If
            Dim lJob As New CJobItem
            lJob.Operation = If(aSilent, Operation.GetWKS_Silent, Operation.GetWKS)
            lJob.SheetCodeName = aSheetCodeName
            m_SchedulerList.Add(lJob)
            m_Counter = 0
            m_Timer.Start()
        Finally
            m_Log.Debug("ScheduleOperationGetWKS, Sheet = " & aSheetCodeName & "  - END")
        End Try
    End Sub

#End Region

    Private Sub Timer_Tick(eventSender As Object, eventArgs As EventArgs)
        Dim lStartTime As DateTime = DateTime.Now
        m_Log.Perf("Timer_Tick.BEGIN")
        m_Counter += 1
        ' Example: if the workbook stays non-editable, each tick only increments the counter, and
        ' after 300 ticks with no new job (about five minutes) the queue is cleared and a warning
        ' is shown.
        If m_Counter >= 300 Then
            ' this is for max. 5 minutes
            m_Timer.Stop()
            m_SchedulerList.Clear()
            MessageBox.Show(R3Text("TIO", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            ' An empty queue stops the timer; the next Schedule call starts it again.
            If m_SchedulerList.Count = 0 Then
                m_Timer.Stop()
            Else
                ' If editing is not possible, the jobs stay queued and are retried on the next
                ' tick.
                If Globals.ThisWorkbook.CanEditWorkbook Then
                    Using frm As New frmPerformJob
                        frm.Jobs = m_SchedulerList
                        frm.Timer = m_Timer
                        frm.ShowDialog()
                        ' While the dialog reports edit mode, the queue is kept and the dialog
                        ' opens again on a later tick.
                        If Not frm.IsInEditMode Then
                            If frm.WasCancelled Then
                                m_SchedulerList.Clear()
                            Else
                                m_SchedulerList.Clear()
                                ' call script only once
                                Try
                                    ' Runs once per dialog, however many jobs were processed; any
                                    ' exception from the macro is only logged.
                                    Globals.ThisWorkbook.Application.Run("sap_customer_postprocess_imported_data")
                                Catch ex As Exception
                                    m_Log.Error("Exception when calling user macro 'sap_customer_postprocess_imported_data'.", ex)
                                    ' do nothing here, simply err
                                End Try
                            End If
                        End If
                    End Using
                End If
            End If
        End If
        Dim lDuration As TimeSpan = DateTime.Now.Subtract(lStartTime)
        m_Log.Perf("Timer_Tick.END: " & lDuration.ToString)
    End Sub

    Friend Enum Operation
        GetMatrix
        GetWKB
        GetWKS
        GetWKB_Silent
        GetWKS_Silent
        Del
        RefreshObject
    End Enum

    ''' <summary>
    ''' One queued job. Which properties are filled depends on Operation: MatrixHeader for
    ''' GetMatrix, ObjectId for RefreshObject, SheetCodeName for the GetWKS variants, and none for
    ''' GetWKB.
    ''' </summary>
    Friend Class CJobItem
        Public Property SheetCodeName() As String
        Public Property MatrixHeader() As CMatrixHeader
        Public Property Operation() As Operation
        Public Property ObjectId() As Integer
    End Class

End Class
