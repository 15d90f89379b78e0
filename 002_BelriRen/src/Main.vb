' Main holds the entry points behind the add-in's commands and workbook and worksheet events, and
' each one acts on the shared GLOBALS.ThisWorkbook. Most commands follow one pattern: check the
' active cell or sheet, log BEGIN, get a non-modal form from GetInstanceOfNonModalForm, initialize
' it only when it was just created, show it, and log END in a Finally block. Logon connects,
' re-evaluates cells that still show UNKNOWN_VALUE, stores the UI texts and may start a workbook
' download. UpDownloadMatrix is the shared download and upload path: it builds vectors and then
' calls GetData or SetData. WorksheetSelectionChanged records the selected cell's formula and
' address in fields that WorksheetChanged reads to rebuild an overwritten SAPCell formula, and
' WorksheetChanged sets the flag that lets SapF4Help skip its work.
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class Main
    ''' <summary>
    ''' One shared logger for the class, so every instance writes to the same log category.
    ''' </summary>
    Private Shared ReadOnly m_Log As SAPConsBase.Logging.ILog = SAPConsBase.Logging.CLogManager.GetLogger(GetType(Main))

#Region "declarations"
    ''' <summary>
    ''' Marker text that Logon searches for in the values of visible sheets to find cells that still
    ''' need evaluation after connecting.
    ''' </summary>
    Friend Const UNKNOWN_VALUE As String = "# ??? #"

    ''' <summary>
    ''' The constructor sets this to False.
    ''' </summary>
    Public Property IsF4Disabled As Boolean

    ''' <summary>
    ''' Besides the base constructor, this only resets IsF4Disabled and logs the creation time in
    ''' invariant culture.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        IsF4Disabled = False
        m_Log.Debug("Initializing SAPXLHelper" + DateTime.Now.ToString(System.Globalization.CultureInfo.InvariantCulture))
    End Sub

#End Region 'declarations

#Region "SAP Button Main"

#Region "Aspect"

    ''' <summary>
    ''' The aspect form is non-modal and reused, so Initialize runs only on the call that creates
    ''' it, and later calls just show the existing instance with its current state.
    ''' </summary>
    Friend Sub SelectAspect()
        m_Log.Info("SelectAspect workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Dim mCreated As Boolean
            ' The code treats mCreated as True when a new instance was made, and uses it to decide
            ' whether to initialize.
            Dim mDlgDef As frmAspect = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmAspect), mCreated), frmAspect)
            If mCreated Then
                mDlgDef.Initialize()
            End If
            mDlgDef.Show()
        Finally
            m_Log.Info("SelectAspect workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'Aspect

#Region "Pivot"

    ''' <summary>
    ''' Opens the pivot definition form for the active cell. A cell with content is used only after
    ''' the user confirms the overwrite question. A workbook with its own password is refused with
    ''' an informational message before the form is opened.
    ''' </summary>
    Friend Sub ShowPivotForm()
        Dim aRange As Range = GLOBALS.ThisWorkbook.Application.ActiveCell
        If aRange Is Nothing OrElse aRange.Worksheet Is Nothing Then
            Throw New CSapWorkbookException("Select a cell on the sheet.", MessageBoxIcon.Information)
        End If

        ' CStr of an empty cell gives Nothing, which IsNullOrEmpty accepts, so an empty cell skips
        ' the question and a filled cell needs the answer Yes; No leaves the method without doing
        ' anything.
        If String.IsNullOrEmpty(CStr(aRange.Value)) OrElse (MessageBox.Show(Declaration.R3Text("OWD"), Declaration.R3Text("CEL") + ":" + aRange.Address(False, False), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
            ' The check comes after the question, so on a protected workbook the user is asked
            ' first and then refused.
            If GLOBALS.ThisWorkbook.HasMyPassword Then
                Throw New CSapWorkbookException(Declaration.R3Text("NPD"), MessageBoxIcon.Information)
            Else
                m_Log.Info("ShowPivotForm workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aRange.Address + " BEGIN")
                Try
                    Dim mCreated As Boolean
                    ' SetExcelInfo binds the form to the clicked cell only when the form is new; a
                    ' reused form keeps the cell it was first opened for.
                    Dim mDlgDef As frmPivot = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmPivot), mCreated), frmPivot)
                    If mCreated Then
                        mDlgDef.SetExcelInfo(aRange, Nothing)
                    End If

                    mDlgDef.Show()
                    ' Runs on every call, including calls that only bring an existing form to the
                    ' front.
                    mDlgDef.UpdateSize()
                Finally
                    m_Log.Info("ShowPivotForm workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aRange.Address + " END")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs a pivot action on the active cell's pivot table. When a stored XML definition matches
    ''' the pivot's name, the action runs on that definition. Otherwise the sheet's pivot tables are
    ''' counted: with exactly one, the dialog's OK handler runs without showing the dialog; with
    ''' several, the dialog is shown so the user can pick; with none, nothing happens.
    ''' </summary>
    Friend Sub ProcessPivotAction(ByVal aPivotAction As PivotAction)
        Dim aRange As Range = GLOBALS.ThisWorkbook.Application.ActiveCell
        If aRange Is Nothing OrElse aRange.Worksheet Is Nothing Then
            Throw New CSapWorkbookException("Select a cell on the sheet.", MessageBoxIcon.Information)
        End If
        m_Log.Info("ProcessPivotAction workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aRange.Address + " BEGIN")
        Try
            ' Creates the storage on first use so the lookup below can query the PivotTables list
            ' without a Nothing check.
            If GLOBALS.ThisWorkbook.PivotTableStorage Is Nothing Then
                GLOBALS.ThisWorkbook.PivotTableStorage = New CPivotTableCollectionXml
            End If

            Dim mPvtDefFromXml As CPivotTableXml = Nothing
            Try
                ' Excel raises an error when the cell is not inside a pivot table, and the Catch
                ' turns that into "no stored definition", so the sheet-level branch runs.
                Dim mPivotName As String = aRange.PivotCell.PivotTable.Name
                ' SingleOrDefault also throws when two stored definitions share the name; the same
                ' Catch treats that as no match.
                mPvtDefFromXml = GLOBALS.ThisWorkbook.PivotTableStorage.PivotTables.SingleOrDefault(Function(p) String.Compare(p.Name, mPivotName, StringComparison.InvariantCulture) = 0)
            Catch aEx As System.Exception
                mPvtDefFromXml = Nothing
            End Try

            ' Using disposes the dialog after whichever branch ran, including after ShowDialog
            ' returns.
            Using mDlgActionPivot As New frmRefreshPvt(aRange.Worksheet, aPivotAction)
                If (mPvtDefFromXml IsNot Nothing) Then
                    mDlgActionPivot.ExecuteAction(mPvtDefFromXml)
                Else
                    ' The count covers every pivot table on the active cell's sheet, not only the
                    ' one under the cell.
                    Dim mPivotCount As Integer = CType(aRange.Worksheet.PivotTables(), PivotTables).Count
                    If (mPivotCount > 0) Then
                        ' With a single pivot table there is nothing to choose, so the OK handler
                        ' is called directly with Nothing sender and arguments instead of showing
                        ' the dialog.
                        If (mPivotCount = 1) Then
                            ' The workbook is unlocked so the pivot action can change protected
                            ' cells, and AutoLock in Finally restores protection even when the
                            ' action throws.
                            GLOBALS.ThisWorkbook.AutoUnlock()
                            Try
                                mDlgActionPivot.cmdOK_Click(Nothing, Nothing)
                                ' Pending window messages are processed before the workbook is
                                ' locked again.
                                System.Windows.Forms.Application.DoEvents()
                            Finally
                                GLOBALS.ThisWorkbook.AutoLock()
                            End Try
                        Else
                            ' Same unlock and relock pairing as the single-table case, here around
                            ' the modal dialog.
                            GLOBALS.ThisWorkbook.AutoUnlock()
                            Try
                                mDlgActionPivot.ShowDialog()
                                System.Windows.Forms.Application.DoEvents()
                            Finally
                                GLOBALS.ThisWorkbook.AutoLock()
                            End Try
                        End If
                    End If
                End If
            End Using
        Finally
            m_Log.Info("ProcessPivotAction workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aRange.Address + " END")
        End Try
    End Sub

#End Region 'Pivot

#Region "Values"

    ''' <summary>
    ''' Opens the value selection form for the active cell and the given usage and characteristic. A
    ''' filled cell needs Yes to the overwrite question, and No and Cancel both end the command. For
    ''' RngRF usage the user must also pick a reference range first.
    ''' </summary>
    Friend Sub Values(ByVal aUsage As SAPConsBase.UsageType, ByVal aCharId As String)
        Dim aRange As Range = GLOBALS.ThisWorkbook.Application.ActiveCell
        If aRange Is Nothing OrElse aRange.Worksheet Is Nothing Then
            Throw New CSapWorkbookException("Select a cell on the sheet.", MessageBoxIcon.Information)
        End If

        m_Log.Info("Values workbook=" + GLOBALS.ThisWorkbook.FullName + " sheet=" + aRange.Worksheet.GetCodeName() + " cell=" + aRange.Address + " code=" + aUsage.ToString() + " BEGIN")
        Try
            Dim mResult As DialogResult = System.Windows.Forms.DialogResult.Yes
            ' Whitespace-only cells count as empty here and skip the question.
            If Not String.IsNullOrWhiteSpace(CStr(aRange.Value)) Then
                mResult = MessageBox.Show(Declaration.R3Text("OWD"), Declaration.R3Text("CEL") + ": " + aRange.Address(False, False), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            End If
            If mResult = DialogResult.Yes Then
                Dim mRange As Range = Nothing
                ' ask for reference
                If aUsage = SAPConsBase.UsageType.RngRF Then
                    ' InputBox type 8 returns a Range reference; when the user cancels it returns
                    ' False, TryCast makes that Nothing, and the method exits, with the Finally
                    ' block still logging END.
                    mRange = TryCast(GLOBALS.ThisWorkbook.Application.InputBox(Declaration.R3Text("SVC"), Declaration.R3Text("ATT"), aRange.Address, , , , , 8), Range)
                    If mRange Is Nothing Then
                        Exit Sub
                    End If
                End If
                ' The matrix header comes from the sheet's code name, so it is the matrix
                ' currently active on that sheet.
                Dim aMatrixHeader As CMatrixHeader = GLOBALS.ThisWorkbook.GetActiveMatrixHeader(aRange.Worksheet.GetCodeName())

                Dim mCreated As Boolean
                Dim mDlgDef As frmValue = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmValue), mCreated), frmValue)
                ' Environment and SetExcelInfo are applied on every call, so a reused form is
                ' pointed at the new cell and usage even though it is not shown again below.
                mDlgDef.Environment = aUsage
                mDlgDef.SetExcelInfo(aMatrixHeader, aCharId, aRange, Nothing, False, "", SAPConsBase.TextType.LongText)
                ' ExcelRange and Show run only for a new form; mRange is Nothing unless the usage
                ' is RngRF.
                If mCreated Then
                    If aUsage = SAPConsBase.UsageType.RngRF Then
                        mDlgDef.ExcelRange = mRange
                    End If
                    ' The wait cursor covers the time Show takes to load the form, and Finally
                    ' restores the previous cursor even if Show throws.
                    Dim mOldCursor As XlMousePointer = GLOBALS.ThisWorkbook.AppCursor
                    GLOBALS.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait
                    Try
                        mDlgDef.Show()
                    Finally
                        GLOBALS.ThisWorkbook.AppCursor = mOldCursor
                    End Try
                End If
            End If
        Finally
            m_Log.Info("Values workbook=" + GLOBALS.ThisWorkbook.FullName + " sheet=" + aRange.Worksheet.GetCodeName() + " cell=" + aRange.Address + " code=" + aUsage.ToString() + " END")
        End Try
    End Sub

#End Region 'Values

#Region "Options"

    ''' <summary>
    ''' Same create-once, initialize-once, show-every-time pattern as SelectAspect, for the options
    ''' form.
    ''' </summary>
    Friend Sub ShowOptions()
        m_Log.Info("ShowOptions workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Dim mCreated As Boolean
            Dim mDlgDef As frmOptions = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmOptions), mCreated), frmOptions)
            If mCreated Then
                mDlgDef.Initialize()
            End If
            mDlgDef.Show()
        Finally
            m_Log.Info("ShowOptions workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'Options

#End Region 'SAP Button Main

#Region "Sapbutton2 REL"

    ''' <summary>
    ''' Connects the workbook. With para0 empty the logon dialog is shown; with a recognized para0
    ''' the logon runs from the parameters without the dialog; any other para0 ends the command.
    ''' After a successful connection it re-evaluates cells showing UNKNOWN_VALUE, stores UI texts,
    ''' checks matrix backups and may download data.
    ''' </summary>
    Friend Sub Logon(Optional ByVal para0 As String = "", Optional ByVal para1 As String = "", Optional ByVal para2 As String = "", Optional ByVal para3 As String = "", Optional ByVal para4 As String = "", Optional ByVal para5 As String = "", Optional ByVal para6 As String = "", Optional ByVal para7 As String = "", Optional ByVal para8 As String = "", Optional ByVal para9 As String = "")
        ' True only for a logon from parameters; it suppresses both questions later in the method,
        ' so a parameter logon never asks about automatic refresh or reloading.
        Dim mIsLoggedOn As Boolean = False
        m_Log.Info("Logon, workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Using mLogonDlg As New frmLogon
                ' If there is no connection to SAP
                If (String.IsNullOrEmpty(para0) = False) Then
                    ' Set before the logon is tried, so it marks how the logon was requested, not
                    ' whether it worked.
                    mIsLoggedOn = True
                    Dim mLogonData As SAPConsBase.CLogonData
                    ' Access
                    If String.Compare(para0, "MS Access", StringComparison.InvariantCulture) = 0 Then
                        ' Access branch: para1 user, para2 password, para3 system id, and
                        ' AccessUser is fixed.
                        mLogonData = New SAPConsBase.CLogonData(SAPConsBase.LogonType.Access)
                        mLogonData.User = para1
                        mLogonData.Password = para2
                        mLogonData.SystemId = para3
                        mLogonData.AccessUser = "Admin"
                        ' R3
                    ElseIf String.Compare(para0, "R/3", StringComparison.InvariantCulture) = 0 Then
                        ' R3 branch: para1 system id, para2 logon group, para3 user, para4
                        ' password, para5 language, para7 client, para9 number, and the server
                        ' comes from para8 or para6 depending on para2.
                        mLogonData = New SAPConsBase.CLogonData(SAPConsBase.LogonType.R3)
                        mLogonData.SystemId = para1
                        mLogonData.Group = para2
                        ' if para2 is entered, use logon group and take app servers from value of para8
                        If String.IsNullOrEmpty(para2) = False Then
                            ' With a group given, load balancing is used and the server comes from
                            ' para8; para6 is ignored.
                            mLogonData.Subtype = SAPConsBase.LogonSubtype.LoadBalancing
                            mLogonData.Server = para8
                        Else
                            ' Without a group, a standard logon uses the server from para6 and
                            ' ignores para8.
                            mLogonData.Subtype = SAPConsBase.LogonSubtype.Standard
                            mLogonData.Server = para6
                        End If
                        mLogonData.User = para3
                        mLogonData.Password = para4
                        mLogonData.Langu = para5
                        mLogonData.Client = para7
                        mLogonData.Number = para9
                    Else
                        ' An unrecognized para0 ends the method here; the Finally block still logs
                        ' END.
                        Exit Sub
                    End If

                    ' Only a successful logon replaces the workbook's connection; on failure the
                    ' old value stays and IsConnected decides below whether to go on.
                    If mLogonDlg.Logon(mLogonData, True) Then
                        GLOBALS.ThisWorkbook.SAPConnection = mLogonDlg.SAPConnection
                    End If
                Else
                    ' Dialog cancel leaves SAPConnection unchanged.
                    If mLogonDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        GLOBALS.ThisWorkbook.SAPConnection = mLogonDlg.SAPConnection
                    End If
                End If
            End Using
            ' Without a connection none of the text, backup or refresh steps below run.
            If GLOBALS.ThisWorkbook.IsConnected = False Then
                Exit Sub
            End If

            ' look if matrix-sheets exist, when they were critically hidden but in appWorkbook file it is being assumed that this was done with logical reaspon by the user
            ' + look for Unknown values and handle R3
            For Each mSheetRef As Worksheet In GLOBALS.ThisWorkbook.Worksheets
                ' Hidden and very hidden sheets are not searched; only visible sheets are
                ' re-evaluated.
                If Not ((mSheetRef.Visible = XlSheetVisibility.xlSheetHidden) Or (mSheetRef.Visible = XlSheetVisibility.xlSheetVeryHidden)) Then
                    ' Searches cell values, not formulas, so a cell is found by what it currently
                    ' displays.
                    Dim mFound As Excel.Range = mSheetRef.UsedRange.Find(UNKNOWN_VALUE, LookIn:=XlFindLookIn.xlValues, SearchDirection:=XlSearchDirection.xlNext)
                    Dim mInitialFound As Excel.Range = Nothing
                    ' Counts how often the anchor cell has been dropped; after two drops the
                    ' anchor is kept and the loop can end by wrapping back to it.
                    Dim mTryIterate = 0
                    ' Ends when FindNext returns Nothing, when any call throws, or when FindNext
                    ' wraps back to the anchor's address. For example, with markers in A1, A5 and
                    ' A9 that stay unresolved: A1 becomes the anchor, is dropped at A5 (count 1),
                    ' A9 becomes the anchor, is dropped at A1 (count 2), A5 becomes the anchor,
                    ' and the loop exits when FindNext returns A5 again.
                    Do While mFound IsNot Nothing
                        Try
                            Dim mFormula As String = CStr(mFound.Formula)
                            If (Not String.IsNullOrEmpty(mFormula)) Then
                                ' Assigning a SAPCell formula back to itself makes Excel evaluate
                                ' it again, which can replace the marker with a real value.
                                If (mFormula.StartsWith("=SAPCell", StringComparison.InvariantCulture)) Then
                                    ' calculate formula (rename UnknownVar to CompCell was done when app started)
                                    mFound.Formula = mFound.Formula
                                End If
                            End If
                            ' After the recalculation, the first found cell that still shows the
                            ' marker becomes the anchor for wrap-around detection.
                            If mInitialFound Is Nothing Then
                                Dim mFoundValue As String = CStr(mFound.Value)
                                If (Not String.IsNullOrEmpty(mFoundValue)) AndAlso mFoundValue.IndexOf(UNKNOWN_VALUE, StringComparison.InvariantCulture) <> -1 Then
                                    mInitialFound = mFound
                                End If
                            Else
                                ' If the anchor still shows the marker and fewer than two drops
                                ' have happened, it is cleared so a later cell can become the
                                ' anchor.
                                Dim mInitialFoundValue As String = CStr(mInitialFound.Value)
                                If (Not String.IsNullOrEmpty(mInitialFoundValue)) AndAlso mInitialFoundValue.IndexOf(UNKNOWN_VALUE, StringComparison.InvariantCulture) <> -1 AndAlso mTryIterate < 2 Then ' try to find another unknown value to list out of R3 info. if not change to descriptive value
                                    mInitialFound = Nothing
                                    mTryIterate += 1
                                End If
                            End If

                            ' FindNext continues from the current cell and wraps to the start of
                            ' the used range, which is why the anchor comparison below is needed
                            ' to stop.
                            mFound = mSheetRef.UsedRange.FindNext(mFound)
                        Catch ex As System.Exception
                            ' Any COM error during the scan ends the scan of this sheet only; the
                            ' next sheet is still searched.
                            mFound = Nothing
                        End Try
                        ' Addresses are compared as strings, so reaching the anchor cell again is
                        ' detected even though FindNext returns a new Range object.
                        If (mInitialFound IsNot Nothing) And (mFound IsNot Nothing) Then
                            If String.Compare(mInitialFound.Address, mFound.Address, StringComparison.InvariantCulture) = 0 Then
                                ' second round find found the first found again
                                Exit Do
                            End If
                        End If
                    Loop
                End If
            Next
            ' Only interactive logons reach this question, and only while automatic refresh is not
            ' yet available.
            If mIsLoggedOn = False Then
                If GLOBALS.ThisWorkbook.IsAutomaticalRefreshAvailable = False Then
                    ' Any answer other than Yes turns automatic refresh on and saves that choice;
                    ' Yes leaves the setting as it was.
                    If MessageBox.Show(Declaration.R3Text("DE1") + " " + Declaration.R3Text("DE2") + " " + Declaration.R3Text("DE3") + " " + Declaration.R3Text("DE4") + Environment.NewLine + Declaration.R3Text("DE5"), Declaration.R3Text("SAX"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then ' not normal yes/No question but yes=No=cancel=false
                        GLOBALS.ThisWorkbook.CanRefreshDataAutomatically = True
                        Dim mOptionsSet As SAPConsBase.Configuration.COptionsConfigSection = SAPConsBase.Configuration.CSettings.LoadOptionsSettings()
                        GLOBALS.ThisWorkbook.IsAutomaticalRefreshAvailable = True
                        ' IsRefreshDisabled is stored as the negation of the flag just set to
                        ' True, so the saved value is False.
                        mOptionsSet.IsRefreshDisabled.Value = Not GLOBALS.ThisWorkbook.IsAutomaticalRefreshAvailable
                        ' Minimal save mode writes only settings that differ from inherited
                        ' values.
                        mOptionsSet.CurrentConfiguration.Save(System.Configuration.ConfigurationSaveMode.Minimal)
                    End If
                End If
            End If

            ' R3Text returns "<key>: TEXT_NOT_FOUND" for unknown keys, and the literal comparisons
            ' below use that form to detect a missing entry and fall back to a built-in default.
            Dim mLogonText As String = String.Empty
            Dim mTextSet As SAPConsBase.Configuration.CTextConfigSection = SAPConsBase.Configuration.CSettings.LoadTextSettings()
            ' look for existing name for SAP Interactive Excel
            mLogonText = Declaration.R3Text("SAX", mTextSet)
            ' The lookup uses the freshly loaded text set, not any cached one.
            If String.Compare(mLogonText, "SAX: TEXT_NOT_FOUND", StringComparison.InvariantCulture) <> 0 Then
                GLOBALS.ThisWorkbook.TextSapInteractiveExcel = mLogonText
            Else
                GLOBALS.ThisWorkbook.TextSapInteractiveExcel = "SAP Interactive Excel"
            End If
            ' look for missing SAP Texts
            mTextSet.SetText("SAX", GLOBALS.ThisWorkbook.TextSapInteractiveExcel)
            ' With documentation info available, the caption also shows user and database, for
            ' example "Name (USER @ DB)"; without it, only the product text is shown.
            Dim aDocuInstance As SAPConsBase.CDocuInstance = GLOBALS.ThisWorkbook.SAPConnection.Documentation()
            If aDocuInstance Is Nothing Then
                GLOBALS.ThisWorkbook.Caption = GLOBALS.ThisWorkbook.TextSapInteractiveExcel
            Else
                GLOBALS.ThisWorkbook.Caption = GLOBALS.ThisWorkbook.TextSapInteractiveExcel + " (" + aDocuInstance.User + " @ " + aDocuInstance.Database + ")"
            End If
            ' Same lookup and fallback as for the product name, for the logon caption text.
            mLogonText = Declaration.R3Text("LON", mTextSet)
            If String.Compare(mLogonText, "LON: TEXT_NOT_FOUND", StringComparison.InvariantCulture) <> 0 Then
                GLOBALS.ThisWorkbook.TextLogon = mLogonText
            Else
                GLOBALS.ThisWorkbook.TextLogon = "Logon"
            End If

            ' Each key is read through R3Text and written back into the loaded text set, so the
            ' set holds an entry for every listed key before the single save at the end; LON takes
            ' the already resolved TextLogon instead.
            mTextSet.SetText("BRW", Declaration.R3Text("BRW", mTextSet))
            mTextSet.SetText("MOR", Declaration.R3Text("MOR", mTextSet))
            mTextSet.SetText("LGA", Declaration.R3Text("LGA", mTextSet))
            mTextSet.SetText("LGC", Declaration.R3Text("LGC", mTextSet))
            mTextSet.SetText("LGF", Declaration.R3Text("LGF", mTextSet))
            mTextSet.SetText("LGO", Declaration.R3Text("LGO", mTextSet))
            mTextSet.SetText("LGP", Declaration.R3Text("LGP", mTextSet))
            mTextSet.SetText("LGR", Declaration.R3Text("LGR", mTextSet))
            mTextSet.SetText("LO0", Declaration.R3Text("LO0", mTextSet))
            mTextSet.SetText("LO1", Declaration.R3Text("LO1", mTextSet))
            mTextSet.SetText("LO2", Declaration.R3Text("LO2", mTextSet))
            mTextSet.SetText("LO3", Declaration.R3Text("LO3", mTextSet))
            mTextSet.SetText("LO4", Declaration.R3Text("LO4", mTextSet))
            mTextSet.SetText("LO5", Declaration.R3Text("LO5", mTextSet))
            mTextSet.SetText("LO6", Declaration.R3Text("LO6", mTextSet))
            mTextSet.SetText("LO7", Declaration.R3Text("LO7", mTextSet))
            mTextSet.SetText("LO8", Declaration.R3Text("LO8", mTextSet))
            mTextSet.SetText("LO9", Declaration.R3Text("LO9", mTextSet))
            mTextSet.SetText("LOA", Declaration.R3Text("LOA", mTextSet))
            mTextSet.SetText("LOB", Declaration.R3Text("LOB", mTextSet))
            mTextSet.SetText("LOD", Declaration.R3Text("LOD", mTextSet))
            mTextSet.SetText("LOE", Declaration.R3Text("LOE", mTextSet))
            mTextSet.SetText("LOF", Declaration.R3Text("LOF", mTextSet))
            mTextSet.SetText("LOG", Declaration.R3Text("LOG", mTextSet))
            mTextSet.SetText("LOH", Declaration.R3Text("LOH", mTextSet))
            mTextSet.SetText("LOJ", Declaration.R3Text("LOJ", mTextSet))
            ' Uses the value chosen above, so the stored text equals what the workbook now shows.
            mTextSet.SetText("LON", GLOBALS.ThisWorkbook.TextLogon)
            mTextSet.SetText("LOP", Declaration.R3Text("LOP", mTextSet))
            mTextSet.SetText("LOR", Declaration.R3Text("LOR", mTextSet))
            mTextSet.SetText("LOS", Declaration.R3Text("LOS", mTextSet))
            mTextSet.SetText("LOT", Declaration.R3Text("LOT", mTextSet))
            mTextSet.SetText("LOU", Declaration.R3Text("LOU", mTextSet))
            mTextSet.SetText("LOV", Declaration.R3Text("LOV", mTextSet))
            mTextSet.SetText("LOX", Declaration.R3Text("LOX", mTextSet))
            mTextSet.SetText("LOY", Declaration.R3Text("LOY", mTextSet))
            mTextSet.SetText("LOZ", Declaration.R3Text("LOZ", mTextSet))
            mTextSet.SetText("PW1", Declaration.R3Text("PW1", mTextSet))
            mTextSet.SetText("USA", Declaration.R3Text("USA", mTextSet))
            mTextSet.SetText("PWA", Declaration.R3Text("PWA", mTextSet))
            mTextSet.SetText("SYS", Declaration.R3Text("SYS", mTextSet))
            mTextSet.SetText("OKY", Declaration.R3Text("OKY", mTextSet))
            mTextSet.SetText("DES", Declaration.R3Text("DES", mTextSet))
            mTextSet.SetText("USN", Declaration.R3Text("USN", mTextSet))
            mTextSet.SetText("CNS", Declaration.R3Text("CNS", mTextSet))
            mTextSet.SetText("EDT", Declaration.R3Text("EDT", mTextSet))
            mTextSet.SetText("DEL", Declaration.R3Text("DEL", mTextSet))
            mTextSet.SetText("SRT", Declaration.R3Text("SRT", mTextSet))
            mTextSet.SetText("STG", Declaration.R3Text("STG", mTextSet))
            mTextSet.SetText("SNC", Declaration.R3Text("SNC", mTextSet))
            mTextSet.SetText("SNE", Declaration.R3Text("SNE", mTextSet))
            mTextSet.SetText("DSC", Declaration.R3Text("DSC", mTextSet))
            mTextSet.SetText("GDS", Declaration.R3Text("GDS", mTextSet))
            mTextSet.SetText("REF", Declaration.R3Text("REF", mTextSet))
            mTextSet.SetText("NDM", Declaration.R3Text("NDM", mTextSet))
            mTextSet.SetText("EDT", Declaration.R3Text("EDT", mTextSet))
            mTextSet.SetText("PRF", Declaration.R3Text("PRF", mTextSet))
            mTextSet.SetText("900", Declaration.R3Text("900", mTextSet))
            mTextSet.SetText("901", Declaration.R3Text("901", mTextSet))
            mTextSet.SetText("937", Declaration.R3Text("937", mTextSet))
            mTextSet.SetText("981", Declaration.R3Text("981", mTextSet))
            mTextSet.SetText("982", Declaration.R3Text("982", mTextSet))
            mTextSet.SetText("983", Declaration.R3Text("983", mTextSet))
            mTextSet.SetText("UWB", Declaration.R3Text("UWB", mTextSet))
            mTextSet.SetText("UAL", Declaration.R3Text("UAL", mTextSet))
            mTextSet.SetText("USB", Declaration.R3Text("USB", mTextSet))
            mTextSet.SetText("XPR", Declaration.R3Text("XPR", mTextSet))
            mTextSet.SetText("UNA", Declaration.R3Text("UNA", mTextSet))
            mTextSet.SetText("UGM", Declaration.R3Text("UGM", mTextSet))
            mTextSet.SetText("UPG", Declaration.R3Text("UPG", mTextSet))
            mTextSet.SetText("UOP", Declaration.R3Text("UOP", mTextSet))
            mTextSet.SetText("TGT", Declaration.R3Text("TGT", mTextSet))
            mTextSet.SetText("SFX", Declaration.R3Text("SFX", mTextSet))
            mTextSet.SetText("PFX", Declaration.R3Text("PFX", mTextSet))
            mTextSet.SetText("PRP", Declaration.R3Text("PRP", mTextSet))
            mTextSet.SetText("SAA", Declaration.R3Text("SAA", mTextSet))
            mTextSet.SetText("UPF", Declaration.R3Text("UPF", mTextSet))
            mTextSet.SetText("UPC", Declaration.R3Text("UPC", mTextSet))
            mTextSet.SetText("UPS", Declaration.R3Text("UPS", mTextSet))
            mTextSet.SetText("CNU", Declaration.R3Text("CNU", mTextSet))
            mTextSet.SetText("CNV", Declaration.R3Text("CNV", mTextSet))
            ' One save writes all the texts set above.
            mTextSet.CurrentConfiguration.Save(System.Configuration.ConfigurationSaveMode.Minimal)
            ' Matrix definitions that differ from their saved backups are offered for undo once connected.
            GLOBALS.ThisWorkbook.MatrixHeaders.CheckBackup()
            ' F4Key check because can have to be removed when backup on connect
            ' Makes standard Excel F4 not dissapper when not connected
            GLOBALS.ThisWorkbook.SetF4Key(GLOBALS.ThisWorkbook.F4Key)

            ' Runs after the backup check and the F4 key reset, once the workbook is connected.
            GLOBALS.ThisWorkbook.MatrixHeaders.UpdateMatrixOnline()

            ' The download runs only when automatic refresh is both available and allowed for this
            ' workbook.
            If GLOBALS.ThisWorkbook.IsAutomaticalRefreshAvailable Then
                If GLOBALS.ThisWorkbook.CanRefreshDataAutomatically Then
                    ' The first non-data-entry matrix that is Loaded or Requested decides: one
                    ' workbook-wide download runs and the loop ends, so at most one download
                    ' happens however many matrices qualify.
                    For Each aMatHeader As CMatrixHeader In GLOBALS.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
                        If aMatHeader.IsDataEntry = False Then
                            If aMatHeader.InteractiveMode = SAPConsBase.MatrixModeType.Loaded OrElse
                               aMatHeader.InteractiveMode = SAPConsBase.MatrixModeType.Requested Then
                                ' Data Entry Matrix are not refreshed with DoRefreshWorkbook
                                If (mIsLoggedOn = False) Then
                                    ' Interactive logons ask first; any answer other than Yes ends
                                    ' the loop without downloading.
                                    Dim msgRes As DialogResult = MessageBox.Show(Declaration.R3Text("REL"), GLOBALS.ThisWorkbook.TextSapInteractiveExcel, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                    If (msgRes <> DialogResult.Yes) Then Exit For
                                End If
                                ' DownloadDataWKB covers the whole workbook, so the loop needs no
                                ' second pass.
                                GLOBALS.ThisWorkbook.DownloadDataWKB(False)
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Finally
            m_Log.Info("Logon, workbook=" + GLOBALS.ThisWorkbook.Name + " END")
        End Try
    End Sub

    ''' <summary>
    ''' Assumes a connection exists: Quit is called on the current connection before the reference
    ''' is cleared, so the next IsConnected check sees the workbook as offline.
    ''' </summary>
    Friend Sub LogOff()
        m_Log.Info("logging off workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            GLOBALS.ThisWorkbook.SAPConnection.Quit()
            GLOBALS.ThisWorkbook.SAPConnection = Nothing
        Finally
            m_Log.Info("logging off workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

    ''' <summary>
    ''' Downloads one matrix, optionally limited to the current selection. Data-entry matrices ask
    ''' before overwriting unless aSilent is set. The success flag of UpDownloadMatrix is not passed
    ''' on.
    ''' </summary>
    Friend Shared Sub DownloadMatrix(ByVal aMatrixHeader As CMatrixHeader, Optional ByVal aIntersectWithSelection As Boolean = False, Optional ByVal aSilent As Boolean = False)
        If aMatrixHeader Is Nothing Then
            Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing")
        End If
        ' The condition asks only when IsDataEntry is True and aSilent is False, for example a
        ' data-entry matrix opened from the menu; any other matrix, or a silent call, proceeds
        ' without asking.
        If Not (aMatrixHeader.IsDataEntry And Not aSilent) OrElse MessageBox.Show(Declaration.R3Text("OWU"), aMatrixHeader.SheetCodeName + ":" + aMatrixHeader.MatrixName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' An intersected download needs a single rectangular selection of at least two rows
            ' and two columns.
            If aIntersectWithSelection Then
                Dim aSelection As Range = TryCast(GLOBALS.ThisWorkbook.Application.Selection, Excel.Range)
                ' A 1x5 or 5x1 selection, or a selection that is not a range, fails here with the
                ' S44 message; a 3x4 block passes.
                If (aSelection Is Nothing) OrElse aSelection.Columns.Count <= 1 OrElse aSelection.Rows.Count <= 1 Then
                    Throw New CSapWorkbookException(Declaration.R3Text("S44"), MessageBoxIcon.Exclamation)
                Else
                    ' Multi-area selections, such as ranges picked with Ctrl, are refused with the
                    ' S1A message.
                    If aSelection.Areas.Count > 1 Then
                        Throw New CSapWorkbookException(Declaration.R3Text("S1A"), MessageBoxIcon.Exclamation)
                    End If
                End If
            End If
            ' aSetFlag False selects the download branch; validation and test run are off, and
            ' aCallNo 0 makes the shared text below be rebuilt.
            UpDownloadMatrix(aMatrixHeader, False, False, False, Nothing, , aIntersectWithSelection)
        End If
    End Sub

    ''' <summary>
    ''' Shared worker for download (aSetFlag False) and upload (aSetFlag True) of one matrix. It
    ''' checks required characteristics, builds vectors, then reads or writes data and reports the
    ''' result in message boxes. Exceptions are shown and swallowed, and the return value is False
    ''' only when SetData reports a missing required characteristic.
    ''' </summary>
    Friend Shared Function UpDownloadMatrix(ByVal aMatrixHeader As CMatrixHeader, ByVal aSetFlag As Boolean, Optional ByVal aCanValidate As Boolean = False, Optional ByVal aTestrun As Boolean = False, Optional ByVal aMatrices As List(Of CUploadMatrixInfo) = Nothing, Optional ByVal aCallNo As Integer = 0, Optional ByVal aIntersectWithSelection As Boolean = False) As Boolean
        If aMatrixHeader Is Nothing Then
            Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing")
        End If
        Dim mVectorData As New List(Of SAPConsBase.CVector)
        Dim mMsgOut As String = String.Empty
        ' A Static local keeps one builder across all calls; it is cleared and refilled only when
        ' aCallNo is 0, so calls with aCallNo greater than 0 reuse the text built by the first
        ' call of a series.
        Static movxTxtTmp As New StringBuilder
        Dim aTime As DateTime = Date.Now
        Dim mTime As DateTime = aTime

        m_Log.Perf("UpDownloadMatrix - " + aMatrixHeader.MatrixName + " - BEGIN")

        Dim mCanContinue As Boolean = True
        If (aSetFlag) Then
            GLOBALS.ThisWorkbook.StatusBarText = Declaration.R3Text("PUM") + aMatrixHeader.MatrixName
        Else
            GLOBALS.ThisWorkbook.StatusBarText = Declaration.R3Text("PDM") + " " + aMatrixHeader.MatrixName
        End If
        ' The freeze is undone in the Finally block, so Excel is unfrozen on every exit path,
        ' including the thrown exceptions below.
        GLOBALS.ThisWorkbook.FreezeExcel()

        Try
            ' Applies only to uploads of data-entry matrices still in Initial mode, meaning no
            ' data has been imported into them yet.
            If (aSetFlag) AndAlso (aMatrixHeader.IsDataEntry) Then
                If (aMatrixHeader.InteractiveMode = SAPConsBase.MatrixModeType.Initial) Then
                    ' we have new data entry matrix
                    Dim mOptions As SAPConsBase.Configuration.COptionsConfigSection = SAPConsBase.Configuration.CSettings.LoadOptionsSettings()
                    ' Depending on the options, uploading before importing is either refused with
                    ' an error or confirmed by the user, with No as the default button.
                    If (mOptions.IsRequestImportOfData.Value) Then
                        If (mOptions.RequestImportMessageType.Value = SAPConsBase.MessageType.ErrorMessage) Then
                            Throw New CSapWorkbookException(Declaration.R3Message("RQ3", aMatrixHeader.MatrixName) + Environment.NewLine + Environment.NewLine + Declaration.R3Message("RQ4", aMatrixHeader.MatrixName), MessageBoxIcon.Hand)
                        Else
                            If MessageBox.Show(Declaration.R3Message("RQ3", aMatrixHeader.MatrixName) + Environment.NewLine + Environment.NewLine + Declaration.R3Text("CN?"), Declaration.R3Text("SAX"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                                ' An empty message with icon None is the silent-cancel signal: the
                                ' catch below shows nothing for it.
                                Throw New CSapWorkbookException("", MessageBoxIcon.None)
                            End If
                        End If
                    End If
                End If
            End If
            ' Builds the text from the EXC label and the current date and time, then passes it
            ' through MakeGoodSheetname; GetData, GetNonUpdateable and SetData all receive it.
            If aCallNo = 0 Then
                movxTxtTmp.Length = 0
                movxTxtTmp.Append(Declaration.R3Text("EXC") + " " + CStr(Date.Now))
                Declaration.MakeGoodSheetname(movxTxtTmp)
            End If

            ' Looks the sheet up by code name, which stays the same when the user renames the tab.
            Dim aObjectSheet As Worksheet = GLOBALS.ThisWorkbook.GetSheetForCodeName(aMatrixHeader.SheetCodeName)

            If aObjectSheet Is Nothing Then
                Throw New CSapWorkbookException("Cannot load worksheet with SheetCodeName = '" + aMatrixHeader.SheetCodeName + "'.", MessageBoxIcon.Error)
            End If

            'ASPCRM-248
            CType(aObjectSheet, Excel._Worksheet).Activate()

            'Check if required characteristics contains values
            Dim mRequiredChars As New StringBuilder
            ' Collects every required characteristic without a value, using CharDesc when present
            ' and CharId otherwise, each on its own line, so one message lists all missing values.
            For Each aChar As CCharacteristic In aMatrixHeader.Characteristics
                If (String.IsNullOrEmpty(aChar.Value) AndAlso aChar.IsRequired) Then
                    mRequiredChars.AppendLine()
                    mRequiredChars.Append(If(String.IsNullOrEmpty(aChar.CharDesc), aChar.CharId, aChar.CharDesc))
                End If
            Next
            ' Any missing required value stops the operation before vectors are built or data is
            ' touched.
            If (mRequiredChars.Length > 0) Then
                Throw New CSapWorkbookException(Declaration.R3Text("VNS") + ": " + mRequiredChars.ToString(), MessageBoxIcon.Error)
            End If

            m_Log.Perf("UpDownloadMatrix.1 - preparation: " + Date.Now.Subtract(mTime).ToString())
            mTime = Date.Now
            ' CreateVectors fills mVectorData and these four positions; a zero output row or
            ' column means it found no output position for that axis.
            Dim mStartColumn As Integer
            Dim mStartRow As Integer
            Dim mOutputRow As Integer
            Dim mOutputCol As Integer
            ' new to sort of data and Up dnload
            CGetSetDataAndVectors.CreateVectors(aMatrixHeader, mVectorData, mStartColumn, mStartRow, mOutputRow, mOutputCol, aIntersectWithSelection)

            m_Log.Perf("UpDownloadMatrix.2 - vectors calculation: " + Date.Now.Subtract(mTime).ToString())
            mTime = Date.Now

            ' No vectors means nothing can be read or written, which is reported as an error.
            If mVectorData.Count = 0 Then
                Throw New CSapWorkbookException(Declaration.R3Text("ECV"), MessageBoxIcon.Error)
            Else
                ' A zero output column forces the start column to 1 and keeps the header's stored
                ' OutputCol; a non-zero value replaces it. Rows are handled the same way below.
                If (mOutputCol = 0) Then
                    mStartColumn = 1
                Else
                    aMatrixHeader.OutputCol = mOutputCol
                End If
                ' For example, mOutputRow 0 and mOutputCol 4 give start row 1, keep the stored
                ' OutputRow and set OutputCol to 4.
                If (mOutputRow = 0) Then
                    mStartRow = 1
                Else
                    aMatrixHeader.OutputRow = mOutputRow
                End If

                ' When the header still has no output row or column, GetOutputColRow works them
                ' out before data is read or written.
                If (aMatrixHeader.OutputRow = 0) OrElse (aMatrixHeader.OutputCol = 0) Then
                    ' call only if one value is > 0
                    aMatrixHeader.GetOutputColRow()
                End If

                If Not aSetFlag Then
                    Try
                        ' A successful read marks the matrix Loaded.
                        CGetSetDataAndVectors.GetData(aObjectSheet, aMatrixHeader, mStartColumn, mStartRow, mVectorData, movxTxtTmp.ToString())
                        aMatrixHeader.InteractiveMode = SAPConsBase.MatrixModeType.Loaded
                    Catch mException As System.Exception
                        m_Log.Error("Exception raised by GetData method: ", mException)
                        MessageBox.Show(mException.Message, Declaration.R3Text("EXC"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' A failed read is shown but not rethrown and leaves the matrix Requested,
                        ' so the formula step and the header refresh still run.
                        aMatrixHeader.InteractiveMode = SAPConsBase.MatrixModeType.Requested
                    End Try

                    ' Data-entry matrices get their formulas written after each download, so
                    ' refreshed data keeps its input formulas.
                    If (aMatrixHeader.IsDataEntry AndAlso aMatrixHeader.CanDoPreparation) Then
                        ' we programatically set formula for data entry matrix to ensure 
                        'that matrix have formula even after refresh
                        CHierarchy.InsertFormula(aObjectSheet, aMatrixHeader, 0, 0, aMatrixHeader.OutputRow, aMatrixHeader.OutputCol, mStartColumn, mStartRow)
                        ' Errors from GetNonUpdateable are shown but do not stop the method.
                        Try
                            CGetSetDataAndVectors.GetNonUpdateable(aObjectSheet, aMatrixHeader, mVectorData, mStartColumn, mStartRow, movxTxtTmp.ToString())
                        Catch mException As System.Exception
                            m_Log.Error("Exception raised by GetNonUpdateable method: ", mException)
                            MessageBox.Show(mException.Message, Declaration.R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If

                Else 'SetFlag
                    ' SetData writes the vectors and fills mMsgOut; the result type only chooses
                    ' which message is shown and whether mCanContinue turns False.
                    Dim mxBack As SAPConsBase.SetDataResultType = CGetSetDataAndVectors.SetData(aObjectSheet, aMatrixHeader, aMatrices, mStartColumn, mStartRow, aTestrun, aCanValidate, mVectorData, aCallNo, movxTxtTmp.ToString(), mMsgOut)
                    Select Case mxBack
                        Case SAPConsBase.SetDataResultType.AllVectorsUpLoaded
                            MessageBox.Show(Declaration.R3Text("USY") + Environment.NewLine + mMsgOut, aMatrixHeader.MatrixName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Case SAPConsBase.SetDataResultType.MissingRequiredChar
                            MessageBox.Show(mMsgOut + Environment.NewLine + Declaration.R3Text("NOP") + Environment.NewLine + Declaration.R3Text("USY"), aMatrixHeader.MatrixName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ' This is the only case that makes the function return False.
                            mCanContinue = False
                        Case SAPConsBase.SetDataResultType.PartialUpload
                            MessageBox.Show(Declaration.R3Text("USY") + Environment.NewLine + mMsgOut, aMatrixHeader.MatrixName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Case SAPConsBase.SetDataResultType.TestRunFaulty
                            MessageBox.Show(mMsgOut, Declaration.R3Text("USY"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Case SAPConsBase.SetDataResultType.PartialUploadWithErrors
                            MessageBox.Show(Declaration.R3Text("USY"), aMatrixHeader.MatrixName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            MessageBox.Show(mMsgOut, Declaration.R3Text("USY"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' A clean test run shows no message.
                        Case SAPConsBase.SetDataResultType.AllVectorsTested
                            ' does nothing, because all is ok 
                    End Select
                End If
            End If
        Catch ex As CSapWorkbookException
            ' Icon None means a deliberate silent stop, such as declining the import question; any
            ' other icon is logged and shown.
            If ex.MessageIcon <> MessageBoxIcon.None Then ' messageIcon None is used to return here and silently return from operation
                m_Log.Debug("UpDownloadMatrix interrupted:" + ex.Message, ex)
                System.Windows.Forms.MessageBox.Show(ex.Message, Declaration.R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
            End If
        Catch ex As System.Exception
            ' Unexpected errors are logged and shown but not rethrown, so the caller still gets
            ' mCanContinue, which is True here.
            m_Log.Error("Unexpected exception in method UpDownloadMatrix:", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Unfreezing and clearing the status bar happen on every path, before the header
            ' refresh.
            GLOBALS.ThisWorkbook.UnFreezeExcel()
            GLOBALS.ThisWorkbook.StatusBarText = String.Empty
            mTime = Date.Now
            ' The header is refreshed even after a failure, so its state matches the sheet after
            ' partial work.
            aMatrixHeader.Refresh()
            m_Log.Perf("UpDownloadMatrix - refresh of matrixheader: " + Date.Now.Subtract(mTime).ToString())
            m_Log.Perf("UpDownloadMatrix.END: " + Date.Now.Subtract(aTime).ToString())
        End Try

        ' True in every case except the MissingRequiredChar upload result.
        Return mCanContinue
    End Function

#End Region 'SAPButton2 - REL

#Region "REL - Download data"

    ''' <summary>
    ''' Passes the job id to the shared RunJob of frmJobManager.
    ''' </summary>
    Public Sub ExecuteJob(ByVal aJobId As String)
        frmJobManager.RunJob(aJobId)
    End Sub

#End Region 'REL - Download data

#Region "Others"

    ''' <summary>
    ''' Assigns aRange to characteristic aCharId of the matrix. When the characteristic depends on
    ''' others, every filled cell without a SAPCell formula gets one that carries the dependency
    ''' values joined with "@". Dependency values come from named ranges, either one fixed cell or a
    ''' range shaped like aRange, or else from a dialog. The range is registered with
    ''' CSapRange.CreateRange in every case.
    ''' </summary>
    Friend Sub AssignRange(ByVal aRange As Excel.Range, ByVal aCharId As String, ByVal aMatrixHeader As CMatrixHeader)
        ' The connection supplies the characteristics aCharId depends on within the matrix's
        ' aspect.
        Dim mDependencies As IEnumerable(Of String) = GLOBALS.ThisWorkbook.SAPConnection.DependantChar(aMatrixHeader.AspectId, aCharId, SAPConsBase.UsageType.None)
        ' Single throws unless exactly one characteristic in the matrix has this CharId.
        Dim mLazyCompound As SAPConsBase.LazyCompoundType = (From p As CCharacteristic In aMatrixHeader.Characteristics Where (String.Compare(p.CharId, aCharId, StringComparison.InvariantCulture) = 0)).Single().LazyCompound
        ' Records whether Excel was frozen, so the Finally block unfreezes only after FreezeExcel
        ' ran.
        Dim mIsFrozen As Boolean = False
        Try
            ' Without dependencies no cell formulas are written and only the range registration at
            ' the end runs.
            If (mDependencies.Count > 0) Then
                Dim mDependencyValues As New List(Of SAPConsBase.CCharIdValueId)(mDependencies.Count)
                Dim mDependencyRanges As New List(Of Excel.Range)(mDependencies.Count)
                ' One name builder is reused; only CharId changes between dependencies, while
                ' sheet and matrix stay the same.
                Dim aRangeName As New CSapRangeName
                For Each aChar As String In mDependencies
                    aRangeName.CharId = aChar
                    aRangeName.SheetCodeName = aMatrixHeader.SheetCodeName
                    aRangeName.MatrixName = aMatrixHeader.MatrixName
                    ' The built name is the one under which a range for that dependency would be
                    ' registered in the workbook.
                    Dim mRangeName As String = aRangeName.BuildName()
                    Dim mDepInfo As New SAPConsBase.CCharIdValueId()
                    mDepInfo.CharId = aChar
                    Dim mRange As Range = Nothing
                    ' A dependency without a registered range keeps a Nothing range and an empty
                    ' value, which later opens the dialog.
                    If (GLOBALS.ThisWorkbook.IsRangeReferenced(mRangeName)) Then
                        mRange = GLOBALS.ThisWorkbook.GetAppRange(mRangeName)
                        ' A single-cell range supplies one fixed value for all cells, so its range
                        ' is cleared to skip the per-cell lookup.
                        If mRange.Columns.Count = 1 AndAlso mRange.Rows.Count = 1 Then
                            mDepInfo.ValueId = CStr(mRange.Value)
                            mRange = Nothing
                        ElseIf ((aRange.Columns.Count <> mRange.Columns.Count) OrElse (aRange.Rows.Count <> mRange.Rows.Count)) Then
                            mRange = Nothing
                        End If
                    End If
                    mDependencyRanges.Add(mRange)
                    mDependencyValues.Add(mDepInfo)
                Next

                ' Freezing waits until the dependency lookup is done and the cell loop is about to
                ' write formulas.
                GLOBALS.ThisWorkbook.FreezeExcel(False)
                mIsFrozen = True
                ' Empty cells are skipped, so only cells with an entered value get a formula.
                For Each aCell As Excel.Range In aRange.Cells
                    If Not String.IsNullOrEmpty(CStr(aCell.Value)) Then
                        ' value is entered, so check for formula. 
                        ' when the cell contains the SapCellFormula, Excel  maybe displays automatically "#NAME?" due to the circular dependency. Circular dependency occures only, when the whole matrix is updated.
                        ' But should we insert the AssignRange result into the cell. We do not know, what were the options for the Lazy compound or the reference was inserted...
                        If Not String.IsNullOrEmpty(CStr(aCell.Formula)) AndAlso CSapCellFormula.IsValidFormula(CStr(aCell.Formula)) Then
                            ' A parsed formula that already names a characteristic is kept, and
                            ' the cell is not rewritten.
                            Dim mCellFormula As CSapCellFormula = CSapCellFormula.ParseFormula(CStr(aCell.Formula))

                            If (Not String.IsNullOrEmpty(mCellFormula.CharId)) Then
                                ' the cell already contains the same SapCellFormula as applied by AssignRange. Then we leave it untouched???
                                Continue For
                            End If
                        End If

                        ' A range starting in column 1 is read on the cell's own row in that
                        ' column; any other range is read on its own first row in the cell's
                        ' column.
                        For i As Integer = 0 To (mDependencyValues.Count - 1)
                            If Not (mDependencyRanges(i) Is Nothing) Then
                                If (mDependencyRanges(i).Column = 1) Then
                                    mDependencyValues(i).ValueId = GetCellValue(mDependencyRanges(i).Worksheet, aCell.Row, mDependencyRanges(i).Column)
                                Else
                                    mDependencyValues(i).ValueId = GetCellValue(mDependencyRanges(i).Worksheet, mDependencyRanges(i).Row, aCell.Column)
                                End If
                            End If
                        Next

                        ' The dialog opens for the first missing value and then replaces every
                        ' value with the dialog's result; a value that is still empty opens it
                        ' again on the next pass.
                        For Each mDep As SAPConsBase.CCharIdValueId In mDependencyValues
                            If (String.IsNullOrEmpty(mDep.ValueId)) Then
                                Using mDlgDependency As New frmDependencies
                                    mDlgDependency.Initialize(aMatrixHeader, aCharId, mDependencyValues)
                                    mDlgDependency.ShowDialog()
                                    For i As Integer = 0 To (mDependencyValues.Count - 1)
                                        mDependencyValues(i).ValueId = mDlgDependency.GetDependency(i)
                                    Next
                                    mDlgDependency.Close()
                                End Using
                            End If
                        Next

                        ' Index 0 is safe because this branch runs only when at least one
                        ' dependency exists. For example, values "1000" and "A" for
                        ' characteristics "CC" and "KS" give CompoundChar "1000@A" and CompCharId
                        ' "CC@KS".
                        Dim mValueId As New StringBuilder(mDependencyValues(0).ValueId)
                        Dim mCharId As New StringBuilder(mDependencyValues(0).CharId)
                        For i As Integer = 1 To (mDependencyValues.Count - 1)
                            mValueId.Append("@")
                            mValueId.Append(mDependencyValues(i).ValueId)
                            mCharId.Append("@")
                            mCharId.Append(mDependencyValues(i).CharId)
                        Next
                        Dim mFormula As New CSapCellFormula
                        mFormula.CharId = aCharId
                        ' The cell's current value becomes the ValueId, so the visible entry is
                        ' kept inside the new formula.
                        mFormula.ValueId = CStr(aCell.Value)
                        mFormula.CompoundChar = mValueId.ToString()
                        mFormula.LazyCompound = mLazyCompound
                        mFormula.CompCharId = mCharId.ToString()
                        aCell.Formula = mFormula.BuildFormula()
                    End If
                Next
            End If
            ' The sheet name is quoted, so names with spaces still form a valid
            ' "'Sheet'!$A$1:$B$5" reference.
            CSapRange.CreateRange("'" + aRange.Worksheet.Name + "'!" + aRange.Address(), aCharId, aMatrixHeader, False, False, False, False, False)
        Finally
            ' Only unfreezes when this call froze Excel; when there are no dependencies nothing
            ' was frozen.
            If mIsFrozen Then
                GLOBALS.ThisWorkbook.UnFreezeExcel()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns a dictionary from each requested text id to its R3Text value. A Nothing array gives
    ''' an empty dictionary, a Nothing element throws ArgumentException before any lookup, and
    ''' duplicate ids are looked up once.
    ''' </summary>
    Friend Function GetTextsForIDs(ByVal ParamArray aTextIds() As String) As IDictionary(Of String, String)
        Dim aTextsForIDs As New Dictionary(Of String, String)(StringComparer.InvariantCulture)

        If (aTextIds IsNot Nothing) Then
            If aTextIds.Any(Function(p) p Is Nothing) Then
                Throw New System.ArgumentException()
            End If
            For Each aTextId As String In aTextIds
                ' Keys are compared with the invariant culture and case-sensitively, so "abc" and
                ' "ABC" are separate entries.
                If (Not aTextsForIDs.ContainsKey(aTextId)) Then
                    aTextsForIDs(aTextId) = Declaration.R3Text(aTextId)
                End If
            Next
        End If

        Return aTextsForIDs
    End Function

    ''' <summary>
    ''' Changes one value of the structure object behind the range's top-left cell. Cells without a
    ''' valid SAPCell formula are ignored without a message.
    ''' </summary>
    Friend Sub ModifyObject(ByVal aObj As Excel.Range, ByVal aCanRefresh As Boolean, ByVal aValue As String, ByVal aCompound() As String)
        ' Only Cells(1, 1) is read, so a multi-cell range is handled through its first cell.
        Dim mFormula As String = CStr(DirectCast(aObj.Cells(1, 1), Excel.Range).Formula)
        If (CSapCellFormula.IsValidFormula(mFormula)) Then
            Dim mFormulaData As CSapCellFormula = CSapCellFormula.ParseFormula(mFormula)
            ' ObjectId 0 means the formula belongs to no structure object, which is reported as an
            ' error.
            If (mFormulaData.ObjectId = 0) Then
                Throw New CSapWorkbookException("ObjectId is 0.", MessageBoxIcon.Error)
            End If
            Dim mStructure As CStructure = GLOBALS.ThisWorkbook.Structures.GetStructure(mFormulaData.ObjectId)
            ' Result codes: 0 throws, 1 means done, and -1 schedules an object refresh when
            ' aCanRefresh is set; any other value is ignored.
            Dim ResultCode As Integer = mStructure.ModifyValue(mFormulaData.CharId, aValue, String.Empty, aCompound)
            If ResultCode = 0 Then
                Throw New CSapWorkbookException("Method ModifyValue has ended with resultcode 0.", MessageBoxIcon.Error)
            ElseIf ResultCode = 1 Then
                ' ok; everything is done
            ElseIf ResultCode = -1 Then
                ' The refresh is scheduled rather than run now, and uses the structure's own
                ' ObjectID.
                If aCanRefresh Then
                    GLOBALS.ThisWorkbook.SheduleOperationRefreshObject(mStructure.ObjectID)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves a values-only copy of the active sheet into an .xlsx file chosen by the user. An
    ''' existing file gets the copy as its first sheet, and a same-named sheet already there is
    ''' renamed first. A new file is created, saved and reopened before the copy. Calculation mode
    ''' and events are switched off during the work and restored in Finally.
    ''' </summary>
    Friend Sub mnuSnapShotWKS()
        Dim aWksheet As Worksheet = GLOBALS.ThisWorkbook.ActiveWorksheet
        If (aWksheet Is Nothing) Then
            Throw New CSapWorkbookException("Select a sheet.", MessageBoxIcon.Information)
        End If
        m_Log.Info("mnuSnapShotWKS workbook=" + GLOBALS.ThisWorkbook.FullName + " sheet=" + aWksheet.GetCodeName() + " BEGIN")
        ' The calculation mode is saved so Finally can restore exactly what the user had.
        Dim aCalcType As XlCalculation = GLOBALS.ThisWorkbook.Calculation
        GLOBALS.ThisWorkbook.Calculation = XlCalculation.xlCalculationManual
        GLOBALS.ThisWorkbook.DisableExcelEvents()
        Try
            Dim mPath As String = String.Empty
            ' Cancelling the dialog leaves mPath empty and skips all workbook work, while Finally
            ' still restores settings.
            Using aFile As New SaveFileDialog()
                aFile.Filter = "Excel files (*.xlsx)|*.xlsx|All files (*.*)|*.*"
                aFile.RestoreDirectory = True
                aFile.Title = Declaration.R3Text("SSP")
                If aFile.ShowDialog() = DialogResult.OK Then
                    mPath = aFile.FileName
                End If
            End Using
            If String.IsNullOrEmpty(mPath) = False Then
                Dim mTargetWorkbook As Workbook = Nothing
                Dim mIsNewWorkbookCreated As Boolean = False
                ' open/create output workbook
                If IO.File.Exists(mPath) Then
                    ' An existing file is opened as it is and receives the copy next to its other
                    ' sheets.
                    mTargetWorkbook = GLOBALS.ThisWorkbook.Application.Workbooks.Open(mPath)
                Else
                    ' The new workbook is created with a single sheet by lowering
                    ' SheetsInNewWorkbook for this one Add and restoring the user's value in
                    ' Finally.
                    mIsNewWorkbookCreated = True
                    Dim mTmp As Integer = GLOBALS.ThisWorkbook.Application.SheetsInNewWorkbook
                    GLOBALS.ThisWorkbook.Application.SheetsInNewWorkbook = 1
                    Try
                        mTargetWorkbook = GLOBALS.ThisWorkbook.Application.Workbooks.Add()
                    Finally
                        GLOBALS.ThisWorkbook.Application.SheetsInNewWorkbook = mTmp
                    End Try
                    ' The new workbook is saved as .xlsx, closed and opened again, so both
                    ' branches continue with a workbook opened from mPath.
                    mTargetWorkbook.SaveAs(mPath, FileFormat:=Excel.XlFileFormat.xlOpenXMLWorkbook)
                    mTargetWorkbook.Close()
                    mTargetWorkbook = GLOBALS.ThisWorkbook.Application.Workbooks.Open(mPath)
                End If
                ' Stays Nothing unless the target already has a sheet named like the source; the
                ' name comparison is case-sensitive.
                Dim mTargetWorksheet As Worksheet = Nothing
                ' copy current sheet
                For Each mDestinationSheet In mTargetWorkbook.Worksheets
                    Dim aDestinationWorksheet As Worksheet = TryCast(mDestinationSheet, Worksheet)
                    If (aDestinationWorksheet IsNot Nothing) AndAlso (String.Compare(aWksheet.Name, aDestinationWorksheet.Name, False, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                        mTargetWorksheet = aDestinationWorksheet
                        Exit For
                    End If
                Next
                ' A clashing sheet in the target is renamed to "<name> - n" with the first free n,
                ' so the copy can keep the original name. For example, with "Data" and "Data - 0"
                ' present, the old "Data" becomes "Data - 1".
                If (mTargetWorksheet IsNot Nothing) Then
                    Dim mCnt As Integer = 0
                    Do
                        ' Candidate names start at "<name> - 0" and count upward.
                        Dim mName As String = aWksheet.Name + " - " + mCnt.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        Dim mFound As Boolean = False
                        For Each mDestinationSheet In mTargetWorkbook.Worksheets
                            Dim mSameNameSheet As Worksheet = TryCast(mDestinationSheet, Worksheet)
                            If (mSameNameSheet IsNot Nothing) AndAlso (String.Compare(mName, mSameNameSheet.Name, False, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                                mFound = True
                                Exit For
                            End If
                        Next
                        If (mFound = False) Then
                            mTargetWorksheet.Name = mName
                            Exit Do
                        Else
                            mCnt += 1
                        End If
                    Loop While (mCnt <= Int32.MaxValue)
                End If
                ' The copy is placed before the first sheet, which is why the next line reads
                ' index 1.
                aWksheet.Copy(Before:=mTargetWorkbook.Worksheets(1))
                Dim aTargetSheet As Worksheet = TryCast(mTargetWorkbook.Worksheets(1), Worksheet)
                ' Protection is removed with the scrambled workbook password so formulas in the
                ' copy can be replaced.
                If GLOBALS.ThisWorkbook.HasMyPassword Then
                    CType(aTargetSheet, Excel._Worksheet).Unprotect(Declaration.Scramble(GLOBALS.ThisWorkbook.MyPassword))
                End If
                ' SpecialCells raises an error when the sheet has no formula cells; the Catch logs
                ' that at Info level and the save still happens.
                Try
                    ' Formula cells are read from the source sheet and written at the same address
                    ' in the copy, so every formula becomes a fixed value.
                    For Each mUsedRange As Excel.Range In aWksheet.UsedRange.SpecialCells(Excel.XlCellType.xlCellTypeFormulas)
                        Dim aFormula As String = CStr(mUsedRange.Formula)
                        If Not String.IsNullOrEmpty(aFormula) Then
                            ' Results of SAP formulas are written with a leading apostrophe, so
                            ' Excel stores them as text and does not convert them.
                            If aFormula.StartsWith("=SAP", StringComparison.InvariantCulture) Then
                                aTargetSheet.Range(mUsedRange.Address()).Formula = String.Empty
                                aTargetSheet.Range(mUsedRange.Address()).Value = "'" + CStr(CType(aWksheet, Excel._Worksheet).Range(mUsedRange.Address()).Value)
                            Else
                                ' Other formula results are copied as values without the text
                                ' prefix.
                                aTargetSheet.Range(mUsedRange.Address()).Formula = String.Empty
                                aTargetSheet.Range(mUsedRange.Address()).Value = CType(aWksheet, Excel._Worksheet).Range(mUsedRange.Address()).Value
                            End If
                        End If
                    Next
                Catch mException As System.Exception
                    m_Log.Info("Method Main.mnuSnapShotWKS: exception when copying formulas", mException)
                End Try
                If mIsNewWorkbookCreated Then
                    ' In a new workbook the blank sheet from Add has moved to index 2 after the
                    ' copy, and it is deleted with alerts off so no confirmation appears.
                    Dim mSheet As Worksheet = TryCast(mTargetWorkbook.Worksheets(2), Worksheet)
                    If mSheet IsNot Nothing Then
                        Try
                            mTargetWorkbook.Application.DisplayAlerts = False
                            mSheet.Delete()
                        Finally
                            mTargetWorkbook.Application.DisplayAlerts = True
                        End Try
                    End If
                    ' Sets the copied sheet's name to the source sheet's name again.
                    aTargetSheet.Name = aWksheet.Name
                End If

                ' The target workbook is saved and closed in both branches, so it does not stay
                ' open.
                mTargetWorkbook.Save()
                mTargetWorkbook.Close()
            End If
        Finally
            GLOBALS.ThisWorkbook.Calculation = aCalcType
            GLOBALS.ThisWorkbook.EnableExcelEvents()
            m_Log.Info("mnuSnapShotWKS workbook=" + GLOBALS.ThisWorkbook.FullName + " sheet=" + aWksheet.GetCodeName() + " END")
        End Try
    End Sub

    ''' <summary>
    ''' Copies every worksheet into one new workbook and replaces all formulas there by the values
    ''' of the same-named source sheets. SAP formula results become text. The new workbook is left
    ''' open and unsaved. Calculation and events are restored in Finally.
    ''' </summary>
    Friend Sub mnuSnapShotWKB()
        m_Log.Info("mnuSnapShotWKB workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Dim aCurrentWorkbook As ThisWorkbook = GLOBALS.ThisWorkbook
        ' Saved so Finally can put back the user's calculation mode.
        Dim aCalcType As XlCalculation = GLOBALS.ThisWorkbook.Calculation
        GLOBALS.ThisWorkbook.Calculation = XlCalculation.xlCalculationManual
        GLOBALS.ThisWorkbook.DisableExcelEvents()
        Dim mTargetWorkbook As Workbook = Nothing
        Try
            For Each aWksheet As Worksheet In aCurrentWorkbook.Worksheets
                ' The first sheet is copied with no target, which makes Excel create a new
                ' workbook holding it.
                If mTargetWorkbook Is Nothing Then
                    aWksheet.Copy()
                    ' The workbook just created is the last one in the Workbooks collection, so
                    ' index Count selects it.
                    mTargetWorkbook = aCurrentWorkbook.Application.Workbooks(aCurrentWorkbook.Application.Workbooks.Count)
                Else
                    ' Later sheets are appended after the last sheet of the new workbook, keeping
                    ' the source order.
                    aWksheet.Copy(After:=mTargetWorkbook.Worksheets(mTargetWorkbook.Worksheets.Count))

                End If
            Next
            For Each aWksheet As Worksheet In mTargetWorkbook.Worksheets
                ' Each copied sheet is unprotected with the scrambled workbook password before its
                ' cells change.
                If GLOBALS.ThisWorkbook.HasMyPassword Then
                    CType(aWksheet, Excel._Worksheet).Unprotect(Declaration.Scramble(GLOBALS.ThisWorkbook.MyPassword))
                End If
                ' A sheet with no formulas makes SpecialCells raise an error, and the Catch skips
                ' that sheet.
                Try
                    Dim mUsedRange As Excel.Range = aWksheet.UsedRange.SpecialCells(Excel.XlCellType.xlCellTypeFormulas)
                    ' The source sheet is found by name, because copied sheets keep their names in
                    ' the new workbook.
                    Dim aOrigWksheet As Worksheet = TryCast(GLOBALS.ThisWorkbook.Worksheets(aWksheet.Name), Worksheet)
                    For Each mRange As Excel.Range In mUsedRange
                        Dim aFormula As String = CStr(mRange.Formula)
                        If Not String.IsNullOrEmpty(aFormula) Then
                            ' As in the single-sheet snapshot, SAP formula results are stored as
                            ' text with a leading apostrophe and other results as plain values.
                            If aFormula.StartsWith("=SAP", StringComparison.InvariantCulture) Then
                                mRange.Formula = String.Empty
                                mRange.Value = "'" + CStr(CType(aOrigWksheet, Excel._Worksheet).Range(mRange.Address()).Value)
                            Else
                                mRange.Formula = String.Empty
                                mRange.Value = CType(aOrigWksheet, Excel._Worksheet).Range(mRange.Address()).Value
                            End If
                        End If
                    Next
                Catch mException As System.Exception
                    ' does nothing
                End Try
            Next
        Finally
            ' Restoring calculation and events runs even when a copy fails part-way.
            GLOBALS.ThisWorkbook.Calculation = aCalcType
            GLOBALS.ThisWorkbook.EnableExcelEvents()
            m_Log.Info("mnuSnapShotWKB workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the display text for the cell that aReference points to. The indent is max(aIndent,
    ''' 0) times the configured IndentBy, written as spaces. The Key text type returns the key
    ''' itself, and other text types look up text in LocalCache for the node characteristic when
    ''' given, else for aCharId.
    ''' </summary>
    Friend Function FunctionSapCellReference(ByVal aCharId As String, ByVal aReference As Excel.Range,
                                             ByVal aHierLevel As Integer, ByVal aHierId As String, ByVal aParentCharId As String, ByVal aNodeCharId As String, ByVal aCompoundChar As String, ByVal aObjectId As Integer, ByVal aLazyCompound As Integer, ByVal aCompCharId As String,
                                             ByVal aIndent As Integer, ByVal aIsSet As Integer, ByVal aIsNode As Integer, ByVal aTextType As SAPConsBase.TextType) As String
        ' An empty referenced cell gives Nothing, and the function returns an empty string without
        ' indent.
        Dim ReturnStr As String = CStr(aReference.Value)
        If ReturnStr Is Nothing Then Return String.Empty
        Dim HierNodeSection As SAPConsBase.Configuration.CHierNodeConfigSection = SAPConsBase.Configuration.CSettings.LoadHierNodeColorsSettings()

        ' Negative indents count as 0. For example, with IndentBy 2 and aIndent 3, six spaces are
        ' prefixed.
        Dim mInd As Integer = If(aIndent > 0, aIndent, 0)
        mInd = HierNodeSection.IndentBy.Value * mInd

        ' Key output never calls LocalCache; it only adjusts the stored key.
        If aTextType = SAPConsBase.TextType.[Key] Then
            ' The key "@@" is shown as the word SPACE after the indent.
            If String.Compare(ReturnStr, "@@", StringComparison.InvariantCulture) = 0 Then
                ReturnStr = String.Concat(New String(" "c, mInd), "SPACE")
            ElseIf ReturnStr.StartsWith("@", StringComparison.InvariantCulture) = True Then
                ' A key such as "@10@20" with a second "@" loses only its leading "@" and shows
                ' "10@20"; a key starting with "@" and containing no other "@" is shown unchanged.
                If ReturnStr.IndexOf("@", 1, StringComparison.InvariantCulture) <> -1 Then
                    ReturnStr = String.Concat(New String(" "c, mInd), ReturnStr.Substring(1))
                Else
                    ReturnStr = String.Concat(New String(" "c, mInd), ReturnStr)
                End If
            Else
                ReturnStr = String.Concat(New String(" "c, mInd), ReturnStr)
            End If
            Return ReturnStr
        End If

        ' For text output, the ValueId stored in the referenced cell's SAPCell formula is
        ' preferred over its displayed value.
        ReturnStr = CStr(aReference.Formula)
        If CSapCellFormula.IsValidFormula(ReturnStr) = True Then
            Dim mReturn As CSapCellFormula = CSapCellFormula.ParseFormula(ReturnStr)
            ' A SAPCell formula without ValueId falls back to the cell's value.
            If String.IsNullOrEmpty(mReturn.ValueId) = False Then
                ReturnStr = mReturn.ValueId
            Else
                ReturnStr = CStr(aReference.Value)
            End If
        Else
            ReturnStr = CStr(aReference.Value)
        End If
        ' aNodeCharId, when not empty, takes priority over aCharId for the text lookup.
        If String.IsNullOrEmpty(aNodeCharId) Then
            ReturnStr = String.Concat(New String(" "c, mInd), GLOBALS.ThisWorkbook.LocalCache.GetText(aCharId, ReturnStr, aTextType, aCompoundChar))
        Else
            ReturnStr = String.Concat(New String(" "c, mInd), GLOBALS.ThisWorkbook.LocalCache.GetText(aNodeCharId, ReturnStr, aTextType, aCompoundChar))
        End If
        Return ReturnStr
    End Function

    ''' <summary>
    ''' Same output rules as FunctionSapCellReference, except that the value is passed in directly
    ''' and no cell formula is read.
    ''' </summary>
    Friend Function FunctionSapCellValue(ByVal aCharId As String, ByVal aValue As String,
                                         ByVal aHierLevel As Integer, ByVal aHierId As String, ByVal aParentCharId As String, ByVal aNodeCharId As String, ByVal aCompoundChar As String, ByVal aObjectId As Integer, ByVal aLazyCompound As Integer, ByVal aCompCharId As String,
                                         ByVal aIndent As Integer, ByVal aIsSet As Integer, ByVal aIsNode As Integer, ByVal aTextType As SAPConsBase.TextType) As String
        ' The value is used as given; there is no early return for empty input here.
        Dim aReturn As String = aValue
        Dim HierNodeSection As SAPConsBase.Configuration.CHierNodeConfigSection = SAPConsBase.Configuration.CSettings.LoadHierNodeColorsSettings()
        Dim mInd As Integer = If(aIndent > 0, aIndent, 0)
        mInd = HierNodeSection.IndentBy.Value * mInd

        ' For keys, "@@" becomes SPACE, and "@10@20" keeps only the part after the second "@",
        ' giving "20"; without a second "@" the key stays unchanged.
        If aTextType = SAPConsBase.TextType.[Key] Then
            If String.Compare(aReturn, "@@", StringComparison.InvariantCulture) = 0 Then
                aReturn = String.Concat(New String(" "c, mInd), "SPACE")
            ElseIf aReturn.StartsWith("@", StringComparison.InvariantCulture) = True Then
                Dim mSeparatorPosition As Integer = aReturn.IndexOf("@", 1, StringComparison.InvariantCulture)
                If mSeparatorPosition <> -1 Then
                    aReturn = String.Concat(New String(" "c, mInd), aReturn.Substring(mSeparatorPosition + 1))
                Else
                    aReturn = String.Concat(New String(" "c, mInd), aReturn)
                End If
            Else
                aReturn = String.Concat(New String(" "c, mInd), aReturn)
            End If
            Return aReturn
        End If

        ' The text lookup uses the node characteristic when given, else aCharId, with the same
        ' indent prefix.
        If String.IsNullOrEmpty(aNodeCharId) Then
            aReturn = String.Concat(New String(" "c, mInd), GLOBALS.ThisWorkbook.LocalCache.GetText(aCharId, aReturn, aTextType, aCompoundChar))
        Else
            aReturn = String.Concat(New String(" "c, mInd), GLOBALS.ThisWorkbook.LocalCache.GetText(aNodeCharId, aReturn, aTextType, aCompoundChar))
        End If
        Return aReturn
    End Function

    ''' <summary>
    ''' Returns one attribute of the characteristic value in aCharValueRn. Online it asks the
    ''' connection and caches the answer, including error text. Offline it returns the cached
    ''' answer. An empty value id gives an empty string without any lookup.
    ''' </summary>
    Public Function FormulaSapCellAttribute(ByVal aAspectId As String, ByVal aCharId As String,
                                  ByVal aAttrId As String, ByVal aCharValueRn As Excel.Range,
                                   ByVal aBindingArray As IEnumerable(Of SAPConsBase.CCharIdValueId)) As String
        Dim ReturnValue As String = String.Empty
        Dim aValueId As String
        ' For a SAPCell formula the value id is taken from the formula via ResolveValue, otherwise
        ' from the cell's displayed value.
        If CSapCellFormula.IsValidFormula(CStr(aCharValueRn.Formula)) Then
            Dim mValue As New SAPConsBase.CVector()
            CSapCellFormula.ResolveValue(aCharValueRn, mValue)
            aValueId = mValue.ValueId
        Else
            aValueId = CStr(aCharValueRn.Value)
        End If
        If Not String.IsNullOrEmpty(aValueId) Then
            If GLOBALS.ThisWorkbook.IsConnected = True Then
                Try
                    ' The binding array is passed through so the connection can resolve attributes
                    ' of dependent characteristics.
                    ReturnValue = GLOBALS.ThisWorkbook.SAPConnection.AttributeValue(aAspectId, aCharId, aAttrId, aValueId, aBindingArray)
                Catch AEx As System.Exception
                    ' Errors become the text "# message #", which is returned and also written to
                    ' the cache below.
                    ReturnValue = "# " + AEx.Message + " #"
                End Try

                ' Caching every online result lets the offline branch later return the last value
                ' seen, including a cached error text.
                GLOBALS.ThisWorkbook.LocalCache.AddAttributeValue(aAspectId, aCharId, aValueId, aAttrId, ReturnValue)
            Else
                ' No connection means no remote call, only the local cache.
                ReturnValue = GLOBALS.ThisWorkbook.LocalCache.GetAttributeValue(aAspectId, aCharId, aValueId, aAttrId)
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Make the F4 Help by SapF4Help
    ''' </summary>
    ''' <param name="aF4Hier">True for Defining a subset of hierarchy, False to use the standard menu for the key field</param>
    Friend Function SapF4Help(Optional ByVal aF4Hier As Boolean = False) As Excel.Range
        ' avoid that the context menu is opened when key F4 is pressed (only the active cell in context menu!).
        If GLOBALS.ThisWorkbook.IsF4Disabled Then
            ' With F4 disabled on the workbook, the active cell is returned and no help opens.
            Return GLOBALS.ThisWorkbook.ActiveCell
        End If
        ' The flag is cleared before DoEvents; if WorksheetChanged runs during DoEvents it sets
        ' the flag again and the help below is skipped.
        m_CanSkipF4Help = False
        ' Processes queued events, such as a pending cell change, before the active cell is
        ' examined.
        System.Windows.Forms.Application.DoEvents()
        If m_CanSkipF4Help = False Then
            ' A SAPCell formula with an ObjectId opens the structure operation; any other cell,
            ' with or without a formula, gets the standard help through CSapRange.F4Help.
            If CSapCellFormula.IsValidFormula(CStr(GLOBALS.ThisWorkbook.ActiveCell.Formula)) = True Then
                Dim aSapCellFormula As CSapCellFormula = CSapCellFormula.ParseFormula(CStr(GLOBALS.ThisWorkbook.ActiveCell.Formula))
                ' ObjectId 0 means the cell belongs to no structure, so it gets the value help.
                If Not aSapCellFormula Is Nothing AndAlso aSapCellFormula.ObjectId <> 0 Then
                    GLOBALS.ThisWorkbook.StructureOperation()
                Else
                    CSapRange.F4Help(GLOBALS.ThisWorkbook.ActiveCell, Nothing)
                End If
            Else
                CSapRange.F4Help(GLOBALS.ThisWorkbook.ActiveCell, Nothing)
            End If
        End If

        ' All paths that get past the F4 check return Nothing.
        Return Nothing
    End Function

#End Region 'Others

#Region "Events"

    ''' <summary>
    ''' Before Excel saves, the workbook's own save preparation runs; a Nothing workbook throws
    ''' before anything is logged.
    ''' </summary>
    Friend Sub WorkbookBeforeSaveEventHandler(ByVal aWorkbook As Workbook)
        If (aWorkbook Is Nothing) Then
            Throw New ArgumentNullException("aWorkbook", "Parameter aWorkbook is nothing.")
        End If
        m_Log.Info("WorkbookBeforeSaveEventHandler for workbook=" + aWorkbook.FullName + " BEGIN")
        ' Runs synchronously inside the before-save event, so it finishes before Excel writes the
        ' file.
        GLOBALS.ThisWorkbook.SaveSapWorkbook()
        m_Log.Info("WorkbookBeforeSaveEventHandler for workbook=" + aWorkbook.FullName + " END")
    End Sub

    ''' <summary>
    ''' Only logs; no work is done after saving.
    ''' </summary>
    Friend Sub WorkbookAfterSaveEventHandler(ByVal aWorkbook As Workbook)
        If (aWorkbook Is Nothing) Then
            Throw New ArgumentNullException("aWorkbook", "Parameter aWorkbook is nothing.")
        End If
        m_Log.Info("WorkbookAfterSaveEventHandler for workbook=" + aWorkbook.FullName + " BEGIN")
        m_Log.Info("WorkbookAfterSaveEventHandler for workbook=" + aWorkbook.FullName + " END")
    End Sub

    ''' <summary>
    ''' Starts the workbook's opening logic when Excel reports the workbook as opened.
    ''' </summary>
    Friend Sub WorkbookOpenEventHandler(ByVal aWorkbook As Workbook)
        If (aWorkbook Is Nothing) Then
            Throw New ArgumentNullException("aActiveWorkbook", "Parameter aWorkbook is nothing.")
        End If
        m_Log.Info("WorkbookOpenEventHandler for workbook=" + aWorkbook.FullName + " BEGIN")
        ' Always runs on GLOBALS.ThisWorkbook, not on the aWorkbook passed in.
        GLOBALS.ThisWorkbook.OpenSapWorkbook()
        m_Log.Info("WorkbookOpenEventHandler for workbook=" + aWorkbook.FullName + " END")
    End Sub

    ''' <summary>
    ''' Handles a cell change in two steps. A change to a SAPLocked cell asks the user and either
    ''' undoes it or unlocks the cell. A change to the cell remembered by WorksheetSelectionChanged
    ''' rebuilds its SAPCell formula from the stored old formula, so the new entry is kept inside
    ''' the formula, and then schedules a matrix reload.
    ''' </summary>
    Friend Sub WorksheetChanged(ByVal aWorksheet As Worksheet, ByVal aTarget As Excel.Range)
        If aWorksheet Is Nothing Then
            Throw New ArgumentNullException("aWorksheet", "Parameter aWorksheet is nothing.")
        End If
        If aTarget Is Nothing Then
            Throw New ArgumentNullException("aTarget", "Parameter aTarget is nothing.")
        End If

        m_Log.Info("WorksheetChanged for workbook=" + aWorksheet.GetCodeName())
        ' Tells a running SapF4Help, which is waiting in DoEvents, that a change happened and the
        ' help should be skipped.
        m_CanSkipF4Help = True

        ' Only targets with a style object are checked for the locked state.
        If Not aTarget.Style Is Nothing Then
            ' m_IsNotUpdateable is True only during the Undo below, so the change event raised by
            ' Undo does not ask again.
            If String.Compare(CType(aTarget.Style, Excel.Style).Name, ThisWorkbook.CellStyle.SAPLocked.ToString(), StringComparison.InvariantCulture) = 0 AndAlso Not m_IsNotUpdateable Then ' Locked
                If MessageBox.Show(Declaration.R3Text("CNU") + " " + Declaration.R3Text("CNV"), Declaration.R3Text("SAX"), MessageBoxButtons.YesNo) = DialogResult.No Then
                    ' The flag is set just for the Undo call and reset right after it.
                    m_IsNotUpdateable = True
                    GLOBALS.ThisWorkbook.Application.Undo()
                    m_IsNotUpdateable = False
                    Exit Sub
                Else
                    ' Unlocking the workbook is needed to change style, validation and comment on
                    ' the cell; AutoLock in Finally restores protection.
                    GLOBALS.ThisWorkbook.AutoUnlock()
                    Try
                        ' Switching to SAPUnLocked means later changes to this cell are no longer
                        ' questioned.
                        aTarget.Style = ThisWorkbook.CellStyle.SAPUnLocked.ToString()
                        ' remove input validation from cell:
                        aTarget.Validation.Delete()
                        ' remove cell comment (which was possibly added by value help)
                        If Not (aTarget.Comment Is Nothing) Then
                            aTarget.Comment.Delete()
                        End If
                    Finally
                        GLOBALS.ThisWorkbook.AutoLock()
                    End Try
                End If
            End If
        End If
        ' Only out-of-memory errors are caught here; other errors go to the caller.
        Try
            ' Rebuilding applies only when the changed range has the exact address stored on
            ' selection, which is recorded only for a single non-empty cell with a valid SAPCell
            ' formula.
            If Not aTarget.Value Is Nothing AndAlso
               String.Compare(m_OldTarget, aTarget.Address(), StringComparison.InvariantCulture) = 0 Then
                Dim newFormula As String
                ' A typed formula that is still a valid SAPCell formula is kept; any other
                ' formula, without its "=", is merged into the old SAPCell formula; a plain value
                ' replaces the old value inside it.
                If CStr(aTarget.Formula).StartsWith("=", StringComparison.InvariantCulture) Then
                    ' this is a formula
                    If CSapCellFormula.IsValidFormula(CStr(aTarget.Formula)) Then
                        ' if formula is still valid => do nothing
                        Exit Sub
                    Else
                        ' we have an invalid formula
                        ' check if the old formula was a SapCellFormula
                        newFormula = CSapCellFormula.MergeSAPCellInformation(m_OldFormula, Nothing, CStr(aTarget.Formula).Substring(1))
                    End If
                Else
                    ' we have some plain data => recreate a oldFormula from m_oldFormula (try to keep old valueID) 
                    newFormula = CSapCellFormula.MergeSAPCellInformation(m_OldFormula, CStr(aTarget.Value), Nothing)
                End If
                ' Writes only when the merge gives a formula that differs from the current one
                ' other than in letter case, so an unchanged formula is not written again.
                If newFormula.StartsWith("=", StringComparison.InvariantCulture) AndAlso
                   String.Compare(newFormula, CStr(aTarget.Formula), StringComparison.InvariantCultureIgnoreCase) <> 0 Then
                    ' reformulate the Formula
                    GLOBALS.ThisWorkbook.DisableExcelEvents()
                    ' Events are off while writing, so this assignment does not raise
                    ' WorksheetChanged again; Finally turns them back on.
                    Try
                        aTarget.Formula = newFormula
                    Finally
                        GLOBALS.ThisWorkbook.EnableExcelEvents()
                    End Try
                    ' After a rebuilt formula, a reload of the sheet's active matrix is scheduled,
                    ' if the sheet has one.
                    Dim aCurrentMatrix As CMatrixHeader = GLOBALS.ThisWorkbook.GetActiveMatrixHeader(aWorksheet.GetCodeName())
                    If aCurrentMatrix IsNot Nothing Then
                        GLOBALS.ThisWorkbook.SheduleOperationGetMatrix(aCurrentMatrix)
                    End If
                End If
            End If
        Catch ex As OutOfMemoryException
            ' Out of memory is logged as a warning and the event ends without rethrowing.
            m_Log.Warn("Out of memory occured during sheet change", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores any status bar text saved in m_OldStatusBar and records the newly selected cell for
    ''' WorksheetChanged.
    ''' </summary>
    Friend Sub WorksheetSelectionChanged(ByVal aWorksheet As Worksheet, ByVal aTarget As Excel.Range)
        If aWorksheet Is Nothing Then
            Throw New ArgumentNullException("aWorksheet", "Parameter aWorksheet is nothing.")
        End If
        If aTarget Is Nothing Then
            Throw New ArgumentNullException("aTarget", "Parameter aTarget is nothing.")
        End If

        m_Log.Info("WorksheetSelectionChanged for workbook=" + aWorksheet.GetCodeName())
        ' The saved status bar and its display flag are restored once, and clearing the field
        ' stops repeats on later selections.
        If Not String.IsNullOrEmpty(m_OldStatusBar) Then
            GLOBALS.ThisWorkbook.Application.StatusBar = m_OldStatusBar
            GLOBALS.ThisWorkbook.Application.DisplayStatusBar = m_OldDisplayStatusBar
            m_OldStatusBar = String.Empty
        End If

        ' Cleared on every selection, so WorksheetChanged rebuilds only for the latest selected
        ' cell.
        m_OldTarget = String.Empty
        ' Only a single non-empty cell is recorded; multi-cell and empty selections leave
        ' m_OldTarget empty.
        If aTarget.Columns.Count = 1 AndAlso
           aTarget.Rows.Count = 1 AndAlso
           Not String.IsNullOrEmpty(CStr(aTarget.Value)) Then
            ' The formula is stored for any single non-empty cell, but the address only when that
            ' formula is a valid SAPCell formula.
            m_OldFormula = CStr(aTarget.Formula)
            If CSapCellFormula.IsValidFormula(m_OldFormula) Then
                m_OldTarget = aTarget.Address()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Logging wrapper around CSapRange.FormatCell; the END entry is written even when formatting
    ''' throws.
    ''' </summary>
    Friend Sub FormatCell(ByVal aRange As Excel.Range, ByVal aCommand As ContextMenuCommand)
        If aRange Is Nothing Then
            Throw New ArgumentNullException("aRange", "Parameter aRange is nothing.")
        End If
        m_Log.Info("FormatCell workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aRange.Address() + " aCommand=" + aCommand.ToString() + " BEGIN")
        Try
            CSapRange.FormatCell(aRange, aCommand)
        Finally
            m_Log.Info("FormatCell workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aRange.Address() + " aCommand=" + aCommand.ToString() + " END")
        End Try
    End Sub

    ''' <summary>
    ''' Logging wrapper around CHierarchy.GroupHierarchy, with aCanGroup passed through unchanged.
    ''' </summary>
    Friend Sub GroupHierarchy(ByVal aRange As Excel.Range, ByVal aCanGroup As Boolean)
        If aRange Is Nothing Then
            Throw New ArgumentNullException("aRange", "Parameter aRange is nothing.")
        End If
        m_Log.Info("GroupHierarchy workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aRange.Address() + " cangroup=" + aCanGroup.ToString() + " BEGIN")
        Try
            CHierarchy.GroupHierarchy(aRange, aCanGroup)
        Finally
            m_Log.Info("GroupHierarchy workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aRange.Address() + " cangroup=" + aCanGroup.ToString() + " END")
        End Try
    End Sub

#End Region 'Events

#Region "ContextMenu"

    ''' <summary>
    ''' Inserts formulas for the sheet's active matrix according to the current selection.
    ''' Selections wider than one column pass the selection's row, and single-column selections pass
    ''' the selection's column. Excel is frozen for the duration.
    ''' </summary>
    Friend Sub InsertFormula(ByVal aActiveWorksheet As Worksheet)
        If aActiveWorksheet Is Nothing Then
            Throw New ArgumentNullException("aActiveWorksheet", "Parameter aActiveWorksheet is nothing.")
        End If
        m_Log.Info("InsertFormula workbook=" + GLOBALS.ThisWorkbook.FullName + " sheet=" + aActiveWorksheet.GetCodeName() + " BEGIN")
        ' The matrix is taken from the given sheet, while the target sheet is resolved from the
        ' selection's sheet by code name.
        Dim aMatrixHeader As CMatrixHeader = GLOBALS.ThisWorkbook.GetActiveMatrixHeader(aActiveWorksheet.GetCodeName())
        ' FreezeExcel is matched by UnFreezeExcel in Finally.
        GLOBALS.ThisWorkbook.FreezeExcel()
        Try
            Dim aSelection As Excel.Range = GLOBALS.ThisWorkbook.GetAppSelection()
            ' The column count alone selects the mode; the number of rows does not matter.
            If aSelection.Columns.Count > 1 Then
                'FOR this configuration, the new range is supposed to be on fields which have S S or values in fields
                'calling insertFormula with a range (table region)
                CHierarchy.InsertFormula(GLOBALS.ThisWorkbook.GetSheetForCodeName(aSelection.Worksheet.GetCodeName()), aMatrixHeader, 0, aSelection.Row, 0, 0, 0, 0)
            Else
                'calling insertFormula with a particular cell (field) for adding the formula only on this cell
                CHierarchy.InsertFormula(GLOBALS.ThisWorkbook.GetSheetForCodeName(aSelection.Worksheet.GetCodeName()), aMatrixHeader, aSelection.Column, 0, 0, 0, 0, 0)
            End If
        Finally
            GLOBALS.ThisWorkbook.UnFreezeExcel()
            m_Log.Info("InsertFormula workbook=" + GLOBALS.ThisWorkbook.FullName + " sheet=" + aActiveWorksheet.GetCodeName() + " END")
        End Try
    End Sub

    ''' <summary>
    ''' Logging wrapper around CSapRange.F4Help for a given cell and optional help type.
    ''' </summary>
    Friend Sub CallSapF4Help(ByVal aActiveCell As Excel.Range, Optional ByVal aType As String = Nothing)
        If aActiveCell Is Nothing Then
            Throw New ArgumentNullException("aActiveCell", "Parameter aActiveCell is nothing.")
        End If
        ' A Nothing aType is logged as empty text, since string concatenation in Visual Basic
        ' treats Nothing as an empty string.
        m_Log.Info("CallSapF4Help workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aActiveCell.Address() + " type=" + aType + " BEGIN")
        Try
            CSapRange.F4Help(aActiveCell, aType)
        Finally
            m_Log.Info("CallSapF4Help workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aActiveCell.Address() + " type=" + aType + " END")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the trace form for the active cell; the form is reused across calls.
    ''' </summary>
    Friend Sub TraceSource()
        Dim aActiveCell As Range = GLOBALS.ThisWorkbook.Application.ActiveCell
        If aActiveCell Is Nothing Then
            Throw New CSapWorkbookException("Select a cell on the sheet.", MessageBoxIcon.Information)
        End If
        m_Log.Info("TraceSource workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aActiveCell.Address + " BEGIN")
        Try
            Dim mCreated As Boolean
            Dim mDlgDef As frmTraceSource = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmTraceSource), mCreated), frmTraceSource)
            ' The trace is computed only when the form is created, so a reused form keeps showing
            ' the cell it first traced.
            If mCreated Then
                mDlgDef.TraceSource(aActiveCell)
            End If
            mDlgDef.Show()
        Finally
            m_Log.Info("TraceSource workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aActiveCell.Address + " END")
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the structure objects found in the selection, using the active sheet's matrix;
    ''' without an active sheet nothing is refreshed.
    ''' </summary>
    Friend Sub RefreshThisObject(ByVal aSelection As Range)
        If aSelection Is Nothing Then
            Throw New ArgumentNullException("aSelection", "Parameter aSelection is nothing.")
        End If
        m_Log.Info("RefreshThisObject workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aSelection.Address + " BEGIN")
        Try
            Dim aWksheet As Worksheet = GLOBALS.ThisWorkbook.ActiveWorksheet
            If aWksheet IsNot Nothing Then
                Dim aMatrixHeader As CMatrixHeader = GLOBALS.ThisWorkbook.GetActiveMatrixHeader(aWksheet.GetCodeName())
                ' Cached matrix structure information is invalidated before the refresh so the
                ' objects are rebuilt from current data.
                GLOBALS.ThisWorkbook.MatrixStructureInvalidate()
                ' The object ids are taken from the selected cells' formulas by
                ' CSapRange.GetObjIdsFromRange.
                StructureHelper.RefreshObjects(CSapRange.GetObjIdsFromRange(aSelection), aMatrixHeader)
            End If
        Finally
            m_Log.Info("RefreshThisObject workbook=" + GLOBALS.ThisWorkbook.FullName + " cell=" + aSelection.Address + " END")
        End Try
    End Sub

#End Region 'ContextMenu

#Region "Matrix"

#Region "Create"

    ''' <summary>
    ''' Starts the modal new-matrix dialog at the active cell. A workbook with protected structure
    ''' only logs a warning, and a filled cell needs Yes to the overwrite question.
    ''' </summary>
    Friend Sub MatrixNew()
        Dim aActiveCell As Range = GLOBALS.ThisWorkbook.Application.ActiveCell
        If aActiveCell Is Nothing OrElse aActiveCell.Worksheet Is Nothing Then
            Throw New CSapWorkbookException("Select a cell on the sheet.", MessageBoxIcon.Information)
        End If

        m_Log.Info("MatrixNew workbook=" + GLOBALS.ThisWorkbook.FullName + " worksheet=" + aActiveCell.Worksheet.GetCodeName() + " cell=" + aActiveCell.Address + " BEGIN")
        Try
            ' This check runs before any question, so a protected workbook exits silently apart
            ' from the log entry.
            If GLOBALS.ThisWorkbook.ProtectStructure Then
                m_Log.Warn("Workbook is protected by password, cannot create matrix.")
                Exit Sub
            End If
            ' Starts as Yes, so an empty cell goes straight to the dialog.
            Dim mResult As DialogResult = DialogResult.Yes
            If Not String.IsNullOrEmpty(CStr(aActiveCell.Value)) Then
                mResult = MessageBox.Show(Declaration.R3Text("OWD"), Declaration.R3Text("CEL") + ":" + aActiveCell.Address(False, False), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            End If
            If mResult = DialogResult.Yes Then
                ' The dialog is created new on every call and disposed after it closes.
                Using mDlgNewMatrix As New frmNewMatrix()
                    Dim aSheet As Worksheet = GLOBALS.ThisWorkbook.GetSheetForCodeName(aActiveCell.Worksheet.GetCodeName())

                    Try
                        mDlgNewMatrix.SetExcelInfo(aSheet, aActiveCell)
                        ' Errors raised from the dialog as CSapWorkbookException are shown with
                        ' their own icon.
                        mDlgNewMatrix.ShowDialog()
                    Catch aEx As CSapWorkbookException
                        ' An empty message is the silent-cancel signal and shows nothing.
                        If Not String.IsNullOrEmpty(aEx.Message) Then
                            MessageBox.Show(aEx.Message, Declaration.R3Text("SAX"), MessageBoxButtons.OK, aEx.MessageIcon)
                        End If
                    End Try
                End Using
            End If
        Finally
            m_Log.Info("MatrixNew DONE")
        End Try
    End Sub

#End Region 'Create

#Region "Change"

    ''' <summary>
    ''' Shows the change-matrix form; unlike the other forms here it is not initialized on creation.
    ''' </summary>
    Friend Sub MatrixEdit()
        m_Log.Info("MatrixEdit workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Dim mCreated As Boolean
            Dim mDlgDef As frmChangeMatrix = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmChangeMatrix), mCreated), frmChangeMatrix)
            ' Shown on every call, also when an existing instance is reused.
            mDlgDef.Show()
        Finally
            m_Log.Info("MatrixEdit workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'Change

#Region "Delete"

    ''' <summary>
    ''' Create-once, initialize-once, show-every-time pattern for the delete-matrix form.
    ''' </summary>
    Friend Sub MatrixDelete()
        m_Log.Info("MatrixDelete workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Dim mCreated As Boolean
            Dim mDlgDef As frmDeleteMatrix = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmDeleteMatrix), mCreated), frmDeleteMatrix)
            If mCreated Then
                mDlgDef.Initialize()
            End If
            mDlgDef.Show()
        Finally
            m_Log.Info("MatrixDelete workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'Delete

#Region "CheckData"

    ''' <summary>
    ''' A new check-data dialog is built, initialized and shown modally on every call.
    ''' </summary>
    Friend Sub MatrixCheckData()
        m_Log.Info("MatrixCheckData workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Using mDlgCheckData As New frmCheckData()
                mDlgCheckData.Initialize()
                mDlgCheckData.ShowDialog()
            End Using
        Finally
            m_Log.Info("MatrixCheckData workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'CheckData

#Region "Build up"

    ''' <summary>
    ''' Invalidates cached structure information, then builds the database listing for the active
    ''' sheet's active matrix.
    ''' </summary>
    Friend Sub MatrixBuildUp()
        m_Log.Info("MatrixBuildUp workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            ' The invalidation comes first so the listing is built from current structures.
            GLOBALS.ThisWorkbook.MatrixStructureInvalidate()

            Dim aWksheet As Worksheet = GLOBALS.ThisWorkbook.ActiveWorksheet
            If aWksheet IsNot Nothing Then
                CDatabaseUtils.BuildDatabaseListing(GLOBALS.ThisWorkbook.GetActiveMatrixHeader(aWksheet.GetCodeName()))
            End If
        Finally
            m_Log.Info("MatrixBuildUp workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'Build up

#End Region 'Matrix

#Region "SAP Button3"

    ''' <summary>
    ''' Shows the undo dialog modally with the workbook's matrix header backups, in the mode used by
    ''' the undo button.
    ''' </summary>
    Friend Sub MatrixUndo()
        m_Log.Info("MatrixUndo workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Using mdl As New frmUndo
                mdl.Initialize(frmUndo.Mode.FromUndoButton, GLOBALS.ThisWorkbook.MatrixHeadersBackups)
                mdl.ShowDialog()
            End Using
        Finally
            m_Log.Info("MatrixUndo workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'SAP Button3

#Region "Structures"

#Region "delete"

    ''' <summary>
    ''' Deletes the structure object behind the active cell's SAPCell formula; a cell without a
    ''' valid SAPCell formula is refused with an error.
    ''' </summary>
    Friend Sub DeleteStructure()
        Dim aRange As Range = GLOBALS.ThisWorkbook.Application.ActiveCell
        If aRange Is Nothing Then
            Throw New CSapWorkbookException("Select a cell on the sheet.", MessageBoxIcon.Information)
        End If

        m_Log.Info("DeleteStructure workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            ' Cached structure information is invalidated even when the cell later turns out not
            ' to be usable.
            GLOBALS.ThisWorkbook.MatrixStructureInvalidate()

            Dim mFormula As String = CStr(aRange.Formula)
            ' Any formula that is not a SAPCell formula, and any plain value, is refused here.
            If (Not CSapCellFormula.IsValidFormula(mFormula)) Then
                Throw New CSapWorkbookException("Selected cell does not contains valid SapCellFormula.", MessageBoxIcon.Error)
            End If

            Dim mFormulaData As CSapCellFormula = CSapCellFormula.ParseFormula(mFormula)
            ' ObjectId 0 means no structure is attached, so nothing is deleted and no message is
            ' shown.
            If (mFormulaData.ObjectId <> 0) Then
                ' The structure is deleted while it is still in the collection, and only then
                ' removed from it, so GetStructure can still find it.
                GLOBALS.ThisWorkbook.Structures.GetStructure(mFormulaData.ObjectId).Delete()
                GLOBALS.ThisWorkbook.Structures.RemoveStructure(mFormulaData.ObjectId)
            End If
        Finally
            m_Log.Info("DeleteStructure workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'delete

#End Region 'Structures

#Region "ActiveMatrix"

    ''' <summary>
    ''' Records aMatrixName as the active matrix of the active sheet, stored under the sheet's code
    ''' name.
    ''' </summary>
    Friend Sub SetActiveMatrix(ByVal aMatrixName As String)
        Dim aWksheet As Worksheet = GLOBALS.ThisWorkbook.ActiveWorksheet
        If aWksheet Is Nothing Then
            Throw New CSapWorkbookException("Select a sheet.", MessageBoxIcon.Information)
        End If
        m_Log.Info("SetActiveMatrix for worksheet=" + aWksheet.GetCodeName() + ", name=" + aMatrixName)
        ' The name is stored without any check here.
        GLOBALS.ThisWorkbook.ActiveMatrixes.SetActiveMatrixName(aWksheet.GetCodeName(), aMatrixName)
    End Sub

#End Region 'ActiveMatrix

#Region "Debug - Obsolete"

    ''' <summary>
    ''' Modal debug dialog, created and disposed on each call.
    ''' </summary>
    Friend Sub ShowDebugOptions()
        Using mDbg As New frmDebug
            mDbg.ShowDialog()
        End Using
    End Sub

#End Region 'Debug - Obsolete

#Region "frmdoc"
    ''' <summary>
    ''' Shows the documentation form for the active sheet's active matrix; the form is bound to a
    ''' matrix only when it is created.
    ''' </summary>
    Friend Sub ShowFrmDoc()
        Dim aWksheet As Worksheet = GLOBALS.ThisWorkbook.ActiveWorksheet
        If aWksheet Is Nothing Then
            Throw New CSapWorkbookException("Select a sheet.", MessageBoxIcon.Information)
        End If

        m_Log.Info("ShowFrmDoc for workbook=" + GLOBALS.ThisWorkbook.FullName + " sheetname=" + aWksheet.GetCodeName() + " BEGIN")
        Try
            Dim mCreated As Boolean
            Dim mDlgDef As frmDoc = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmDoc), mCreated), frmDoc)
            ' A reused form keeps the matrix it was first initialized with, even if the user has
            ' since switched sheets.
            If mCreated Then
                mDlgDef.Initialize(GLOBALS.ThisWorkbook.GetActiveMatrixHeader(aWksheet.GetCodeName()))
            End If
            mDlgDef.Show()
        Finally
            m_Log.Info("ShowFrmDoc for workbook=" + GLOBALS.ThisWorkbook.FullName + " sheetname=" + aWksheet.GetCodeName() + " END")
        End Try
    End Sub

#End Region 'frmdoc

#Region "Lock/Unlock"
    ''' <summary>
    ''' Modal lock/unlock dialog, created, initialized and disposed on each call.
    ''' </summary>
    Friend Sub LockUnlock()
        m_Log.Info("LockUnlock for workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Using mDlgLockUnlockWkb As New frmLockUnlock
                mDlgLockUnlockWkb.Initialize()
                mDlgLockUnlockWkb.ShowDialog()
            End Using
        Finally
            m_Log.Info("LockUnlock for workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub
#End Region 'Lock/Unlock

#Region "ShowRelease"
    Friend Sub ShowRelease()
        Throw New CSapWorkbookException("Function ""Release"" is not implemented.", MessageBoxIcon.Hand)
    End Sub

#End Region 'ShowRelease

#Region "JobManager"

    ''' <summary>
    ''' Opens the job manager for a matrix; a Nothing header only logs BEGIN and END.
    ''' </summary>
    Friend Sub JobManager(ByVal aMatrixHeader As CMatrixHeader)
        m_Log.Info("JobManager for workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            ' The form is initialized with the matrix only on creation, so a reused form keeps its
            ' first matrix.
            If (aMatrixHeader IsNot Nothing) Then
                Dim mCreated As Boolean
                Dim mDlgDef As frmJobManager = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmJobManager), mCreated), frmJobManager)
                If mCreated Then
                    mDlgDef.Initialize(aMatrixHeader)
                End If
                mDlgDef.Show()
            End If
        Finally
            m_Log.Info("JobManager for workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub

#End Region 'JobManager

#Region "Structure Operation"
    ''' <summary>
    ''' Opens the structures form for the active cell of the active sheet's matrix; without an
    ''' active matrix nothing opens.
    ''' </summary>
    Friend Sub StructureOperation()
        Dim aWksheet As Worksheet = GLOBALS.ThisWorkbook.ActiveWorksheet
        If aWksheet Is Nothing Then
            Throw New CSapWorkbookException("Select a sheet.", MessageBoxIcon.Information)
        End If

        m_Log.Info("StructureOperation workbook=" + GLOBALS.ThisWorkbook.FullName + " BEGIN")
        Try
            Dim aMatrix As CMatrixHeader = GLOBALS.ThisWorkbook.GetActiveMatrixHeader(aWksheet.GetCodeName())
            If Not aMatrix Is Nothing Then
                Dim mCreated As Boolean
                Dim mDlgDef As frmStructures = DirectCast(GLOBALS.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmStructures), mCreated), frmStructures)
                ' Unlike the other forms, Initialize runs on every call, also for a reused
                ' instance, and the form is shown only when Initialize returns True.
                If mDlgDef.Initialize(aMatrix, GLOBALS.ThisWorkbook.ActiveCell) Then
                    mDlgDef.Show()
                End If
            End If
        Finally
            m_Log.Info("StructureOperation workbook=" + GLOBALS.ThisWorkbook.FullName + " END")
        End Try
    End Sub
#End Region 'Structure Operation

#Region "Reload Objects"
    ''' <summary>
    ''' Rebuilds all structure objects and, unless aIsSilent is set, offers to reload the workbook
    ''' data.
    ''' </summary>
    Friend Sub ReloadObjects(ByVal aIsSilent As Boolean)
        m_Log.Info("ReloadObjects workbook=" + GLOBALS.ThisWorkbook.FullName + "canReloadSilently=" + aIsSilent.ToString + " BEGIN")
        Try
            GLOBALS.ThisWorkbook.MatrixStructureInvalidate()
            StructureHelper.RefreshAllObjects()

            If (Not aIsSilent) Then
                ' Only Yes downloads; No and Cancel both keep the rebuilt objects without loading
                ' data.
                If (MessageBox.Show(Declaration.R3Text("REL"), Declaration.R3Text("SAX"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = DialogResult.Yes) Then
                    GLOBALS.ThisWorkbook.DownloadDataWKB()
                End If
            End If
        Finally
            m_Log.Info("ReloadObjects workbook=" + GLOBALS.ThisWorkbook.FullName + "canReloadSilently=" + aIsSilent.ToString + " END")
        End Try
    End Sub
#End Region 'Reload Objects

    ''' <summary>
    ''' Builds a SAPCell formula string. With no template, a new formula is built from aCharId and a
    ''' value or range. With a template, only the given parts are replaced. Invalid input returns an
    ''' empty string.
    ''' </summary>
    Friend Function ModifySAPCell(Optional ByVal aTemplate As String = "", Optional ByVal aCharId As String = "", Optional ByVal aValueOrReference As Object = Nothing, Optional aIndent As Integer? = Nothing, Optional aIsSet As Boolean? = Nothing, Optional aTextType As SAPConsBase.TextType? = Nothing, Optional aCompoundChar As String = "") As String
        Dim result As String = String.Empty
        If String.IsNullOrEmpty(aTemplate) Then
            ' A new formula needs a characteristic and a value, and is not built when an indent is
            ' given; for example ModifySAPCell(aCharId:="X", aValueOrReference:="1", aIndent:=2)
            ' returns an empty string.
            If (Not String.IsNullOrEmpty(aCharId)) AndAlso (aValueOrReference IsNot Nothing) AndAlso (Not aIndent.HasValue) Then
                Dim mModified As New CSapCellFormula
                mModified.CharId = aCharId
                If aIsSet.HasValue Then
                    mModified.IsSet = aIsSet.Value
                End If
                If aTextType.HasValue Then
                    mModified.TextType = aTextType.Value
                End If
                ' In this mode CompoundChar is always assigned, even when it is empty.
                mModified.CompoundChar = aCompoundChar
                ' A Range is stored as its address in Reference; any other object is converted
                ' with CStr into ValueId.
                If TypeOf aValueOrReference Is Excel.Range Then
                    mModified.Reference = DirectCast(aValueOrReference, Excel.Range).Address()
                Else
                    mModified.ValueId = CStr(aValueOrReference)
                End If

                result = mModified.BuildFormula()
            End If
        Else
            ' A template that is not a valid SAPCell formula gives an empty string.
            If CSapCellFormula.IsValidFormula(aTemplate) Then
                Dim mModified As CSapCellFormula = CSapCellFormula.ParseFormula(aTemplate)
                ' Each part of the template is replaced only when the matching argument is given;
                ' for example passing only aIndent:=2 returns the template with just the indent
                ' changed.
                If Not String.IsNullOrEmpty(aCharId) Then
                    mModified.CharId = aCharId
                End If
                If aValueOrReference IsNot Nothing Then
                    If TypeOf aValueOrReference Is Excel.Range Then
                        mModified.Reference = DirectCast(aValueOrReference, Excel.Range).Address()
                    Else
                        mModified.ValueId = CStr(aValueOrReference)
                    End If
                End If
                If aIndent.HasValue Then
                    mModified.Indent = aIndent.Value
                End If
                If aIsSet.HasValue Then
                    mModified.IsSet = aIsSet.Value
                End If
                If aTextType.HasValue Then
                    mModified.TextType = aTextType.Value
                End If
                ' Here an empty aCompoundChar keeps the template's compound value instead of
                ' clearing it.
                If Not String.IsNullOrEmpty(aCompoundChar) Then
                    mModified.CompoundChar = aCompoundChar
                End If
                result = mModified.BuildFormula()
            End If
        End If
        Return result
    End Function

    Friend Shared Function GetInterfaceVersion() As String
        Return My.Application.Info.Version.ToString(4)
    End Function

    ''' <summary>
    ''' Address of the selected single SAPCell cell, set by WorksheetSelectionChanged and compared
    ''' in WorksheetChanged.
    ''' </summary>
    Private m_OldTarget As String
    ''' <summary>
    ''' Formula of the last selected single non-empty cell, used by WorksheetChanged to merge a new
    ''' entry into the old formula.
    ''' </summary>
    Private m_OldFormula As String
    ''' <summary>
    ''' Status bar text that WorksheetSelectionChanged restores and then clears.
    ''' </summary>
    Private m_OldStatusBar As String
    ''' <summary>
    ''' Display flag restored together with m_OldStatusBar.
    ''' </summary>
    Private m_OldDisplayStatusBar As Boolean
    ''' <summary>
    ''' True only during the Undo in WorksheetChanged, so the change event raised by Undo does not
    ''' ask about the locked cell again.
    ''' </summary>
    Private m_IsNotUpdateable As Boolean
    Private m_IsNewSheetInserted As Boolean
    ''' <summary>
    ''' Set by WorksheetChanged and cleared by SapF4Help before DoEvents, so SapF4Help skips the
    ''' help when a change event ran in the meantime.
    ''' </summary>
    Private m_CanSkipF4Help As Boolean
End Class
