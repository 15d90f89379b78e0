' Lets the user pick a value for a characteristic (or a hierarchy node, set or attribute,
' depending on m_Environment) and writes it into worksheet cells as attribute formulas.
' FillCompound first loads the dependent (compound) characteristics into m_CompoundList, taking
' their values from cell references or m_CompoundPreset and building a lookup table for each
' enabled one. Committing a compound combo box calls GetCharacteristicValues, which queries the
' connection only when CreateCompoundList finds every compound value filled; otherwise the
' compound tab stays selected. ShowValueList then fills m_ValueDataCollection from m_CharValues
' through m_Filter, and AttributeValues turns the selected entry into one formula per cell of
' m_Range.
Imports System.Text
Imports SAPConsBase
Imports SAPConsBase.Configuration

Partial Friend Class frmValue
    Inherits System.Windows.Forms.Form

#Region "NEW"

#Region "Write dataset"
    ''' <summary>
    ''' Write the attribute value to the spreadsheet(s)
    ''' </summary>
    Private Sub AttributeValues(ByVal aCompoundList As IEnumerable(Of CCharIdValueId))

        ' The current grid entry becomes the formula's HierId; when the grid has no current row
        ' nothing is written.
        Dim selectedKeyValue As CValue = TryCast(ValueDataBindingSource.Current, CValue)

        If selectedKeyValue Is Nothing Then
            Return
        End If

        ' The Static builder lives as long as the form instance and is reused on every call, so it
        ' must be cleared before each use.
        Static dfstr As New StringBuilder
        dfstr.Clear()
        If m_CompoundList.Count > 0 Then
            For Each aNewPair As CCharIdValueId In aCompoundList
                If dfstr.Length <> 0 Then
                    dfstr.Append(",")
                End If
                ' Each pair becomes two quoted, comma-separated items, e.g. pairs (A,1) and (B,2)
                ' give "A","1","B","2".
                dfstr.AppendFormat("""{0}"",""{1}""", aNewPair.CharId, aNewPair.ValueId)
            Next
        End If

        ' One formula object serves every target cell; only Address is changed inside the loops
        ' below.
        Dim aAttribute As New CSapCellAttributeFormula With {.AspectId = m_MatrixHeader.AspectId,
                                                             .CharId = m_CharId,
                                                             .NumberOfDependencies = m_CompoundList.Count,
                                                             .Dependencies = dfstr.ToString(),
                                                             .HierId = selectedKeyValue.ValueId}


        Try
            ' Horizontal mode writes one cell per column of m_Range, moving right from
            ' m_ActiveCell; vertical mode writes one per row, moving down. For a three-column
            ' range the offsets are 0, 1 and 2, and each formula gets the relative address (no $
            ' signs) of the matching cell of m_Range.
            If m_IsHorizontal Then
                For row = 0 To m_Range.Columns.Count - 1
                    aAttribute.Address = CType(m_Range.Cells(1, row + 1), Microsoft.Office.Interop.Excel.Range).Address(False, False)
                    ' The format is reset to General so that a cell formatted as Text takes the
                    ' formula as a formula rather than as literal text.
                    m_ActiveCell.Offset(0, row).NumberFormat = "General"
                    m_ActiveCell.Offset(0, row).Formula = aAttribute.BuildFormula
                Next
            Else
                For row = 0 To m_Range.Rows.Count - 1
                    aAttribute.Address = CType(m_Range.Cells(row + 1, 1), Microsoft.Office.Interop.Excel.Range).Address(False, False)
                    m_ActiveCell.Offset(row, 0).NumberFormat = "General"
                    m_ActiveCell.Offset(row, 0).Formula = aAttribute.BuildFormula
                Next
            End If
        Catch ex As Exception
            ' An interop error ends the loop; cells written before the failure keep their new
            ' formulas.
            ShowError(m_Log, "AttributeValues", ex)
        End Try
    End Sub
#End Region

#Region "select characteristic value"
    ''' <summary>
    ''' Joins the non-empty CharIds of m_CompoundList with '@', e.g. X, (empty), Y gives "X@Y";
    ''' returns an empty string when the list is Nothing.
    ''' </summary>
    Private Function GetCompoundCharId() As String
        If m_CompoundList Is Nothing Then
            Return String.Empty
        End If
        Dim _result As New StringBuilder
        For Each compound As CCompound In m_CompoundList
            If Not String.IsNullOrEmpty(compound.CharId) Then
                If _result.Length > 0 Then
                    _result.Append("@"c)
                End If
                _result.Append(compound.CharId)
            End If
        Next
        Return _result.ToString
    End Function
    ''' <summary>
    ''' Joins the values of compounds that have a CharId with '@', e.g. X=1, Y=2 gives "1@2", or
    ''' "X@1@Y@2" when aIncludeCharId is True. ShowValueList uses the result as the compound key for
    ''' cached texts.
    ''' </summary>
    Private Function GetCompoundValues(Optional aIncludeCharId As Boolean = False) As String
        If m_CompoundList Is Nothing Then
            Return String.Empty
        End If

        Dim _result As New StringBuilder
        For Each compound As CCompound In m_CompoundList
            If Not String.IsNullOrEmpty(compound.CharId) Then
                If aIncludeCharId Then
                    If _result.Length > 0 Then
                        _result.Append("@"c)
                    End If
                    _result.Append(compound.CharId)
                End If
                If _result.Length > 0 Then
                    _result.Append("@"c)
                End If
                _result.Append(compound.Value)
            End If
        Next
        Return _result.ToString
    End Function

    ''' <summary>
    ''' Orders grid rows by their Index ascending, in the shape of a Comparison(Of DataGridViewRow).
    ''' </summary>
    Private Function CompareDataGridRow(x As DataGridViewRow, y As DataGridViewRow) As Integer
        If x.Index > y.Index Then
            Return 1
        ElseIf x.Index = y.Index Then
            Return 0
        ElseIf x.Index < y.Index Then
            Return -1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Fills the displayed value list from m_CharValues, applying the current filter
    ''' </summary>
    Private Sub ShowValueList()


        ' Holds the entry whose ValueId equals m_Preset, so that it can become the current row
        ' once binding resumes.
        Dim preSelect As CValue = Nothing

        Dim _Width As Int32
        Dim _MaxWidth As Int32
        Dim _CompoundPosId As String
        ' Used only to measure value widths for the column size; it is disposed in the Finally
        ' block.
        Dim _graphicsObject As Graphics = CreateGraphics()

        ' Binding is suspended so the grid does not refresh for each added item; ResumeBinding in
        ' Finally runs even if filling fails.
        ValueDataBindingSource.SuspendBinding()

        Try
            m_ValueDataCollection.Clear()

            ' Initialize CompoundValues
            _CompoundPosId = GetCompoundValues()


            Dim maxListLength As Int32 = CSettings.LoadOptionsSettings().MaxListLength.Value


            Dim _wildcard As Boolean = False
            ' A filter counts as a wildcard search only if one of * ? # [ ] appears at index 2 or
            ' later. E.g. "AB*" is a wildcard filter and becomes the pattern "*AB**" (contains
            ' AB), while "*AB" is not, so it is used as is and matches values ending in AB.
            If m_Filter.Length > 1 Then
                If m_Filter.IndexOfAny(New Char() {CChar("*"), CChar("?"), CChar("#"), CChar("["), CChar("]")}, 2) <> -1 Then
                    _wildcard = True
                End If
            End If

            If m_CharValues Is Nothing = False Then
                Dim _index As Int32 = 0
                For Each aValue In m_CharValues
                    _index = _index + 1
                    ' Every 256th value lets the message loop run, so the form stays responsive on
                    ' long lists.
                    If (_index And &HFF) = 0 Then
                        Application.DoEvents()
                    End If

                    ' Entries without a ValueId are neither cached nor listed. Listed or not,
                    ' every other entry has its text stored in LocalCache, with m_TextType for
                    ' characteristic values and long text for the other usage types.
                    If String.IsNullOrEmpty(aValue.ValueId) = False Then
                        If m_Environment.Value = UsageType.CharacteristicValues Then
                            Globals.ThisWorkbook.LocalCache.AddText(m_CharId, aValue.ValueId, _CompoundPosId, aValue.Description, m_TextType)
                        Else
                            Globals.ThisWorkbook.LocalCache.AddText(m_CharId, aValue.ValueId, _CompoundPosId, aValue.Description, TextType.BO_TEXT_LONG)
                        End If

                        Dim addToList As Boolean = False
                        If String.IsNullOrEmpty(m_Filter) = False Then
                            ' Filter and compared text are both upper-cased, so matching with Like
                            ' ignores case.
                            Dim printedFilter As String = m_Filter.ToUpperInvariant

                            Dim printedValue As String
                            ' The ID is tested first; the description is tried only when the ID
                            ' menu option is off or the ID did not match.
                            If tsMenuID.Checked Then
                                printedValue = aValue.Value.Trim.ToUpperInvariant
                                If _wildcard Then
                                    If printedValue Like "*" & printedFilter & "*" Then
                                        addToList = True
                                    End If
                                Else
                                    If printedValue Like printedFilter Then
                                        addToList = True
                                    End If
                                End If
                            End If

                            If tsMenuDescription.Checked AndAlso addToList = False Then
                                printedValue = aValue.Description.Trim.ToUpperInvariant
                                If _wildcard Then
                                    If printedValue Like "*" & printedFilter & "*" Then
                                        addToList = True
                                    End If
                                Else
                                    If printedValue Like printedFilter Then
                                        addToList = True
                                    End If
                                End If
                            End If
                        Else ' no filter defined
                            addToList = True
                        End If

                        If addToList Then
                            ' The widest listed value sets the column width used after the loop.
                            _Width = _graphicsObject.MeasureString(aValue.Value, Me.gridData.Font).ToSize.Width
                            If _Width > _MaxWidth Then
                                _MaxWidth = _Width
                            End If
                            ' Preset matching is culture-invariant and case-sensitive; if several
                            ' entries match, the last one wins.
                            If String.Compare(aValue.ValueId, m_Preset, StringComparison.InvariantCulture) = 0 Then
                                preSelect = aValue
                            End If

                            m_ValueDataCollection.Add(aValue)
                        End If
                    End If
                Next
            End If

            ' With no matches a placeholder row with an empty ValueId shows the no-entries text,
            ' and OK and SubTree are disabled so it cannot be chosen.
            If m_ValueDataCollection.Count > 0 Then
                cmdOK.Enabled = True
                cmdSubTree.Enabled = True
            Else
                m_ValueDataCollection.Add(New CValue(String.Empty, Declaration.R3Text("NOE", Nothing)))
                '' mark no entrys
                cmdOK.Enabled = False
                cmdSubTree.Enabled = False
            End If

            ValueDataGridViewTextBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            ' Autosize is switched off first; otherwise the fixed width (widest value plus 5
            ' pixels) would be overridden.
            ValueDataGridViewTextBoxColumn.Width = _MaxWidth + 5

        Finally
            ValueDataBindingSource.ResumeBinding()
            _graphicsObject.Dispose()

            ' The position is set after ResumeBinding so that it takes effect on the bound grid.
            If preSelect Is Nothing = False Then
                ValueDataBindingSource.Position = m_ValueDataCollection.IndexOf(preSelect)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Loads a list of characteristic values by the passed criteria. The result is stored in m_CharValues
    ''' </summary>
    Private Sub GetCharacteristicValues()
        ' Filled by CreateCompoundList with one pair per compound; stays empty when any compound
        ' value is missing.
        Dim aCompoundList As New List(Of CCharIdValueId)

        ' When any compound value is empty no query is made and the compound tab is shown, so the
        ' user has to fill it first.
        If CreateCompoundList(aCompoundList) Then
            Dim resetCursor As Cursor = Cursor

            Cursor = Cursors.WaitCursor

            Try
                ' Each usage type calls its own list method; for a value outside these four cases
                ' m_CharValues keeps its previous contents.
                Select Case m_Environment.Value
                    Case UsageType.HierarchyNodes ' Nullable(Of UsageType) = 1

                        m_CharValues = Globals.ThisWorkbook.SAPConnection.CharHierarchyList(CStr(m_MatrixHeader.AspectId),
                                                   m_CharId,
                                                   aCompoundList)

                    Case UsageType.HierarchySets ' Nullable(Of UsageType) = 2
                        m_CharValues = Globals.ThisWorkbook.SAPConnection.CharSetList(CStr(m_MatrixHeader.AspectId), m_CharId,
                                                   aCompoundList)

                    Case UsageType.CharacteristicValues ' Nullable(Of UsageType) = 0
                        m_CharValues = Globals.ThisWorkbook.SAPConnection.CharValueList(CStr(m_MatrixHeader.AspectId),
                                            m_CharId,
                                            aCompoundList,
                                            m_TextType)

                    Case UsageType.ContextDependentAttributes ' Nullable(Of UsageType) = 3
                        m_CharValues = Globals.ThisWorkbook.SAPConnection.CharAttributeList(CStr(m_MatrixHeader.AspectId),
                                            m_CharId,
                                            aCompoundList)

                End Select
            Catch ex As Exception
                ' The error is logged and rethrown, so callers such as
                ' comboBox_SelectionChangeCommitted show it to the user.
                m_Log.Error("frmValue.GetCharacteristicValues: ", ex)
                Throw
            Finally
                ' The wait cursor is restored whether the query succeeds or throws.
                Cursor = resetCursor
            End Try
            ' Switching to the values tab runs tabMain_SelectedIndexChanged, which now finds no
            ' empty compound value and leaves the tab selected.
            tabMain.SelectedTab = Tab1_Values

            ShowValueList()
        Else
            tabMain.SelectedTab = Tab2_Compound
        End If
    End Sub
    ''' <summary>
    ''' Converts a compound list of type CCompound into a list of CCharIdValueId
    ''' </summary>
    Private Function CreateCompoundList(ByVal aCompoundList As IList(Of CCharIdValueId)) As Boolean
        ' The Static builder is shared by every call on this form instance and cleared before
        ' reuse; it only collects the debug log text.
        Static _msg As New StringBuilder
        If aCompoundList Is Nothing Then
            Throw New ArgumentNullException("aCompoundList", "Parameter aCompoundList is nothing.")
        End If
        m_Log.Debug(String.Concat("frmValue.CreateCompoundList: Char = ", m_CharId, " (", m_Environment.Value, ")"))
        aCompoundList.Clear()

        _msg.Clear()

        For Each compound As CCompound In m_CompoundList
            ' A single empty value clears the output list and returns False, so the caller never
            ' gets a partial compound list.
            If String.IsNullOrEmpty(compound.Value) Then
                aCompoundList.Clear()
                Return False
            Else
                Dim pair As New CCharIdValueId With {.CharId = compound.CharId, .ValueId = compound.Value}
                aCompoundList.Add(pair)
                _msg.AppendLine(pair.CharId & vbTab & pair.ValueId)
            End If
        Next
        ' Logs one tab-separated CharId/ValueId line per compound.
        m_Log.Debug("CreateCompoundList: " & _msg.ToString)
        Return True
    End Function

