' Recomputes the state of every ribbon control from the connection state, structure protection,
' the active worksheet's matrix headers and the aspects behind them. UpdateRibbon first collects
' the active worksheet's matrix names and its active matrix header, then sets static buttons and
' menus. It rebuilds the dynamic single-value, set, hierarchy and attribute menus from the active
' aspect's definitions, and finally refills the active-matrix dropdown. Dynamically created
' buttons are kept in m_MenuCollection so the next call can detach their Click handlers before
' discarding them. AddShortcut hands out accelerator characters from a per-call pool, and the
' single-value buttons route their clicks to ProcessValues.
Imports System.Runtime.InteropServices
Imports SAPConsBase

Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    ''' <summary>
    ''' Updates the ribbon.
    ''' </summary>
    Friend Sub UpdateRibbon()
        ' Group and tab visibility follow the connection alone; the logon button state set in
        ' either branch is replaced a few lines below by a rule that also requires IsOpened.
        If IsConnected Then
            Globals.Ribbons.SAPRibbon.grpSAP.Visible = True
            Globals.Ribbons.SAPRibbon.tabConsolidation.Visible = True
            Globals.Ribbons.SAPRibbon.btnLogon.Enabled = False
        Else
            Globals.Ribbons.SAPRibbon.grpSAP.Visible = False
            Globals.Ribbons.SAPRibbon.tabConsolidation.Visible = False
            Globals.Ribbons.SAPRibbon.btnLogon.Enabled = True
        End If

        ' Holds the names of the matrices on the active worksheet; it drives the worksheet data
        ' flag, the delete button and the active-matrix dropdown, and stays empty when no
        ' worksheet is active.
        Dim aMatrixNames As New List(Of String)

        ' While connected, logon is off and logoff on; when not connected and not opened, both end
        ' up disabled.
        Globals.Ribbons.SAPRibbon.btnLogon.Enabled = IsOpened AndAlso Not Globals.ThisWorkbook.IsConnected
        Globals.Ribbons.SAPRibbon.btnLogoff.Enabled = Globals.ThisWorkbook.IsConnected

        Dim aActiveMatrixHeader As CMatrixHeader = Nothing
        Dim aActiveWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Globals.ThisWorkbook.ActiveWorksheet
        Dim aActiveMatrixName As String

        If aActiveWorksheet IsNot Nothing Then
            ' Headers are looked up by the worksheet's code name, so only matrices on the active
            ' sheet are listed here.
            aMatrixNames.AddRange(From p As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(aActiveWorksheet.GetCodeName, False) Select p.MatrixName)

            Try
                ' A failed lookup leaves aActiveMatrixHeader as Nothing, so every control that
                ' needs an active matrix is disabled further down; the message is shown only when
                ' the exception carries an icon, otherwise the failure passes silently.
                aActiveMatrixHeader = Globals.ThisWorkbook.GetActiveMatrixHeader(aActiveWorksheet.GetCodeName)
            Catch ex As CSapWorkbookException
                If ex.MessageIcon <> MessageBoxIcon.None Then
                    MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
                End If
            End Try
        End If

        ' Everything in this branch assumes a live connection; the Else branch switches the same
        ' controls off wholesale.
        If Globals.ThisWorkbook.IsConnected Then
            ' Anything on the worksheet.
            Dim aWorksheetHasData As Boolean = (aMatrixNames.Count > 0)
            ' Worksheet data is judged from the names already collected, workbook data from the
            ' header count.
            Dim aWorkbookHasData As Boolean = (Globals.ThisWorkbook.MatrixHeaders.Count(False) > 0)

            Dim aWorksheetHasEntry As Boolean = False
            Dim aWorkbookHasEntry As Boolean = False
            ' The worksheet is scanned first because an entry matrix found there also counts for
            ' the workbook, which lets the workbook-wide scan below be skipped.
            If aWorksheetHasData AndAlso aActiveWorksheet IsNot Nothing Then
                For Each aMH As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(aActiveWorksheet.GetCodeName, False)
                    If aMH.IsDataEntry Then
                        aWorksheetHasEntry = True
                        aWorkbookHasEntry = True
                        Exit For
                    End If
                Next
            End If
            If Not aWorkbookHasEntry Then
                ' Runs when the active worksheet had no entry matrix or was not checked, stopping
                ' at the first header with IsDataEntry.
                For Each aMH As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
                    If aMH.IsDataEntry Then
                        aWorkbookHasEntry = True
                        Exit For
                    End If
                Next
            End If

            ' 'Matrix' _____________________________________________
            Globals.Ribbons.SAPRibbon.btnRefresh.Enabled = aWorkbookHasData
            ' Structure protection turns off controls that change the matrix layout, while
            ' refresh, check and import stay available.
            Globals.Ribbons.SAPRibbon.btnDataMatrixNew.Enabled = Not ProtectStructure
            Globals.Ribbons.SAPRibbon.btnDataMatrixNew2.Enabled = Not ProtectStructure
            Globals.Ribbons.SAPRibbon.btnDataMatrixChange.Enabled = (Not ProtectStructure AndAlso aActiveMatrixHeader IsNot Nothing)
            Globals.Ribbons.SAPRibbon.btnDataMatrixChange2.Enabled = (Not ProtectStructure AndAlso aActiveMatrixHeader IsNot Nothing)
            Globals.Ribbons.SAPRibbon.btnDataMatrixCheck.Enabled = True
            Globals.Ribbons.SAPRibbon.btnDataMatrixCheck2.Enabled = True
            Globals.Ribbons.SAPRibbon.btnSettings.Enabled = Not ProtectStructure

            Globals.Ribbons.SAPRibbon.mnuSnapshot.Enabled = True
            Globals.Ribbons.SAPRibbon.mnuOriginOfData.Enabled = True
            Globals.Ribbons.SAPRibbon.btnOriginOfDataActiveMatrix.Enabled = (aActiveMatrixHeader IsNot Nothing)
            Globals.Ribbons.SAPRibbon.btnDeleteMatrix.Enabled = (aMatrixNames.Count > 0 AndAlso Not ProtectStructure)
            Globals.Ribbons.SAPRibbon.btnRestoreMatrix.Enabled = Not ProtectStructure
            Globals.Ribbons.SAPRibbon.btnStructures.Enabled = (Structures.Count > 0)

            Globals.Ribbons.SAPRibbon.mnuSecurity.Enabled = True
            ' A fresh copy of the shortcut pool is taken on each update, so characters consumed by
            ' AddShortcut here do not shrink m_AllAvailableShortcuts for later calls.
            Dim aAvailableShortcuts As New List(Of Char)(m_AllAvailableShortcuts)
            If Not ProtectStructure Then
                ' One button toggles between lock and unlock: an unprotected workbook offers
                ' locking, a protected one unlocking, each with its own label key and image.
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Label = AddShortcut(m_ButtonTexts("LOK"), aAvailableShortcuts) & "..."
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("lock")
            Else
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Label = AddShortcut(m_ButtonTexts("ULK"), aAvailableShortcuts) & "..."
                Globals.Ribbons.SAPRibbon.btnSecurityLockUnlock.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("unlock")
            End If
            Globals.Ribbons.SAPRibbon.btnSecurityRelease.Enabled = True
            Globals.Ribbons.SAPRibbon.btnJobManager.Enabled = Not ProtectStructure

            ' 'Import data'_____________________________________
            Globals.Ribbons.SAPRibbon.mnuImportData.Enabled = aWorkbookHasData
            Globals.Ribbons.SAPRibbon.btnImportDataActiveMatrix.Enabled = (aActiveMatrixHeader IsNot Nothing)
            Globals.Ribbons.SAPRibbon.btnImportDataSelectedRange.Enabled = (aActiveMatrixHeader IsNot Nothing)
            Globals.Ribbons.SAPRibbon.btnImportDataStructure.Enabled = (Structures.Count > 0)
            Globals.Ribbons.SAPRibbon.btnImportDataWorksheet.Enabled = aWorksheetHasData
            Globals.Ribbons.SAPRibbon.btnImportDataWorkbook.Enabled = aWorkbookHasData

            ' 'Write data'_____________________________________
            Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = aWorkbookHasEntry
            ' mnuWriteData, set from aWorkbookHasEntry just above, is overwritten in both branches
            ' below: with an active matrix its aspect's NoPost flag decides, without one
            ' aWorkbookHasData does.
            Globals.Ribbons.SAPRibbon.btnWriteDataWorksheet.Enabled = aWorksheetHasEntry
            Globals.Ribbons.SAPRibbon.btnWriteDataWorkbook.Enabled = aWorkbookHasEntry

            Dim aActiveAspect As CAspectInstance = Nothing
            ' The build-up button is shown only for aspects with a mass interface and enabled only
            ' when the active matrix has at least one dynamic characteristic; without an active
            ' matrix it stays visible but disabled.
            If aActiveMatrixHeader IsNot Nothing Then
                aActiveAspect = Globals.ThisWorkbook.SAPConnection.Aspect(aActiveMatrixHeader.AspectId)
                If aActiveAspect.HasMassInterface Then
                    Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = True
                    If aActiveMatrixHeader.Characteristics.Any(Function(p As CCharacteristic) p.IsDynamic) Then
                        Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = True
                    Else
                        Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = False
                    End If
                Else
                    Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = False
                End If

                ' If no controlling no posting
                If aActiveAspect.NoPost Then
                    Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = False
                Else
                    Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = True
                End If
            Else
                Globals.Ribbons.SAPRibbon.mnuWriteData.Enabled = aWorkbookHasData
                Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Visible = True
                Globals.Ribbons.SAPRibbon.btnDataMatrixBuildUp.Enabled = False
            End If

            ' Workbook settings
            ' ____________________________________________________________________
            If Globals.ThisWorkbook.IsAutomaticalRefreshAvailable Then
                ' Automatic refresh can be toggled only on an unprotected workbook; when the
                ' feature is unavailable the checkbox is also unchecked so it cannot show a
                ' leftover state.
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Enabled = Not Globals.ThisWorkbook.ProtectStructure
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Checked = Globals.ThisWorkbook.CanRefreshDataAutomatically
            Else
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Enabled = False
                Globals.Ribbons.SAPRibbon.chboxRefreshValuesAutomatically.Checked = False
            End If

            ' PivotTable availability within workbook
            ' ____________________________________________________________________
            If Not String.IsNullOrEmpty(Globals.ThisWorkbook.AspectId) Then
                Try
                    ' The pivot menu depends on the workbook-level AspectId, not on the active
                    ' matrix's aspect; aActiveAspect is merely reused as a local here.
                    aActiveAspect = Globals.ThisWorkbook.SAPConnection.Aspect(Globals.ThisWorkbook.AspectId)
                    If aActiveAspect.NoPivot Then
                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = False
                    Else
                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                        Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Clearing AspectId after a failed lookup makes later updates skip this lookup
                    ' and show the pivot menu as if no aspect were set, instead of repeating the
                    ' error each time.
                    Globals.ThisWorkbook.AspectId = String.Empty
                    Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                    Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True
                End Try
            Else
                Globals.Ribbons.SAPRibbon.mnuPivotTables.Visible = True
                Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = True
            End If
            If aActiveWorksheet IsNot Nothing Then
                Globals.Ribbons.SAPRibbon.btnNewPivot.Enabled = Not ProtectStructure
                ' Changing, refreshing and deleting a pivot all need at least one pivot table on
                ' the active worksheet and at least one stored pivot definition; AndAlso tests
                ' PivotTableStorage for Nothing before its PivotTables is read. Refresh alone
                ' ignores structure protection.
                Globals.Ribbons.SAPRibbon.btnChangePivot.Enabled = Not ProtectStructure AndAlso CType(aActiveWorksheet.PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Globals.ThisWorkbook.PivotTableStorage IsNot Nothing AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0
                Globals.Ribbons.SAPRibbon.btnRefreshPivot.Enabled = Globals.ThisWorkbook.PivotTableStorage IsNot Nothing AndAlso CType(aActiveWorksheet.PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0
                Globals.Ribbons.SAPRibbon.btnDeletePivot.Enabled = Not ProtectStructure AndAlso CType(aActiveWorksheet.PivotTables(), Microsoft.Office.Interop.Excel.PivotTables).Count > 0 AndAlso Globals.ThisWorkbook.PivotTableStorage IsNot Nothing AndAlso Globals.ThisWorkbook.PivotTableStorage.PivotTables.Count > 0
            Else
                ' Without an active worksheet the pivot menu is disabled, whatever visibility was
                ' chosen above.
                Globals.Ribbons.SAPRibbon.mnuPivotTables.Enabled = False
            End If

            ' Dynamic buttons
            ' ____________________________________________________________________
            Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Clear()
            Globals.Ribbons.SAPRibbon.mnuSets.Items.Clear()
            Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Clear()
            Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Clear()
            ' Buttons from the previous update are tracked in m_MenuCollection; their Click
            ' handlers are detached before the list is emptied so the discarded buttons no longer
            ' call back into this workbook.
            For Each aButton As Microsoft.Office.Tools.Ribbon.RibbonButton In Me.m_MenuCollection
                RemoveHandler aButton.Click, AddressOf RibbonButtonSingle_Clicked
                Globals.Ribbons.SAPRibbon.toolgrpMatrix.Items.Remove(aButton)
            Next
            Me.m_MenuCollection.Clear()

            If aActiveMatrixHeader IsNot Nothing Then
                Try
                    aActiveAspect = Globals.ThisWorkbook.SAPConnection.Aspect(aActiveMatrixHeader.AspectId)
                    Dim aAspectDefinitions As IEnumerable(Of CCharDefinition) = Globals.ThisWorkbook.SAPConnection.AspectDefinitionList(aActiveMatrixHeader.AspectId)
                    Dim aAttributeGroupNewGroup As Boolean
                    Dim aSetGroupNewGroup As Boolean
                    Dim aHierGroupNewGroup As Boolean
                    ' A group start adds a separator to each menu. Single values add one only when
                    ' the definition starting the group has a single button, while sets,
                    ' hierarchies and attributes keep a pending flag until their next button.
                    ' Example: definition A starts a group with only a single value and B has a
                    ' set, so the singles menu gets a separator before A and the sets menu one
                    ' before B.
                    For Each aDefiniton As CCharDefinition In aAspectDefinitions
                        If aDefiniton.IsNewGroup Then
                            aAttributeGroupNewGroup = True
                            aSetGroupNewGroup = True
                            aHierGroupNewGroup = True
                        End If
                        If aDefiniton.HasSingle Then
                            Dim aSingleButton As Microsoft.Office.Tools.Ribbon.RibbonButton = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton()
                            aSingleButton.Label = aDefiniton.Description
                            ' The comparison is case-sensitive, so only the exact id KEYFIG gets
                            ' the key-figure image and every other id gets the characteristic
                            ' image.
                            If String.Compare(aDefiniton.CharId, "KEYFIG", False, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                                aSingleButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("keyfigure")
                            Else
                                aSingleButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("characteristic")
                            End If
                            ' The characteristic id is stored in Tag; the click handler passes the
                            ' button itself on as sender.
                            aSingleButton.Tag = aDefiniton.CharId
                            AddHandler aSingleButton.Click, AddressOf RibbonButtonSingle_Clicked
                            Me.m_MenuCollection.Add(aSingleButton)
                            If aDefiniton.IsNewGroup Then
                                Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator())
                            End If
                            Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Add(aSingleButton)
                        End If
                        ' Sets, hierarchies and attributes additionally require that the aspect
                        ' does not exclude them, whereas single values depend on the definition
                        ' only.
                        If Not aActiveAspect.NoSets AndAlso aDefiniton.HasSet Then
                            Dim aSetButton As Microsoft.Office.Tools.Ribbon.RibbonButton = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton()
                            aSetButton.Label = aDefiniton.Description
                            aSetButton.Tag = aDefiniton.CharId
                            aSetButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("set")
                            AddHandler aSetButton.Click, AddressOf RibbonButtonSet_Clicked
                            Me.m_MenuCollection.Add(aSetButton)
                            If aSetGroupNewGroup Then
                                Globals.Ribbons.SAPRibbon.mnuSets.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator())
                                aSetGroupNewGroup = False
                            End If
                            Globals.Ribbons.SAPRibbon.mnuSets.Items.Add(aSetButton)
                        End If
                        If Not aActiveAspect.NoHierarchies AndAlso aDefiniton.HasHierarchy Then
                            Dim aButton As Microsoft.Office.Tools.Ribbon.RibbonButton = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton()
                            aButton.Label = aDefiniton.Description
                            aButton.Tag = aDefiniton.CharId
                            aButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("hierarchy")
                            AddHandler aButton.Click, AddressOf RibbonButtonHier_Clicked
                            Me.m_MenuCollection.Add(aButton)
                            If aHierGroupNewGroup Then
                                Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator())
                                aHierGroupNewGroup = False
                            End If
                            Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Add(aButton)
                        End If
                        If Not aActiveAspect.NoAttributes AndAlso aDefiniton.HasAttribute Then
                            Dim aButton As Microsoft.Office.Tools.Ribbon.RibbonButton = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonButton()
                            aButton.Label = aDefiniton.Description
                            aButton.Tag = aDefiniton.CharId
                            aButton.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("attribute")
                            AddHandler aButton.Click, AddressOf RibbonButtonAttr_Clicked
                            Me.m_MenuCollection.Add(aButton)
                            If aAttributeGroupNewGroup Then
                                Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Add(Globals.Ribbons.SAPRibbon.Factory.CreateRibbonSeparator())
                                aAttributeGroupNewGroup = False
                            End If
                            Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Add(aButton)
                        End If
                    Next
                Catch ex As Exception
                    ' A failure mid-loop leaves the menus with the buttons added before it, and
                    ' the enable rules below still apply to those.
                    MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If

            ' Item counts include separators, but each separator is added right before a button,
            ' so a non-empty menu holds at least one button.
            Globals.Ribbons.SAPRibbon.mnuSingleValues.Enabled = (Not ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuSingleValues.Items.Count > 0)
            Globals.Ribbons.SAPRibbon.mnuSets.Enabled = (Not ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuSets.Items.Count > 0)
            Globals.Ribbons.SAPRibbon.mnuHierarchies.Enabled = (Not ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuHierarchies.Items.Count > 0)
            Globals.Ribbons.SAPRibbon.mnuAttributes.Enabled = (Not ProtectStructure AndAlso Globals.Ribbons.SAPRibbon.mnuAttributes.Items.Count > 0)
        Else
            ' When disconnected every action is disabled; the dynamic menus keep their previous
            ' items and are disabled rather than cleared.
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

        ' Active matrix name.
        Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Clear()
        ' Without an active matrix, an empty placeholder item is added and selected so the
        ' dropdown displays a blank selection.
        If aActiveMatrixHeader Is Nothing Then
            Dim aFirstItem As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonDropDownItem()
            aFirstItem.Tag = String.Empty
            aFirstItem.Label = String.Empty
            Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Add(aFirstItem)
            Globals.Ribbons.SAPRibbon.ddActiveMatrix.SelectedItem = aFirstItem
        End If
        aActiveMatrixName = String.Empty
        If aActiveMatrixHeader IsNot Nothing Then
            aActiveMatrixName = aActiveMatrixHeader.MatrixName
        End If
        For Each aMatrixName As String In aMatrixNames
            Dim aDropDownItem As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Globals.Ribbons.SAPRibbon.Factory.CreateRibbonDropDownItem()
            aDropDownItem.Tag = aMatrixName
            aDropDownItem.Label = aMatrixName
            Globals.Ribbons.SAPRibbon.ddActiveMatrix.Items.Add(aDropDownItem)
            ' Matching is case-sensitive; with repeated names the last match stays selected, and
            ' if the active name is not in the list no item is selected explicitly.
            If String.Compare(aMatrixName, aActiveMatrixName, StringComparison.InvariantCulture) = 0 Then
                Globals.Ribbons.SAPRibbon.ddActiveMatrix.SelectedItem = aDropDownItem
            End If
        Next aMatrixName

    End Sub

#Region "Dynamic elements"

    ''' <summary>
    ''' Adds a shortcut to a text if possible.
    ''' </summary>
    ''' <param name="aCaption">The caption.</param>
    ''' <param name="aAvailableShortcuts">The available shortcuts.</param>
    ''' <returns>The caption with the shortcut marker.</returns>
    ''' <exceptions cref="ArgumentNullException">
    ''' <paramref name="aCaption"/> or <paramref name="aAvailableShortcuts"/> is nothing.
    ''' </exceptions>
    Private Function AddShortcut(aCaption As String, aAvailableShortcuts As IList(Of Char)) As String

        ' Both arguments are checked up front because the loop reads aCaption and removes from
        ' aAvailableShortcuts.
        If aCaption Is Nothing Then
            Throw New ArgumentNullException(NameOf(aCaption), "Parameter aCaption is nothing.")
        End If
        If aAvailableShortcuts Is Nothing Then
            Throw New ArgumentNullException(NameOf(aAvailableShortcuts), "Parameter aAvailableShortcuts is nothing.")
        End If

        ' Returns the caption unchanged when none of its characters is still in the pool; an empty
        ' caption therefore comes back as is.
        Dim aResult As String = aCaption
        For i As Integer = 0 To aCaption.Length - 1
            ' Each character is upper-cased before the lookup, so only upper-case pool entries can
            ' match. Example: with 'L' and 'O' in the pool, "Lock" becomes "&Lock" and consumes
            ' 'L', after which "Logon" becomes "L&ogon" and consumes 'O'.
            Dim aKey As Char = Char.ToUpperInvariant(aCaption.Chars(i))
            If aAvailableShortcuts.Remove(aKey) Then
                ' The ampersand goes into the original caption, so the visible text keeps its
                ' case; the first match wins and the pool loses that character for later captions.
                aResult = aCaption.Insert(i, "&")
                Exit For
            End If
        Next
        Return aResult

    End Function

    ''' <summary>
    ''' Gets a part of a string after the last '@'
    ''' </summary>
    ''' <param name="aString">The string.</param>
    ''' <returns>The part of the string.</returns>
    Private Function GetPartAfterLastAt(aString As String) As String
        ' Example: "a@b@c" yields "c", a string ending in '@' yields an empty string, and text
        ' without '@', Nothing or empty text comes back unchanged.
        Dim aResult As String = aString
        Dim aIndex As Int32
        If Not String.IsNullOrEmpty(aResult) Then
            aIndex = aResult.LastIndexOf("@"c)
            If aIndex <> -1 Then
                aResult = aResult.Substring(aIndex + 1)
            End If
        End If
        Return aResult
    End Function


    ''' <summary>
    ''' User clicked on one of the dynamically added single value buttons.
    ''' </summary>
    ''' <param name="sender">The button who was pressed.</param>
    ''' <param name="e">Event arguments.</param>
    Private Sub RibbonButtonSingle_Clicked(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)

        ' Every dynamic single-value button is routed here; sender is the clicked button, whose
        ' Tag holds the characteristic id set when the menu was built.
        ProcessValues(sender, UsageType.Values)

    End Sub

#End Region

End Class
