' Routes ribbon buttons and worksheet selection changes in this workbook to m_SapHelper, which
' does the actual work. Most handlers use one pattern: check IsConnected and warn if there is no
' connection, switch the Excel pointer to the wait cursor, call the helper, log any exception to
' m_Log and show its message, then restore the pointer in a Finally block. Logon, Logoff and the
' actions that change what the ribbon should show call UpdateRibbon afterwards. The state they
' share is m_SapHelper, the connection flag, m_ButtonTexts and the application cursor.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.Security.Permissions

<ComClass(), ComVisible(True), Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    ''' <summary>
    ''' Runs for every selection change in any open workbook, so it filters before doing any work.
    ''' It stops while m_EventsDisabled is set, when the sheet is not a Worksheet, and when the
    ''' sheet's workbook is not the home workbook. Only then is the selection passed to m_SapHelper.
    ''' </summary>
    Private Sub DocEventHandler_WorksheetSelectionChange(ByVal Sh As Object, ByVal Target As Excel.Range)

        If m_EventsDisabled Then Exit Sub
        ' Sh arrives as Object because the event also fires for chart sheets. TryCast gives
        ' Nothing for those, and the next line then ends the handler.
        Dim lObjWorksheet As Excel.Worksheet = TryCast(Sh, Excel.Worksheet)
        If lObjWorksheet Is Nothing Then Exit Sub
        If Not Singleton.Instance.IsHomeWorkbook(CType(lObjWorksheet.Parent, Excel.Workbook)) Then Exit Sub

        ' A selection event has no caller that could handle an exception, so any error is logged
        ' and shown to the user here.
        Try
            m_SapHelper.WorksheetSelectionChanged(lObjWorksheet, Target)
        Catch ex As Exception
            m_Log.Error("DocEventHandler_WorksheetSelectionChange", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#Region "Log on and Log off"

    ''' <summary>
    ''' The ten optional strings are passed unchanged to m_SapHelper.Logon. An existing session is
    ''' logged off first, so a new logon replaces the old one instead of adding a second. After the
    ''' logon the ribbon labels are fetched again through the helper and the ribbon is rebuilt. The
    ''' order matters because AddRibbonTexts and UpdateRibbon run only after m_ButtonTexts is
    ''' refreshed.
    ''' </summary>
    Public Sub Logon(Optional ByVal para0 As String = "", Optional ByVal para1 As String = "", Optional ByVal para2 As String = "", Optional ByVal para3 As String = "", Optional ByVal para4 As String = "", Optional ByVal para5 As String = "", Optional ByVal para6 As String = "", Optional ByVal para7 As String = "", Optional ByVal para8 As String = "", Optional ByVal para9 As String = "")
        ' The pointer in use before the call is saved so the Finally block can put it back, even
        ' if the logon throws.
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            If Me.IsConnected Then m_SapHelper.LogOff()
            m_SapHelper.Logon(para0, para1, para2, para3, para4, para5, para6, para7, para8, para9)
            m_ButtonTexts = m_SapHelper.GetText(m_ButtonTextIDs)
            AddRibbonTexts()
            UpdateRibbon()
            ' The connection state is checked again after the attempt. The status bar shows the
            ' logon text only if a connection now exists, and is cleared otherwise.
            If Globals.ThisWorkbook.IsConnected Then
                Me.StatusBarText = R3Text("LGO") 'Log On
            Else
                Me.StatusBarText = String.Empty
            End If
        Catch ex As Exception
            m_Log.Error("Logon", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' Works even if m_SapHelper was never created, because the null check skips the helper call
    ''' and only the ribbon is refreshed.
    ''' </summary>
    Public Sub Logoff()
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            If m_SapHelper IsNot Nothing Then m_SapHelper.LogOff()
            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("Logoff", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Globals.ThisWorkbook.Caption = String.Empty
            Globals.ThisWorkbook.StatusBarText = R3Text("LGF") 'Log Off
            Me.AppCursor = lOldCursor
        End Try
    End Sub

#End Region

#Region "Ribbon Button Handler"

    ''' <summary>
    ''' Stores the flag in CanRefreshDataAutomatically and then redraws the ribbon, so the toggle
    ''' control shows the new value. No connection is needed.
    ''' </summary>
    Public Sub RefreshValuesAutomatically(ByVal aValue As Boolean)
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            CanRefreshDataAutomatically = aValue
            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("RefreshValuesAutomatically", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' The connection check comes before the pointer is changed, so the early exit needs no cursor
    ''' restore.
    ''' </summary>
    Public Sub ModifyObject(ByVal aObj As Excel.Range, ByVal aCanRefresh As Boolean, ByVal aValue As String, ByVal aCompound As Object)
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            ' aCompound is optional extra data. Anything other than a String array, including
            ' Nothing, becomes Nothing here, and the helper then gets no additional values.
            Dim lAdditionalValues As String() = TryCast(aCompound, String())
            m_SapHelper.ModifyObject(aObj, aCanRefresh, aValue, lAdditionalValues)
        Catch ex As Exception
            m_Log.Error("ModifyObject", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, this one does not check the connection first. Any failure from
    ''' m_SapHelper.ReloadObjects when there is no connection comes back as an ordinary exception
    ''' and is logged and shown.
    ''' </summary>
    Public Sub ReloadObjects(ByVal aIsSilent As Boolean)
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.ReloadObjects(aIsSilent)
        Catch ex As Exception
            m_Log.Error("ReloadObjects", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' The ribbon is refreshed after the delete, because the available matrix actions may change.
    ''' </summary>
    Friend Sub MatrixDelete()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.MatrixDelete()
            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("MatrixDelete", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' Calls m_SapHelper.MatrixUndo. The ribbon is not refreshed afterwards.
    ''' </summary>
    Friend Sub MatrixRestore()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.MatrixUndo()
        Catch ex As Exception
            m_Log.Error("MatrixRestore", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' The selection acts on whatever cell is active in the Excel application when the button is
    ''' pressed.
    ''' </summary>
    Friend Sub DeleteStructure()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor : Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.DeleteStructure(Me.Application.ActiveCell)
        Catch ex As Exception
            m_Log.Error("DeleteStructure", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' The active sheet is checked before the Try block. If it is missing, CSapWorkbookException
    ''' reaches the caller unhandled here, and the pointer has not been changed yet.
    ''' </summary>
    Public Sub SnapshotWorksheet()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim lActiveSheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
        If lActiveSheet Is Nothing Then Throw New CSapWorkbookException("No active sheet found.", MessageBoxIcon.Error)
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor : Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.mnuSnapShotWKS(lActiveSheet)
        Catch ex As Exception
            m_Log.Error("SnapshotWorksheet", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the worksheet snapshot, but acts on the whole workbook, so no active-sheet
    ''' check is needed.
    ''' </summary>
    Public Sub SnapshotWorkbook()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim lOldCursor As Excel.XlMousePointer = Me.AppCursor : Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.mnuSnapShotWKB()
        Catch ex As Exception
            m_Log.Error("SnapshotWorkbook", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lOldCursor
        End Try
    End Sub

    ''' <summary>
    ''' From here on, the handlers do not save the previous pointer. Their Finally blocks set
    ''' xlDefault, so the pointer ends as the default one whatever it was before.
    ''' </summary>
    Friend Sub ShowOptions()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.ShowOptions()
        Catch ex As Exception
            m_Log.Error("ShowOptions", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' When there is no connection, Logoff is called after the warning. This redraws the ribbon,
    ''' clears the caption and shows the logoff status text.
    ''' </summary>
    Friend Sub MatrixNew()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Logoff() 'Ensure ribbon is OK
            Exit Sub
        End If
        Dim curSheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
        ' With no active worksheet the handler returns silently, without a message and without
        ' changing the pointer.
        If curSheet Is Nothing Then Exit Sub
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            ' The new matrix is built from the active sheet and the active cell. The ribbon is
            ' then refreshed because a matrix now exists.
            m_SapHelper.MatrixNew(curSheet, Me.Application.ActiveCell)
            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("MatrixNew", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Calls m_SapHelper.MatrixEdit for the current context. The ribbon is left as it is.
    ''' </summary>
    Friend Sub MatrixChange()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.MatrixEdit()
        Catch ex As Exception
            m_Log.Error("MatrixChange", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' The ribbon is refreshed after the check because the result can change which actions are
    ''' available.
    ''' </summary>
    Friend Sub MatrixCheckData()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.MatrixCheckData()
            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("MatrixCheckData", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Public, unlike most matrix handlers, so it can be called from outside the assembly. Like
    ''' MatrixNew, it refreshes the ribbon on success.
    ''' </summary>
    Public Sub MatrixBuildUp()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.MatrixBuildUp()
            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("MatrixBuildUp", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

#Region "Pivot Handlers"

    ''' <summary>
    ''' Opens the pivot form through the helper.
    ''' </summary>
    Friend Sub PivotNew()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.ShowPivotForm()
        Catch ex As Exception
            ' An exception with a null or empty message is swallowed without a log entry or
            ' dialog, so the form can end the action quietly. Any other exception is reported as
            ' usual.
            If Not String.IsNullOrEmpty(ex.Message) Then
                m_Log.Error("PivotNew", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Change, refresh and delete share one helper call, ChangeRefreshDeletePivot, with the active
    ''' cell. Only the PivotAction value differs between them.
    ''' </summary>
    Friend Sub PivotChange()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.ChangeRefreshDeletePivot(Me.Application.ActiveCell, PivotAction.Change)
        Catch ex As Exception
            m_Log.Error("PivotChange", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Same call as PivotChange with PivotAction.Refresh.
    ''' </summary>
    Friend Sub PivotRefresh()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.ChangeRefreshDeletePivot(Me.Application.ActiveCell, PivotAction.Refresh)
        Catch ex As Exception
            m_Log.Error("PivotRefresh", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Same call as PivotChange with PivotAction.Delete.
    ''' </summary>
    Friend Sub PivotDelete()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.ChangeRefreshDeletePivot(Me.Application.ActiveCell, PivotAction.Delete)
        Catch ex As Exception
            m_Log.Error("PivotDelete", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Hands the aspect choice to m_SapHelper.SelectAspect. The ribbon is not refreshed afterwards.
    ''' </summary>
    Friend Sub Aspect()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.AppCursor = Excel.XlMousePointer.xlWait
        Try
            m_SapHelper.SelectAspect()
        Catch ex As Exception
            m_Log.Error("Aspect", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Leaves the pointer unchanged. The active-sheet lookup is inside the Try block, so a failure
    ''' there is also logged and shown. A missing sheet ends the handler silently.
    ''' </summary>
    Friend Sub ShowFrmDoc()
        If Not Me.IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Try
            Dim curSheet As Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
            If curSheet Is Nothing Then Exit Sub
            m_SapHelper.ShowFrmDoc(curSheet)
        Catch ex As Exception
            m_Log.Error("ShowFrmDoc", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
