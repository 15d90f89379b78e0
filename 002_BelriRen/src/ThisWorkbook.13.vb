Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports BelriRen.Declaration
Imports Microsoft.Office.Tools.Ribbon

Partial Public NotInheritable Class ThisWorkbook

#Region "Names"

    ' Custom document properties of the workbook.
    Private Const ASPECT_ID As String = "SAPAspectId"
    Private Const ASPECT_DESC As String = "SAPAspectDescription"
    Private Const TEXT_READ_TIME As String = "SAPTextReadTime"
    Private Const TEXT_SAP_LOGON As String = "SAPTextLogon"
    Private Const TEXT_SAP_INTERACTIVE_EXCEL As String = "SAPTextInteractiveExcel"
    Private Const VERSION_ATTR As String = "SAPVersion"
    Private Const F4_KEY As String = "SAPF4Key"
    Private Const OBJECT_NUMBER As String = "SAPObjectNumber"
    Private Const CAN_REFRESH_DATA_AUTOMATICALLY As String = "SAPCanRefreshDataAutomatically"
    Private Const MESSAGE_MODE_GET As String = "SAPMessageModeGet"
    Private Const MESSAGE_MODE_SET As String = "SAPMessageModeSet"
    Private Const MESSAGE_TYPES_TO_SAVE As String = "SAPMessageTypesToSave"

    ' Macros of the workbook's own macro module, run when present.
    Private Const MACRO_CUSTOMER_AUTO_OPEN As String = "sap_customer_auto_open"
    Private Const MACRO_CUSTOMER_AUTO_CLOSE As String = "sap_customer_auto_close"
    Private Const MACRO_WORKBOOK_ACTIVATE_NAME As String = "sap_customer_workbook_activate"
    Private Const MACRO_WORKBOOK_DEACTIVATE_NAME As String = "sap_customer_workbook_deactivate"
    Private Const MACRO_WORKBOOK_BEFORESAVE_NAME As String = "sap_customer_workbook_BeforeSave"
    Private Const MACRO_WORKBOOK_SHEETCHANGE_NAME As String = "sap_customer_workbook_sheetchange"
    Private Const MACRO_POSTPROCESS_IMPORTED_DATA_NAME As String = "sap_customer_postprocess_imported_data"

    ''' <summary>
    ''' Macro of the workbook's macro module bound to the F4 hot key; it calls FormulaSapF4Help.
    ''' </summary>
    Private Const SAP_F4HELP_HOTKEY_FUNC As String = "SAPF4HelpHotKey"

    ''' <summary>
    ''' The cell styles of the workbook; each name is the Excel style name.
    ''' </summary>
    Friend Enum CellStyle
        SAPLocked = 0
        SAPUnLocked = 1
        SAPOutput = 2
        SAPKey = 3
        SAPSpace = 4
        SAPText = 5
        SAPError = 6
        Normal = 7
    End Enum

#End Region

#Region "Open, save, close"

    ''' <summary>
    ''' True once the workbook's SAP data has been read by OpenSapWorkbook.
    ''' </summary>
    Friend Property IsOpened As Boolean

    ''' <summary>
    ''' The user's setting that allows reading data automatically (the options' IsRefreshDisabled, inverted).
    ''' </summary>
    Friend Property IsAutomaticalRefreshAvailable As Boolean

    ''' <summary>
    ''' Reads the workbook's stored matrices, structures, texts and settings into memory.
    ''' </summary>
    Friend Sub OpenSapWorkbook()
        IsAutomaticalRefreshAvailable = Not CSettings.LoadOptionsSettings().IsRefreshDisabled.Value
        LocalCache.Load()
        MatrixHeaders.Load()
        Structures.Load()
        ActiveMatrixes.Load()
        LockInfo.Load()
        LineLayouts.Load()
        JobCollection.Load()
        CreateStyle()
        IsOpened = True
    End Sub

    ''' <summary>
    ''' Writes the in-memory matrices, structures and texts into the workbook's cached storage.
    ''' </summary>
    Friend Sub SaveSapWorkbook()
        LocalCache.Save()
        MatrixHeaders.Save()
        Structures.Save()
        ActiveMatrixes.Save()
        ' Lock details are stored only for a released (locked) workbook: logon then offers its matrix backups.
        If LockInfo.Released = Date.MinValue Then LockInfoStorage = Nothing Else LockInfo.Save()
        LineLayouts.Save()
        JobCollection.Save()
    End Sub

    Friend Sub CloseSapWorkbook()
        IsOpened = False
        If IsConnected Then m_SapHelper.LogOff()
    End Sub

