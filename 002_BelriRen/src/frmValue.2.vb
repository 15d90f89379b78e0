' Writes characteristic values chosen in the form's grid into the active Excel sheet as cell
' formulas. cmdSubTree_Click fetches the hierarchy nodes for each selected grid row, caches their
' texts and builds one CSapCellFormula per node. It then lets the user pick nodes in
' frmSubHierarchy and writes them, optionally as outlined and coloured structures, or in
' select-only mode only remembers the chosen node as a preset. SingleValues writes one formula per
' selected row, plus an optional text formula beside it. Both sort the selected rows with
' CompareDataGridRow, read m_ValueDataCollection by grid row index, and wrap sheet writes in
' freeze/unfreeze or, for F4, unlock/lock pairs.
Imports System.ComponentModel

Imports SAPConsBase.Configuration
Imports SAPConsBase
Imports SAPConsBase.Logging
Imports Excel = Microsoft.Office.Interop.Excel


Partial Friend Class frmValue
    Inherits System.Windows.Forms.Form

    '2602: For F4 Text handling

    '3.0.0.4: Save selected values for following hierarchy display

    Public WithEvents chkLazy As System.Windows.Forms.CheckBox

    ' this method is connected to the SubTree Button click event
    Private Sub cmdSubTree_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdSubTree.Click
        ' CreateCompoundList fills compoundList, which is then passed unchanged to every
        ' HierarchyValues call. hhierIds collects the nodes of all selected hierarchies in fetch
        ' order; it is both the list shown in frmSubHierarchy and the list written to the sheet.
        Dim compoundList As New List(Of CCharIdValueId)
        Dim hhierIds As List(Of frmSubHierarchy.CHryData)
        Dim completeSubtree As Boolean
        Dim selectedData As frmSubHierarchy.CHryData

        hhierIds = New List(Of frmSubHierarchy.CHryData)

        ' The value form is hidden first; the paths that hand control back to the user (read
        ' failure, cancel) call Me.Show() again.
        Me.Hide()

        If m_Environment Is Nothing Then
            Exit Sub
        End If

        ' Sub-trees are only processed when the environment is UsageType.FICO; any other usage
        ' type leaves the method here.
        Select Case m_Environment
            Case Is <> UsageType.FICO


                Return
        End Select

        ' Outline styles are only touched when values will be written; select-only mode never
        ' writes cells.
        If Not m_IsSelectOnly Then
            m_ActiveSheet.Outline.AutomaticStyles = True
        End If

        ' Everything below runs only when CreateCompoundList returns True.
        If CreateCompoundList(compoundList) Then

            Dim oldCursor As System.Windows.Forms.Cursor
            Dim rowArray() As DataGridViewRow
            Dim hryValues As IEnumerable(Of CHryValue)

            ' code through all selected Values
            ' and create all preferences
            Globals.ThisWorkbook.FreezeExcel(False)
            ' The cursor is saved so the Finally block can restore it whether or not reading
            ' throws.
            oldCursor = Me.Cursor
            Me.Cursor = Cursors.WaitCursor
            Try
                ' order rows that hierarchies always appear in the right order
                ReDim rowArray(gridData.SelectedRows.Count - 1)
                ' The selected rows are copied into an array so they can be sorted;
                ' CompareDataGridRow decides the order in which hierarchies are fetched and
                ' therefore written.
                gridData.SelectedRows.CopyTo(rowArray, 0)
                Array.Sort(rowArray, AddressOf CompareDataGridRow)

                For Each row As DataGridViewRow In rowArray
                    ' get Value keys of all preferences
                    ' all data was already loaded at this point, not necessary
                    ' to access arrays
                    Dim id As String = m_ValueDataCollection(row.Index).ValueId

                    hryValues = Globals.ThisWorkbook.SAPConnection.HierarchyValues(m_MatrixHeader.AspectId, _
                                                                           m_CharId, _
                                                                           id, _
                                                                           compoundList, _
                                                                           m_TextType, False)


                    ' and fill into arrays

                    For Each hryValue As CHryValue In hryValues
                        Dim charId As String
                        Dim hryData As frmSubHierarchy.CHryData
                        Dim formula As CSapCellFormula

                        charId = hryValue.NodeCharId

                        ' When a node has no characteristic id of its own, its text is cached
                        ' under the form's m_CharId; otherwise it is cached under the node's
                        ' characteristic, which is also the NodeCharId stored on the formula
                        ' below.
                        If String.IsNullOrEmpty(charId) Then
                            Globals.ThisWorkbook.LocalCache.AddText(m_CharId, hryValue.Value, hryValue.CompoundChar, hryValue.ValueDesc, m_TextType)

                        Else
                            ' keys are stored as string, need that here
                            Globals.ThisWorkbook.LocalCache.AddText(charId, hryValue.Value, hryValue.CompoundChar, hryValue.ValueDesc, m_TextType)
                        End If

                        ' Each node gets its own formula object. HierId records which selected
                        ' hierarchy it came from, and LazyCompound is fixed to lcLazy here, unlike
                        ' SingleValues where it is derived from chkLazy.
                        formula = New CSapCellFormula()
                        formula.CharId = m_CharId
                        formula.ValueId = hryValue.Value
                        formula.HierLevel = hryValue.HierLevel
                        formula.HierId = id
                        formula.ParentCharId = hryValue.ParentCharId

                        ' With chkFormat, the indent follows the node depth, so a level-2 node
                        ' gets Indent 2; without it, all nodes are flush.
                        If chkFormat.Checked Then
                            formula.Indent = hryValue.HierLevel
                        Else
                            formula.Indent = 0
                        End If
                        ' A node is flagged IsNode unless the backend reports it as a leaf.
                        formula.IsNode = Not hryValue.IsLeaf
                        formula.NodeCharId = charId
                        formula.CompoundChar = hryValue.CompoundChar
                        formula.LazyCompound = LazyCompoundType.lcLazy

                        ' CHryData pairs the fields shown in frmSubHierarchy with the formula that
                        ' is written later; Level is also used below to find where a sub-tree
                        ' ends.
                        hryData = New frmSubHierarchy.CHryData
                        hryData.ValueId = hryValue.Value
                        hryData.Level = hryValue.HierLevel
                        hryData.Description = hryValue.ValueDesc
                        hryData.Formula = formula

                        hhierIds.Add(hryData)
                    Next
                Next
            Catch ex As ApplicationException
                ' Only ApplicationException is handled here. Clearing the list makes the count
                ' check below treat a partial read like an empty result and re-show the value
                ' form.
                hhierIds.Clear()
                m_Log.Error("Exception when reading hierarchies: ", ex)
                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Runs on success and on failure, so Excel is unfrozen and the cursor restored in
                ' both cases.
                Globals.ThisWorkbook.UnFreezeExcel()
                Me.Cursor = oldCursor
            End Try

            ' An empty list means either a read error or hierarchies without nodes; in both cases
            ' the user goes back to the value form.
            If hhierIds.Count = 0 Then
                ' if something went wrong while reading:
                ' re-display the Value screen
                Me.Show()
                Exit Sub
            End If

            Me.Cursor = Cursors.Default

            ' values read - now let the user select the preferences
            ' to store

            Using myForm As New frmSubHierarchy
                ' Initialize receives whether the dialog serves select-only or F4 use. AddItems
                ' passes the whole node list, whose Checked and IsSelected flags are read by the
                ' write loop below.
                myForm.Initialize(m_IsSelectOnly OrElse m_IsF4Help)
                myForm.AddItems(hhierIds)

                If myForm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    ' The sub-tree choice and the selected node are taken over only on OK;
                    ' selectedData is used only in select-only mode.
                    completeSubtree = myForm.IsCompleteSubTree
                    selectedData = myForm.SelectedData

                Else
                    ' on Cancel, reset and show
                    ' hierarchy Nodes again
                    m_Preset = String.Empty
                    m_PresetSub = String.Empty
                    m_IsShortcut = True
                    Me.Show()
                    Exit Sub
                End If
            End Using

            ' store preference selected by user
            Globals.ThisWorkbook.FreezeExcel(True)

            Try

                ' Select-only mode writes nothing to the sheet and only stores the chosen node as
                ' the start point (see the Else branch).
                If Not m_IsSelectOnly Then
                    Dim emptyCol As Integer
                    Dim emptyRow As Integer
                    Dim valueCol As Integer
                    Dim valueRow As Integer

                    If Not m_IsF4Help Then

                        ' The outline summary position is set only for complete sub-trees outside
                        ' F4. Inverted output writes children before their parent, so the summary
                        ' sits on the right or below; normal output puts the parent first, so it
                        ' sits on the left or above.
                        If completeSubtree Then
                            If chkInvert.Checked Then
                                If optHorizontal.Checked Then
                                    m_ActiveSheet.Outline.SummaryColumn = Excel.XlSummaryColumn.xlSummaryOnRight
                                Else
                                    m_ActiveSheet.Outline.SummaryRow = Excel.XlSummaryRow.xlSummaryBelow
                                End If
                            Else
                                If optHorizontal.Checked Then
                                    m_ActiveSheet.Outline.SummaryColumn = Excel.XlSummaryColumn.xlSummaryOnLeft
                                Else
                                    m_ActiveSheet.Outline.SummaryRow = Excel.XlSummaryRow.xlSummaryAbove
                                End If
                            End If

                        End If

                    Else

                        ' F4 help never builds structures; each selected node is written as a
                        ' plain value.
                        completeSubtree = False

                    End If

                    ' The first index of Cells is the row and the second the column, both 1-based
                    ' from the active cell. Horizontally, values run along row 1 because valueRow
                    ' advances the column, and texts go one row below at Cells(2, n). Vertically,
                    ' values run down column 1 and texts go one column to the right at Cells(n,
                    ' 2).
                    If optHorizontal.Checked Then
                        valueCol = 1
                        valueRow = 1
                        emptyCol = 2
                        emptyRow = 1
                    Else
                        valueCol = 1
                        valueRow = 1
                        emptyCol = 1
                        emptyRow = 2
                    End If


                    ' save all Hierarchy IDs in the sheet
                    For lineCount As Integer = 0 To hhierIds.Count - 1
                        Dim item As frmSubHierarchy.CHryData
                        Dim parentNode As CStructure
                        Dim nextParentStart As Integer
                        Dim firstIndex As Integer
                        Dim lastIndex As Integer
                        Dim indexStep As Integer

                        item = hhierIds(lineCount)

                        ' Non-F4 mode writes the items ticked in the dialog (Checked); F4 mode
                        ' writes the items marked IsSelected.
                        If (Not m_IsF4Help AndAlso item.Checked) OrElse _
                           (m_IsF4Help AndAlso item.IsSelected) Then

                            If completeSubtree Then
                                ' get new Structure for this hierarchy
                                ' saves and matrix have been updated
                                ' by Structures class
                                parentNode = Globals.ThisWorkbook.Structures.GetNewStructure(m_MatrixHeader.SheetCodeName)
                                ' Each selected top node of a complete sub-tree gets a new
                                ' structure on this sheet, bound to the current matrix and holding
                                ' the hierarchy id and node value, so the block written below
                                ' belongs to one structure.
                                parentNode.AssignToMatrix(m_MatrixHeader.MatrixName)

                                ' add SapValue itself
                                parentNode.AddValue(m_CharId, _
                                                    ObjectType.otHierarchy, _
                                                    GetCompoundValues(True), item.Formula.HierId, item.Formula.ValueId)

                                ' HasColor mirrors the colour option for the structure whose lines
                                ' are coloured below.
                                parentNode.HasColor = chkColor.Checked

                                'Find out how many lines are to be written:
                                nextParentStart = lineCount
                                ' Scans forward to the first item whose Level is not greater than
                                ' item's, or to the end of the list; everything in between is a
                                ' descendant. Example: levels 0,1,2,1,0 with lineCount 0 give
                                ' nextParentStart 4, so items 0 to 3 form the sub-tree.
                                Do While nextParentStart < hhierIds.Count
                                    nextParentStart += 1
                                    If nextParentStart >= hhierIds.Count OrElse item.Level >= hhierIds(nextParentStart).Level Then
                                        Exit Do
                                    End If
                                Loop

                                ' write values and add Values to Structure
                                If chkInvert.Checked Then
                                    ' Inverted output walks the sub-tree backwards so the parent
                                    ' comes last; in the example above, indices 3,2,1,0 are
                                    ' written instead of 0,1,2,3.
                                    firstIndex = nextParentStart - 1
                                    lastIndex = lineCount
                                    indexStep = -1
                                Else
                                    firstIndex = lineCount
                                    lastIndex = nextParentStart - 1
                                    indexStep = 1
                                End If

                                ' After this loop, lineCount is set to nextParentStart - 1 and the
                                ' For loop's Next moves it on to nextParentStart, so the
                                ' descendants just written are not visited again (4 in the
                                ' example).
                                For index As Integer = firstIndex To lastIndex Step indexStep
                                    m_ActiveCell.Cells(valueCol, valueRow).NumberFormat = "General"

                                    ' Every node written in this block, parent included, is tied
                                    ' to the new structure's ObjectID before BuildFormula is
                                    ' called.
                                    hhierIds(index).Formula.ObjectId = parentNode.ObjectID

                                    If chkShowID.Checked Then
                                        ' With IDs shown, the value cell gets the formula with its
                                        ' level indent. The text cell then gets a second formula
                                        ' from the same object, with TextType set, indent 0 and
                                        ' Reference set to the value cell's relative address, such
                                        ' as A1.
                                        m_ActiveCell.Cells(valueCol, valueRow).Formula = hhierIds(index).Formula.BuildFormula()

                                        If m_TextType <> TextType.ttNone Then
                                            m_ActiveCell.Cells(emptyCol, emptyRow).NumberFormat = "General"

                                            hhierIds(index).Formula.TextType = m_TextType
                                            hhierIds(index).Formula.Indent = 0
                                            hhierIds(index).Formula.Reference = m_ActiveCell.Cells(valueCol, valueRow).Address(False, False)
                                            m_ActiveCell.Cells(emptyCol, emptyRow).Formula = hhierIds(index).Formula.BuildFormula()

                                        End If
                                    Else
                                        ' Without IDs, only a text formula is written, into the
                                        ' value cell itself, keeping the level indent.
                                        hhierIds(index).Formula.TextType = m_TextType
                                        m_ActiveCell.Cells(valueCol, valueRow).Formula = hhierIds(index).Formula.BuildFormula()
                                    End If

                                    If chkColor.Checked Then
                                        Dim nodeColor As Color

                                        ' Colours are looked up by level plus one, so a level-0
                                        ' node uses the colour for level 1; Transparent means that
                                        ' level is left uncoloured.
                                        nodeColor = m_ColorSection.HierNodeColors.GetColorForLevel(hhierIds(index).Level + 1)

                                        If nodeColor <> Color.Transparent Then
                                            ' The whole sheet column (horizontal) or row
                                            ' (vertical) of the current value is filled. The
                                            ' offsets are the Cells indices minus one because
                                            ' Offset is 0-based while Cells is 1-based.
                                            If optHorizontal.Checked Then
                                                m_ActiveSheet.Columns(m_ActiveCell.Offset(0, valueRow - 1).Column).Interior.Color = nodeColor
                                            Else
                                                m_ActiveSheet.Rows(m_ActiveCell.Offset(valueCol - 1, 0).Row).Interior.Color = nodeColor
                                            End If
                                        End If
                                    End If

                                    ' Moves the value and text positions one step along the chosen
                                    ' direction.
                                    If optHorizontal.Checked Then
                                        valueRow += 1
                                        emptyRow += 1
                                    Else
                                        valueCol += 1
                                        emptyCol += 1
                                    End If
                                Next

                                ' skip all children of parent node
                                ' as they are already saved
                                lineCount = nextParentStart - 1

                            Else
                                'Write a Value that is not part of a Structure:
                                m_ActiveCell.Cells(valueCol, valueRow).NumberFormat = "General"

                                ' Plain values are always written without indent, even when
                                ' chkFormat set a level indent on the formula.
                                item.Formula.Indent = 0

                                ' Same value/text pair as in the structure branch, but the formula
                                ' carries no structure ObjectId.
                                If chkShowID.Checked Then
                                    m_ActiveCell.Cells(valueCol, valueRow).Formula = item.Formula.BuildFormula()

                                    If m_TextType <> TextType.ttNone Then
                                        m_ActiveCell.Cells(emptyCol, emptyRow).NumberFormat = "General"

                                        item.Formula.TextType = m_TextType
                                        item.Formula.Indent = 0
                                        item.Formula.Reference = m_ActiveCell.Cells(valueCol, valueRow).Address(False, False)
                                        m_ActiveCell.Cells(emptyCol, emptyRow).Formula = item.Formula.BuildFormula()

                                    End If

                                Else
                                    item.Formula.TextType = m_TextType
                                    m_ActiveCell.Cells(valueCol, valueRow).Formula = item.Formula.BuildFormula()
                                End If

                                ' Moves the value and text positions one step along the chosen
                                ' direction.
                                If optHorizontal.Checked Then
                                    valueRow += 1
                                    emptyRow += 1
                                Else
                                    valueCol += 1
                                    emptyCol += 1
                                End If
                            End If

                        End If
                    Next

                    ' The counters end one past the last written cell; stepping back makes
                    ' Cells(valueCol, valueRow) the last value cell. Example: three horizontal
                    ' values leave valueRow at 4, which becomes 3. In vertical mode, the value
                    ' column, and the text column beside it when texts are written, are
                    ' auto-fitted first.
                    If optHorizontal.Checked Then
                        valueRow -= 1
                    Else
                        m_ActiveCell.Columns.EntireColumn.AutoFit()
                        If m_TextType <> TextType.ttNone Then
                            m_ActiveCell.Offset(0, 1).Columns.EntireColumn.AutoFit()
                        End If
                        valueCol -= 1
                    End If

                    ' If nothing was written, the stepped-back counter is 0 and no range is
                    ' registered. Otherwise the block from the active cell to the last value cell
                    ' is registered as a range for m_CharId under the matrix, with the sheet name
                    ' quoted.
                    If (valueRow <> 0) And (valueCol <> 0) Then
                        CSapRange.CreateRange("'" + m_ActiveSheet.Name + "'!" + m_ActiveSheet.Range(m_ActiveCell, m_ActiveCell.Cells(valueCol, valueRow)).Address(),
                           m_CharId, m_MatrixHeader, False, False, False, False, False)

                        ' auto grouping
                        If completeSubtree AndAlso chkFormat.Checked Then
                            ' Grouping is applied only to complete sub-trees with level
                            ' formatting, over the same block.
                            CHierarchy.GroupHierarchy(m_ActiveCell.Worksheet.Range(m_ActiveCell, m_ActiveCell.Cells(valueCol, valueRow)), True)
                        End If
                    End If
                Else

                    ' save node to start with from here on
                    m_Preset = selectedData.Formula.HierId

                    ' m_PresetSub holds the chosen node's value id, while m_Preset holds the
                    ' hierarchy it belongs to.
                    m_PresetSub = selectedData.Formula.ValueId
                End If

                ' The structure buttons are enabled once the write or preset step completes
                ' without an exception, in select-only mode too.
                Globals.Ribbons.SAPRibbon.btnImportDataStructure.Enabled = True
                Globals.Ribbons.SAPRibbon.btnStructures.Enabled = True

            Finally
                ' ensure to unfreeze screen, in
                ' case an exception comes up
                Globals.ThisWorkbook.UnFreezeExcel()
            End Try

            If m_IsSelectOnly Then
                ' when called from formula parameters,
                ' do not close
                Me.Hide()
                Exit Sub
            End If

            ' Outside select-only mode, the form is closed once the values are written.
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Writes one formula per selected grid row, in sorted order, starting at the active cell and
    ''' going right (horizontal) or down (vertical). When a text type is chosen, a text formula
    ''' referring to each value cell goes into the next row or column. Nothing is written in
    ''' select-only mode; outside F4, the written block is registered as a range for m_CharId.
    ''' </summary>
    Private Sub SingleValues()
        Dim compoundList As String
        Dim compoundCharId As String
        Dim valueRow As Integer
        Dim stdCellFormat As String
        ' A single formula object serves all rows: only ValueId changes per row, and TextType and
        ' Reference are reset after each text cell so they do not carry over into the next value
        ' formula.
        Dim formula As New CSapCellFormula
        Dim lazyValue As LazyCompoundType
        Dim curDataRow As DataGridViewRow

        stdCellFormat = String.Empty
        ' CheckState's numeric value (Unchecked 0, Checked 1, Indeterminate 2) is parsed as a
        ' number into LazyCompoundType, so Checked becomes the member whose value is 1.
        lazyValue = CType([Enum].Parse(GetType(LazyCompoundType), CInt(chkLazy.CheckState).ToString(System.Globalization.CultureInfo.InvariantCulture)), LazyCompoundType)

        ' A Tag of "hide" adds lcShortcutsOnly; otherwise an enabled check box adds
        ' lcFromSelection; a disabled, untagged box adds neither flag.
        If CType(chkLazy.Tag, String) = "hide" Then
            lazyValue = lazyValue Or LazyCompoundType.lcShortcutsOnly
        ElseIf chkLazy.Enabled Then
            lazyValue = lazyValue Or LazyCompoundType.lcFromSelection
        End If

        If Not m_IsSelectOnly Then
            ' The compound values and their characteristic id are read once and shared by all
            ' written formulas.
            compoundList = GetCompoundValues(False)
            compoundCharId = GetCompoundCharId()

            formula.CharId = m_CharId
            formula.CompoundChar = compoundList
            formula.CompCharId = compoundCharId
            formula.LazyCompound = lazyValue


            If m_IsF4Help Then
                ' for F4: remember original for
                ' reset after save

                ' release worksheet protection for writing
                Globals.ThisWorkbook.AutoUnlock()
                ' The active cell's number format is saved here and restored after writing,
                ' because the loop sets written cells to General.
                stdCellFormat = CStr(m_ActiveCell.NumberFormat)

            Else
                ' Outside F4, F4 handling is switched off and Excel frozen while writing; both are
                ' undone in Finally.
                Globals.ThisWorkbook.IsF4Disabled = True
                Globals.ThisWorkbook.FreezeExcel(True)

            End If

            Try
                ' code through all selected Values
                ' and create values
                valueRow = 0

                ' order rows that values always appear in the right order
                Dim rowArray(gridData.SelectedRows.Count - 1) As DataGridViewRow
                gridData.SelectedRows.CopyTo(rowArray, 0)
                Array.Sort(rowArray, AddressOf CompareDataGridRow)

                For Each curDataRow In rowArray

                    ' The grid row index is used as the index into m_ValueDataCollection, which
                    ' relies on both being in the same order.
                    formula.ValueId = m_ValueDataCollection(curDataRow.Index).ValueId
                    If chkShowID.Checked Then
                        If optHorizontal.Checked Then
                            m_ActiveCell.Offset(0, valueRow).NumberFormat = "General"

                            ' Clearing the formula first removes any earlier content; the built
                            ' formula string is then entered through Value.
                            m_ActiveCell.Offset(0, valueRow).Formula = String.Empty
                            'add the formula for ID:
                            m_ActiveCell.Offset(0, valueRow).Value = formula.BuildFormula()
                        Else
                            m_ActiveCell.Offset(valueRow, 0).NumberFormat = "General"

                            m_ActiveCell.Offset(valueRow, 0).Formula = String.Empty
                            m_ActiveCell.Offset(valueRow, 0).Value = formula.BuildFormula()
                        End If

                        ' The text cell sits one row below (horizontal) or one column right
                        ' (vertical) of the value cell and refers to it by relative address.
                        ' Example: a value in B2 gives its text in B3 horizontally or in C2
                        ' vertically.
                        If m_TextType <> TextType.ttNone Then
                            formula.TextType = m_TextType

                            If optHorizontal.Checked Then
                                formula.Reference = m_ActiveCell.Offset(0, valueRow).Address(False, False)
                                m_ActiveCell.Offset(1, valueRow).NumberFormat = "General"

                                m_ActiveCell.Offset(1, valueRow).Formula = formula.BuildFormula()
                                m_ActiveCell.Offset(1, valueRow).Style = ThisWorkbook.CellStyle.SAPText.ToString()
                            Else
                                formula.Reference = m_ActiveCell.Offset(valueRow, 0).Address(False, False)
                                m_ActiveCell.Offset(valueRow, 1).NumberFormat = "General"

                                m_ActiveCell.Offset(valueRow, 1).Formula = formula.BuildFormula()
                                m_ActiveCell.Offset(valueRow, 1).Style = ThisWorkbook.CellStyle.SAPText.ToString()
                            End If

                            'reset reference
                            formula.TextType = TextType.ttNone
                            formula.Reference = String.Empty
                        ElseIf Not m_TextType <> TextType.ttNone AndAlso m_OriginalF4TextType <> TextType.ttNone AndAlso m_IsF4Help Then
                            'F4 Text-Cell cleanup: If the cell is no longer a text-cell then remove the Value from it:
                            If optHorizontal.Checked Then
                                ' Reached in F4 mode when no text type is chosen now but the cell
                                ' originally had one: the old text cell beside the value is
                                ' emptied and reset to Normal style.
                                m_ActiveCell.Offset(1, valueRow).Formula = String.Empty

                                m_ActiveCell.Offset(1, valueRow).Style = ThisWorkbook.CellStyle.Normal.ToString()
                            Else
                                m_ActiveCell.Offset(valueRow, 1).Formula = String.Empty
                                m_ActiveCell.Offset(valueRow, 1).Style = ThisWorkbook.CellStyle.Normal.ToString()
                            End If
                        End If
                    Else
                        ' Without IDs, only the text formula is written, into the value cell
                        ' itself.
                        formula.TextType = m_TextType
                        'only add the formula for Text:
                        If optHorizontal.Checked Then
                            m_ActiveCell.Offset(0, valueRow).NumberFormat = "General"

                            m_ActiveCell.Offset(0, valueRow).Formula = formula.BuildFormula()
                        Else
                            m_ActiveCell.Offset(valueRow, 0).NumberFormat = "General"

                            m_ActiveCell.Offset(valueRow, 0).Formula = formula.BuildFormula()
                        End If

                        ' In F4 mode, a former text cell beside the value is emptied too, since
                        ' the text now lives in the value cell.
                        If m_IsF4Help AndAlso m_OriginalF4TextType <> TextType.ttNone Then
                            'Clean up the TextCell here as well, also valid for the normal Structure write.
                            If optHorizontal.Checked Then
                                m_ActiveCell.Offset(1, valueRow).Formula = String.Empty

                                m_ActiveCell.Offset(1, valueRow).Style = ThisWorkbook.CellStyle.Normal.ToString
                            Else
                                m_ActiveCell.Offset(valueRow, 1).Formula = String.Empty
                                m_ActiveCell.Offset(valueRow, 1).Style = ThisWorkbook.CellStyle.Normal.ToString()
                            End If
                        End If
                    End If
                    ' After the loop, valueRow equals the number of written rows, which the range
                    ' below uses as its length.
                    valueRow += 1
                Next


                ' reset if necessary
                If m_IsF4Help Then
                    ' F4 restores the active cell's original number format; non-F4 re-enables F4
                    ' handling and registers the written block.
                    m_ActiveCell.NumberFormat = stdCellFormat
                Else
                    Globals.ThisWorkbook.IsF4Disabled = False

                    If optHorizontal.Checked Then
                        ' The block spans valueRow cells from the active cell; three values
                        ' written horizontally from B2 give B2:D2, and vertically B2:B4.
                        CSapRange.CreateRange("'" + m_ActiveSheet.Name + "'!" +
                                    m_ActiveSheet.Range(m_ActiveCell.Offset(0, 0), _
                                                        m_ActiveCell.Offset(0, valueRow - 1)).Address(),
                                    m_CharId, _
                                    m_MatrixHeader, _
                                    False, _
                                    False, _
                                    False, _
                                    False, _
                                    False)
                    Else
                        CSapRange.CreateRange("'" + m_ActiveSheet.Name + "'!" +
                                    m_ActiveSheet.Range(m_ActiveCell.Offset(0, 0), _
                                                        m_ActiveCell.Offset(valueRow - 1, 0)).Address(),
                                    m_CharId, _
                                    m_MatrixHeader, _
                                    False, _
                                    False, _
                                    False, _
                                    False, _
                                    False)
                    End If
                End If
            Finally
                ' F4 mode re-protects the sheet released by AutoUnlock; otherwise F4 handling is
                ' re-enabled and Excel unfrozen, including when writing throws.
                If m_IsF4Help Then
                    Globals.ThisWorkbook.AutoLock()
                Else
                    'Only unfreeze here if not encapsulated in F4 processing
                    Globals.ThisWorkbook.IsF4Disabled = False
                    Globals.ThisWorkbook.UnFreezeExcel()

                End If
            End Try

        End If
    End Sub


End Class
