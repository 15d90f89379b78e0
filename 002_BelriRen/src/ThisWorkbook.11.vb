' Sets the add-in ribbon's state from the workbook's current state: whether it is connected, the
' matrix headers on the active sheet and in the whole workbook, structure protection, and the
' flags of the aspects fetched from the SAP connection. UpdateRibbon first switches the ribbon
' groups on connection state. It then gathers the active sheet's matrix names and active matrix,
' enables or disables each command, and rebuilds the per-characteristic menus. Finally it refills
' the active-matrix drop-down. Dynamic menu buttons are kept in m_MenuCollection between calls,
' and their click handlers all pass the clicked button to ProcessValues with a usage type.
#Region "Imports statements"

Imports System.Globalization
Imports System.Threading

Imports System.Collections.Generic
Imports System.Security

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Ribbon

Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsR3

Imports SAPConsAccess
#End Region

Partial Public Class ThisWorkbook

    ''' <summary>
    ''' Recomputes every ribbon control from scratch on each call, so it can be called again after
    ''' any change to the connection, the sheet, the matrices or the protection without keeping
    ''' earlier ribbon state.
    ''' </summary>
    Friend Sub UpdateRibbon()

        ' The SAP group and the consolidation tab are shown only while connected.
        If IsConnected Then
            Globals.Ribbons.SAPRibbon.grpSAP.Visible = True
            Globals.Ribbons.SAPRibbon.tabConsolidation.Visible = True
            Globals.Ribbons.SAPRibbon.btnLogon.Enabled = False
        Else

            Globals.Ribbons.SAPRibbon.grpSAP.Visible = False
            Globals.Ribbons.SAPRibbon.tabConsolidation.Visible = False
            Globals.Ribbons.SAPRibbon.btnLogon.Enabled = True
        End If

        ' Names of the matrices on the active sheet; used below to enable sheet-level commands and
        ' to fill the active-matrix drop-down.
        Dim lMatrixList As New List(Of String)

        ' Overrides the btnLogon value set just above: logon also requires IsOpened, so a closed
        ' workbook keeps it disabled even when not connected.
        Globals.Ribbons.SAPRibbon.btnLogon.Enabled = _
            IsOpened AndAlso Not (Globals.ThisWorkbook.IsConnected)

        Globals.Ribbons.SAPRibbon.btnLogoff.Enabled = _
            Globals.ThisWorkbook.IsConnected
        Dim lMatrix As CMatrixHeader = Nothing

        ' Stays Nothing when there is no active worksheet, and every use of it below is guarded
        ' for that case.
        Dim lSheet As Microsoft.Office.Interop.Excel.Worksheet

        lSheet = Globals.ThisWorkbook.ActiveWorksheet

        ' Check if there is an active worksheet.
        If lSheet IsNot Nothing Then
            lMatrixList.AddRange(Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(lSheet.GetCodeName(), False).Select(Function(p As CMatrixHeader) p.MatrixName))

            Try
                ' If this throws, lMatrix stays Nothing, so every command that needs an active
                ' matrix is disabled below.
                lMatrix = Globals.ThisWorkbook.GetActiveMatrixHeader(lSheet.GetCodeName())
            Catch pException As CSapWorkbookException
                ' A MessageIcon of zero suppresses the dialog, so that exception type can be
                ' swallowed without a message.
                If pException.MessageIcon <> 0 Then
                    MessageBox.Show(pException.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, pException.MessageIcon)
                End If
            End Try
        End If

        If Globals.ThisWorkbook.IsConnected Then
            Dim lHasAnyMatrixOnCurrentSheet As Boolean = lMatrixList.Count > 0

            ' Unlike lMatrixList, this counts matrix headers in all sheets and gates workbook-wide
            ' refresh and import.
            Dim lHasAnyMatrixInAnySheet As Boolean = Globals.ThisWorkbook.MatrixHeaders.Count(False) > 0

            Dim lCanWriteToActiveWorksheet As Boolean = False
            Dim lCanWriteToAnyWorksheet As Boolean = False

            ' A data-entry matrix on the active sheet also proves one exists in the workbook, so
            ' both flags are set and the workbook-wide scan below is skipped.
            If lHasAnyMatrixOnCurrentSheet AndAlso lSheet IsNot Nothing Then

                ' Determine if active worksheet contains any data entry matrix.
                For Each lMatrixToCheck In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(lSheet.GetCodeName(), False)

                    ' Remember result.
                    If lMatrixToCheck.IsDataEntry Then
                        lCanWriteToActiveWorksheet = True
                        lCanWriteToAnyWorksheet = True

                        Exit For
                    End If
                Next
            End If

            ' Determine if any worksheet contains a data entry matrix.
            If Not lCanWriteToAnyWorksheet Then
                For Each lMatrixToCheck In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)

                    ' Remember result.
                    If lMatrixToCheck.IsDataEntry Then
                        lCanWriteToAnyWorksheet = True

                        Exit For
                    End If
                Next
            End If

            Globals.Ribbons.SAPRibbon.btnRefresh.Enabled = lHasAnyMatrixInAnySheet
            ' Structural commands (new, change, delete, settings, jobs) follow ProtectStructure;
            ' change additionally needs an active matrix.
            Globals.Ribbons.SAPRibbon.btnDataMatrixNew.Enabled = Not ProtectStructure
            Globals.Ribbons.SAPRibbon.btnDataMatrixNew2.Enabled = Not ProtectStructure
            Globals.Ribbons.SAPRibbon.btnDataMatrixChange.Enabled = Not ProtectStructure AndAlso lMatrix IsNot Nothing
            Globals.Ribbons.SAPRibbon.btnDataMatrixChange2.Enabled = Not ProtectStructure AndAlso lMatrix IsNot Nothing
            Globals.Ribbons.SAPRibbon.btnDataMatrixCheck.Enabled = True
            Globals.Ribbons.SAPRibbon.btnDataMatrixCheck2.Enabled = True
            Globals.Ribbons.SAPRibbon.btnSettings.Enabled = Not ProtectStructure
            Globals.Ribbons.SAPRibbon.mnuSnapshot.Enabled = True
            Globals.Ribbons.SAPRibbon.mnuOriginOfData.Enabled = True
            Globals.Ribbons.SAPRibbon.btnOriginOfDataActiveMatrix.Enabled = lMatrix IsNot Nothing
            Globals.Ribbons.SAPRibbon.btnDeleteMatrix.Enabled = lMatrixList.Count > 0 AndAlso Not ProtectStructure
            Globals.Ribbons.SAPRibbon.btnRestoreMatrix.Enabled = Not ProtectStructure
            Globals.Ribbons.SAPRibbon.btnStructures.Enabled = Me.Structures.Count > 0
            Globals.Ribbons.SAPRibbon.mnuSecurity.Enabled = True

            ' The shortcut pool is copied on each call, so every refresh starts from the full set
            ' of accelerator letters and the lock label always gets the same accelerator.
            Dim lAvailableShortcuts As New List(Of Char)(m_AllAvailableShortcuts)

            ' The same button toggles protection: its label and image show lock while unprotected
            ' and unlock while protected.
            If Not ProtectStructure Then
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Label = String.Concat(AddShortcut(m_ButtonTexts("LOK"), lAvailableShortcuts), "...")
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("lock")
            Else
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Label = String.Concat(AddShortcut(m_ButtonTexts("ULK"), lAvailableShortcuts), "...")
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("unlock")
            End If

            Globals.Ribbons.SAPRibbon.btnSecurityRelease.Enabled = True
            Globals.Ribbons.SAPRibbon.btnJobManager.Enabled = Not ProtectStructure
            Globals.Ribbons.SAPRibbon.mnuImportData.Enabled = lHasAnyMatrixInAnySheet
            Globals.Ribbons.SAPRibbon.btnImportDataActiveMatrix.Enabled = lMatrix IsNot Nothing
            Globals.Ribbons.SAPRibbon.btnImportDataSelectedRange.Enabled = lMatrix IsNot Nothing
            Globals.Ribbons.SAPRibbon.btnImportDataStructure.Enabled = Me.Structures.Count > 0
            Globals.Ribbons.SAPRibbon.btnImportDataWorksheet.Enabled = lHasAnyMatrixOnCurrentSheet
            Globals.Ribbons.SAPRibbon.btnImportDataWorkbook.Enabled = lHasAnyMatrixInAnySheet
            ' This value can be replaced just below, depending on the active matrix's aspect.
            Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = lCanWriteToAnyWorksheet
            Globals.Ribbons.SAPRibbon.btnWriteDataWorksheet.Enabled = lCanWriteToActiveWorksheet
            Globals.Ribbons.SAPRibbon.btnWriteDataWorkbook.Enabled = lCanWriteToAnyWorksheet

            Dim lAspect As CAspectInstance = Nothing

            ' With an active matrix, the aspect decides the build-up button and the write menu.
            ' The write menu is then enabled or disabled by NoPost alone, which replaces the value
            ' set from lCanWriteToAnyWorksheet above.
            If lMatrix IsNot Nothing Then
                lAspect = Globals.ThisWorkbook.SAPConnection.Aspect(lMatrix.AspectId)

                If lAspect.HasMassInterface Then
                    Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = True

                    ' Build-up is visible for any aspect with a mass interface, but it is enabled
                    ' only if at least one characteristic of the matrix is dynamic.
                    If lMatrix.Characteristics.Any(Function(p) p.IsDynamic) Then
                        Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = True
                    Else

                        Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = False
                    End If
                Else

                    Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = False
                End If

                If lAspect.NoPost Then
                    Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = False
                Else

                    Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = True
                End If
            Else

                ' Without an active matrix, the write menu follows whether any matrix exists
                ' anywhere, and build-up is shown but disabled.
                Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = lHasAnyMatrixInAnySheet
                Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = True
                Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = False
            End If

            ' The auto-refresh checkbox mirrors CanRefreshDataAutomatically only where automatic
            ' refresh is available; otherwise it is forced unchecked and disabled.
            If Globals.ThisWorkbook.IsAutomaticalRefreshAvailable Then
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Enabled = Not Globals.ThisWorkbook.ProtectStructure
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Checked = Globals.ThisWorkbook.CanRefreshDataAutomatically

            Else

                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Enabled = False
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Checked = False
            End If

            ' The pivot menu depends on the workbook-level AspectId, not on the active matrix;
            ' with no AspectId it is shown and enabled.
            If Not (String.IsNullOrEmpty(Globals.ThisWorkbook.AspectId)) Then

                Try
                    lAspect = Globals.ThisWorkbook.SAPConnection.Aspect(Globals.ThisWorkbook.AspectId)

                    If lAspect.NoPivot Then
                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = False

                    Else

                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

                    ' Clearing AspectId after a failed lookup means later refreshes skip this
                    ' lookup and show the pivot menu instead of repeating the error.
                    Globals.ThisWorkbook.AspectId = String.Empty
                    Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                    Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True
                End Try
            Else

                Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True
            End If

            ' Without an active sheet the pivot menu is disabled, even if the code above made it
            ' visible.
            If lSheet Is Nothing Then
                Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = False

            Else

                Globals.Ribbons.SAPRibbon.btnNewPivot.Enabled = Not ProtectStructure
                ' Change and delete need the sheet to hold pivot tables and the storage to hold
                ' entries. AndAlso evaluates the PivotTableStorage Nothing check before
                ' PivotTableStorage.PivotTables is read.
                Globals.Ribbons.SAPRibbon.btnChangePivot.Enabled = Not ProtectStructure AndAlso CType(lSheet.PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Globals.ThisWorkbook.PivotTableStorage IsNot Nothing AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0
                ' Refresh follows the same pivot-table and storage rules as change and delete, but
                ' ignores ProtectStructure.
                Globals.Ribbons.SAPRibbon.btnRefreshPivot.Enabled = (Globals.ThisWorkbook.PivotTableStorage IsNot Nothing AndAlso CType(lSheet.PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0)
                Globals.Ribbons.SAPRibbon.btnDeletePivot.Enabled = Not ProtectStructure AndAlso CType(lSheet.PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Globals.ThisWorkbook.PivotTableStorage IsNot Nothing AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0

            End If

            ' The four characteristic menus are emptied so the loop below rebuilds them for the
            ' current active matrix only.
            Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Clear()
            Globals.Ribbons.SAPRibbon.mnuSets.Items.Clear()
            Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Clear()
            Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Clear()

            ' Buttons from the previous call are detached from their handler and removed from
            ' toolgrpMatrix. The list is then cleared, so afterwards it holds only the buttons
            ' built below.
            For Each lToolGrpMatrixMenuItem In m_MenuCollection
                RemoveHandler lToolGrpMatrixMenuItem.Click, AddressOf RibbonButtonSingle_Clicked
                Globals.Ribbons.SAPRibbon.toolgrpMatrix.Items.Remove(lToolGrpMatrixMenuItem)
            Next

            m_MenuCollection.Clear()
            If lMatrix IsNot Nothing Then
                Try
                    lAspect = Globals.ThisWorkbook.SAPConnection.Aspect(lMatrix.AspectId)

                    ' Each definition yields up to four buttons, one per menu, all tagged with the
                    ' same CharId.
                    Dim lMatrixList2 As IEnumerable(Of CCharDefinition) = _
                        Globals.ThisWorkbook.SAPConnection.AspectDefinitionList(lMatrix.AspectId)

                    ' IsNewGroup raises all three flags. Each of the set, hierarchy and attribute
                    ' menus clears its own flag when it emits a separator. So if item A starts a
                    ' group but has no set and the next item B has a set, the separator goes
                    ' before B in the set menu. The flags start False, so the first group gets a
                    ' separator only if its first item has IsNewGroup.
                    Dim lNewGroup As Boolean
                    Dim lNewSetGroup As Boolean
                    Dim lNewHierGroup As Boolean

                    Dim lButton As RibbonButton

                    For Each lItem In lMatrixList2

                        If lItem.IsNewGroup Then
                            lNewGroup = True
                            lNewSetGroup = True
                            lNewHierGroup = True
                        End If

                        If lItem.HasSingle Then
                            lButton = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton()

                            lButton.Label = lItem.Description

                            ' The comparison is case-sensitive (ignoreCase False), so only the
                            ' exact id KEYFIG gets the key-figure image.
                            If String.Compare(lItem.CharId, "KEYFIG", False, CultureInfo.InvariantCulture) = 0 Then
                                lButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("keyfigure")

                            Else
                                lButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("characteristic")
                            End If


                            ' The tag carries the CharId. The click handlers pass the clicked
                            ' button itself as sender to ProcessValues.
                            lButton.Tag = lItem.CharId
                            AddHandler lButton.Click, AddressOf RibbonButtonSingle_Clicked

                            m_MenuCollection.Add(lButton)

                            ' Single values use the item's own IsNewGroup rather than a flag, so a
                            ' separator appears only directly before the item that starts the
                            ' group.
                            If lItem.IsNewGroup Then
                                Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator())
                            End If

                            Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Add(lButton)
                        End If


                        ' Set, hierarchy and attribute buttons are also subject to the aspect's
                        ' NoSets, NoHierarchies and NoAttributes switches; single-value buttons
                        ' are not.
                        If Not lAspect.NoSets AndAlso lItem.HasSet Then
                            lButton = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton()

                            lButton.Label = lItem.Description
                            lButton.Tag = lItem.CharId
                            lButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("set")

                            AddHandler lButton.Click, AddressOf RibbonButtonSet_Clicked
                            m_MenuCollection.Add(lButton)

                            If lNewSetGroup Then
                                Globals.Ribbons.SAPRibbon.mnuSets.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator())

                                lNewSetGroup = False
                            End If

                            Globals.Ribbons.SAPRibbon.mnuSets.Items.Add(lButton)
                        End If


                        If Not lAspect.NoHierarchies AndAlso lItem.HasHierarchy Then
                            lButton = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton()

                            lButton.Label = lItem.Description
                            lButton.Tag = lItem.CharId
                            lButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("hierarchy")

                            AddHandler lButton.Click, AddressOf RibbonButtonHier_Clicked
                            m_MenuCollection.Add(lButton)

                            If lNewHierGroup Then
                                Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator())

                                lNewHierGroup = False
                            End If

                            Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Add(lButton)
                        End If

                        If Not lAspect.NoAttributes AndAlso lItem.HasAttribute Then
                            lButton = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton()

                            lButton.Label = lItem.Description
                            lButton.Tag = lItem.CharId
                            lButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("attribute")

                            AddHandler lButton.Click, AddressOf RibbonButtonAttr_Clicked
                            m_MenuCollection.Add(lButton)

                            If lNewGroup Then
                                Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator())

                                lNewGroup = False
                            End If

                            Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Add(lButton)
                        End If

                    Next

                Catch ex As Exception
                    MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try
            End If

            ' A menu is enabled only when unprotected and non-empty. A separator is added only
            ' together with a button, so the item count is non-zero only when the menu holds at
            ' least one button.
            Globals.Ribbons.SAPRibbon.mnuSingleValues.Enabled = Not ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Count > 0
            Globals.Ribbons.SAPRibbon.mnuSets.Enabled = Not ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuSets.Items.Count > 0
            Globals.Ribbons.SAPRibbon.mnuHierarchies.Enabled = Not ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Count > 0
            Globals.Ribbons.SAPRibbon.mnuAttributes.Enabled = Not ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Count > 0
        Else

            ' Disconnected: every SAP command is disabled or hidden, and the dynamic menus keep
            ' their old items but are disabled.
            Globals.Ribbons.SAPRibbon.btnRefresh.Enabled = False
            Globals.Ribbons.SAPRibbon.btnDataMatrixNew.Enabled = False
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
            Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = False
            Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = False

            Globals.Ribbons.SAPRibbon.mnuSingleValues.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuSets.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuHierarchies.Enabled = False
            Globals.Ribbons.SAPRibbon.mnuAttributes.Enabled = False

            Globals.Ribbons.SAPRibbon.btnStructures.Enabled = False
        End If

        ' The drop-down is rebuilt on every call. With no active matrix, an empty item is added
        ' first and selected, so nothing real appears chosen.
        Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Clear()

        If lMatrix Is Nothing Then

            Dim lDropDownItem As RibbonDropDownItem = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonDropDownItem()

            lDropDownItem.Tag = String.Empty
            lDropDownItem.Label = String.Empty

            Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Add(lDropDownItem)

            Globals.Ribbons.SAPRibbon.ddActiveMatrix.SelectedItem = lDropDownItem
        End If

        Dim lActiveMatrixId As String = String.Empty

        If lMatrix IsNot Nothing Then
            lActiveMatrixId = lMatrix.MatrixName

        End If

        ' One item per matrix name on the active sheet. The item whose name equals the active
        ' matrix name becomes the selection. When there is no active matrix, the compared id is
        ' empty and the blank item stays selected.
        For Each lItem In lMatrixList
            Dim lDropDownItem As RibbonDropDownItem = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonDropDownItem()

            lDropDownItem.Tag = lItem
            lDropDownItem.Label = lItem

            Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Add(lDropDownItem)

            If String.Compare(lItem, lActiveMatrixId, StringComparison.InvariantCulture) = 0 Then

                Globals.Ribbons.SAPRibbon.ddActiveMatrix.SelectedItem = lDropDownItem
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks one accelerator in a caption. It scans left to right, and the first character whose
    ''' upper-case form is still in the pool is removed from the pool and gets "&amp;" inserted
    ''' before it. Example: "Lock" with 'L' in the pool gives "&amp;Lock"; if 'L' is taken but 'O'
    ''' is free, it gives "L&amp;ock". If no character matches, the caption is returned unchanged
    ''' and the pool is untouched. The pool passed in is modified, so later calls on the same list
    ''' cannot reuse the letter.
    ''' </summary>
    Private Function AddShortcut(ByVal aCaption As String, _
                                 ByVal aAvailableShortcuts As IList(Of Char)) As String

        If aCaption Is Nothing Then
            Throw New ArgumentNullException("aCaption", "Parameter aCaption is nothing.")
        End If

        If aAvailableShortcuts Is Nothing Then
            Throw New ArgumentNullException("aAvailableShortcuts", "Parameter aAvailableShortcuts is nothing.")
        End If

        Dim lAccel As Char
        Dim lText As String = aCaption
        Dim i As Integer = 0

        Do While i < aCaption.Length
            lAccel = Char.ToUpperInvariant(aCaption(i))

            ' List.Remove both tests membership and consumes the letter in one step, returning
            ' False when the letter is not in the pool.
            If aAvailableShortcuts.Remove(lAccel) Then
                lText = aCaption.Insert(i, "&")
                Exit Do
            End If

            i = i + 1
        Loop
        Return lText
    End Function

    ''' <summary>
    ''' Returns the text after the last "@": "a@b@c" gives "c", "abc" is returned unchanged, and
    ''' "abc@" gives an empty string. Nothing and empty input are returned as given.
    ''' </summary>
    Private Function GetPartAfterLastAt(ByVal aString As String) As String
        Dim lString As String = aString

        If Not String.IsNullOrEmpty(lString) Then
            Dim lLastAt As Integer = lString.LastIndexOf("@"c)

            If lLastAt <> -1 Then
                lString = lString.Substring(lLastAt + 1)
            End If
        End If

        Return lString
    End Function


    ''' <summary>
    ''' Each of the four handlers differs only in the UsageType passed to ProcessValues; the button,
    ''' whose Tag holds the CharId, is passed through as sender.
    ''' </summary>
    Private Sub RibbonButtonSingle_Clicked(ByVal sender As Object, ByVal e As RibbonControlEventArgs)
        ProcessValues(sender, UsageType.SingleValueEntry)
    End Sub

    Private Sub RibbonButtonSet_Clicked(ByVal sender As Object, ByVal e As RibbonControlEventArgs)
        ProcessValues(sender, UsageType.MultipleValueEntry)
    End Sub

    ''' <summary>
    ''' Wired to the hierarchy-menu buttons built in UpdateRibbon.
    ''' </summary>
    Private Sub RibbonButtonHier_Clicked(ByVal sender As Object, ByVal e As RibbonControlEventArgs)
        ProcessValues(sender, UsageType.HierarchyNodeEntry)
    End Sub

    ''' <summary>
    ''' Wired to the attribute-menu buttons built in UpdateRibbon.
    ''' </summary>
    Private Sub RibbonButtonAttr_Clicked(ByVal sender As Object, ByVal e As RibbonControlEventArgs)
        ProcessValues(sender, UsageType.AttributeValueEntry)
    End Sub

End Class
