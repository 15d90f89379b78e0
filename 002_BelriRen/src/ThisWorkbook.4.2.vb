' Exposes the workbook's ribbon and menu commands as thin wrappers that hand the real work to
' m_SapHelper or Main, often passing the active worksheet's code name or its active matrix header.
' Most commands first check IsConnected and, when disconnected, show the ZCL text and return
' without calling anything. The longer-running commands switch AppCursor to the wait cursor before
' their Try block and reset it in Finally, so an early Exit Sub or an exception still restores it.
' Failures are logged through m_Log and shown in a message box titled with the SAX text.
' CSapWorkbookException is handled apart from other errors and is never logged.
Imports Excel = Microsoft.Office.Interop.Excel
<Microsoft.VisualBasic.ComClass()>
<System.Runtime.InteropServices.ComVisible(True)>
<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0)>
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    ''' <summary>
    ''' Menu option SSC for cell - the method, which should work with currently active cell
    ''' </summary>
    Friend Sub ShowCellSource()
        ' While disconnected, no helper method is reached; the user only gets an exclamation box
        ' with the ZCL text.
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            ' Traces the single active cell at the moment of the command, not the whole selection.
            m_SapHelper.TraceSource(Application.ActiveCell)
        Catch ex As Exception
            m_Log.Error("ShowTraceSource", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Lock / unlock selected rows / number of rows / last row and column
    ''' </summary>
    Friend Sub LockUnlock()

        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            ' UpdateRibbon sits inside the Try, so the ribbon is refreshed only when LockUnlock
            ' completes without throwing.
            m_SapHelper.LockUnlock()

            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("LockUnlock", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Security release
    ''' </summary>
    Friend Sub SecurityRelease()

        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Set before the Try so that the Finally below always puts the cursor back to xlDefault,
        ' even when ShowRelease throws.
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

    ''' <summary>
    ''' call JModif to allow adding new tasks to work folder.
    ''' </summary>
    Overloads Sub JobManager()

        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            ' The header is looked up from the active worksheet's code name and passed as
            ' returned; this command does not change the cursor.
            m_SapHelper.JobManager(GetActiveMatrixHeader(ActiveWorksheet.GetCodeName))

        Catch ex As Exception
            m_Log.Error("JobManager", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Execute background job
    ''' </summary>
    ''' <param name="aJobId">Background job id</param>
    Overloads Sub ExecuteJob(ByVal aJobId As String)
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            ' The job id is handed on unchanged; no cursor change is made for this call.
            m_SapHelper.ExecuteJob(aJobId)
        Catch ex As Exception
            m_Log.Error("ExecuteJob", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Download Data of active matrix :
    ''' Data for GNV, BNV and UNV required by active matrix 
    ''' </summary>
    Public Sub DownloadData()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            ' Resolves the active matrix of the current sheet through its code name.
            Dim lActiveMatrix = GetActiveMatrixHeader(ActiveWorksheet.GetCodeName)

            ' False asks for the whole matrix, whereas DownloadActiveMatrixSelection passes True
            ' for the selected range only.
            Main.DownloadMatrix(lActiveMatrix, False)
        Catch ex As CSapWorkbookException
            ' This exception carries its own icon; None means the message is suppressed entirely,
            ' and nothing is logged in this branch.
            If ex.MessageIcon <> MessageBoxIcon.None Then MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
        Catch ex As Exception
            m_Log.Error("Exception in method DownloadData", ex)
            ' ToString is shown rather than Message, so the user sees the full exception text
            ' including the stack trace.
            MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    Friend Sub DownloadActiveMatrixSelection()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            ' Read selection
            Dim lSelection = TryCast(Globals.ThisWorkbook.Application.Selection, Excel.Range)
            ' The selection must span at least two rows and two columns; A1:A5 has one column and
            ' fails, while A1:B2 passes.
            If lSelection IsNot Nothing AndAlso lSelection.Columns.Count > 1 AndAlso lSelection.Rows.Count > 1 Then
                ' Only single selection is allowed
                If lSelection.Areas.Count > 1 Then
                    ' Exit Sub inside the Try still runs the Finally block, so the cursor is reset
                    ' on this path too.
                    MessageBox.Show(R3Text("S1A"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                Dim lActiveMatrix = GetActiveMatrixHeader(ActiveWorksheet.GetCodeName)
                If lActiveMatrix Is Nothing Then
                    ' Unlike the other messages, this text is a fixed English string rather than
                    ' an R3Text lookup.
                    MessageBox.Show("No Active matrix is selected, please first select active matrix on ribbon ""Data matrix""", R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    ' True limits the download to the current selection of the active matrix.
                    Main.DownloadMatrix(lActiveMatrix, True)
                End If
                Exit Sub
            End If

            ' Reached when the selection is not a range or is smaller than two rows by two
            ' columns.
            MessageBox.Show(R3Text("S44"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        Catch ex As Exception
            m_Log.Error("Exception in method ReadSelection:", ex)
            MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub


    ''' <summary>
    ''' Download Data of whole workbook :
    ''' Data for GNV, BNV and UNV required by workbook 
    ''' </summary>
    Public Sub DownloadDataWKB()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            ' Takes no sheet argument; the whole workbook is processed.
            Main.mnuDownloadDataWKB()

        Catch ex As Exception
            m_Log.Error("Download Data WKB", ex)
            MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Download Data of whole worksheet :
    ''' Data for GNV, BNV and UNV required by worksheet 
    ''' </summary>
    Public Sub DownloadDataWKS()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            ' Only the active worksheet, identified by its code name, is downloaded.
            Main.mnuDownloadDataWKS(ActiveWorksheet.GetCodeName)

        Catch ex As Exception
            m_Log.Error("Download Data WKS", ex)
            MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' UploadData of current worksheet: Upload matrices for currect worksheet
    ''' </summary>
    Friend Sub UploadDataWks()

        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            ' Both the workbook object and the active sheet's code name are handed to the upload.
            Main.mnuUploadDataWKS(Globals.ThisWorkbook, ActiveWorksheet.GetCodeName)

        Catch ex As CSapWorkbookException

            ' Same rule as in DownloadData: an icon of None keeps the exception silent.
            If ex.MessageIcon <> MessageBoxIcon.None Then MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)

        Catch ex As Exception
            m_Log.Error("Upload Data WKS", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' UploadData of current workbook: Upload matrices for all worksheet in workbook
    ''' </summary>
    Friend Sub UploadDataWkb()
        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            ' Uploads the matrices of every worksheet, so only the workbook object is passed.
            Main.mnuUploadDataWKB(Globals.ThisWorkbook)

        Catch ex As CSapWorkbookException

            ' Shown only when the exception specifies an icon other than None.
            If ex.MessageIcon <> MessageBoxIcon.None Then MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)

        Catch ex As Exception
            m_Log.Error("Upload Data WKS", ex)
            MessageBox.Show(ex.ToString, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Administration menu Create / Modify structure structure
    ''' </summary>
    Friend Sub StructureOperation()

        If Not IsConnected Then
            MessageBox.Show(R3Text("ZCL"), R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            Dim lWorksheet = Globals.ThisWorkbook.ActiveWorksheet
            ' With no active worksheet the operation is skipped, but UpdateRibbon still runs
            ' below.
            If lWorksheet IsNot Nothing Then
                m_SapHelper.StructureOperation(lWorksheet)
            End If
            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("StructureRefresh", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Change active matrix for current worksheet
    ''' </summary>
    ''' <param name="aMatrixName">Matrix name</param>
    Friend Sub RibbonMatrixDropdownChanged(ByVal aMatrixName As String)

        ' No IsConnected check precedes this call; any failure from SetActiveMatrix surfaces as an
        ' error message instead.
        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            Dim lWorksheet = Globals.ThisWorkbook.ActiveWorksheet
            ' Stores the chosen matrix name for the active sheet; UpdateRibbon afterwards redraws
            ' the ribbon from that new state.
            m_SapHelper.SetActiveMatrix(lWorksheet, aMatrixName)
            UpdateRibbon()
        Catch ex As Exception
            m_Log.Error("RibbonMatrixDropdownChanged", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlDefault
        End Try
    End Sub

    ''' <summary>
    ''' Modify SAP Cell method
    ''' </summary>
    ''' <param name="aTemplate">SAP template</param>
    ''' <param name="aCharId">Characteristic Identifier</param>
    ''' <param name="aValueOrReference">Cell Value (or reference to worksheet cell)</param>
    ''' <param name="aIndent">Indent (value "" for no change, value "null" for delete value)</param>
    ''' <param name="aIsSet">Is Set. Parameter reserved for future - applicable for report and query cubes only</param>
    ''' <param name="aTextType">Text type. Parameter reserved for future</param>
    ''' <param name="aCompoundChar">Compound Characteristic Identifier</param>
    ''' <returns>Modify result</returns>
    Public Function ModifySAPCell(Optional ByVal aTemplate As String = "", Optional ByVal aCharId As String = "", Optional ByVal aValueOrReference As Object = Nothing, Optional ByVal aIndent As Object = Nothing, Optional ByVal aIsSet As Object = Nothing, Optional ByVal aTextType As Object = Nothing, Optional ByVal aCompoundChar As String = "") As String

        Dim lResult As String = String.Empty

        ' The previous cursor is saved and restored in Finally rather than forced to xlDefault, so
        ' a caller that already shows the wait cursor keeps it.
        Dim cursor As Microsoft.Office.Interop.Excel.XlMousePointer = AppCursor
        AppCursor = Microsoft.Office.Interop.Excel.XlMousePointer.xlWait

        Try
            Dim lIndent As Nullable(Of Integer) = Nothing
            ' A value such as "2" becomes 2; Nothing stays null, and a non-numeric value makes
            ' CInt throw, which ends in the Catch with an empty result.
            If aIndent IsNot Nothing Then lIndent = CInt(aIndent)
            Dim lIsSet As Nullable(Of Boolean) = Nothing
            ' Only the exact string "1" gives True; "0", "true" or any other value gives False,
            ' and Nothing leaves the value null.
            If aIsSet IsNot Nothing Then lIsSet = String.Compare(CStr(aIsSet), "1", StringComparison.InvariantCulture) = 0
            Dim lTextType As Nullable(Of SapConsBase.TextType) = Nothing
            ' Converts the raw argument to the SapConsBase.TextType enum; Nothing keeps it null.
            If aTextType IsNot Nothing Then lTextType = CType(aTextType, SapConsBase.TextType)
            ' Optional values are passed as nullable types so the helper can distinguish an
            ' omitted argument from a supplied one.
            lResult = m_SapHelper.ModifySAPCell(aTemplate, aCharId, aValueOrReference, lIndent, lIsSet, lTextType, aCompoundChar)
        Catch ex As Exception
            m_Log.Error("ModifySAPCell", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            AppCursor = cursor
        End Try

        ' Returns String.Empty whenever the helper call fails, after the error has been logged and
        ' shown.
        Return lResult
    End Function

    ''' <summary>
    ''' Build ribbon UI - adds ribbon icons and texts
    ''' </summary>
    Private Sub BuildRibbon()
        ' Icons are added before the texts.
        AddRibbonIcons()
        AddRibbonTexts()
    End Sub

End Class
