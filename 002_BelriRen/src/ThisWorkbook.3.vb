' Handles Excel application-level events for the add-in's home workbook: saving, adding sheets,
' closing, activating sheets, right-clicks, cell changes and selection changes. Each handler
' returns at once while m_EventsDisabled is set, and acts only when
' Singleton.Instance.IsHomeWorkbook accepts the event's workbook. The before-save handler performs
' the save itself and sets m_IsSavingInProgress around it, and the after-save handler reads that
' flag to tell its own save apart from other saves. Most handlers forward the event to
' m_SapHelper, then refresh the ribbon or run a customer VBA macro; macro failures are only
' logged, while other exceptions are logged and shown in a message box titled R3Text("SAX").
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Excel
Imports SAPConsBase
Imports SAPConsAccess
Imports SAPConsR3
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports BelriRen.Declaration

Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    ''' <summary>
    ''' True only while the before-save handler is inside its own Save or SaveAs call. Any
    ''' WorkbookBeforeSave raised by that call sees the flag and does nothing, and WorkbookAfterSave
    ''' uses it to treat that call's result differently.
    ''' </summary>
    Private m_IsSavingInProgress As Boolean

    Private Sub Application_WorkbookBeforeSave(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles ThisApplication.WorkbookBeforeSave
        If m_EventsDisabled Then Exit Sub

        If Singleton.Instance.IsHomeWorkbook(Wb) Then
            Try
                If Not m_IsSavingInProgress Then
                    m_IsSavingInProgress = True

                    Try
                        ' The helper runs before anything is written, so the file that is saved
                        ' already holds its changes.
                        m_SapHelper.WorkbookBeforeSaveEventHandler(Wb)
                        If SaveAsUI Then
                            ' When Excel would show its Save As dialog, cancelling its save lets
                            ' this code show its own dialog, whose filter offers only
                            ' macro-enabled workbooks.
                            Cancel = True

                            Dim FileName As String = CType(Me.Application.GetSaveAsFilename(, "Excel Macro-Enabled Workbook (*.xlsm), *.xlsm"), String)

                            ' GetSaveAsFilename returns the Boolean False when the user closes the
                            ' dialog, which CType turns into "False". The case-insensitive compare
                            ' with Boolean.FalseString then skips the save.
                            If (String.Compare(FileName, Boolean.FalseString, StringComparison.InvariantCultureIgnoreCase) <> 0) Then
                                Try
                                    ' The suffix test ignores case, so "Report.XLSM" is saved as a
                                    ' macro-enabled workbook, while any other name is saved with
                                    ' no explicit format.
                                    If FileName.EndsWith(".xlsm", StringComparison.InvariantCultureIgnoreCase) Then
                                        Wb.SaveAs(FileName, FileFormat:=Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled)
                                    Else
                                        Wb.SaveAs(FileName)
                                    End If
                                Catch ex As COMException
                                    m_Log.Error("Application_WorkbookBeforeSave", ex)
                                    'Nothing: The user just pressed <Cancel> or <x> in the SaveAs dialog.
                                End Try
                            End If
                        Else
                            ' Without the dialog, the save is made here while the flag is set, so
                            ' the nested events it raises are passed over.
                            Wb.Save()
                        End If
                    Finally
                        ' Resetting in Finally matters: if Save threw and the flag stayed True,
                        ' every later save would skip all of this handling.
                        m_IsSavingInProgress = False
                    End Try

                    Try
                        ' The customer macro runs once, after the save and only in the outer call.
                        ' Its failure is logged but does not cancel the save.
                        Globals.ThisWorkbook.Application.Run(MACRO_WORKBOOK_BEFORESAVE_NAME)
                    Catch ex As Exception
                        m_Log.Error("Exception when calling user macro 'sap_customer_workbook_BeforeSave'.", ex)
                    End Try
                End If
            Catch ex As Exception
                ' Any failure outside the customer macro cancels Excel's own save as well.
                Cancel = True
                m_Log.Error("Application_WorkbookBeforeSave", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub Application_WorkbookAfterSave(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Success As Boolean) Handles ThisApplication.WorkbookAfterSave
        If m_EventsDisabled Then Exit Sub

        If Singleton.Instance.IsHomeWorkbook(Wb) Then
            Try
                If Not m_IsSavingInProgress Then
                    ' The flag is clear here, so this save was not started by the before-save
                    ' handler, and the helper handles it.
                    m_SapHelper.WorkbookAfterSaveEventHandler(Wb)
                ElseIf Not Success Then
                    'the save is still in progress and caused an error, otherwise after VB code executed successfully there is no
                    'way to run code afterwards to retrieve the success value
                    MessageBox.Show(R3Text("ZNW"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error) 'saving not possible
                End If

            Catch ex As Exception
                m_Log.Error("Application_WorkbookAfterSave", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    'Add code name when a worksheet is added to the workbook via copy/paste or duplicate command.
    Private Sub Application_WorkbookNewSheet(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Sh As Object) Handles ThisApplication.WorkbookNewSheet
        If m_EventsDisabled Then Exit Sub

        If Singleton.Instance.IsHomeWorkbook(Wb) Then
            m_Log.Debug("Application_WorkbookNewSheet url=" + Wb.FullNameURLEncoded + " BEGIN")

            Try
                'it appears that the NewSheet event is also fired for newly added charts
                'make sure only worksheets are considered
                If TypeOf Sh Is Excel.Worksheet Then
                    Dim sheet As Excel.Worksheet = CType(Sh, Excel.Worksheet)

                    ' Only visible worksheets get a new code name; hidden sheets keep the one
                    ' Excel assigned.
                    If sheet.Visible = Excel.XlSheetVisibility.xlSheetVisible Then
                        'we can simply assign the name to the code name property to allow modifications via VBA
                        'by the customer. For English sheet names, the code name and the sheet name are not automatically linked, 
                        'i.e. the code name will remain Tab2.
                        If CSapWorksheet.IsUniqueCodeName(sheet.Name) Then
                            ' A sheet name that no other sheet uses as a code name becomes the
                            ' code name, so customer VBA can refer to the sheet by the same name.
                            sheet.SetCodeName(sheet.Name)
                        Else
                            Dim code_name As String
                            ' Generated names are drawn until one is unused; the loop ends only
                            ' once GenerateSheetCodeName returns a name that IsUniqueCodeName
                            ' accepts.
                            Do
                                code_name = CSapWorksheet.GenerateSheetCodeName()
                            Loop Until CSapWorksheet.IsUniqueCodeName(code_name)

                            sheet.SetCodeName(code_name)
                        End If
                    End If
                End If

            Catch ex As Exception
                m_Log.Error("Application_WorkbookNewSheet", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            m_Log.Debug("Application_WorkbookNewSheet url=" + Wb.FullNameURLEncoded + " END")
        End If
    End Sub

    Private Sub Application_WorkbookOpen(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles ThisApplication.WorkbookOpen
    End Sub

    Private Sub Application_WorkbookBeforeClose(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles ThisApplication.WorkbookBeforeClose
        If m_EventsDisabled Then Exit Sub

        If Singleton.Instance.IsHomeWorkbook(Wb) Then
            Try
                Try
                    ' The customer's auto-close macro runs first. A failure is only logged, so the
                    ' ribbon is still refreshed. Cancel is never set, so this handler never blocks
                    ' closing.
                    Me.Application.Run(MACRO_CUSTOMER_AUTO_CLOSE)
                Catch ex As Exception
                    m_Log.Error("Exception when calling user macro 'sap_customer_auto_close'.", ex)
                End Try

                UpdateRibbon()
            Catch ex As Exception
                m_Log.Error("Application_WorkbookBeforeClose", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub DocEventHandler_WorksheetActivate(Sh As Object) Handles ThisApplication.SheetActivate
        If m_EventsDisabled Then Exit Sub

        ' A chart sheet fails the cast and yields Nothing.
        Dim currentSheet As Excel.Worksheet = TryCast(Sh, Excel.Worksheet)

        'If no worksheet is activated, check whether a chart was activated.
        If currentSheet Is Nothing Then
            ' For a chart, the ribbon is refreshed only when this workbook has an active chart; no
            ' home-workbook test is made on that path.
            If Globals.ThisWorkbook.ActiveChart IsNot Nothing Then
                UpdateRibbon()
            End If
            Return
        End If

        If Singleton.Instance.IsHomeWorkbook(currentSheet.Parent) Then
            Try
                ' Matrix headers are updated before the ribbon, so the ribbon refresh sees the new
                ' sheet's state.
                m_MatrixHeaderCollection.Update()

                UpdateRibbon()
            Catch ex As Exception
                m_Log.Error("DocEventHandler_WorksheetActivate", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub DocEventHandler_WorksheetBeforeRightClick(ByVal Sh As Object, ByVal target As Microsoft.Office.Interop.Excel.Range, ByRef Cancel As Boolean) Handles ThisApplication.SheetBeforeRightClick
        If m_EventsDisabled Then Exit Sub

        Dim sheet As Excel.Worksheet = TryCast(Sh, Excel.Worksheet)

        If sheet IsNot Nothing Then
            If Not Singleton.Instance.IsHomeWorkbook(sheet.Parent) Then
                ' A right-click on a sheet of another workbook hides the context menu instead of
                ' building one. Chart sheets reach neither branch.
                HideContextMenu()
                Return
            End If

            Try
                CreateContextMenu(target)
            Catch ex As Exception
                m_Log.Error("DocEventHandler_WorksheetBeforeRightClick", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub DocEventHandler_WorksheetChange(ByVal Sh As Object, ByVal Target As Excel.Range) Handles ThisApplication.SheetChange
        If m_EventsDisabled Then Exit Sub

        Dim sheet As Excel.Worksheet = TryCast(Sh, Excel.Worksheet)

        If sheet IsNot Nothing AndAlso Singleton.Instance.IsHomeWorkbook(sheet.Parent) Then
            Try
                ' The helper processes the changed range first, then the ribbon is refreshed, and
                ' last the customer macro gets the sheet and range. The macro's failure is logged
                ' without a message box.
                m_SapHelper.WorksheetChanged(sheet, Target)

                UpdateRibbon()

                Try
                    Globals.ThisWorkbook.Application.Run(MACRO_WORKBOOK_SHEETCHANGE_NAME, Sh, Target)
                Catch ex As Exception
                    m_Log.Error("Exception when calling user macro 'sap_customer_workbook_sheetchange'.", ex)
                End Try

            Catch ex As Exception
                m_Log.Error("DocEventHandler_WorksheetChange", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub DocEventHandler_WorksheetSelectionChange(ByVal Sh As Object, ByVal Target As Excel.Range) Handles ThisApplication.SheetSelectionChange
        If m_EventsDisabled Then Exit Sub

        Dim sheet As Excel.Worksheet = TryCast(Sh, Excel.Worksheet)

        If sheet IsNot Nothing AndAlso Singleton.Instance.IsHomeWorkbook(sheet.Parent) Then
            Try
                m_SapHelper.WorksheetSelectionChanged(sheet, Target)
            Catch ex As Exception
                m_Log.Error("DocEventHandler_WorksheetSelectionChange", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

#Region "RibbonRunMacros"
    ''' <summary>
    ''' The ten optional strings are passed unchanged to m_SapHelper.Logon. An open connection is
    ''' logged off first, so every call starts a fresh logon.
    ''' </summary>
    Public Sub Logon(Optional para0 As String = "", Optional para1 As String = "", Optional para2 As String = "", Optional para3 As String = "", Optional para4 As String = "", Optional para5 As String = "", Optional para6 As String = "", Optional para7 As String = "", Optional para8 As String = "", Optional para9 As String = "")

        ' The cursor is saved here so the Finally block can restore it whether the logon succeeds
        ' or throws.
        Dim oldAppCursor As Excel.XlMousePointer = AppCursor

        AppCursor = Excel.XlMousePointer.xlWait

        Try
            If IsConnected Then
                m_SapHelper.LogOff()
            End If

            m_SapHelper.Logon(para0, para1, para2, para3, para4, para5, para6, para7, para8, para9)

            'optimization: get the texts for the buttons now and cache them
            m_ButtonTexts = m_SapHelper.GetTextsForIDs(m_ButtonTextIDs)
            AddRibbonTexts()

            'show the logon text in the status bar after saplogon
            If Globals.ThisWorkbook.IsConnected Then
                StatusBarText = R3Text("LGO")
            Else
                StatusBarText = String.Empty
            End If

        Catch ex As Exception
            m_Log.Error("Logon", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = oldAppCursor

            ' The ribbon is refreshed even after a failed logon, so its state matches whatever
            ' connection remains.
            UpdateRibbon()
        End Try
    End Sub

#End Region

End Class