#End Region


#Region "Toolbar"


    Private Sub Toolbar1_ButtonClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) _
            Handles tbButtonSelectAll.Click, tbButtonUnselectAll.Click,
            tbButtonClearFilter.Click, tbButtonPosition.Click, tbButtonExpand.Click

        ' Every handled click comes from a ToolStripItem, and the sender is compared with each
        ' button to choose the action.
        Dim _tbButton As ToolStripItem = DirectCast(eventSender, ToolStripItem)

        Try

            If Object.Equals(_tbButton, tbButtonSelectAll) Then
                gridData.SelectAll()

            ElseIf Object.Equals(_tbButton, tbButtonUnselectAll) Then
                gridData.ClearSelection()

            ElseIf Object.Equals(_tbButton, tbButtonApplyFilter) Then
                ' Filtering needs non-empty text and at least one of the ID or description match
                ' options checked; otherwise the list is left as it is.
                If String.IsNullOrEmpty(tbtxtFilter.Text) = False AndAlso _
                    (tsMenuID.Checked OrElse tsMenuDescription.Checked) Then
                    m_Filter = tbtxtFilter.Text
                    ShowValueList()
                    UpdateStatusForFilterItems()
                End If

            ElseIf Object.Equals(_tbButton, tbButtonClearFilter) Then
                If String.IsNullOrEmpty(m_Filter) = False Then
                    m_Filter = String.Empty
                    ShowValueList()
                    UpdateStatusForFilterItems()
                End If

            ElseIf Object.Equals(_tbButton, tbButtonPosition) Then
                ' When the Excel input box is cancelled it returns False rather than a string, so
                ' TryCast gives Nothing and nothing happens.
                Dim _t As String = TryCast(Globals.ThisWorkbook.Application.InputBox(Declaration.R3Text("POV", Nothing), _
                                           Declaration.R3Text("SAX", Nothing)), String)
                If String.IsNullOrEmpty(_t) = False Then
                    ' Searches only the entries now shown, i.e. after filtering, comparing ValueId
                    ' without regard to case.
                    Dim searchValue As CValue = m_ValueDataCollection.FirstOrDefault(Function(p) String.Compare(p.ValueId, _t, StringComparison.InvariantCultureIgnoreCase) = 0)

                    If searchValue IsNot Nothing Then
                        ValueDataBindingSource.Position = ValueDataBindingSource.IndexOf(searchValue)
                    Else
                        MessageBox.Show(Declaration.R3Message("POI", _t, Nothing, Nothing), _
                                    String.Empty, MessageBoxButtons.OK, _
                                    MessageBoxIcon.Information)
                    End If
                End If
            ElseIf Object.Equals(_tbButton, tbButtonExpand) Then

            End If

        Catch ex As Exception
            m_Log.Error("Toolbar1_ButtonClick", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Fill up CompoundView
    ''' </summary>
    Private Function FillCompound() As Boolean

        ' True means success; the catch block sets it to False.
        Dim GetDataError As Boolean = True

        Try

            ' An empty item is kept in the combo column so that cells with no value can still be
            ' shown.
            If gridcolValue.Items.Contains(String.Empty) = False Then
                gridcolValue.Items.Add(String.Empty)
            End If

            ' Asks the connection which characteristics the current one depends on; each of them
            ' becomes one compound row.
            Dim dependantList = Globals.ThisWorkbook.SAPConnection.DependantChar(m_MatrixHeader.AspectId,
                                                                                 m_CharId, m_Environment.Value)

            m_Log.Debug(String.Concat("frmValue.FillCompound: Char = ", m_CharId, " (", m_Environment.Value, ")"))

            m_CompoundList.Clear()

            For Each aItem In dependantList
                Dim aHeaderChar As String = aItem

                ' Single throws unless exactly one header characteristic matches (ignoring case);
                ' the outer catch then makes the method return False.
                Dim aCheracteristic As CCharacteristic = m_MatrixHeader.
                         Characteristics.
                         Single(Function(x) String.Compare(x.CharId, aHeaderChar, True) = 0)


                ' The compound starts with the header characteristic's value and is enabled; the
                ' steps below may change both.
                m_CompoundList.Add(New CCompound() With {.CharId = aHeaderChar, .CharDescription = Globals.ThisWorkbook.LocalCache.GetText(String.Empty, aHeaderChar, TextType.BO_TEXT_MEDIUM, String.Empty), .Value = aCheracteristic.Value, .IsEnabled = True})


                If String.IsNullOrEmpty(m_CompoundList.Last().Value) = False Then

                    ' A value that references a range is resolved only when the range is a single
                    ' cell; multi-cell ranges clear the value so the preset below can fill it.
                    If Globals.ThisWorkbook.IsRangeReferenced(m_CompoundList.Last().Value) Then
                        'check a preset value (range or formula) if range has only single cell
                        If Globals.ThisWorkbook.GetAppRange(m_CompoundList.Last().Value).Cells.Count = 1 Then
                            'formula
                            Dim valueAtLocation As New CVector
                            ' The resolved ValueId replaces the reference, and only the
                            ' characteristic being edited stays editable; other compounds keep the
                            ' value taken from the sheet.
                            CSapCellFormula.ResolveValue(Globals.ThisWorkbook.GetAppRange(m_CompoundList.Last().Value), valueAtLocation)
                            m_CompoundList.Last().Value = valueAtLocation.ValueId


                            If String.Compare(m_CompoundList.Last().CharId, m_CharId, StringComparison.InvariantCulture) = 0 Then
                                m_CompoundList.Last().IsEnabled = True
                            Else
                                m_CompoundList.Last().IsEnabled = False
                            End If

                        Else
                            m_CompoundList.Last().Value = String.Empty
                        End If

                    Else
                        'remove leading text qualifier '
                        If m_CompoundList.Last().Value.StartsWith("'", StringComparison.InvariantCulture) Then
                            ' A leading apostrophe (Excel's text prefix) is removed, e.g. "'0100"
                            ' becomes "0100".
                            m_CompoundList.Last().Value = m_CompoundList.Last().Value.Substring(1)
                        End If

                        ' This comparison is case-sensitive, while the matches above ignore case.
                        If m_CompoundList.Last().CharId = m_CharId Then
                            m_CompoundList.Last().IsEnabled = True
                        Else
                            m_CompoundList.Last().IsEnabled = False
                        End If

                    End If

                End If

                ' A compound still without a value takes its preset from m_CompoundPreset if one
                ' is there, and is always left editable.
                If String.IsNullOrEmpty(m_CompoundList.Last().Value) Then
                    ' SingleOrDefault throws if the preset list holds the same CharId twice.
                    Dim aCompidValueId = m_CompoundPreset.SingleOrDefault(Function(x) String.Compare(x.CharId,
                                                                              aHeaderChar, True) = 0)
                    If aCompidValueId IsNot Nothing AndAlso String.IsNullOrEmpty(aCompidValueId.ValueId) = False Then
                        m_CompoundList.Last().Value = aCompidValueId.ValueId
                    End If


                    m_CompoundList.Last().IsEnabled = True
                End If

                ' The value is added to the combo column's items because a combo cell can only
                ' show a value that is in its item list.
                If gridcolValue.Items.Contains(m_CompoundList.Last().Value) = False Then
                    gridcolValue.Items.Add(m_CompoundList.Last().Value)
                End If

            Next

            If m_CompoundList.Count > 0 Then

                ' The values of all compounds are sent as context when each enabled compound's
                ' lookup list is fetched.
                Dim aCompoundList As New List(Of CCharIdValueId)(dependantList.Count)


                '' Initialize CompoundValues.
                For Each compound In m_CompoundList
                    aCompoundList.Add(New CCharIdValueId With {.CharId = compound.CharId, .ValueId = compound.Value})
                Next

                '' Preset ListBoxes
                For Each aCompound In m_CompoundList
                    If aCompound.IsEnabled = True Then
                        ' Each lookup table starts with an empty key/value entry, so the user can
                        ' clear a selection.
                        Dim aConfiguredList = New List(Of CLookupData(Of String, String))

                        aConfiguredList.Add(New CLookupData(Of String, String) With {.Key = String.Empty, .Value = String.Empty})

                        ' Disabled compounds get no lookup table, and
                        ' gridCompound_EditingControlShowing then disables their combo box.
                        Dim aValueList = Globals.ThisWorkbook.SAPConnection.CharValueList(m_MatrixHeader.AspectId,
                                                                                            aCompound.CharId,
                                                                                            aCompoundList, m_TextType)

                        For Each avalue In aValueList
                            aConfiguredList.Add(New CLookupData(Of String, String) With {.Key = avalue.ValueId,
                                                                                         .Value = avalue.Text})

                        Next
                        aCompound.LookupTable = aConfiguredList
                    End If
                Next

                gridcolValue.DataPropertyName = "Value"
                CompoundBindingSource.DataSource = m_CompoundList
            Else
                ' With no dependent characteristics the compound tab is removed altogether.
                tabMain.TabPages.Remove(Tab2_Compound)
            End If

        Catch ex As Exception
            m_Log.Error("frmvalue.FillCompound", ex)
            ' The error is logged and not rethrown; the caller sees only the False result.
            GetDataError = False

        End Try

        Return GetDataError

    End Function

    Private Sub tabMain_SelectedIndexChanged(sender As Object, e As EventArgs)

        'switching back to the Compounnd is only allowed if ALL preset compound values are transferred
        If Object.ReferenceEquals(tabMain.SelectedTab, Tab2_Compound) = False Then
            ' While any compound value is empty the user is sent back to the compound tab.
            If m_CompoundList.FirstOrDefault(Function(p) String.IsNullOrEmpty(p.Value)) IsNot Nothing Then
                tabMain.SelectedTab = Tab2_Compound
            End If
        End If


        If Object.ReferenceEquals(tabMain.SelectedTab, Tab1_Values) Then

            ' OK and SubTree are enabled only when at least one real entry (non-empty ValueId) is
            ' listed, so the no-entries placeholder cannot be confirmed.
            If m_CharValues IsNot Nothing AndAlso m_CharValues.Count > 0 AndAlso m_ValueDataCollection.Any(Function(p) Not String.IsNullOrEmpty(p.ValueId)) Then
                cmdOK.Enabled = True
                cmdSubTree.Enabled = True
            End If
        Else
            ' Any tab other than the values tab disables both buttons.
            cmdOK.Enabled = False
            cmdSubTree.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' A double click acts as OK, but only when OK is enabled, so the no-entries placeholder is not
    ''' confirmed.
    ''' </summary>
    Private Sub gridData_DoubleClick(sender As Object, e As EventArgs)
        If cmdOK.Enabled Then
            cmdOK.PerformClick()
        End If

    End Sub

#End Region

#Region "compound properties"

    ''' <summary>
    ''' The grid reuses one editing control across cells, so the data source and handlers are set
    ''' each time editing starts.
    ''' </summary>
    Private Sub gridCompound_EditingControlShowing(ByVal sender As Object, _
                                                      ByVal e As DataGridViewEditingControlShowingEventArgs _
                                                   )

        ' Only combo editors are handled; other editors are left as they are.
        Dim comboBox As DataGridViewComboBoxEditingControl = TryCast(e.Control, DataGridViewComboBoxEditingControl)
        If comboBox IsNot Nothing Then
            If CompoundBindingSource.Current IsNot Nothing Then
                Dim aCompound As CCompound = DirectCast(CompoundBindingSource.Current, CCompound)
                If aCompound.LookupTable IsNot Nothing Then
                    comboBox.Enabled = True
                    comboBox.FormattingEnabled = True

                    comboBox.DisplayMember = "Value"
                    comboBox.ValueMember = "Key"

                    comboBox.DataSource = aCompound.LookupTable

                    '' Qualify Events. The event may be attached multiple times depending on timing
                    RemoveHandler comboBox.MouseWheel, AddressOf comboBox_MouseWheel
                    ' Removing each handler before adding it keeps one subscription per event,
                    ' even though the same control is shown many times.
                    AddHandler comboBox.MouseWheel, AddressOf comboBox_MouseWheel

                    RemoveHandler comboBox.SelectionChangeCommitted, AddressOf comboBox_SelectionChangeCommitted
                    AddHandler comboBox.SelectionChangeCommitted, AddressOf comboBox_SelectionChangeCommitted

                    RemoveHandler comboBox.DropDown, AddressOf comboBox_DropDown
                    AddHandler comboBox.DropDown, AddressOf comboBox_DropDown
                Else
                    ' Compounds with no lookup table cannot be changed through the combo box.
                    comboBox.Enabled = False
                    comboBox.FormattingEnabled = False
                End If
            End If
        End If
    End Sub

    ' Es wird ausgelöst, wenn sich tatsächlich etwas geändert hat, es kann
    ' Also nicht sein, dass eine Änderung ausgeführt werden soll, weil sich der
    ' Wert dann nicht ändert
    Private Sub comboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs)
        ' Only combo editing controls are handled; other senders are ignored.
        Dim _comboControl As DataGridViewComboBoxEditingControl = TryCast(sender, DataGridViewComboBoxEditingControl)

        If _comboControl IsNot Nothing Then
            Try
                ' fix gray Background if no value is selected
                If TypeOf _comboControl.SelectedValue Is String Then
                    ' The value is added to the column items before EndEdit, so the cell can show
                    ' it after the commit.
                    If gridcolValue.Items.Contains(CStr(_comboControl.SelectedValue)) = False Then
                        gridcolValue.Items.Add(CStr(_comboControl.SelectedValue))
                    End If
                    m_LastSelectedValue = CStr(_comboControl.SelectedValue)
                    ' EndEdit pushes the chosen value into the bound CCompound before the lists
                    ' are reloaded with it.
                    gridCompound.EndEdit()
                    ' The value list is reloaded with the new compound values, or the compound tab
                    ' stays selected if some value is still empty.
                    GetCharacteristicValues()
                End If
            Catch ex As Exception
                m_Log.Error("comboBox_SelectionChangeCommitted", ex)
                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' After a failed reload the pending edit is cancelled, so the cell keeps its
                ' previous value.
                gridCompound.CancelEdit()
            End Try

        End If
    End Sub
#End Region

#End Region

End Class