#End Region

#Region "Ribbon texts and icons"

    ''' <summary>
    ''' Ribbon controls and the text id of their label; a label keeps its designer text while the id has no text.
    ''' </summary>
    Private Function RibbonTextIds() As Dictionary(Of RibbonComponent, String)
        Dim r As SAPRibbon = Globals.Ribbons.SAPRibbon
        Return New Dictionary(Of RibbonComponent, String) From {
            {r.tabSAP, "SAX"}, {r.grpSAP, "SAX"}, {r.grpQAccess, "QAC"}, {r.btnLogon, "LON"}, {r.btnLogoff, "LOF"},
            {r.btnRefresh, "REF"}, {r.btnSettings, "SST"}, {r.mnuOriginOfData, "DOB"}, {r.btnOriginOfDataActiveMatrix, "ATM"},
            {r.btnOriginOfDataCell, "CEL"}, {r.mnuSecurity, "SEC"}, {r.btnSecurityRelease, "RLW"}, {r.btnJobManager, "JOB"},
            {r.btnAspects, "AST"}, {r.btnDataMatrixNew, "NEW"}, {r.btnDataMatrixNew2, "NDM"}, {r.btnDataMatrixChange, "EDT"},
            {r.btnDataMatrixChange2, "EDT"}, {r.btnDataMatrixBuildUp, "BLD"}, {r.ddActiveMatrix, "ATM"},
            {r.mnuSingleValues, "SNL"}, {r.mnuSets, "SET"}, {r.mnuHierarchies, "HIE"}, {r.mnuAttributes, "ATT"},
            {r.btnStructures, "OBJ"}, {r.mnuPivotTables, "PVT"}, {r.btnNewPivot, "NEW"}, {r.btnChangePivot, "EDT"},
            {r.btnRefreshPivot, "REF"}, {r.btnDeletePivot, "DEL"}, {r.btnDeleteMatrix, "DLT"}, {r.btnRestoreMatrix, "UDO"},
            {r.btnSnapshotWorksheet, "WKS"}, {r.btnSnapshotWorkbook, "WKB"}, {r.btnWriteDataWorksheet, "WKS"},
            {r.btnWriteDataWorkbook, "WKB"}, {r.btnImportDataActiveMatrix, "ATM"}, {r.btnImportDataWorksheet, "WKS"},
            {r.btnImportDataWorkbook, "WKB"}, {r.btnImportDataStructure, "STN"}, {r.btnDataMatrixCheck, "PRF"},
            {r.btnDataMatrixCheck2, "PRF"}, {r.tabConsolidation, "CON"}}
    End Function

    ''' <summary>
    ''' Sets the ribbon labels from the program texts of m_ButtonTextIDs.
    ''' </summary>
    Private Sub AddRibbonTexts()
        If m_ButtonTexts Is Nothing Then m_ButtonTexts = m_SapHelper.GetTextsForIDs(m_ButtonTextIDs)
        For Each lEntry As KeyValuePair(Of RibbonComponent, String) In RibbonTextIds()
            Dim lText As String = Nothing
            If m_ButtonTexts.TryGetValue(lEntry.Value, lText) AndAlso Not lText.EndsWith("TEXT_NOT_FOUND", StringComparison.InvariantCulture) Then
                lEntry.Key.Label = lText
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the ribbon images from the image list of the ribbon.
    ''' </summary>
    Private Sub AddRibbonIcons()
        Dim r As SAPRibbon = Globals.Ribbons.SAPRibbon
        For Each lEntry As KeyValuePair(Of RibbonComponent, String) In New Dictionary(Of RibbonComponent, String) From {
                {r.btnLogon, "logon"}, {r.btnLogoff, "logoff"}, {r.btnWizard, "wizard"}, {r.btnDataMatrixNew, "create"},
                {r.btnDataMatrixNew2, "create"}, {r.btnDataMatrixChange, "change"}, {r.btnDataMatrixChange2, "change"},
                {r.btnDataMatrixCheck, "check"}, {r.btnDataMatrixCheck2, "check"}, {r.btnRefresh, "refresh"}, {r.btnAbout, "info"},
                {r.btnSettings, "settings"}, {r.mnuOriginOfData, "origin"}, {r.btnOriginOfDataActiveMatrix, "matrix"},
                {r.btnOriginOfDataCell, "cell"}, {r.mnuSecurity, "security"}, {r.btnSecurityLockUnlock, "lock"},
                {r.btnSecurityRelease, "release"}, {r.btnJobManager, "jobs"}, {r.btnAspects, "cube"}, {r.btnDataMatrixBuildUp, "build1"},
                {r.mnuSingleValues, "single"}, {r.mnuSets, "set"}, {r.mnuHierarchies, "hierarchy"}, {r.mnuAttributes, "attribute"},
                {r.btnStructures, "ConnectStructure"}, {r.mnuPivotTables, "table"}, {r.btnDeleteMatrix, "delete"},
                {r.btnRestoreMatrix, "undo"}, {r.mnuSnapshot, "copy"}, {r.mnuWriteData, "upload"}, {r.mnuImportData, "download"},
                {r.btnImportDataSelectedRange, "selection"}}
            CallByName(lEntry.Key, "Image", CallType.Let, r.ImgListMagenta.Images(lEntry.Value))
        Next
    End Sub

#End Region

#Region "Context menu build"

    ''' <summary>
    ''' Builds the entries of Excel's cell context menu for the matrix: value help, text format,
    ''' hierarchy grouping, origin of data, range assignment and structure refresh. Each tag is
    ''' "ContextOptions@...@argument"; CreateContextMenu shows the entries that fit the cell.
    ''' </summary>
    Private Sub BuildContextMenu(ByVal aRange As Excel.Range, ByVal aHeader As CMatrixHeader)
        For Each lPopup As Office.CommandBarPopup In m_ContextMenuBars
            lPopup.Delete()
        Next
        m_ContextMenuBars.Clear()
        m_ContextMenuButtons.Clear()
        If Not IsConnected Then Exit Sub

        Dim lCell As Office.CommandBar = Application.CommandBars("Cell")
        Dim lPopup2 As Office.CommandBarPopup = AddPopup(lCell, "MatrixCell, Hierarchy, Structure", R3Text("F44"))
        AddButton(lPopup2, "MatrixCell@", R3Text("SNL"), AddressOf CommandButtonF4Help_Click)
        AddButton(lPopup2, "MatrixCell@S", R3Text("SET"), AddressOf CommandButtonF4Help_Click)
        AddButton(lPopup2, "MatrixCell@H", R3Text("HIE"), AddressOf CommandButtonF4Help_Click)
        AddButton(lPopup2, "Hierarchy@True", R3Text("JOI"), AddressOf CommandButtonHierarchyGroup_Click)
        AddButton(lPopup2, "Hierarchy@False", R3Text("SEP"), AddressOf CommandButtonHierarchyGroup_Click)
        AddButton(lPopup2, "Hierarchy@", R3Text("M23"), AddressOf CommandButtonHierarchyFormula_Click)
        AddButton(lPopup2, "MatrixCell@", R3Text("CEL"), AddressOf CommandButtonTraceSource_Click)
        AddButton(lPopup2, "Structure@", R3Text("REF"), AddressOf CommandButtonRefreshObject_Click)

        lPopup2 = AddPopup(lCell, "MatrixCell, RangeIntersectingMatrix, Locked", R3Text("TDC"))
        For Each lCommand As ContextMenuCommand In {ContextMenuCommand.Notext, ContextMenuCommand.ShortText, ContextMenuCommand.MediumText, ContextMenuCommand.LongText}
            AddButton(lPopup2, "MatrixCell, RangeIntersectingMatrix@" & lCommand.ToString(), lCommand.ToString(), AddressOf CommandButtonFormatCell_Click)
        Next

        lPopup2 = AddPopup(lCell, "NormalRange, OneDimRange, MatrixCell, RangeIntersectingMatrix, Locked", R3Text("AXL"))
        For Each lChar As CCharacteristic In aHeader.Characteristics
            AddButton(lPopup2, "NormalRange, OneDimRange, RangeIntersectingMatrix@" & lChar.CharId, lChar.CharId, AddressOf CommandButtonAssign_Click)
        Next
        lPopup2 = AddPopup(lCell, "NormalRange, OneDimRange, MatrixCell, RangeIntersectingMatrix, Locked", R3Text("AXL") & " (" & R3Text("WKB") & ")")
        For Each lChar As CCharacteristic In aHeader.Characteristics
            AddButton(lPopup2, "NormalRange, OneDimRange, RangeIntersectingMatrix@" & lChar.CharId, lChar.CharId, AddressOf CommandButtonAssignGlobally_Click)
        Next
    End Sub

    Private Function AddPopup(ByVal aBar As Office.CommandBar, ByVal aContext As String, ByVal aCaption As String) As Office.CommandBarPopup
        Dim lPopup As Office.CommandBarPopup = CType(aBar.Controls.Add(Office.MsoControlType.msoControlPopup, Temporary:=True), Office.CommandBarPopup)
        lPopup.Caption = aCaption
        lPopup.Tag = aContext & "@" & m_ContextMenuBars.Count
        m_ContextMenuBars.Add(lPopup)
        Return lPopup
    End Function

    Private Sub AddButton(ByVal aPopup As Office.CommandBarPopup, ByVal aTag As String, ByVal aCaption As String, ByVal aHandler As Office._CommandBarButtonEvents_ClickEventHandler)
        Dim lButton As Office.CommandBarButton = CType(aPopup.Controls.Add(Office.MsoControlType.msoControlButton, Temporary:=True), Office.CommandBarButton)
        lButton.Caption = aCaption
        lButton.Tag = aTag
        AddHandler lButton.Click, aHandler
        m_ContextMenuButtons.Add(New ContextMenuButtons(lButton))
    End Sub

