' Recomputes the state of the SAP ribbon from the connection state, workbook protection, the
' matrices on the active worksheet and the flags of their aspects, and then rebuilds the dynamic
' characteristic menus and the active-matrix drop-down. UpdateRibbon does the work in one pass. It
' reads the active matrix header first, and every later enable or visibility decision depends on
' it. m_MenuCollection is shared state: it holds the buttons built by the previous call so they
' can be detached before new ones are created. AddShortcut works on a per-call copy of
' m_AllAvailableShortcuts so accelerator letters are handed out without clashes.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Globalization
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Interop.Excel
Imports SAPConsBase
Imports SAPConsBase.Configuration

<Microsoft.VisualBasic.ComClass()>
Partial Public NotInheritable Class ThisWorkbook


    '''<summary>Declaration for main (ribbon := menu) menu.</summary>
    Friend Sub UpdateRibbon()
        ' The connection state first decides whether the SAP group and the consolidation tab are
        ' shown at all; the finer-grained button states are set further down.
        If IsConnected Then
            'SAP connection information (User, System, Client, ...)
            'Availability of toolbar main menu
            Globals.Ribbons.SAPRibbon.grpSAP.Visible = True
            Globals.Ribbons.SAPRibbon.tabConsolidation.Visible = True
            Globals.Ribbons.SAPRibbon.btnLogon.Enabled = False

        Else
            'Availability of toolbar main menu
            Globals.Ribbons.SAPRibbon.grpSAP.Visible = False
            Globals.Ribbons.SAPRibbon.tabConsolidation.Visible = False
            Globals.Ribbons.SAPRibbon.btnLogon.Enabled = True

        End If

        Dim lActiveMatrix As CMatrixHeader
        Dim lActiveWorksheet As Microsoft.Office.Interop.Excel.Worksheet
        ' Despite the comment below, lAllMatrixes only ever receives the names of matrices on the
        ' active worksheet (looked up by its code name), never those of other sheets.
        Dim lAllMatrixes As New List(Of String)

        'collect all matrixes of all worksheets within the workbook
        Globals.Ribbons.SAPRibbon.btnLogon.Enabled = IsOpened AndAlso Not Globals.ThisWorkbook.IsConnected
        ' Together with the line above, btnLogon ends up enabled only when the workbook is opened
        ' and not connected, which replaces the value set in the branch above; btnLogoff simply
        ' mirrors IsConnected.
        Globals.Ribbons.SAPRibbon.btnLogoff.Enabled = Globals.ThisWorkbook.IsConnected

        'determine active matrix for active worksheet
        lActiveMatrix = Nothing
        lActiveWorksheet = Globals.ThisWorkbook.ActiveWorksheet
        ' When there is no active worksheet, lAllMatrixes stays empty and lActiveMatrix stays
        ' Nothing, so every matrix-dependent button below is disabled and the drop-down shows only
        ' the blank entry.
        If Not lActiveWorksheet Is Nothing Then
            'might be wrong worksheet, but than we have no matrix and should report SA_123
            lAllMatrixes.AddRange((From lMatrixHeader As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(lActiveWorksheet.GetCodeName(), False) Select lMatrixHeader.MatrixName))
            Try
                ' A CSapWorkbookException leaves lActiveMatrix as Nothing and execution continues;
                ' the message box appears only when the exception carries an icon, so exceptions
                ' with MessageBoxIcon.None are swallowed silently.
                lActiveMatrix = Globals.ThisWorkbook.GetActiveMatrixHeader(lActiveWorksheet.GetCodeName())
            Catch lException As CSapWorkbookException
                If lException.MessageIcon <> MessageBoxIcon.None Then
                    MessageBox.Show(lException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, lException.MessageIcon)
                End If
            End Try
        End If
        If Globals.ThisWorkbook.IsConnected Then
            Dim lAspectInstance As SAPConsBase.CAspectInstance

            ' lWorksheetHasMatrix covers the active sheet only, while lAtLeastOneMatrix counts
            ' headers across the whole workbook; the two drive different import buttons.
            Dim lWorksheetHasMatrix As Boolean = lAllMatrixes.Count > 0
            Dim lAtLeastOneMatrix As Boolean
            Dim lWorksheetHasDataEntry As Boolean
            Dim lWorkbookHasDataEntry As Boolean
            lAtLeastOneMatrix = Globals.ThisWorkbook.MatrixHeaders.Count(False) > 0

            lWorksheetHasDataEntry = False
            lWorkbookHasDataEntry = False
            ' A data-entry matrix on the active sheet also proves the workbook has one, so both
            ' flags are set together and the workbook-wide scan below is skipped.
            If lWorksheetHasMatrix Then
                If Not lActiveWorksheet Is Nothing Then
                    For Each lMatrixHeader As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(lActiveWorksheet.GetCodeName(), False)
                        If lMatrixHeader.IsDataEntry Then
                            lWorksheetHasDataEntry = True
                            lWorkbookHasDataEntry = True
                            Exit For
                        End If
                    Next lMatrixHeader
                End If
            End If
            ' The workbook-wide scan runs only when the active sheet had no data-entry matrix, and
            ' it stops at the first one found.
            If Not lWorkbookHasDataEntry Then
                For Each lMatrixHeader As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
                    If lMatrixHeader.IsDataEntry Then
                        lWorkbookHasDataEntry = True
                        Exit For
                    End If
                Next lMatrixHeader
            End If



            'When a matrix is available, the matrix must be refreshable and buildups must 
            'open the defined matrix.
            Globals.Ribbons.SAPRibbon.btnRefresh.Enabled = lAtLeastOneMatrix
            ' Structure protection blocks every action that creates or alters matrix definitions;
            ' the change buttons additionally need an active matrix to work on.
            Globals.Ribbons.SAPRibbon.btnDataMatrixNew.Enabled = Not Me.ProtectStructure
            Globals.Ribbons.SAPRibbon.btnDataMatrixNew2.Enabled = Not Me.ProtectStructure
            Globals.Ribbons.SAPRibbon.btnDataMatrixChange.Enabled = Not Me.ProtectStructure AndAlso Not lActiveMatrix Is Nothing
            Globals.Ribbons.SAPRibbon.btnDataMatrixChange2.Enabled = Not Me.ProtectStructure AndAlso Not lActiveMatrix Is Nothing
            Globals.Ribbons.SAPRibbon.btnDataMatrixCheck.Enabled = True
            Globals.Ribbons.SAPRibbon.btnDataMatrixCheck2.Enabled = True
            Globals.Ribbons.SAPRibbon.btnSettings.Enabled = Not Me.ProtectStructure
            Globals.Ribbons.SAPRibbon.mnuSnapshot.Enabled = True 'true for button btnSnapshotCapture (for debugging purposes)
            Globals.Ribbons.SAPRibbon.mnuOriginOfData.Enabled = True 'true for button btnOriginOfDataActiveMatrix (for technical analysis)
            Globals.Ribbons.SAPRibbon.btnOriginOfDataActiveMatrix.Enabled = Not lActiveMatrix Is Nothing
            'remove matrixes from worksheet (including data)
            Globals.Ribbons.SAPRibbon.btnDeleteMatrix.Enabled = lAllMatrixes.Count > 0 AndAlso Not Me.ProtectStructure
            Globals.Ribbons.SAPRibbon.btnRestoreMatrix.Enabled = Not Me.ProtectStructure
            Globals.Ribbons.SAPRibbon.btnStructures.Enabled = Me.Structures.Count > 0

            'Protect/Unprotect structure
            Globals.Ribbons.SAPRibbon.mnuSecurity.Enabled = True
            ' A fresh copy is made on each call because AddShortcut removes the letters it uses;
            ' working on m_AllAvailableShortcuts directly would use up the shared list over
            ' repeated refreshes.
            Dim lAvailableShortcuts As New List(Of Char)(m_AllAvailableShortcuts)
            If Not Me.ProtectStructure Then
                ' For example, if "L" is still in the copy and the caption starts with "L", the
                ' label becomes "&Lock..." and "L" is no longer available to later captions in
                ' this call.
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Label = AddShortcut(m_ButtonTexts("LOK"), lAvailableShortcuts) & "..."
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("lock")
            Else 'If Me.ProtectStructure Then
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Label = AddShortcut(m_ButtonTexts("ULK"), lAvailableShortcuts) & "..."
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("unlock")
            End If
            Globals.Ribbons.SAPRibbon.btnSecurityRelease.Enabled = True


            Globals.Ribbons.SAPRibbon.btnJobManager.Enabled = Not Me.ProtectStructure 'true for button btnJobManager

            'filling matrix with data
            Globals.Ribbons.SAPRibbon.mnuImportData.Enabled = lAtLeastOneMatrix
            Globals.Ribbons.SAPRibbon.btnImportDataActiveMatrix.Enabled = Not lActiveMatrix Is Nothing
            Globals.Ribbons.SAPRibbon.btnImportDataSelectedRange.Enabled = Not lActiveMatrix Is Nothing
            Globals.Ribbons.SAPRibbon.btnImportDataStructure.Enabled = Me.Structures.Count > 0
            Globals.Ribbons.SAPRibbon.btnImportDataWorksheet.Enabled = lWorksheetHasMatrix
            Globals.Ribbons.SAPRibbon.btnImportDataWorkbook.Enabled = lAtLeastOneMatrix

            'Writing data within SAP
            Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = lWorkbookHasDataEntry
            Globals.Ribbons.SAPRibbon.btnWriteDataWorksheet.Enabled = lWorksheetHasDataEntry
            Globals.Ribbons.SAPRibbon.btnWriteDataWorkbook.Enabled = lWorkbookHasDataEntry

            lAspectInstance = Nothing
            If Not lActiveMatrix Is Nothing Then
                lAspectInstance = Globals.ThisWorkbook.SAPConnection.Aspect(lActiveMatrix.AspectId)
                ' The build-up button is shown only for aspects with a mass interface, and it is
                ' enabled only while at least one characteristic of the active matrix has no value
                ' set; for example, if all three characteristics are set, it is shown but
                ' disabled.
                If lAspectInstance.HasMassInterface Then
                    Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = True
                    If lActiveMatrix.Characteristics.Any(Function(aChar As CCharacteristic) Not aChar.IsValueSet) Then
                        Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = True
                    Else
                        Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = False
                    End If
                Else
                    Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = False
                End If
                ' With an active matrix, posting depends only on the aspect's NoPost flag,
                ' regardless of whether a data-entry matrix was found.
                If lAspectInstance.NoPost Then
                    Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = False
                Else
                    Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = True
                End If
            Else
                ' Without an active matrix, the build-up button stays visible but disabled, so the
                ' ribbon layout does not shift.
                Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = lAtLeastOneMatrix
                Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = True
                Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = False

            End If

            'refresh values automatically
            If Globals.ThisWorkbook.IsAutomaticalRefreshAvailable Then
                ' The checkbox can only be toggled on an unprotected workbook, but its checked
                ' state still reflects CanRefreshDataAutomatically.
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Enabled = Not Globals.ThisWorkbook.ProtectStructure
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Checked = Globals.ThisWorkbook.CanRefreshDataAutomatically
            Else
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Enabled = False
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Checked = False
            End If

            'Pivot tables
            If Not String.IsNullOrEmpty(Globals.ThisWorkbook.AspectId) Then
                ' The workbook-level AspectId, not the active matrix's aspect, decides whether
                ' pivot tables are offered at all.
                Try
                    ''' <change info="SA_141" date="20120118">
                    ' provide an own function that analyses the variables of the aspect object 
                    ' with regard to the existence of elements of a specific type 
                    lAspectInstance = Globals.ThisWorkbook.SAPConnection.Aspect(Globals.ThisWorkbook.AspectId)
                    If lAspectInstance.NoPivot Then
                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = False
                    Else
                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True

                    End If
                    ''' </change>
                Catch lException As Exception
                    ' On any failure to resolve the aspect, the AspectId is cleared so that later
                    ' calls take the empty-id branch and skip this lookup; the pivot menu then
                    ' falls back to visible and enabled.
                    MessageBox.Show(lException.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Globals.ThisWorkbook.AspectId = String.Empty
                    Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                    Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True
                End Try
            Else
                Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True
            End If
            If lActiveWorksheet Is Nothing Then
                ' Only Enabled is cleared here, so the menu keeps whatever visibility was set
                ' above.
                Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = False
            Else
                Globals.Ribbons.SAPRibbon.btnNewPivot.Enabled = Not Me.ProtectStructure
                ' Changing and deleting need an unprotected structure, at least one Excel pivot
                ' table on the sheet, and stored pivot definitions; because AndAlso
                ' short-circuits, PivotTables.Count on the storage is read only after the Nothing
                ' check.
                Globals.Ribbons.SAPRibbon.btnChangePivot.Enabled = Not Me.ProtectStructure AndAlso CType(CType(lActiveWorksheet, _Worksheet).PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Not Globals.ThisWorkbook.PivotTableStorage Is Nothing AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0 '20100211
                ' Refresh is allowed even on a protected structure; it checks that the storage is
                ' not Nothing before counting the sheet's pivot tables.
                Globals.Ribbons.SAPRibbon.btnRefreshPivot.Enabled = Not Globals.ThisWorkbook.PivotTableStorage Is Nothing AndAlso CType(CType(lActiveWorksheet, _Worksheet).PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0 '20100211
                Globals.Ribbons.SAPRibbon.btnDeletePivot.Enabled = Not Me.ProtectStructure AndAlso CType(CType(lActiveWorksheet, _Worksheet).PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Not Globals.ThisWorkbook.PivotTableStorage Is Nothing AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0 '20100211
            End If
            

            'fill menus
            'example on how to access dynamic menu entries via VSTO
            Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Clear()
            ' The four characteristic menus are emptied before they are refilled, so repeated
            ' calls do not stack duplicate entries.
            Globals.Ribbons.SAPRibbon.mnuSets.Items.Clear()
            Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Clear()
            Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Clear()
            Dim lRibbonButton As RibbonButton

            'delete the content of the characteristics menus to avoid multiple entries for  one menu item
            For Each lRibbonButton In m_MenuCollection
                'deregister handler
                RemoveHandler lRibbonButton.Click, AddressOf RibbonButtonSingle_Clicked
                ' Every button created by the previous call is unhooked and removed here, so stale
                ' handlers do not keep firing or keep old buttons alive; only the
                ' RibbonButtonSingle_Clicked handler is removed explicitly.
                Globals.Ribbons.SAPRibbon.toolgrpMatrix.Items.Remove(lRibbonButton)
            Next 'delete all menus
            ' Clearing the tracking list keeps it from growing across calls; it is refilled below
            ' with the buttons built for the current matrix.
            m_MenuCollection.Clear()

            ' The dynamic menus are rebuilt only for an active matrix; otherwise they stay empty
            ' and are disabled by the Items.Count checks below.
            If Not lActiveMatrix Is Nothing Then
                'fill the menu items with the relevant information
                'related to characteristics (in attributes and master-data)
                Try
                    Dim lAttributesAvailable As Boolean
                    Dim lHierarchiesAvailable As Boolean
                    ' These flags start False and are re-armed by each definition marked
                    ' IsNewGroup, so the first button of a new group in each menu gets a separator
                    ' in front of it; for example, A (new group), B, C (new group), all with sets,
                    ' give the Sets menu: separator, A, B, separator, C.
                    Dim lSetsAvailable As Boolean
                    ' The aspect is looked up again from the active matrix because lAspectInstance
                    ' may hold the workbook-level aspect from the pivot section.
                    lAspectInstance = Globals.ThisWorkbook.SAPConnection.Aspect(lActiveMatrix.AspectId)
                    'this line is not good: lAspectInstance could be both, matrix or structure (!)
                    For Each lCharacteristicDefinition As CCharDefinition In Globals.ThisWorkbook.SAPConnection.AspectDefinitionList(lActiveMatrix.AspectId)
                        Dim lRibbonButtonSingle As RibbonButton
                        ' The flags are set even when this definition adds no button to a given
                        ' menu, so the separator waits for the next button that menu actually
                        ' receives.
                        If lCharacteristicDefinition.IsNewGroup Then
                            lAttributesAvailable = True
                            lSetsAvailable = True
                            lHierarchiesAvailable = True
                        End If
                        If lCharacteristicDefinition.HasSingle Then
                            lRibbonButtonSingle = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton
                            lRibbonButtonSingle.Label = lCharacteristicDefinition.Description
                            'replace condition by field.isKeyFigure funcction (throws exception in foreach above)
                            If String.Compare(lCharacteristicDefinition.CharId, "KEYFIG", False, CultureInfo.InvariantCulture) = 0 Then
                                lRibbonButtonSingle.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("keyfigure")
                            Else
                                lRibbonButtonSingle.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("characteristic")
                            End If
                            ' The click handlers read the characteristic id back from Tag, because
                            ' one shared handler serves every button of a category.
                            lRibbonButtonSingle.Tag = lCharacteristicDefinition.CharId
                            'button click handler sets value when one exists 
                            'or opens dialog box when no value is assigned yet
                            AddHandler lRibbonButtonSingle.Click, AddressOf RibbonButtonSingle_Clicked
                            m_MenuCollection.Add(lRibbonButtonSingle)
                            ' Single values get a separator directly whenever a definition starts
                            ' a new group, rather than through a one-shot flag like the other
                            ' three menus.
                            If lCharacteristicDefinition.IsNewGroup Then
                                Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator)
                            End If
                            Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Add(lRibbonButtonSingle)
                        End If
                        ' The aspect-level NoSets, NoHierarchies and NoAttributes flags suppress a
                        ' whole category, whatever individual definitions report.
                        If Not lAspectInstance.NoSets AndAlso lCharacteristicDefinition.HasSet Then
                            lRibbonButtonSingle = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton
                            lRibbonButtonSingle.Label = lCharacteristicDefinition.Description
                            lRibbonButtonSingle.Tag = lCharacteristicDefinition.CharId
                            lRibbonButtonSingle.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("set")
                            'button click handler opens mass-definition dialog box
                            AddHandler lRibbonButtonSingle.Click, AddressOf RibbonButtonSet_Clicked
                            m_MenuCollection.Add(lRibbonButtonSingle)
                            If lSetsAvailable Then
                                Globals.Ribbons.SAPRibbon.mnuSets.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator)
                                ' Resetting the flag lets only one separator through until the
                                ' next IsNewGroup definition re-arms it.
                                lSetsAvailable = False
                            End If
                            Globals.Ribbons.SAPRibbon.mnuSets.Items.Add(lRibbonButtonSingle)
                        End If
                        If Not lAspectInstance.NoHierarchies AndAlso lCharacteristicDefinition.HasHierarchy Then
                            lRibbonButtonSingle = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton
                            lRibbonButtonSingle.Label = lCharacteristicDefinition.Description
                            lRibbonButtonSingle.Tag = lCharacteristicDefinition.CharId
                            lRibbonButtonSingle.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("hierarchy")
                            'button click handler opens hierarchy selection dialog box
                            AddHandler lRibbonButtonSingle.Click, AddressOf RibbonButtonHier_Clicked
                            m_MenuCollection.Add(lRibbonButtonSingle)
                            If lHierarchiesAvailable Then
                                Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator)
                                lHierarchiesAvailable = False
                            End If
                            Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Add(lRibbonButtonSingle)
                        End If
                        If Not lAspectInstance.NoAttributes AndAlso lCharacteristicDefinition.HasAttribute Then
                            lRibbonButtonSingle = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton
                            lRibbonButtonSingle.Label = lCharacteristicDefinition.Description
                            lRibbonButtonSingle.Tag = lCharacteristicDefinition.CharId
                            lRibbonButtonSingle.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("attribute")
                            'button click handler opens attribute definition dialog box
                            AddHandler lRibbonButtonSingle.Click, AddressOf RibbonButtonAttr_Clicked
                            m_MenuCollection.Add(lRibbonButtonSingle)
                            If lAttributesAvailable Then
                                Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator)
                                lAttributesAvailable = False
                            End If
                            Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Add(lRibbonButtonSingle)
                        End If
                    Next lCharacteristicDefinition
                Catch lException As Exception
                    ' Buttons added before the exception stay in the menus and in
                    ' m_MenuCollection, so the next call still removes them.
                    MessageBox.Show(lException.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
            ' Separators are only ever added together with a button, so a count above zero means
            ' the menu has at least one real entry; structure protection disables all four menus.
            Globals.Ribbons.SAPRibbon.mnuSingleValues.Enabled = Not Me.ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Count > 0
            Globals.Ribbons.SAPRibbon.mnuSets.Enabled = Not Me.ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuSets.Items.Count > 0
            Globals.Ribbons.SAPRibbon.mnuHierarchies.Enabled = Not Me.ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Count > 0
            Globals.Ribbons.SAPRibbon.mnuAttributes.Enabled = Not Me.ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Count > 0

        Else
            ' While disconnected, the matrix, security, import, write and characteristic controls
            ' are disabled or hidden; the dynamic buttons from an earlier connected call are not
            ' removed here, only made unreachable by disabling their menus.
            Globals.Ribbons.SAPRibbon.btnRefresh.Enabled = False
            Globals.Ribbons.SAPRibbon.btnDataMatrixNew2.Enabled = False
            Globals.Ribbons.SAPRibbon.btnDataMatrixChange.Enabled = False
            Globals.Ribbons.SAPRibbon.btnDataMatrixChange2.Enabled = False
            Globals.Ribbons.SAPRibbon.btnDataMatrixCheck.Enabled = False
            Globals.Ribbons.SAPRibbon.btnDataMatrixCheck2.Enabled = False
            Globals.Ribbons.SAPRibbon.btnDeleteMatrix.Enabled = False
            Globals.Ribbons.SAPRibbon.btnRestoreMatrix.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuSecurity.Enabled = False
            Globals.Ribbons.SAPRibbon.btnJobManager.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuSnapshot.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuOriginOfData.Enabled = False
            Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Enabled = False

            Globals.Ribbons.SAPRibbon.mnuImportData.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = False
            ' Pivot tables and build-up are hidden, not just disabled, while there is no
            ' connection.
            Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = False
            Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = False
            Globals.Ribbons.SAPRibbon.mnuSingleValues.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuSets.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuHierarchies.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuAttributes.Enabled = False
            Globals.Ribbons.SAPRibbon.btnStructures.Enabled = False

        End If

        'set matrix pane on top, invisible and selected element
        Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Clear()
        ' Without an active matrix, a blank entry is added first and selected, so the drop-down
        ' shows no selection while still listing the sheet's matrices.
        If lActiveMatrix Is Nothing Then
            Dim lRibbonDropDownItem As RibbonDropDownItem = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonDropDownItem
            lRibbonDropDownItem.Tag = String.Empty
            lRibbonDropDownItem.Label = String.Empty
            Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Add(lRibbonDropDownItem)
            Globals.Ribbons.SAPRibbon.ddActiveMatrix.SelectedItem = lRibbonDropDownItem
        End If
        ' An empty name stands for "no active matrix" in the comparison below.
        Dim lMatrixName As String = String.Empty
        If Not lActiveMatrix Is Nothing Then
            lMatrixName = lActiveMatrix.MatrixName
        End If
        For Each lMatrix As String In lAllMatrixes
            Dim lRibbonDropDownItem As RibbonDropDownItem = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonDropDownItem
            lRibbonDropDownItem.Tag = lMatrix
            lRibbonDropDownItem.Label = lMatrix
            Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Add(lRibbonDropDownItem)

            ' The comparison is case-sensitive with the invariant culture; if two entries carry
            ' the same name, the later one ends up selected.
            If String.Compare(lMatrix, lMatrixName, StringComparison.InvariantCulture) = 0 Then
                Globals.Ribbons.SAPRibbon.ddActiveMatrix.SelectedItem = lRibbonDropDownItem
            End If
        Next lMatrix
    End Sub

    ''' <summary>
    ''' Scans the caption from left to right and marks the first character whose upper-invariant
    ''' form is still in the list: it removes that character from the caller's list and inserts
    ''' "&amp;" before it. For example, "Unlock" with "N" available but "U" taken gives
    ''' "U&amp;nlock". A caption with no available character comes back unchanged. Because each
    ''' character is upper-cased before matching, lowercase entries in the list never match a
    ''' letter.
    ''' </summary>
    Private Function AddShortcut(ByVal aCaption As String, ByVal aAvailableShortcuts As IList(Of Char)) As String
        If aCaption Is Nothing Then
            Throw New ArgumentNullException("aCaption", "Parameter aCaption is nothing.")
        End If
        If aAvailableShortcuts Is Nothing Then
            Throw New ArgumentNullException("aAvailableShortcuts", "Parameter aAvailableShortcuts is nothing.")
        End If
        Dim lChar As Char
        Dim lResult As String = aCaption
        For lCharIdx As Integer = 0 To aCaption.Length - 1
            lChar = Char.ToUpperInvariant(aCaption(lCharIdx))
            ' Remove returns True only when the character was present, so this both tests for and
            ' reserves the letter in one step, which is what keeps two captions from sharing a
            ' shortcut.
            If aAvailableShortcuts.Remove(lChar) Then
                lResult = aCaption.Insert(lCharIdx, "&")
                Exit For
            End If
        Next lCharIdx
        Return lResult
    End Function

    ''' <summary>
    ''' Returns the text after the last "@": "a@b@c" gives "c", a trailing "@" gives an empty
    ''' string, and Nothing, an empty string or text without "@" is returned as it is.
    ''' </summary>
    Private Function GetPartAfterLastAt(ByVal aString As String) As String
        Dim lResult As String = aString
        If Not String.IsNullOrEmpty(lResult) Then
            Dim lAtPos As Integer = lResult.LastIndexOf("@"c)
            If (lAtPos <> -1) Then
                lResult = lResult.Substring(lAtPos + 1)
            End If
        End If
        Return lResult
    End Function

End Class
