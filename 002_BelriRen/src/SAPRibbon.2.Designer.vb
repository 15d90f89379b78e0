<Global.System.Runtime.InteropServices.ComVisible(False)> _
Partial Class SAPRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer.

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SAPRibbon))
        Me.tabSAP = Me.Factory.CreateRibbonTab
        Me.grpQAccess = Me.Factory.CreateRibbonGroup
        Me.btnLogon = Me.Factory.CreateRibbonButton
        Me.btnLogoff = Me.Factory.CreateRibbonButton
        Me.btnWizard = Me.Factory.CreateRibbonButton
        Me.Separator1 = Me.Factory.CreateRibbonSeparator
        Me.btnDataMatrixNew2 = Me.Factory.CreateRibbonButton
        Me.btnDataMatrixChange2 = Me.Factory.CreateRibbonButton
        Me.btnDataMatrixCheck2 = Me.Factory.CreateRibbonButton
        Me.btnRefresh = Me.Factory.CreateRibbonButton
        Me.btnAbout = Me.Factory.CreateRibbonButton
        Me.grpSAP = Me.Factory.CreateRibbonGroup
        Me.btnSettings = Me.Factory.CreateRibbonButton
        Me.mnuOriginOfData = Me.Factory.CreateRibbonMenu
        Me.btnOriginOfDataActiveMatrix = Me.Factory.CreateRibbonButton
        Me.btnOriginOfDataCell = Me.Factory.CreateRibbonButton
        Me.mnuSecurity = Me.Factory.CreateRibbonMenu
        Me.btnSecurityLockUnlock = Me.Factory.CreateRibbonButton
        Me.btnSecurityRelease = Me.Factory.CreateRibbonButton
        Me.btnJobManager = Me.Factory.CreateRibbonButton
        Me.tabConsolidation = Me.Factory.CreateRibbonTab
        Me.toolgrpMatrix = Me.Factory.CreateRibbonGroup
        Me.btnAspects = Me.Factory.CreateRibbonButton
        Me.btnDataMatrixNew = Me.Factory.CreateRibbonButton
        Me.btnDataMatrixChange = Me.Factory.CreateRibbonButton
        Me.btnDataMatrixCheck = Me.Factory.CreateRibbonButton
        Me.btnDataMatrixBuildUp = Me.Factory.CreateRibbonButton
        Me.ddActiveMatrix = Me.Factory.CreateRibbonDropDown
        Me.Separator15 = Me.Factory.CreateRibbonSeparator
        Me.mnuSingleValues = Me.Factory.CreateRibbonMenu
        Me.mnuSets = Me.Factory.CreateRibbonMenu
        Me.mnuHierarchies = Me.Factory.CreateRibbonMenu
        Me.mnuAttributes = Me.Factory.CreateRibbonMenu
        Me.btnStructures = Me.Factory.CreateRibbonButton
        Me.mnuPivotTables = Me.Factory.CreateRibbonMenu
        Me.btnNewPivot = Me.Factory.CreateRibbonButton
        Me.btnChangePivot = Me.Factory.CreateRibbonButton
        Me.btnRefreshPivot = Me.Factory.CreateRibbonButton
        Me.btnDeletePivot = Me.Factory.CreateRibbonButton
        Me.Separator16 = Me.Factory.CreateRibbonSeparator
        Me.btnDeleteMatrix = Me.Factory.CreateRibbonButton
        Me.btnRestoreMatrix = Me.Factory.CreateRibbonButton
        Me.mnuSnapshot = Me.Factory.CreateRibbonMenu
        Me.btnSnapshotWorksheet = Me.Factory.CreateRibbonButton
        Me.btnSnapshotWorkbook = Me.Factory.CreateRibbonButton
        Me.Separator2 = Me.Factory.CreateRibbonSeparator
        Me.mnuWriteData = Me.Factory.CreateRibbonMenu
        Me.btnWriteDataWorksheet = Me.Factory.CreateRibbonButton
        Me.btnWriteDataWorkbook = Me.Factory.CreateRibbonButton
        Me.mnuImportData = Me.Factory.CreateRibbonMenu
        Me.btnImportDataActiveMatrix = Me.Factory.CreateRibbonButton
        Me.btnImportDataWorksheet = Me.Factory.CreateRibbonButton
        Me.btnImportDataWorkbook = Me.Factory.CreateRibbonButton
        Me.Separator17 = Me.Factory.CreateRibbonSeparator
        Me.btnImportDataStructure = Me.Factory.CreateRibbonButton
        Me.btnImportDataSelectedRange = Me.Factory.CreateRibbonButton
        Me.chboxRefreshValuesAutomatically = Me.Factory.CreateRibbonCheckBox
        Me.ImgListMagenta = New System.Windows.Forms.ImageList(Me.components)
        Me.grpAbout = Me.Factory.CreateRibbonGroup
        Me.tabSAP.SuspendLayout()
        Me.grpQAccess.SuspendLayout()
        Me.grpSAP.SuspendLayout()
        Me.tabConsolidation.SuspendLayout()
        Me.toolgrpMatrix.SuspendLayout()
        Me.grpAbout.SuspendLayout()
        '
        'tabSAP
        '
        Me.tabSAP.Groups.Add(Me.grpQAccess)
        Me.tabSAP.Groups.Add(Me.grpSAP)
        Me.tabSAP.Groups.Add(Me.grpAbout)
        Me.tabSAP.Label = "Interactive Excel D"
        Me.tabSAP.Name = "tabSAP"
        '
        'grpQAccess
        '
        Me.grpQAccess.Items.Add(Me.btnLogon)
        Me.grpQAccess.Items.Add(Me.btnLogoff)
        Me.grpQAccess.Items.Add(Me.btnWizard)
        Me.grpQAccess.Items.Add(Me.Separator1)
        Me.grpQAccess.Items.Add(Me.btnDataMatrixNew2)
        Me.grpQAccess.Items.Add(Me.btnDataMatrixChange2)
        Me.grpQAccess.Items.Add(Me.btnDataMatrixCheck2)
        Me.grpQAccess.Items.Add(Me.btnRefresh)
        Me.grpQAccess.Label = "Quick Access D"
        Me.grpQAccess.Name = "grpQAccess"
        '
        'btnLogon
        '
        Me.btnLogon.Enabled = False
        Me.btnLogon.Label = "Logon D"
        Me.btnLogon.Name = "btnLogon"
        Me.btnLogon.ShowImage = True
        '
        'btnLogoff
        '
        Me.btnLogoff.Enabled = False
        Me.btnLogoff.Label = "Logoff D"
        Me.btnLogoff.Name = "btnLogoff"
        Me.btnLogoff.ShowImage = True
        '
        'btnWizard
        '
        Me.btnWizard.Label = "Wizard D"
        Me.btnWizard.Name = "btnWizard"
        Me.btnWizard.ShowImage = True
        Me.btnWizard.Visible = False
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        '
        'btnDataMatrixNew2
        '
        Me.btnDataMatrixNew2.Enabled = False
        Me.btnDataMatrixNew2.Label = "New matrix D"
        Me.btnDataMatrixNew2.Name = "btnDataMatrixNew2"
        Me.btnDataMatrixNew2.ShowImage = True
        '
        'btnDataMatrixChange2
        '
        Me.btnDataMatrixChange2.Label = "Change matrix D"
        Me.btnDataMatrixChange2.Name = "btnDataMatrixChange2"
        Me.btnDataMatrixChange2.ShowImage = True
        '
        'btnDataMatrixCheck2
        '
        Me.btnDataMatrixCheck2.Label = "Matrix check D"
        Me.btnDataMatrixCheck2.Name = "btnDataMatrixCheck2"
        Me.btnDataMatrixCheck2.ShowImage = True
        '
        'btnRefresh
        '
        Me.btnRefresh.Label = "Refresh D"
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.ShowImage = True
        '
        'btnAbout
        '
        Me.btnAbout.Label = "About... D"
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.ShowImage = True
        '
        'grpSAP
        '
        Me.grpSAP.Items.Add(Me.btnSettings)
        Me.grpSAP.Items.Add(Me.mnuOriginOfData)
        Me.grpSAP.Items.Add(Me.mnuSecurity)
        Me.grpSAP.Items.Add(Me.btnJobManager)
        Me.grpSAP.Label = "Interactive Excel D"
        Me.grpSAP.Name = "grpSAP"
        '
        'btnSettings
        '
        Me.btnSettings.Label = "Settings D"
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.ShowImage = True
        '
        'mnuOriginOfData
        '
        Me.mnuOriginOfData.Items.Add(Me.btnOriginOfDataActiveMatrix)
        Me.mnuOriginOfData.Items.Add(Me.btnOriginOfDataCell)
        Me.mnuOriginOfData.Label = "Origin of data D"
        Me.mnuOriginOfData.Name = "mnuOriginOfData"
        Me.mnuOriginOfData.ShowImage = True
        '
        'btnOriginOfDataActiveMatrix
        '
        Me.btnOriginOfDataActiveMatrix.Label = "Active matrix D"
        Me.btnOriginOfDataActiveMatrix.Name = "btnOriginOfDataActiveMatrix"
        Me.btnOriginOfDataActiveMatrix.ShowImage = True
        '
        'btnOriginOfDataCell
        '
        Me.btnOriginOfDataCell.Label = "Cell D"
        Me.btnOriginOfDataCell.Name = "btnOriginOfDataCell"
        Me.btnOriginOfDataCell.ShowImage = True
        '
        'mnuSecurity
        '
        Me.mnuSecurity.Enabled = False
        Me.mnuSecurity.Items.Add(Me.btnSecurityLockUnlock)
        Me.mnuSecurity.Items.Add(Me.btnSecurityRelease)
        Me.mnuSecurity.Label = "Security D"
        Me.mnuSecurity.Name = "mnuSecurity"
        Me.mnuSecurity.ShowImage = True
        '
        'btnSecurityLockUnlock
        '
        Me.btnSecurityLockUnlock.Label = "Lock/Unlock... D"
        Me.btnSecurityLockUnlock.Name = "btnSecurityLockUnlock"
        Me.btnSecurityLockUnlock.ShowImage = True
        '
        'btnSecurityRelease
        '
        Me.btnSecurityRelease.Label = "Release... D"
        Me.btnSecurityRelease.Name = "btnSecurityRelease"
        Me.btnSecurityRelease.ShowImage = True
        Me.btnSecurityRelease.Visible = False
        '
        'btnJobManager
        '
        Me.btnJobManager.Enabled = False
        Me.btnJobManager.Label = "Job manager D"
        Me.btnJobManager.Name = "btnJobManager"
        Me.btnJobManager.ShowImage = True
        Me.btnJobManager.Visible = False
        '
        'tabConsolidation
        '
        Me.tabConsolidation.Groups.Add(Me.toolgrpMatrix)
        Me.tabConsolidation.Label = "Data Matrix D"
        Me.tabConsolidation.Name = "tabConsolidation"
        '
        'toolgrpMatrix
        '
        Me.toolgrpMatrix.Items.Add(Me.btnAspects)
        Me.toolgrpMatrix.Items.Add(Me.btnDataMatrixNew)
        Me.toolgrpMatrix.Items.Add(Me.btnDataMatrixChange)
        Me.toolgrpMatrix.Items.Add(Me.btnDataMatrixCheck)
        Me.toolgrpMatrix.Items.Add(Me.btnDataMatrixBuildUp)
        Me.toolgrpMatrix.Items.Add(Me.ddActiveMatrix)
        Me.toolgrpMatrix.Items.Add(Me.Separator15)
        Me.toolgrpMatrix.Items.Add(Me.mnuSingleValues)
        Me.toolgrpMatrix.Items.Add(Me.mnuSets)
        Me.toolgrpMatrix.Items.Add(Me.mnuHierarchies)
        Me.toolgrpMatrix.Items.Add(Me.mnuAttributes)
        Me.toolgrpMatrix.Items.Add(Me.btnStructures)
        Me.toolgrpMatrix.Items.Add(Me.mnuPivotTables)
        Me.toolgrpMatrix.Items.Add(Me.Separator16)
        Me.toolgrpMatrix.Items.Add(Me.btnDeleteMatrix)
        Me.toolgrpMatrix.Items.Add(Me.btnRestoreMatrix)
        Me.toolgrpMatrix.Items.Add(Me.mnuSnapshot)
        Me.toolgrpMatrix.Items.Add(Me.Separator2)
        Me.toolgrpMatrix.Items.Add(Me.mnuWriteData)
        Me.toolgrpMatrix.Items.Add(Me.mnuImportData)
        Me.toolgrpMatrix.Items.Add(Me.chboxRefreshValuesAutomatically)
        Me.toolgrpMatrix.Label = "Data Matrix D"
        Me.toolgrpMatrix.Name = "toolgrpMatrix"
        '
        'btnAspects
        '
        Me.btnAspects.Label = "Aspects... D"
        Me.btnAspects.Name = "btnAspects"
        Me.btnAspects.ShowImage = True
        '
        'btnDataMatrixNew
        '
        Me.btnDataMatrixNew.Label = "New... D"
        Me.btnDataMatrixNew.Name = "btnDataMatrixNew"
        Me.btnDataMatrixNew.ShowImage = True
        '
        'btnDataMatrixChange
        '
        Me.btnDataMatrixChange.Label = "Change... D"
        Me.btnDataMatrixChange.Name = "btnDataMatrixChange"
        Me.btnDataMatrixChange.ShowImage = True
        '
        'btnDataMatrixCheck
        '
        Me.btnDataMatrixCheck.Label = "Check... D"
        Me.btnDataMatrixCheck.Name = "btnDataMatrixCheck"
        Me.btnDataMatrixCheck.ShowImage = True
        '
        'btnDataMatrixBuildUp
        '
        Me.btnDataMatrixBuildUp.Label = "Build up D"
        Me.btnDataMatrixBuildUp.Name = "btnDataMatrixBuildUp"
        Me.btnDataMatrixBuildUp.ShowImage = True
        '
        'ddActiveMatrix
        '
        Me.ddActiveMatrix.Label = "Active Matrix D"
        Me.ddActiveMatrix.Name = "ddActiveMatrix"
        Me.ddActiveMatrix.ScreenTip = "Active Matrix D"
        Me.ddActiveMatrix.ShowLabel = False
        '
        'Separator15
        '
        Me.Separator15.Name = "Separator15"
        '
        'mnuSingleValues
        '
        Me.mnuSingleValues.Dynamic = True
        Me.mnuSingleValues.Label = "Single values D"
        Me.mnuSingleValues.Name = "mnuSingleValues"
        Me.mnuSingleValues.ShowImage = True
        '
        'mnuSets
        '
        Me.mnuSets.Dynamic = True
        Me.mnuSets.Label = "Sets D"
        Me.mnuSets.Name = "mnuSets"
        Me.mnuSets.ShowImage = True
        '
        'mnuHierarchies
        '
        Me.mnuHierarchies.Dynamic = True
        Me.mnuHierarchies.Label = "Hierarchies D"
        Me.mnuHierarchies.Name = "mnuHierarchies"
        Me.mnuHierarchies.ShowImage = True
        '
        'mnuAttributes
        '
        Me.mnuAttributes.Dynamic = True
        Me.mnuAttributes.Label = "Attributes D"
        Me.mnuAttributes.Name = "mnuAttributes"
        Me.mnuAttributes.ShowImage = True
        '
        'btnStructures
        '
        Me.btnStructures.Label = "Structures D"
        Me.btnStructures.Name = "btnStructures"
        Me.btnStructures.ShowImage = True
        '
        'mnuPivotTables
        '
        Me.mnuPivotTables.Items.Add(Me.btnNewPivot)
        Me.mnuPivotTables.Items.Add(Me.btnChangePivot)
        Me.mnuPivotTables.Items.Add(Me.btnRefreshPivot)
        Me.mnuPivotTables.Items.Add(Me.btnDeletePivot)
        Me.mnuPivotTables.Label = "Pivot Tables D"
        Me.mnuPivotTables.Name = "mnuPivotTables"
        Me.mnuPivotTables.ShowImage = True
        '
        'btnNewPivot
        '
        Me.btnNewPivot.Label = "New... D"
        Me.btnNewPivot.Name = "btnNewPivot"
        Me.btnNewPivot.ShowImage = True
        '
        'btnChangePivot
        '
        Me.btnChangePivot.Label = "Change... D"
        Me.btnChangePivot.Name = "btnChangePivot"
        Me.btnChangePivot.ShowImage = True
        '
        'btnRefreshPivot
        '
        Me.btnRefreshPivot.Label = "Refresh... D"
        Me.btnRefreshPivot.Name = "btnRefreshPivot"
        Me.btnRefreshPivot.ShowImage = True
        '
        'btnDeletePivot
        '
        Me.btnDeletePivot.Label = "Delete... D"
        Me.btnDeletePivot.Name = "btnDeletePivot"
        Me.btnDeletePivot.ShowImage = True
        '
        'Separator16
        '
        Me.Separator16.Name = "Separator16"
        '
        'btnDeleteMatrix
        '
        Me.btnDeleteMatrix.Label = "Delete matrix... D"
        Me.btnDeleteMatrix.Name = "btnDeleteMatrix"
        Me.btnDeleteMatrix.ShowImage = True
        '
        'btnRestoreMatrix
        '
        Me.btnRestoreMatrix.Enabled = False
        Me.btnRestoreMatrix.Label = "Restore matrix... D"
        Me.btnRestoreMatrix.Name = "btnRestoreMatrix"
        Me.btnRestoreMatrix.ShowImage = True
        Me.btnRestoreMatrix.Visible = False
        '
        'mnuSnapshot
        '
        Me.mnuSnapshot.Items.Add(Me.btnSnapshotWorksheet)
        Me.mnuSnapshot.Items.Add(Me.btnSnapshotWorkbook)
        Me.mnuSnapshot.Label = "Snapshot D"
        Me.mnuSnapshot.Name = "mnuSnapshot"
        Me.mnuSnapshot.ScreenTip = "TODO: not implemented"
        Me.mnuSnapshot.ShowImage = True
        '
        'btnSnapshotWorksheet
        '
        Me.btnSnapshotWorksheet.Label = "Worksheet D"
        Me.btnSnapshotWorksheet.Name = "btnSnapshotWorksheet"
        Me.btnSnapshotWorksheet.ShowImage = True
        '
        'btnSnapshotWorkbook
        '
        Me.btnSnapshotWorkbook.Label = "Workbook D"
        Me.btnSnapshotWorkbook.Name = "btnSnapshotWorkbook"
        Me.btnSnapshotWorkbook.ShowImage = True
        '
        'Separator2
        '
        Me.Separator2.Name = "Separator2"
        '
        'mnuWriteData
        '
        Me.mnuWriteData.Items.Add(Me.btnWriteDataWorksheet)
        Me.mnuWriteData.Items.Add(Me.btnWriteDataWorkbook)
        Me.mnuWriteData.Label = "Write data D"
        Me.mnuWriteData.Name = "mnuWriteData"
        Me.mnuWriteData.ShowImage = True
        '
        'btnWriteDataWorksheet
        '
        Me.btnWriteDataWorksheet.Label = "Worksheet D"
        Me.btnWriteDataWorksheet.Name = "btnWriteDataWorksheet"
        Me.btnWriteDataWorksheet.ShowImage = True
        '
        'btnWriteDataWorkbook
        '
        Me.btnWriteDataWorkbook.Label = "Workbook D"
        Me.btnWriteDataWorkbook.Name = "btnWriteDataWorkbook"
        Me.btnWriteDataWorkbook.ShowImage = True
        '
        'mnuImportData
        '
        Me.mnuImportData.Items.Add(Me.btnImportDataActiveMatrix)
        Me.mnuImportData.Items.Add(Me.btnImportDataWorksheet)
        Me.mnuImportData.Items.Add(Me.btnImportDataWorkbook)
        Me.mnuImportData.Items.Add(Me.Separator17)
        Me.mnuImportData.Items.Add(Me.btnImportDataStructure)
        Me.mnuImportData.Items.Add(Me.btnImportDataSelectedRange)
        Me.mnuImportData.Label = "Import data D"
        Me.mnuImportData.Name = "mnuImportData"
        Me.mnuImportData.ShowImage = True
        '
        'btnImportDataActiveMatrix
        '
        Me.btnImportDataActiveMatrix.Label = "Active matrix D"
        Me.btnImportDataActiveMatrix.Name = "btnImportDataActiveMatrix"
        Me.btnImportDataActiveMatrix.ShowImage = True
        '
        'btnImportDataWorksheet
        '
        Me.btnImportDataWorksheet.Label = "Worksheet D"
        Me.btnImportDataWorksheet.Name = "btnImportDataWorksheet"
        Me.btnImportDataWorksheet.ShowImage = True
        '
        'btnImportDataWorkbook
        '
        Me.btnImportDataWorkbook.Label = "Workbook D"
        Me.btnImportDataWorkbook.Name = "btnImportDataWorkbook"
        Me.btnImportDataWorkbook.ShowImage = True
        '
        'Separator17
        '
        Me.Separator17.Name = "Separator17"
        '
        'btnImportDataStructure
        '
        Me.btnImportDataStructure.Label = "Structure D"
        Me.btnImportDataStructure.Name = "btnImportDataStructure"
        Me.btnImportDataStructure.ShowImage = True
        '
        'btnImportDataSelectedRange
        '
        Me.btnImportDataSelectedRange.Label = "Selected order D"
        Me.btnImportDataSelectedRange.Name = "btnImportDataSelectedRange"
        Me.btnImportDataSelectedRange.ShowImage = True
        '
        'chboxRefreshValuesAutomatically
        '
        Me.chboxRefreshValuesAutomatically.Label = "Refresh Values Automatically D"
        Me.chboxRefreshValuesAutomatically.Name = "chboxRefreshValuesAutomatically"
        '
        'ImgListMagenta
        '
        Me.ImgListMagenta.ImageStream = CType(resources.GetObject("ImgListMagenta.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListMagenta.TransparentColor = System.Drawing.Color.Magenta
        Me.ImgListMagenta.Images.SetKeyName(0, "space")
        Me.ImgListMagenta.Images.SetKeyName(1, "SAP")
        Me.ImgListMagenta.Images.SetKeyName(2, "XLS")
        Me.ImgListMagenta.Images.SetKeyName(3, "XLV")
        Me.ImgListMagenta.Images.SetKeyName(4, "logon")
        Me.ImgListMagenta.Images.SetKeyName(5, "logoff")
        Me.ImgListMagenta.Images.SetKeyName(6, "create")
        Me.ImgListMagenta.Images.SetKeyName(7, "change")
        Me.ImgListMagenta.Images.SetKeyName(8, "check")
        Me.ImgListMagenta.Images.SetKeyName(9, "wizard")
        Me.ImgListMagenta.Images.SetKeyName(10, "refresh")
        Me.ImgListMagenta.Images.SetKeyName(11, "settings")
        Me.ImgListMagenta.Images.SetKeyName(12, "origin")
        Me.ImgListMagenta.Images.SetKeyName(13, "matrix")
        Me.ImgListMagenta.Images.SetKeyName(14, "security")
        Me.ImgListMagenta.Images.SetKeyName(15, "lock")
        Me.ImgListMagenta.Images.SetKeyName(16, "unlock")
        Me.ImgListMagenta.Images.SetKeyName(17, "release")
        Me.ImgListMagenta.Images.SetKeyName(18, "jobs")
        Me.ImgListMagenta.Images.SetKeyName(19, "cube")
        Me.ImgListMagenta.Images.SetKeyName(20, "application")
        Me.ImgListMagenta.Images.SetKeyName(21, "characteristic")
        Me.ImgListMagenta.Images.SetKeyName(22, "keyfigure")
        Me.ImgListMagenta.Images.SetKeyName(23, "set")
        Me.ImgListMagenta.Images.SetKeyName(24, "hierarchy")
        Me.ImgListMagenta.Images.SetKeyName(25, "attribute")
        Me.ImgListMagenta.Images.SetKeyName(26, "delete")
        Me.ImgListMagenta.Images.SetKeyName(27, "undo")
        Me.ImgListMagenta.Images.SetKeyName(28, "copy")
        Me.ImgListMagenta.Images.SetKeyName(29, "download")
        Me.ImgListMagenta.Images.SetKeyName(30, "upload")
        Me.ImgListMagenta.Images.SetKeyName(31, "selection")
        Me.ImgListMagenta.Images.SetKeyName(32, "link")
        Me.ImgListMagenta.Images.SetKeyName(33, "unlink")
        Me.ImgListMagenta.Images.SetKeyName(34, "sum")
        Me.ImgListMagenta.Images.SetKeyName(35, "shared")
        Me.ImgListMagenta.Images.SetKeyName(36, "report")
        Me.ImgListMagenta.Images.SetKeyName(37, "template")
        Me.ImgListMagenta.Images.SetKeyName(38, "overview")
        Me.ImgListMagenta.Images.SetKeyName(39, "green")
        Me.ImgListMagenta.Images.SetKeyName(40, "red")
        Me.ImgListMagenta.Images.SetKeyName(41, "yellow")
        Me.ImgListMagenta.Images.SetKeyName(42, "ConnectStructure")
        Me.ImgListMagenta.Images.SetKeyName(43, "SeparateStructure")
        Me.ImgListMagenta.Images.SetKeyName(44, "ok")
        Me.ImgListMagenta.Images.SetKeyName(45, "compare")
        Me.ImgListMagenta.Images.SetKeyName(46, "build1")
        Me.ImgListMagenta.Images.SetKeyName(47, "build2")
        Me.ImgListMagenta.Images.SetKeyName(48, "minimize")
        Me.ImgListMagenta.Images.SetKeyName(49, "maximize")
        Me.ImgListMagenta.Images.SetKeyName(50, "single")
        Me.ImgListMagenta.Images.SetKeyName(51, "plus")
        Me.ImgListMagenta.Images.SetKeyName(52, "info")
        Me.ImgListMagenta.Images.SetKeyName(53, "value")
        Me.ImgListMagenta.Images.SetKeyName(54, "new_access")
        Me.ImgListMagenta.Images.SetKeyName(55, "new_sap")
        Me.ImgListMagenta.Images.SetKeyName(56, "table")
        Me.ImgListMagenta.Images.SetKeyName(57, "cell")
        Me.ImgListMagenta.Images.SetKeyName(58, "row")
        Me.ImgListMagenta.Images.SetKeyName(59, "column")
        Me.ImgListMagenta.Images.SetKeyName(60, "global")
        Me.ImgListMagenta.Images.SetKeyName(61, "ghost")
        Me.ImgListMagenta.Images.SetKeyName(62, "structures")
        Me.ImgListMagenta.Images.SetKeyName(63, "saplogon")
        Me.ImgListMagenta.Images.SetKeyName(64, "checkSign")
        '
        'grpAbout
        '
        Me.grpAbout.Items.Add(Me.btnAbout)
        Me.grpAbout.Label = "About D"
        Me.grpAbout.Name = "grpAbout"
        '
        'SAPRibbon
        '
        Me.Name = "SAPRibbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.tabSAP)
        Me.Tabs.Add(Me.tabConsolidation)
        Me.tabSAP.ResumeLayout(False)
        Me.tabSAP.PerformLayout()
        Me.grpQAccess.ResumeLayout(False)
        Me.grpQAccess.PerformLayout()
        Me.grpSAP.ResumeLayout(False)
        Me.grpSAP.PerformLayout()
        Me.tabConsolidation.ResumeLayout(False)
        Me.tabConsolidation.PerformLayout()
        Me.toolgrpMatrix.ResumeLayout(False)
        Me.toolgrpMatrix.PerformLayout()
        Me.grpAbout.ResumeLayout(False)
        Me.grpAbout.PerformLayout()

    End Sub

End Class
