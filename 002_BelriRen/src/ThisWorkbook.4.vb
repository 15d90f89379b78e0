' Connection, worksheet and pivot commands are routed from the workbook to the shared m_SapHelper
' object, with the same error handling and wait-cursor wrapper around each call. Most handlers
' first check IsConnected and exit with the "ZCL" message before touching the cursor. Those that
' pass the check set AppCursor to xlWait, delegate to m_SapHelper, log unexpected exceptions
' through m_Log and show their message, then reset the cursor in Finally. Some handlers also call
' UpdateRibbon afterwards so the ribbon reflects the changed state. CSapWorkbookException is
' handled apart from other exceptions: it is shown only when it carries an icon and is never
' logged.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel

Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

#Region "Context Menu"

    ''' <summary>
    ''' This is the function is linked to clsDelta from the context menu when
    ''' selecting Disconnect Destinations from SAP Excel Toolbar
    ''' </summary>
    Public Sub Logoff()

        ' The cursor is captured here so Finally puts back whatever cursor was active, not a fixed
        ' default.
        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        ' No IsConnected check is made here, so logging off works in any state, and m_SapHelper is
        ' tested for Nothing before use.
        Try

            'Disconnect from SAP
            If (m_SapHelper IsNot Nothing) Then m_SapHelper.LogOff()

        Catch ex As Exception
            ' A failed logoff is still reported, but the Finally block below runs anyway, so the
            ' workbook ends up looking disconnected either way.
            m_Log.Error("Logoff", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' These steps run on success and failure alike: the caption is cleared, the "LGF"
            ' status text is set and the ribbon is redrawn, so the UI never keeps showing a
            ' session after a logoff attempt.
            Globals.ThisWorkbook.Caption = String.Empty
            Globals.ThisWorkbook.StatusBarText = Declaration.R3Text("LGF", Nothing)
            Me.AppCursor = lngSavedCursor
            UpdateRibbon()
        End Try

    End Sub

    ''' <summary>
    ''' Only sets the CanRefreshDataAutomatically flag, without a connection check, and wraps it in
    ''' the usual cursor and error handling so any exception raised while setting the flag is logged
    ''' and shown.
    ''' </summary>
    Public Sub RefreshValuesAutomatically(ByVal aValue As Boolean)

        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        Try

            CanRefreshDataAutomatically = aValue

        Catch ex As Exception
            m_Log.Error("RefreshValuesAutomatically", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lngSavedCursor
            ' The ribbon is refreshed so any control bound to the automatic-refresh flag shows the
            ' new value.
            UpdateRibbon()
        End Try

    End Sub

    Public Sub ModifyObject(ByVal aObj As Microsoft.Office.Interop.Excel.Range, ByVal aCanRefresh As Boolean, ByVal aValue As String, ByVal aCompound As Object)

        ' The check comes before the cursor is changed, so the early Exit Sub leaves nothing to
        ' restore.
        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        Try
            ' TryCast yields Nothing instead of throwing when aCompound is not exactly a String
            ' array, so an Object array holding strings, for example, reaches m_SapHelper as
            ' Nothing.
            Dim lstrCompound As String() = TryCast(aCompound, String())
            ' Unlike Logoff, this handler does not call UpdateRibbon afterwards.
            m_SapHelper.ModifyObject(aObj, aCanRefresh, aValue, lstrCompound)

        Catch ex As Exception
            m_Log.Error("ModifyObject", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lngSavedCursor
        End Try

    End Sub

    ''' <summary>
    ''' This function is linked to clsDelta from the context menu when selecting
    ''' Reload Objects from SAP Excel Toolbar
    ''' </summary>
    Public Sub ReloadObjects(ByVal aIsSilent As Boolean)

        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        Try
            ' No IsConnected check is made here; aIsSilent is passed through unchanged to
            ' m_SapHelper.
            m_SapHelper.ReloadObjects(aIsSilent)

        Catch ex As Exception
            m_Log.Error("ReloadObjects", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lngSavedCursor
        End Try

    End Sub

    Friend Sub MatrixDelete()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        Try
            ' On success or failure, UpdateRibbon runs in Finally so ribbon state follows the
            ' deletion attempt.
            m_SapHelper.MatrixDelete()

        Catch ex As Exception
            m_Log.Error("MatrixDelete", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lngSavedCursor
            UpdateRibbon()
        End Try

    End Sub

    Friend Sub MatrixRestore()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        Try

            ' The restore command is carried out by m_SapHelper.MatrixUndo.
            m_SapHelper.MatrixUndo()

        Catch ex As Exception
            m_Log.Error("MatrixRestore", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lngSavedCursor
        End Try

    End Sub

    Friend Sub DeleteStructure()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                       Declaration.R3Text("SAX", Nothing),
                       MessageBoxButtons.OK,
                       MessageBoxIcon.Exclamation)

            Exit Sub

        End If


        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        ' The specific CSapWorkbookException catch must stay ahead of the general one, since Catch
        ' clauses are tried in order and Exception would otherwise take it.
        Try

            m_SapHelper.DeleteStructure()

        Catch ex As CSapWorkbookException

            ' Comparing with Nothing tests against the type's default value, so an exception whose
            ' icon is zero produces no message box and no log entry at all.
            If ex.MessageIcon <> Nothing Then

                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)

            End If

        Catch ex As Exception
            m_Log.Error("DeleteStructure", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lngSavedCursor

        End Try


    End Sub

    ''' <summary>
    ''' This function is linked to clsDelta from the context menu when selecting
    ''' Snapshot > Snapshot Worksheet from the SAP Excel Toolbar
    ''' </summary>
    Public Sub SnapshotWorksheet()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        Try
            ' The worksheet snapshot is carried out by m_SapHelper.mnuSnapShotWKS, and the
            ' workbook variant below calls mnuSnapShotWKB.
            m_SapHelper.mnuSnapShotWKS()

        Catch ex As Exception
            m_Log.Error("SnapshotWorksheet", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lngSavedCursor
        End Try

    End Sub

    ''' <summary>
    ''' This function is linked to clsDelta from the context menu when selecting
    ''' Snapshot > Snapshot Workbook from the SAP Excel Toolbar
    ''' </summary>
    Public Sub SnapshotWorkbook()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Dim lngSavedCursor As XlMousePointer = Me.AppCursor
        Me.AppCursor = XlMousePointer.xlWait

        Try
            m_SapHelper.mnuSnapShotWKB()

        Catch ex As Exception
            m_Log.Error("SnapshotWorkbook", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = lngSavedCursor
        End Try

    End Sub

    Friend Sub ShowOptions()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing), Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        ' The previous cursor is not saved here, so Finally always leaves xlDefault; if a caller
        ' had already set xlWait, it is lost on return.
        Me.AppCursor = XlMousePointer.xlWait

        Try

            m_SapHelper.ShowOptions()

        Catch ex As Exception

            m_Log.Error("ShowOptions", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            Me.AppCursor = XlMousePointer.xlDefault

        End Try

    End Sub

    Friend Sub MatrixNew()

        ' Unlike the other handlers, a missing connection here also triggers Logoff after the
        ' message.
        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            ' Logoff clears the caption, sets the "LGF" status text and updates the ribbon, so the
            ' user sees the disconnected state before the method exits.
            Me.Logoff()
            Exit Sub

        End If

        Me.AppCursor = XlMousePointer.xlWait

        Try

            m_SapHelper.MatrixNew()

        Catch ex As CSapWorkbookException

            If ex.MessageIcon <> Nothing Then

                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)

            End If

        Catch ex As Exception
            m_Log.Error("MatrixNew", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            Me.AppCursor = XlMousePointer.xlDefault
            ' The ribbon is refreshed in Finally whether or not the new matrix was created.
            UpdateRibbon()

        End Try

    End Sub

    Friend Sub MatrixChange()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Me.AppCursor = XlMousePointer.xlWait

        Try

            ' The change command is carried out by m_SapHelper.MatrixEdit, and no ribbon update
            ' follows it.
            m_SapHelper.MatrixEdit()

        Catch ex As Exception
            m_Log.Error("MatrixChange", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = XlMousePointer.xlDefault
        End Try

    End Sub

    Friend Sub MatrixCheckData()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Me.AppCursor = XlMousePointer.xlWait


        Try

            m_SapHelper.MatrixCheckData()

        Catch ex As Exception
            m_Log.Error("MatrixCheckData", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = XlMousePointer.xlDefault
            ' UpdateRibbon runs after the check so ribbon controls can follow its outcome,
            ' including on error.
            UpdateRibbon()
        End Try

    End Sub

    Public Sub MatrixBuildUp()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                            Declaration.R3Text("SAX", Nothing),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Me.AppCursor = XlMousePointer.xlWait


        Try
            ' This handler is Public while most matrix handlers are Friend; the wrapper is
            ' otherwise the same as MatrixCheckData's.
            m_SapHelper.MatrixBuildUp()

        Catch ex As Exception
            m_Log.Error("MatrixBuildUp", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = XlMousePointer.xlDefault
            UpdateRibbon()
        End Try

    End Sub

    Friend Sub PivotNew()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing),
                        Declaration.R3Text("SAX", Nothing),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Me.AppCursor = XlMousePointer.xlWait

        Try

            ' The pivot form is opened through m_SapHelper.ShowPivotForm.
            m_SapHelper.ShowPivotForm()

        Catch ex As CSapWorkbookException

            If ex.MessageIcon <> Nothing Then

                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)

            End If

        Catch ex As Exception
            ' An exception with a null or empty message is neither logged nor shown, so such an
            ' exception ends the command quietly.
            If Not String.IsNullOrEmpty(ex.Message) Then
                m_Log.Error("PivotNew", ex)
                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Finally
            Me.AppCursor = XlMousePointer.xlDefault
        End Try

    End Sub

    Friend Sub ProcessPivotAction(ByVal aPivotAction As PivotAction)

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing), Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Me.AppCursor = XlMousePointer.xlWait

        Try
            ' The PivotAction value is passed through unchanged; choosing what to do with it is
            ' left to m_SapHelper.
            m_SapHelper.ProcessPivotAction(aPivotAction)

        Catch ex As CSapWorkbookException

            If ex.MessageIcon <> Nothing Then

                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)

            End If

        Catch ex As Exception
            m_Log.Error("ProcessPivotAction", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.AppCursor = XlMousePointer.xlDefault
        End Try

    End Sub

    Friend Sub Aspect()


        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing), Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        Me.AppCursor = XlMousePointer.xlWait

        Try

            ' The aspect selection is carried out by m_SapHelper.SelectAspect, with the same
            ' exception split as the pivot handlers.
            m_SapHelper.SelectAspect()

        Catch ex As CSapWorkbookException

            If ex.MessageIcon <> Nothing Then

                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)

            End If

        Catch ex As Exception

            m_Log.Error("Aspect", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            Me.AppCursor = XlMousePointer.xlDefault

        End Try

    End Sub

    Friend Sub ShowFrmDoc()

        If Not IsConnected Then

            MessageBox.Show(Declaration.R3Text("ZCL", Nothing), Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Exit Sub

        End If

        ' This handler does not touch AppCursor and has no Finally block, so the cursor stays as
        ' it was while the form is shown.
        Try

            m_SapHelper.ShowFrmDoc()

        Catch ex As CSapWorkbookException

            If ex.MessageIcon <> Nothing Then

                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)

            End If

        Catch ex As Exception

            ' Only unexpected exceptions are logged here; a CSapWorkbookException is shown at
            ' most, as in the other handlers.
            m_Log.Error("ShowFrmDoc", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

#End Region

End Class