#End Region

#Region "Data area and styles"

    ''' <summary>
    ''' Locks or unlocks the data areas of the workbook's matrices, so that a protected workbook
    ''' takes no input there.
    ''' </summary>
    Friend Sub LockUnlockDataArea(ByVal aLock As Boolean)
        For Each lHeader As CMatrixHeader In MatrixHeaders.GetMatrixHeaders(False)
            Dim lArea As Excel.Range = lHeader.GetMatrixArea(False, False)
            If lArea IsNot Nothing Then lArea.Locked = aLock
        Next
    End Sub

    ''' <summary>
    ''' The workbook's style of that name, or Nothing.
    ''' </summary>
    Friend Function GetStyle(ByVal aStyle As CellStyle) As Excel.Style
        For Each lStyle As Excel.Style In Styles
            If String.Compare(lStyle.Name, aStyle.ToString(), StringComparison.InvariantCulture) = 0 Then Return lStyle
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds the SAP cell styles that the workbook lacks, with their default look.
    ''' </summary>
    Friend Sub CreateStyle()
        For Each lDef As Object() In {
                New Object() {CellStyle.SAPLocked, True, &HE0E0E0, False},
                New Object() {CellStyle.SAPUnLocked, False, &HCCFFFF, False},
                New Object() {CellStyle.SAPOutput, True, &HFFFFFF, False},
                New Object() {CellStyle.SAPKey, True, &HF0E0D0, True},
                New Object() {CellStyle.SAPSpace, True, &HF8F0E8, False},
                New Object() {CellStyle.SAPText, True, &HFFFFFF, True},
                New Object() {CellStyle.SAPError, True, &HC0C0FF, True}}
            If GetStyle(CType(lDef(0), CellStyle)) Is Nothing Then
                Dim lStyle As Excel.Style = Styles.Add(CType(lDef(0), CellStyle).ToString())
                lStyle.Locked = CBool(lDef(1))
                lStyle.Interior.Color = lDef(2)
                lStyle.Font.Bold = lDef(3)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lets the user choose the fill colour of one style.
    ''' </summary>
    Friend Sub ModifyStyle(ByVal aStyle As CellStyle)
        Dim lStyle As Excel.Style = GetStyle(aStyle)
        If lStyle Is Nothing Then Exit Sub
        Using lDialog As New ColorDialog With {.Color = ColorTranslator.FromOle(CInt(lStyle.Interior.Color))}
            If lDialog.ShowDialog() = DialogResult.OK Then lStyle.Interior.Color = ColorTranslator.ToOle(lDialog.Color)
        End Using
    End Sub

    Friend Sub DeleteStyles()
        For lStyle As CellStyle = CellStyle.SAPLocked To CellStyle.SAPError
            Dim lFound As Excel.Style = GetStyle(lStyle)
            If lFound IsNot Nothing Then lFound.Delete()
        Next
    End Sub

#End Region

End Class
