' Backs the options dialog, which edits cell styles, hierarchy colours, the F4 key, fonts, message
' modes and per-aspect global parameters, and persists them only when OK is pressed. In the global
' parameter grid, EditingControlShowing calls GetCharValues to load the allowed values for the
' current characteristic. It stores them in m_LastBidningSource, m_ValueIdDescDictionary and
' m_LastSelectedValue, which the combo handlers and CellParsing then read. That editing step must
' therefore run before any commit. cmdOK_Click writes three configuration sections and several
' workbook properties, and then always closes the form.
Imports System.ComponentModel
Imports System.Configuration
Imports System.Text

Imports SAPConsBase.Configuration

Partial Friend Class frmOptions
    Inherits Form


    ''' <summary>
    ''' Shared by the six style buttons. Each button's Tag is parsed as an integer and cast to
    ''' ThisWorkbook.CellStyle, so Tag "3" calls ModifyStyle(CType(3, CellStyle)). A sender that is
    ''' not a Button, or a Tag that does not parse, does nothing.
    ''' </summary>
    Private Sub cmdStyle_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdStyle0.Click, cmdStyle1.Click, cmdStyle2.Click, cmdStyle3.Click, cmdStyle4.Click, cmdStyle5.Click

        Dim l_Button As Button = TryCast(eventSender, Button)
        If l_Button IsNot Nothing Then
            Dim l_Number As Integer
            If Integer.TryParse(l_Button.Tag, l_Number) Then
                Globals.ThisWorkbook.ModifyStyle(CType(l_Number, ThisWorkbook.CellStyle))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the dialog to its defaults. Colours, F4 key, indent, fonts and message modes change
    ''' only form state and reach configuration through cmdOK_Click. The style deletion and
    ''' recreation act on the workbook immediately, so Cancel does not undo them.
    ''' </summary>
    Private Sub cmdDefault_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefault.Click

        Dim l_HierarchyColorData As HierarchyColorData
        For Each l_HierarchyColorData In m_HierarchyColorDataCollection
            l_HierarchyColorData.Color = System.Drawing.Color.Transparent
        Next l_HierarchyColorData
        ' The colour rows raise PropertyChanged when set, and the refresh repaints the grid so
        ' every row shows the transparent colour.
        gridColor.Refresh()

        Globals.ThisWorkbook.DeleteStyles()
        Globals.ThisWorkbook.CreateStyle()

        inpF4.Text = "h"
        inpIndent.Value = 3


        ' Reuses cmdDefaultFont_Click, which sets both fonts to the system message box font and
        ' resets the zoom to 100.
        cmdDefaultFont.PerformClick()

        ' These m_Options values are copied to the workbook only in cmdOK_Click.
        m_Options.MsgModeGet = SAPConsBase.MessageModeType.Stop
        m_Options.MsgModeSet = SAPConsBase.MessageModeType.Stop
        m_Options.MsgShow = SAPConsBase.MessageType.All

        chkDisableAutomaticRefresh.Checked = False
        chkRequestImport.Checked = True

    End Sub

    ''' <summary>
    ''' Runs when the grid opens an editor. Any editor other than a combo box, an empty m_AspectID
    ''' or no current item leaves the editor unchanged. Otherwise it loads the values for the
    ''' current row, sizes the drop-down, selects the stored value and attaches the combo handlers.
    ''' </summary>
    Private Sub gridGlobalParameters_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles gridGlobalParameters.EditingControlShowing

        Dim l_Control As DataGridViewComboBoxEditingControl = TryCast(e.Control, DataGridViewComboBoxEditingControl)

        If l_Control Is Nothing Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(m_AspectID) Then
            Exit Sub
        End If

        Dim l_CharacteristicCurrent As frmNewMatrix.CCharUI = CType(GlobalParameterDataBindingSource.Current, CObjectView(Of frmNewMatrix.CCharUI)).Object
        If l_CharacteristicCurrent Is Nothing Then
            Exit Sub
        End If

        ' The cursor shown before the wait cursor is restored in Finally, so an exception while
        ' loading values does not leave the wait cursor on.
        Dim l_FormerCursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        Try

            ' GetCharValues also refills m_ValueIdDescDictionary, which CellParsing reads. The
            ' returned list is kept so comboBox_DropDown can rebind the same values later.
            m_LastBidningSource = GetCharValues(l_CharacteristicCurrent, m_ValueIdDescDictionary)
            ' Mono's combo box cell does not pass the column's members on to the editing control.
            l_Control.DisplayMember = ColumnValueId.DisplayMember : l_Control.ValueMember = ColumnValueId.ValueMember
            l_Control.DataSource = m_LastBidningSource

            ' GetCharValues always puts a blank first entry in the list, so this holds for its
            ' result. The drop-down is made as wide as the widest text plus 15 pixels; if the
            ' widest entry measures 120, DropDownWidth becomes 135.
            If m_LastBidningSource.Count > 0 Then
                Using l_Graphics As Graphics = CreateGraphics()
                Dim l_Size As Integer
                Dim l_Width As Integer
                For Each l_BindingSource As CLookupData(Of String, String) In m_LastBidningSource
                    l_Size = l_Graphics.MeasureString(l_BindingSource.Value, Me.Font).ToSize().Width
                    If l_Size > l_Width Then
                        l_Width = l_Size
                    End If
                Next
                l_Control.DropDownWidth = l_Width + 15
                End Using
            End If

            ' A Nothing ValueId becomes String.Empty so it matches the blank first entry in the
            ' list.
            If String.IsNullOrEmpty(l_CharacteristicCurrent.ValueId) Then
                m_LastSelectedValue = String.Empty
            Else
                m_LastSelectedValue = l_CharacteristicCurrent.ValueId
            End If
            l_Control.SelectedValue = m_LastSelectedValue

            ' The grid reuses its editing control across edits. Removing each handler before
            ' adding it keeps exactly one subscription instead of one more per edit; removing a
            ' handler that is not attached does nothing.
            RemoveHandler l_Control.SelectionChangeCommitted, AddressOf comboBox_SelectionChangeCommitted
            AddHandler l_Control.SelectionChangeCommitted, AddressOf comboBox_SelectionChangeCommitted
            RemoveHandler l_Control.DropDown, AddressOf comboBox_DropDown
            AddHandler l_Control.DropDown, AddressOf comboBox_DropDown
            RemoveHandler l_Control.KeyDown, AddressOf comboBox_KeyDown
            AddHandler l_Control.KeyDown, AddressOf comboBox_KeyDown

        Catch ex As Exception

            ' The error is logged and shown, and editing continues with whatever binding had
            ' already been set.
            m_Log.Error("gridGlobalParameters_EditingControlShowing", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            Me.Cursor = l_FormerCursor

        End Try

    End Sub

    ''' <summary>
    ''' Builds the value list for one characteristic. The values of its dependent characteristics
    ''' act as the filter; they are read from m_GlobalParameterDataCollection and resolved when they
    ''' reference a workbook range. They are joined into aCharacteristic.CompoundChar, and the
    ''' connection is asked for matching values. Each ValueId's Description goes into
    ''' aCharIdDescDictionary, while the returned list pairs each ValueId with its Text.
    ''' </summary>
    Private Function GetCharValues(ByVal aCharacteristic As CCharacteristic, _
                                   ByVal aCharIdDescDictionary As IDictionary(Of String, String)) As List(Of CLookupData(Of String, String))

        ' Only the dictionary is required; a Nothing characteristic is allowed and yields the list
        ' holding just the blank entry.
        If aCharIdDescDictionary Is Nothing Then
            Throw New ArgumentNullException("aCharIdDescDictionary", "Parameter aCharIdDescDictionary is nothing.")
        End If

        Dim l_ValueIdDescList As New List(Of CLookupData(Of String, String))
        ' The blank first entry lets the user clear a selection. Its counterpart in the dictionary
        ' is the String.Empty key set after the clear below.
        l_ValueIdDescList.Add(New CLookupData(Of String, String)() With {.Key = String.Empty, .Value = String.Empty})

        If aCharacteristic Is Nothing Then
            Return l_ValueIdDescList
        End If

        Dim l_DependentChar As IEnumerable(Of String) = Globals.ThisWorkbook.SAPConnection.DependantChar(m_AspectID, _
                                                                                                 aCharacteristic.CharId, _
                                                                                                 SAPConsBase.UsageType.CHAR_VALUE)

        'nur in der letzten Zeile wird die Kompoundmerkmalszeichenkette zusammengestellt, deswegen muss man das 
        'Stringbuilder-Objekt immer zuerst löschen
        Static s_StringBuilder As New StringBuilder
        ' A Static local keeps one builder per form instance across calls, so without this Clear
        ' every call would append to the previous compound string.
        s_StringBuilder.Clear()

        Dim l_CharIdValueIdList As New List(Of SAPConsBase.CCharIdValueId)
        Dim l_Value As String

        For Each l_CharId As String In l_DependentChar

            Dim l_SearchCharId As String = l_CharId

            ' SingleOrDefault returns Nothing when no grid row has this CharId, and that
            ' characteristic is skipped. Two rows with the same CharId make it throw.
            Dim l_CharUI As frmNewMatrix.CCharUI = _
                (From l_GlobalParameterData As frmNewMatrix.CCharUI In m_GlobalParameterDataCollection _
                 Where l_GlobalParameterData.CharId = l_SearchCharId).SingleOrDefault()
            If l_CharUI Is Nothing Then
                Continue For
            End If

            l_Value = l_CharUI.ValueId
            ' A value such as "=Region" is resolved only when "Region" is a referenced range; the
            ' full text, "=" included, is passed to GetAppRangeValue. Any other value is used as
            ' entered.
            If l_Value IsNot Nothing AndAlso l_Value.StartsWith("=", StringComparison.InvariantCulture) AndAlso
                Globals.ThisWorkbook.IsRangeReferenced(l_Value.Substring(1)) Then

                l_Value = Globals.ThisWorkbook.GetAppRangeValue(l_Value)

            Else

                l_Value = l_CharUI.ValueId

            End If

            ' Empty values are left out of both the filter list and the compound string.
            If Not String.IsNullOrEmpty(l_Value) Then

                l_CharIdValueIdList.Add(New SAPConsBase.CCharIdValueId() With _
                                           {.CharId = l_CharId, _
                                            .ValueId = l_Value})

                ' Each value is prefixed with "@". For dependents with values "X", "" and "Y", the
                ' builder holds "@X@Y", which the step below turns into "X@Y".
                s_StringBuilder.Append("@" & l_CharIdValueIdList.Last().ValueId)

            End If

        Next l_CharId

        ' Strips only the first leading "@". An empty builder is left empty, so CompoundChar
        ' becomes an empty string.
        If s_StringBuilder.Length > 1 AndAlso s_StringBuilder.Chars(0).Equals("@"c) Then
            s_StringBuilder.Remove(0, 1)
        End If

        aCharacteristic.CompoundChar = s_StringBuilder.ToString()

        ' Clearing first drops the descriptions of the previously edited characteristic. The blank
        ' key is added so that looking up an empty selection in CellParsing finds an entry.
        aCharIdDescDictionary.Clear()
        aCharIdDescDictionary(String.Empty) = String.Empty

        Dim l_CharValueList As IEnumerable(Of SAPConsBase.CValue) = _
            Globals.ThisWorkbook.SAPConnection.CharValueList(m_AspectID, _
                                                     aCharacteristic.CharId, _
                                                     l_CharIdValueIdList, _
                                                     SAPConsBase.TextType.MEDIUM)

        Dim l_ValueIdDesc As CLookupData(Of String, String)
        For Each l_Value1 As SAPConsBase.CValue In l_CharValueList
            ' The indexer overwrites a repeated ValueId instead of throwing, but the list still
            ' receives one entry per returned value.
            aCharIdDescDictionary(l_Value1.ValueId) = l_Value1.Description
            l_ValueIdDesc = New CLookupData(Of String, String)() With {.Key = l_Value1.ValueId, .Value = l_Value1.Text}
            l_ValueIdDescList.Add(l_ValueIdDesc)
        Next


        Return l_ValueIdDescList

    End Function

    ''' <summary>
    ''' Fires when the user commits a combo selection. A SelectedValue that is not a String, such as
    ''' Nothing, is ignored. On error the edit is cancelled so the cell keeps its old value.
    ''' </summary>
    Private Sub comboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs)

        Dim l_Combo As DataGridViewComboBoxEditingControl = TryCast(sender, DataGridViewComboBoxEditingControl)
        If l_Combo Is Nothing Then
            Exit Sub
        End If

        Try

            If TypeOf l_Combo.SelectedValue Is String Then

                m_LastSelectedValue = CStr(l_Combo.SelectedValue)

                ' Ending the edit right after the commit triggers CellParsing, which writes the
                ' value to the bound characteristic.
                ' Mono's grid raises no CellParsing, so it is run here (again, under .NET).
                gridGlobalParameters_CellParsing(gridGlobalParameters, New DataGridViewCellParsingEventArgs(gridGlobalParameters.CurrentCell.RowIndex, gridGlobalParameters.CurrentCell.ColumnIndex, m_LastSelectedValue, GetType(String), gridGlobalParameters.CurrentCell.InheritedStyle))
                gridGlobalParameters.EndEdit()

            End If

        Catch ex As Exception

            m_Log.Error("comboBox_SelectionChangeCommitted", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

            gridGlobalParameters.CancelEdit()

        End Try

    End Sub

    ''' <summary>
    ''' Rebinds the drop-down to the list loaded for the current row and reselects the last
    ''' committed value, so opening the list shows the stored selection.
    ''' </summary>
    Private Sub comboBox_DropDown(ByVal sender As Object, ByVal e As EventArgs)

        Dim l_Combo As DataGridViewComboBoxEditingControl = TryCast(sender, DataGridViewComboBoxEditingControl)
        If l_Combo Is Nothing Then
            Exit Sub
        End If

        Try
            l_Combo.DataSource = m_LastBidningSource
            l_Combo.SelectedValue = m_LastSelectedValue
        Catch ex As Exception

            m_Log.Error("comboBox_DropDown", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Writes the committed value into the row's characteristic. Every non-blank value of the
    ''' current list is added to the local cache together with its description and the CompoundChar
    ''' that GetCharValues set on this characteristic. Each description lookup needs the key in
    ''' m_ValueIdDescDictionary, which only GetCharValues fills.
    ''' </summary>
    Private Sub gridGlobalParameters_CellParsing(ByVal sender As Object, ByVal e As DataGridViewCellParsingEventArgs) Handles gridGlobalParameters.CellParsing
        Try

            Dim l_Characteristic As frmNewMatrix.CCharUI = CType(GlobalParameterDataBindingSource.Current, CObjectView(Of frmNewMatrix.CCharUI)).Object
            Dim l_Description As String
            For Each l_LookupData As CLookupData(Of String, String) In m_LastBidningSource
                If String.IsNullOrEmpty(l_LookupData.Key) Then
                    Continue For
                End If
                l_Description = m_ValueIdDescDictionary(l_LookupData.Key)
                Globals.ThisWorkbook.LocalCache.AddText(l_Characteristic.CharId, _
                                                l_LookupData.Key, _
                                                l_Characteristic.CompoundChar, _
                                                l_Description, _
                                                SAPConsBase.TextType.MEDIUM)
            Next
            ' The combo column checks cell values against its Items, so the selected value is
            ' added there once to keep the grid from rejecting it.
            If Not ColumnValueId.Items.Contains(m_LastSelectedValue) Then
                ColumnValueId.Items.Add(m_LastSelectedValue)
            End If

            l_Characteristic.ValueId = m_LastSelectedValue
            ' Looks up the description for the selected value. An empty selection maps to the
            ' empty description stored under the blank key.
            l_Characteristic.ValueDesc = m_ValueIdDescDictionary(m_LastSelectedValue)

            e.Value = l_Characteristic.ValueId

            e.ParsingApplied = True

        Catch ex As Exception

            m_Log.Error("gridGlobalParameters_CellParsing", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Parsing is marked as applied even after an error, so the grid uses e.Value as it
            ' stands instead of parsing the raw text itself.
            e.ParsingApplied = True

        End Try
    End Sub

    ''' <summary>
    ''' For the ValueId column, the cell always shows the ValueId of the item at that row index in
    ''' the binding source, rather than letting the grid format the bound value.
    ''' </summary>
    Private Sub gridGlobalParameters_CellFormatting(ByVal sender As Object, _
                                                    ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles gridGlobalParameters.CellFormatting

        Try
            If e.ColumnIndex = ColumnValueId.Index Then
                Dim l_Characteristic As frmNewMatrix.CCharUI = CType(GlobalParameterDataBindingSource(e.RowIndex), CObjectView(Of frmNewMatrix.CCharUI)).Object
                e.Value = l_Characteristic.ValueId
                e.FormattingApplied = True
            End If
        Catch ex As Exception

            m_Log.Error("gridGlobalParameters_CellFormatting", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

            e.FormattingApplied = True

        End Try
    End Sub

    ''' <summary>
    ''' Delete would otherwise clear the combo. Instead the last committed value is reselected and
    ''' the key is marked handled.
    ''' </summary>
    Private Sub comboBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        If e.KeyCode = Keys.Delete Then

            CType(sender, DataGridViewComboBoxEditingControl).SelectedValue = m_LastSelectedValue

            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Fills m_CharsetDescr, which SetFixedFont and SetVariableFont index by Font.GdiCharSet. Every
    ''' slot first gets its own index as text, then the fixed names below, and then any entries read
    ''' from R3Text overwrite them.
    ''' </summary>
    Private Sub LoadCharsets()
        Dim l_Index As Integer
        For l_Index = 0 To m_CharsetDescr.Length - 1
            m_CharsetDescr(l_Index) = l_Index.ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        m_CharsetDescr(0) = "Western"
        m_CharsetDescr(1) = "Default"
        m_CharsetDescr(2) = "Symbol"
        m_CharsetDescr(77) = "Mac"
        m_CharsetDescr(128) = "Japanese"
        m_CharsetDescr(129) = "Hangeul"
        m_CharsetDescr(134) = "GB2313"
        m_CharsetDescr(136) = "Chinese Big5"
        m_CharsetDescr(161) = "Greek"
        m_CharsetDescr(162) = "Turkish"
        m_CharsetDescr(177) = "Hebrew"
        m_CharsetDescr(178) = "Arabic"
        m_CharsetDescr(186) = "Baltic"
        m_CharsetDescr(204) = "Russian"
        m_CharsetDescr(238) = "Central european"
        m_CharsetDescr(255) = "OEM / DOS"

        Dim l_Suffix As String
        Dim l_SuffixIndex As Integer
        Dim l_StringCharset As String
        Dim l_Charset As Integer
        l_SuffixIndex = 0
        Do
            ' Keys run "C00" through "C09", then "C10", "C11" and so on; index 7 gives "C07" and
            ' index 12 gives "C12".
            If l_SuffixIndex > 9 Then
                l_Suffix = "C" & l_SuffixIndex.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                l_Suffix = "C0" & l_SuffixIndex.ToString(Globalization.CultureInfo.InvariantCulture)
            End If
            l_StringCharset = R3Text(l_Suffix)
            ' The loop stops at the first text whose first three characters do not parse as an
            ' integer. That integer is the slot to overwrite.
            If Not Integer.TryParse(l_StringCharset.Substring(0, 3), l_Charset) Then
                Exit Do
            End If
            ' Characters 3 and 4 are skipped, and the description starts at index 5.
            m_CharsetDescr(l_Charset) = l_StringCharset.Substring(5)
            l_SuffixIndex += 1
        Loop
    End Sub


    ''' <summary>
    ''' Seeds the dialog with the chosen fixed font, or with the configured one if none was chosen.
    ''' The configured font is cached in m_fixedFont even if the dialog is then cancelled. Cancel
    ''' leaves the display unchanged; OK stores the font and refreshes the display.
    ''' </summary>
    Private Sub cmdFixedFont_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFixedFont.Click

        Try
            Using fontDialog As New FontDialog

                If m_fixedFont Is Nothing Then
                    m_fixedFont = m_OptionsSection.FixedFont.Value
                End If

                If m_fixedFont IsNot Nothing Then
                    fontDialog.Font = m_fixedFont
                End If

                If fontDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If

                m_fixedFont = fontDialog.Font

                SetFixedFont()
            End Using
        Catch ex As Exception

            m_Log.Error("cmdFixedFont_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as cmdFixedFont_Click, but for the variable font and its display fields.
    ''' </summary>
    Private Sub cmdVariableFont_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdVariableFont.Click
        Try
            Using fontDialog As New FontDialog

                If m_variableFont Is Nothing Then
                    m_variableFont = m_OptionsSection.VariableFont.Value
                End If

                If m_variableFont IsNot Nothing Then
                    fontDialog.Font = m_variableFont
                End If

                If fontDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If

                m_variableFont = fontDialog.Font

                SetVariableFont()

            End Using
        Catch ex As Exception

            m_Log.Error("cmdVariableFont_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Picks the font to show: the chosen one first, then the configured one, then the system
    ''' message box font. It fills the name, size, style and charset fields and applies the font to
    ''' the sample label.
    ''' </summary>
    Private Sub SetVariableFont()
        Dim l_font As Font
        If m_variableFont IsNot Nothing Then
            l_font = m_variableFont
        ElseIf m_OptionsSection.VariableFont.Value IsNot Nothing Then
            l_font = m_OptionsSection.VariableFont.Value
        Else
            l_font = System.Drawing.SystemFonts.MessageBoxFont
        End If
        inpVariableName.Text = l_font.Name
        inpVariableSize.Text = l_font.Size.ToString()
        inpVariableStyle.Text = l_font.Style.ToString()
        inpVariableCharset.Text = m_CharsetDescr(l_font.GdiCharSet)
        lblVariableMuster.Font = l_font
    End Sub

    ''' <summary>
    ''' Same priority as SetVariableFont, applied to the fixed font fields and sample label.
    ''' </summary>
    Private Sub SetFixedFont()
        Dim l_font As Font
        If m_fixedFont IsNot Nothing Then
            l_font = m_fixedFont
        ElseIf m_OptionsSection.FixedFont.Value IsNot Nothing Then
            l_font = m_OptionsSection.FixedFont.Value
        Else
            l_font = System.Drawing.SystemFonts.MessageBoxFont
        End If
        inpFixedName.Text = l_font.Name
        inpFixedSize.Text = l_font.Size.ToString()
        inpFixedStyle.Text = l_font.Style.ToString()
        inpFixedCharset.Text = m_CharsetDescr(l_font.GdiCharSet)
        lblFixedMuster.Font = l_font
    End Sub

    ''' <summary>
    ''' Both fonts become the system message box font. cmdOK_Click saves that font as Nothing in the
    ''' configuration.
    ''' </summary>
    Private Sub cmdDefaultFont_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefaultFont.Click

        Try
            m_fixedFont = System.Drawing.SystemFonts.MessageBoxFont
            m_variableFont = System.Drawing.SystemFonts.MessageBoxFont

            SetFixedFont()
            SetVariableFont()

            inpZoom.Value = New Decimal(100)
        Catch ex As Exception

            m_Log.Error("cmdApply_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Applies the current fonts and zoom to the form without saving anything. A font never chosen
    ''' in this session is passed as Nothing.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        Try
            Utils.SetFontSettings(Me, m_fixedFont, m_variableFont, CType(inpZoom.Value, Integer))
        Catch ex As Exception

            m_Log.Error("cmdApply_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Persists every page of the dialog in this order: hierarchy colours and indent, workbook
    ''' settings, the options section, then the global parameters of the current aspect. On error
    ''' the dialog result is reset, but Finally still closes the form and updates the ribbon.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Try

            'Hier erfolgt das Eintragen der Daten in die Konfiguration
            Dim l_ConfigHierNodeColorSection As CHierNodeConfigSection = CSettings.LoadHierNodeColorsSettings()
            'Die Einträge werden immer komplett neu angelegt, dafür werden zuerst evtl. vorhandene 
            'Einträge komplett gelöscht
            Do While l_ConfigHierNodeColorSection.HierNodeColors.Count > 0
                ' The stored colours are always rebuilt, one element per grid row, so entries from
                ' an earlier save cannot linger.
                l_ConfigHierNodeColorSection.HierNodeColors.RemoveAt(0)
            Loop
            For Each l_HierarchyColorData As HierarchyColorData In m_HierarchyColorDataCollection
                Dim l_HierNodeConfigColorElement As New CHierNodeConfigColorElement()
                l_HierNodeConfigColorElement.Level = l_HierarchyColorData.Level
                l_HierNodeConfigColorElement.Color = l_HierarchyColorData.Color
                l_ConfigHierNodeColorSection.HierNodeColors.Add(l_HierNodeConfigColorElement)
            Next l_HierarchyColorData

            l_ConfigHierNodeColorSection.IndentBy.Value = CType(inpIndent.Value, Integer)

            l_ConfigHierNodeColorSection.CurrentConfiguration.Save(ConfigurationSaveMode.Minimal)

            'Schicht Excel Workbook

            'Den Eintrag löschen, sofern vorhanden und sich dieser geändert haben sollte
            If Not String.IsNullOrEmpty(Globals.ThisWorkbook.F4Key) AndAlso
                String.Compare(Globals.ThisWorkbook.F4Key, inpF4.Text, StringComparison.InvariantCulture) <> 0 Then
                ' The old key is removed only when it exists and differs. Going from "h" to "g"
                ' removes "h" and sets "g"; keeping "h" skips the removal and sets "h" again.
                Globals.ThisWorkbook.RemoveF4Key(Globals.ThisWorkbook.F4Key)
            End If
            Globals.ThisWorkbook.SetF4Key(inpF4.Text)
            Globals.ThisWorkbook.F4Key = inpF4.Text

            ' Disabling automatic refresh also switches off CanRefreshDataAutomatically. Enabling
            ' it leaves that flag as it was.
            Globals.ThisWorkbook.IsAutomaticalRefreshAvailable = Not chkDisableAutomaticRefresh.Checked
            If Not Globals.ThisWorkbook.IsAutomaticalRefreshAvailable Then
                Globals.ThisWorkbook.CanRefreshDataAutomatically = False
            End If

            Globals.ThisWorkbook.MessageModeSaveSet = m_Options.MsgModeSet
            Globals.ThisWorkbook.MessageModeSaveGet = m_Options.MsgModeGet
            Globals.ThisWorkbook.MessageTypesToSave = m_Options.MsgShow

            Dim l_OptionsSection As COptionsConfigSection = CSettings.LoadOptionsSettings()
            ' A font equal to the system message box font is stored as Nothing, so the
            ' configuration keeps no explicit font. A font that is still Nothing leaves the
            ' configured value untouched.
            If m_fixedFont IsNot Nothing AndAlso
               SystemFonts.MessageBoxFont.Equals(m_fixedFont) Then
                l_OptionsSection.FixedFont.Value = Nothing
            ElseIf m_fixedFont IsNot Nothing Then
                l_OptionsSection.FixedFont.Value = m_fixedFont
            End If

            If m_variableFont IsNot Nothing AndAlso
               SystemFonts.MessageBoxFont.Equals(m_variableFont) Then
                l_OptionsSection.VariableFont.Value = Nothing
            ElseIf m_variableFont IsNot Nothing Then
                l_OptionsSection.VariableFont.Value = m_variableFont
            End If

            l_OptionsSection.FontZoom.Value = CType(inpZoom.Value, Integer)
            l_OptionsSection.IsRefreshDisabled.Value = Me.chkDisableAutomaticRefresh.Checked
            l_OptionsSection.IsRequestImportOfData.Value = Me.chkRequestImport.Checked
            l_OptionsSection.RequestImportMessageType.Value = m_Options.MsgTypeRI
            l_OptionsSection.IsCheckEmptyDataArea.Value = Me.chkEmptyDataArea.Checked
            l_OptionsSection.CheckEmptyDataAreaMessageType.Value = m_Options.MsgTypeCEDA

            l_OptionsSection.CurrentConfiguration.Save(ConfigurationSaveMode.Minimal)

            Dim l_GlobalParameterConfigAspect As CGlobalParameterConfigAspectElement
            Dim l_GlobalParameterSection As CGlobalParameterConfigSection
            Dim l_Documentation As SAPConsBase.CDocuInstance

            ' Global parameters are saved only when an aspect is set. The aspect element is looked
            ' up by aspect and database; it is created if missing, and its SystemId is filled in
            ' if empty. Its characteristics are then rebuilt from the rows that have a non-empty
            ' ValueId.
            If Not String.IsNullOrEmpty(m_AspectID) Then

                l_Documentation = Globals.ThisWorkbook.SAPConnection.Documentation()
                l_GlobalParameterSection = CSettings.LoadGlobalParametersSettings(l_Documentation.Database)

                l_GlobalParameterConfigAspect = l_GlobalParameterSection.GetAspect(m_AspectID, l_Documentation.Database)
                If l_GlobalParameterConfigAspect Is Nothing Then
                    l_GlobalParameterConfigAspect = New CGlobalParameterConfigAspectElement()
                    l_GlobalParameterConfigAspect.AspectId = m_AspectID
                    l_GlobalParameterConfigAspect.SystemId = l_Documentation.Database
                    l_GlobalParameterSection.GlobalParameters.Add(l_GlobalParameterConfigAspect)
                ElseIf String.IsNullOrEmpty(l_GlobalParameterConfigAspect.SystemId) Then
                    l_GlobalParameterConfigAspect.SystemId = l_Documentation.Database
                End If
                Do While l_GlobalParameterConfigAspect.CharacteristicCollection.Count > 0
                    l_GlobalParameterConfigAspect.CharacteristicCollection.RemoveAt(0)
                Loop

                For Each l_CharacteristicUI As frmNewMatrix.CCharUI In m_GlobalParameterDataCollection
                    If (Not String.IsNullOrEmpty(l_CharacteristicUI.ValueId)) Then
                        Dim l_GlobalParameterConfigCharacteristic As CGlobalParameterConfigCharacteristicElement = _
                                New CGlobalParameterConfigCharacteristicElement()
                        l_GlobalParameterConfigCharacteristic.CharId = l_CharacteristicUI.CharId
                        l_GlobalParameterConfigCharacteristic.ValueId = l_CharacteristicUI.ValueId
                        l_GlobalParameterConfigCharacteristic.ValueDesc = l_CharacteristicUI.ValueDesc
                        l_GlobalParameterConfigAspect.CharacteristicCollection.Add(l_GlobalParameterConfigCharacteristic)
                    End If
                Next
                l_GlobalParameterSection.CurrentConfiguration.Save(ConfigurationSaveMode.Minimal)

            End If

        Catch ex As Exception

            m_Log.Error("CMDok_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Resetting the result here does not keep the form open, because Finally closes it
            ' anyway.
            Me.DialogResult = Windows.Forms.DialogResult.None

        Finally

            Me.Close()

            ' Runs after the close in every case, so the ribbon reflects whatever was saved before
            ' an error.
            Globals.ThisWorkbook.UpdateRibbon()
        End Try

    End Sub


    ''' <summary>
    ''' Returns focus to the window that was the parent when the dialog opened. Failures are only
    ''' logged, so closing is never blocked by a message box.
    ''' </summary>
    Private Sub frmOption_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception

            m_Log.Error("frmOption_FormClosing", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Changes that cmdStyle_Click or cmdDefault_Click already made to workbook styles stay in
    ''' place.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'Hier erfolgt den verwerfen des Optionsfenster. Es werden keine weiteren Eintragungen vorgenommen.
        Me.Close()
    End Sub

    ''' <summary>
    ''' The message type for import requests can be chosen only while the request-import box is
    ''' checked.
    ''' </summary>
    Private Sub chkRequestImport_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRequestImport.CheckedChanged
        If chkRequestImport.Checked Then
            cboMsgTypeRI.Enabled = True
        Else
            cboMsgTypeRI.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Likewise, the message type for the empty data area check is enabled only while its box is
    ''' checked.
    ''' </summary>
    Private Sub chkEmptyDataArea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEmptyDataArea.CheckedChanged
        If chkEmptyDataArea.Checked Then
            cboMsgTypeCEDA.Enabled = True
        Else
            cboMsgTypeCEDA.Enabled = False
        End If
    End Sub

#Region "Subclass"

    Partial Public Class HierarchyColorData
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Backing field of Level; together with _color it holds one row of the hierarchy colour
        ''' grid, which cmdOK_Click saves as level and colour.
        ''' </summary>
        Private _level As Integer
        Private _color As Color

        ''' <summary>
        ''' Both setters raise PropertyChanged on every assignment, even when the value is the same,
        ''' so a bound grid always sees the change.
        ''' </summary>
        Public Property Level() As Integer
            Get
                Return _level
            End Get
            Set(ByVal value As Integer)
                _level = value
                NotifyPropertyChanged("Level")
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return _color
            End Get
            Set(ByVal value As Color)
                _color = value
                NotifyPropertyChanged("Color")
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raises PropertyChanged with the property name. RaiseEvent does nothing when no handler
        ''' is attached.
        ''' </summary>
        Protected Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
        End Sub

    End Class

#End Region

End Class
