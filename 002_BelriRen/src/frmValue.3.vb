' Writes the values picked in this form into the active worksheet as cell formulas built by
' CSapCellFormula. SetValues handles two cases. In F4 mode it rewrites only the active cell.
' Otherwise it lays the selected grid rows out from the active cell: one cell per value when
' aggregated, or one cell per set member fetched from SAPConnection.SetValues. HierarchyValues
' writes every node of each selected hierarchy, then groups and collapses them with the sheet
' outline. Both sort the selected rows with CompareDataGridRow, write along columns (text cells in
' the row below) or down rows (text cells to the right), and freeze Excel around bulk writes,
' releasing it in Finally blocks.
Imports System.ComponentModel
Imports Excel = Microsoft.Office.Interop.Excel

Partial Friend Class frmValue
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its Current item is read by SetValues as the highlighted value; if that is not a CValue,
    ''' SetValues returns without writing anything.
    ''' </summary>
    Private WithEvents ValueDataBindingSource As System.Windows.Forms.BindingSource

    ''' <summary>
    ''' aCompoundList is only passed on to SAPConnection.SetValues in the non-aggregated path; the
    ''' F4 and aggregated paths use the compound strings built from the form's own state.
    ''' </summary>
    Private Sub SetValues(ByVal aCompoundList As IList(Of SAPConsBase.CCharIdValueId))
        Dim _valuelist As String
        Dim _desclist As String
        Dim _valueidlist As String
        Dim _lazy As SAPConsBase.LazyCompoundType
        Dim _struc As CStructure
        Dim _formula As New CSapCellFormula
        ' TryCast yields Nothing when there is no current item or it has another type, which ends
        ' the method at the next line.
        Dim _selectedvalue As SAPConsBase.CValue = TryCast(ValueDataBindingSource.Current, SAPConsBase.CValue)

        If _selectedvalue Is Nothing Then Exit Sub

        ' _valuelist receives the compound characteristic ids and _desclist the compound values;
        ' _valueidlist, the True variant, is later handed to each new structure.
        _valuelist = GetCompoundCharId()
        _desclist = GetCompoundValues(False)
        _valueidlist = GetCompoundValues(True)

        If m_CharValues Is Nothing OrElse m_CharValues.Count = 0 Then Exit Sub

        ' CheckState converts to 0 (Unchecked), 1 (Checked) or 2 (Indeterminate), and that digit
        ' string is parsed as a LazyCompoundType, so an indeterminate box gives the enum value 2
        ' before any flag below is added.
        _lazy = DirectCast([Enum].Parse(GetType(SAPConsBase.LazyCompoundType), CInt(chkLazy.CheckState).ToString(System.Globalization.CultureInfo.InvariantCulture)), SAPConsBase.LazyCompoundType)
        ' A Tag of exactly "hide" (case-sensitive) adds Hide and takes precedence; otherwise an
        ' enabled box adds Hierarchy, and a disabled one adds nothing.
        If String.Compare(CStr(chkLazy.Tag), "hide", StringComparison.InvariantCulture) = 0 Then
            _lazy = _lazy Or SAPConsBase.LazyCompoundType.Hide
        ElseIf chkLazy.Enabled Then
            _lazy = _lazy Or SAPConsBase.LazyCompoundType.Hierarchy
        End If

        ' F4 mode: one set formula for the highlighted value goes into the active cell. Its
        ' neighbouring text cell is written or cleared to match the current options.
        If m_IsF4Help Then
            ' AutoLock in the Finally block runs even if a cell write throws, so the two calls
            ' always pair up.
            Globals.ThisWorkbook.AutoUnlock()
            Try
                ' The format is switched to General so the formula string is entered as a formula
                ' rather than stored as text, then restored so the user's number format survives.
                Dim _prevformat As String = CStr(m_ActiveCell.NumberFormat)
                _formula.CharId = m_CharId
                _formula.ValueId = _selectedvalue.ValueId
                _formula.IsSet = True
                _formula.CompoundChar = _desclist
                _formula.CompCharId = _valuelist

                _formula.LazyCompound = _lazy

                ' With IDs hidden the main cell itself shows the text; with IDs shown it keeps the
                ' ID and a second cell carries the text.
                If Not chkShowID.Checked Then
                    _formula.TextType = m_TextType
                End If
                m_ActiveCell.NumberFormat = "General"
                m_ActiveCell.Formula = _formula.BuildFormula()
                m_ActiveCell.NumberFormat = _prevformat

                ' The text cell's formula has an empty ValueId and a relative A1 Reference such as
                ' "C5" back to the ID cell. It is placed below the ID cell for horizontal layout
                ' and to its right for vertical.
                If chkShowID.Checked AndAlso m_TextType <> SAPConsBase.TextType.None Then
                    _formula.ValueId = String.Empty
                    _formula.Reference = m_ActiveCell.Address(False, False, Excel.XlReferenceStyle.xlA1)
                    _formula.TextType = m_TextType
                    If optHorizontal.Checked Then
                        m_ActiveCell.Offset(1, 0).NumberFormat = "General"
                        m_ActiveCell.Offset(1, 0).Formula = _formula.BuildFormula()
                    Else
                        m_ActiveCell.Offset(0, 1).NumberFormat = "General"
                        m_ActiveCell.Offset(0, 1).Formula = _formula.BuildFormula()
                    End If
                ElseIf Not chkShowID.Checked AndAlso m_OriginalF4TextType <> SAPConsBase.TextType.None OrElse _
                        m_TextType = SAPConsBase.TextType.None AndAlso m_OriginalF4TextType <> SAPConsBase.TextType.None AndAlso m_IsF4Help Then
                    ' Reached when a text cell existed as the F4 help opened (m_OriginalF4TextType
                    ' not None) but no text is shown now. AndAlso binds tighter than OrElse, so
                    ' either half is enough. The stale neighbour is emptied and reset to the
                    ' Normal style.
                    If optHorizontal.Checked Then
                        m_ActiveCell.Offset(1, 0).Formula = String.Empty
                        m_ActiveCell.Offset(1, 0).Style = ThisWorkbook.CellStyle.Normal.ToString
                    Else
                        m_ActiveCell.Offset(0, 1).Formula = String.Empty
                        m_ActiveCell.Offset(0, 1).Style = ThisWorkbook.CellStyle.Normal.ToString
                    End If
                End If
            Finally
                Globals.ThisWorkbook.AutoLock()
            End Try

        Else
            ' _col counts written cells in aggregated mode, _row counts them in expanded mode, and
            ' _cnt counts members within one set.
            Dim _col, _row, _cnt As Integer

            ' Both the freeze and IsF4Disabled are undone in the Finally block, whether or not the
            ' writes succeed.
            Globals.ThisWorkbook.FreezeExcel(True)
            Globals.ThisWorkbook.IsF4Disabled = True
            Try
                _col = 0
                _row = 0

                ' SelectedRows is not guaranteed to be in display order, so the rows are copied
                ' and sorted by CompareDataGridRow. This fixes the output order.
                Dim _selectedvaluerows(Me.gridData.SelectedRows.Count - 1) As DataGridViewRow
                Me.gridData.SelectedRows.CopyTo(_selectedvaluerows, 0)
                Array.Sort(_selectedvaluerows, AddressOf CompareDataGridRow)

                ' One formula object serves every cell, so fields set for a text cell are cleared
                ' again before the next ID cell is built.
                _formula = New CSapCellFormula

                _formula.CharId = m_CharId
                _formula.CompoundChar = _desclist
                _formula.CompCharId = _valuelist

                _formula.LazyCompound = _lazy

                For Each _row2 In _selectedvaluerows
                    Dim _item As SAPConsBase.CValue
                    ' The grid row index is used directly as an index into m_ValueDataCollection,
                    ' so the grid must list that collection in the same order.
                    _item = m_ValueDataCollection(_row2.Index)
                    _formula.ValueId = _item.ValueId
                    ' Aggregated: each selected value becomes a single set cell at offset _col.
                    ' Otherwise each selected value is expanded into its member values.
                    If chkAgg.Checked Then
                        _formula.IsSet = True
                        If chkShowID.Checked Then
                            If optHorizontal.Checked Then
                                m_ActiveCell.Offset(0, _col).NumberFormat = "General"
                                m_ActiveCell.Offset(0, _col).Formula = _formula.BuildFormula()
                            Else
                                m_ActiveCell.Offset(_col, 0).NumberFormat = "General"
                                m_ActiveCell.Offset(_col, 0).Formula = _formula.BuildFormula()
                            End If
                            ' A text cell is added next to the ID cell, with TextType and
                            ' Reference cleared afterwards so the next ID formula is built without
                            ' them.
                            If m_TextType <> SAPConsBase.TextType.None Then
                                _formula.ValueId = String.Empty
                                _formula.TextType = m_TextType
                                If optHorizontal.Checked Then
                                    _formula.Reference = m_ActiveCell.Offset(0, _col).Address(False, False, Excel.XlReferenceStyle.xlA1)
                                    m_ActiveCell.Offset(1, _col).NumberFormat = "General"
                                    m_ActiveCell.Offset(1, _col).Formula = _formula.BuildFormula()
                                    m_ActiveCell.Offset(1, _col).Style = ThisWorkbook.CellStyle.SAPText.ToString
                                Else
                                    _formula.Reference = m_ActiveCell.Offset(_col, 0).Address(False, False, Excel.XlReferenceStyle.xlA1)
                                    m_ActiveCell.Offset(_col, 1).NumberFormat = "General"
                                    m_ActiveCell.Offset(_col, 1).Formula = _formula.BuildFormula()
                                    m_ActiveCell.Offset(_col, 1).Style = ThisWorkbook.CellStyle.SAPText.ToString
                                End If
                                _formula.TextType = SAPConsBase.TextType.None
                                _formula.Reference = String.Empty
                            End If
                        Else
                            ' TextType stays set for every later cell, which is harmless since
                            ' chkShowID cannot change inside this loop.
                            _formula.TextType = m_TextType
                            If optHorizontal.Checked Then
                                m_ActiveCell.Offset(0, _col).NumberFormat = "General"
                                m_ActiveCell.Offset(0, _col).Formula = _formula.BuildFormula()
                            Else
                                m_ActiveCell.Offset(_col, 0).NumberFormat = "General"
                                m_ActiveCell.Offset(_col, 0).Formula = _formula.BuildFormula()
                            End If
                        End If

                        _col += 1

                    Else
                        ' The dependant characteristics fix the order of the compound strings. For
                        ' each one, the first matching entry in m_CompoundList contributes its
                        ' value and id, joined with "@". For example, chars [A, B] with A=10 and
                        ' B=20 give values "10@20" and ids "A@B"; a char with no entry is skipped.
                        Dim _chars = Globals.ThisWorkbook.SAPConnection.DependantChar(m_MatrixHeader.AspectId, m_CharId, SAPConsBase.UsageType.None)

                        Dim _valuelist2 As New Text.StringBuilder
                        Dim _desclist2 As New Text.StringBuilder

                        For _col = 0 To _chars.Count - 1
                            For Each _comp In m_CompoundList
                                If _comp.CharId = _chars(_col) Then
                                    If _valuelist2.Length <> 0 Then _valuelist2.Append("@")
                                    _valuelist2.Append(_comp.Value)
                                    If _desclist2.Length <> 0 Then _desclist2.Append("@")
                                    _desclist2.Append(_comp.CharId)
                                    Exit For
                                End If
                            Next
                        Next

                        ' Values go to _desclist and ids to _valuelist, the same roles
                        ' GetCompoundValues(False) and GetCompoundCharId gave them above. The
                        ' earlier strings are overwritten for this and later rows.
                        _desclist = _valuelist2.ToString
                        _valuelist = _desclist2.ToString

                        ' A new structure is created per selected value, and its ObjectID is
                        ' stamped into every member formula written below.
                        _struc = Globals.ThisWorkbook.Structures.GetNewStructure(m_MatrixHeader.SheetCodeName)
                        _struc.AssignToMatrix(m_MatrixHeader.MatrixName)
                        _struc.AddValue(m_CharId, SAPConsBase.ObjectType.CharacteristicsValues, _valueidlist, _item.ValueId, String.Empty)

                        Dim _listvalues As IEnumerable(Of SAPConsBase.CValue)
                        _listvalues = Globals.ThisWorkbook.SAPConnection.SetValues(m_MatrixHeader.AspectId, m_CharId, _item.ValueId, aCompoundList, m_TextType)

                        _cnt = 0
                        _formula.ObjectId = _struc.ObjectID
                        _formula.CompoundChar = _desclist
                        _formula.CompCharId = _valuelist
                        For Each _line In _listvalues
                            ' Each member's description is cached under the characteristic, value
                            ' id and compound values before its cell is written.
                            Globals.ThisWorkbook.LocalCache.AddText(m_CharId, _line.ValueId, _desclist, _line.Description, m_TextType)
                            _formula.ValueId = _line.ValueId
                            If chkShowID.Checked Then
                                If optHorizontal.Checked Then
                                    ' _row is the offset where this set starts and _cnt the member
                                    ' within it, so consecutive sets follow one another without
                                    ' gaps.
                                    m_ActiveCell.Offset(0, _row + _cnt).NumberFormat = "General"
                                    m_ActiveCell.Offset(0, _row + _cnt).Value2 = _formula.BuildFormula()
                                Else
                                    m_ActiveCell.Offset(_row + _cnt, 0).NumberFormat = "General"
                                    m_ActiveCell.Offset(_row + _cnt, 0).Value2 = _formula.BuildFormula()
                                End If
                                If m_TextType <> SAPConsBase.TextType.None Then
                                    _formula.TextType = m_TextType
                                    If optHorizontal.Checked Then
                                        _formula.Reference = m_ActiveCell.Offset(0, _row + _cnt).Address(False, False, Excel.XlReferenceStyle.xlA1)
                                        m_ActiveCell.Offset(1, _row + _cnt).NumberFormat = "General"
                                        m_ActiveCell.Offset(1, _row + _cnt).Formula = _formula.BuildFormula()
                                        m_ActiveCell.Offset(1, _row + _cnt).Style = ThisWorkbook.CellStyle.SAPText.ToString
                                    Else
                                        _formula.Reference = m_ActiveCell.Offset(_row + _cnt, 0).Address(False, False, Excel.XlReferenceStyle.xlA1)
                                        m_ActiveCell.Offset(_row + _cnt, 1).NumberFormat = "General"
                                        m_ActiveCell.Offset(_row + _cnt, 1).Formula = _formula.BuildFormula()
                                        m_ActiveCell.Offset(_row + _cnt, 1).Style = ThisWorkbook.CellStyle.SAPText.ToString
                                    End If
                                    _formula.TextType = SAPConsBase.TextType.None
                                    _formula.Reference = String.Empty
                                End If
                            Else
                                _formula.TextType = m_TextType
                                If optHorizontal.Checked Then
                                    m_ActiveCell.Offset(0, _row + _cnt).NumberFormat = "General"
                                    m_ActiveCell.Offset(0, _row + _cnt).Formula = _formula.BuildFormula()
                                Else
                                    m_ActiveCell.Offset(_row + _cnt, 0).NumberFormat = "General"
                                    m_ActiveCell.Offset(_row + _cnt, 0).Formula = _formula.BuildFormula()
                                End If
                            End If
                            _cnt += 1
                        Next
                        ' Example: a first set with 3 members fills offsets 0 to 2, leaving _row =
                        ' 3; a second set with 2 members fills 3 to 4, leaving _row = 5.
                        _row += _cnt
                    End If

                Next

                ' Cleared before CreateRange runs; the Finally block clears it again on the error
                ' path.
                Globals.ThisWorkbook.IsF4Disabled = False

                ' The SAP range spans offset 0 to count minus 1 along the layout direction: _col
                ' cells when aggregated, _row cells otherwise. For example, _row = 5 written
                ' vertically from A1 gives 'Sheet1'!$A$1:$A$5. The sheet name is quoted so names
                ' with spaces still parse, and only the ID cells are covered.
                If chkAgg.Checked Then
                    If optHorizontal.Checked Then
                        Call CSapRange.CreateRange("'" & m_ActiveSheet.Name & "'!" & _
                                m_ActiveSheet.Range(m_ActiveCell.Offset(0, 0), m_ActiveCell.Offset(0, _col - 1)).Address(, , Excel.XlReferenceStyle.xlA1), _
                                m_CharId, m_MatrixHeader, False, False, False, False, False)
                    Else
                        Call CSapRange.CreateRange("'" & m_ActiveSheet.Name & "'!" & _
                                m_ActiveSheet.Range(m_ActiveCell.Offset(0, 0), m_ActiveCell.Offset(_col - 1, 0)).Address(, , Excel.XlReferenceStyle.xlA1), _
                                m_CharId, m_MatrixHeader, False, False, False, False, False)
                    End If
                Else
                    If optHorizontal.Checked Then
                        Call CSapRange.CreateRange("'" & m_ActiveSheet.Name & "'!" & _
                                m_ActiveSheet.Range(m_ActiveCell.Offset(0, 0), m_ActiveCell.Offset(0, _row - 1)).Address(, , Excel.XlReferenceStyle.xlA1), _
                                m_CharId, m_MatrixHeader, False, False, False, False, False)
                    Else
                        Call CSapRange.CreateRange("'" & m_ActiveSheet.Name & "'!" & _
                                m_ActiveSheet.Range(m_ActiveCell.Offset(0, 0), m_ActiveCell.Offset(_row - 1, 0)).Address(, , Excel.XlReferenceStyle.xlA1), _
                                m_CharId, m_MatrixHeader, False, False, False, False, False)
                    End If
                End If

                ' In vertical layout the ID column, and the text column to its right when text is
                ' shown, are resized to their new contents.
                If optVertical.Checked Then
                    m_ActiveCell.Columns.EntireColumn.AutoFit()
                    If m_TextType <> SAPConsBase.TextType.None Then
                        m_ActiveCell.Offset(0, 1).Columns.EntireColumn.AutoFit()
                    End If
                End If

                ' These ribbon buttons are only enabled after a complete insertion; an exception
                ' skips them.
                Globals.Ribbons.SAPRibbon.btnImportDataStructure.Enabled = True

                Globals.Ribbons.SAPRibbon.btnStructures.Enabled = True

            Catch ex As ApplicationException
                ' Only ApplicationException is reported to the user; any other exception
                ' propagates after Finally has unfrozen Excel.
                m_Log.[Error]("Exception when reading set values: ", ex)
                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Globals.ThisWorkbook.IsF4Disabled = False
                Globals.ThisWorkbook.UnFreezeExcel()
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Writes the nodes of every selected hierarchy in one run. The output offset _row keeps
    ''' counting across hierarchies, so each one's nodes follow the previous one's.
    ''' </summary>
    Private Sub HierarchyValues(ByVal aCompoundList As IEnumerable(Of SAPConsBase.CCharIdValueId))
        Dim _formula As New CSapCellFormula
        Dim _row As Integer

        Dim _lazy As SAPConsBase.LazyCompoundType

        ' The base flags come from the Tag text itself, parsed as a LazyCompoundType name or
        ' number, so the Tag must hold a valid value before Excel is frozen. A checked box adds
        ' NodeLazy.
        _lazy = DirectCast([Enum].Parse(GetType(SAPConsBase.LazyCompoundType), CStr(chkLazy.Tag)), SAPConsBase.LazyCompoundType)
        If chkLazy.Checked Then
            _lazy = _lazy Or SAPConsBase.LazyCompoundType.NodeLazy
        End If


        Dim _valuelist As String = GetCompoundCharId()
        Dim _desclist As String = GetCompoundValues(False)
        ' This value-id variant of the compound values is only passed to each new structure.
        Dim _valuelist2 As String = GetCompoundValues(True)

        Globals.ThisWorkbook.FreezeExcel(True)

        Try
            Dim _level As Integer = 0

            Dim _selectedvaluerows(Me.gridData.SelectedRows.Count - 1) As DataGridViewRow
            Me.gridData.SelectedRows.CopyTo(_selectedvaluerows, 0)
            Array.Sort(_selectedvaluerows, AddressOf CompareDataGridRow)


            For Each _row2 In _selectedvaluerows
                Dim _item As SAPConsBase.CValue
                Dim _hierlevel As Integer
                Dim _hasChildren As Boolean

                _item = m_ValueDataCollection(_row2.Index)

                ' One structure per selected hierarchy; HasColor records whether level colouring
                ' was requested, and its ObjectID goes into every node formula.
                Dim _struc = Globals.ThisWorkbook.Structures.GetNewStructure(m_MatrixHeader.SheetCodeName)
                _struc.AssignToMatrix(m_MatrixHeader.MatrixName)
                _struc.AddValue(m_CharId, SAPConsBase.ObjectType.Hierarchies, _valuelist2, _item.ValueId, String.Empty)
                _struc.HasColor = chkColor.Checked

                Dim _hierdata As IEnumerable(Of SAPConsBase.CHryValue)


                _hierdata = Globals.ThisWorkbook.SAPConnection.HierarchyValues(m_MatrixHeader.AspectId, m_CharId, _item.ValueId, aCompoundList, m_TextType, False)


                _formula.CompCharId = _valuelist
                _formula.CompoundChar = _desclist
                ' Reversing the node list puts each parent after its descendants; the outline
                ' summary position is switched to match further down.
                If chkInvert.Checked Then
                    _hierdata = _hierdata.Reverse
                End If

                For Each _line In _hierdata

                    ' A node belonging to another characteristic has its text cached under
                    ' NodeCharId, and the others under m_CharId.
                    If String.IsNullOrEmpty(_line.NodeCharId) Then
                        Globals.ThisWorkbook.LocalCache.AddText(m_CharId, _line.Value, _formula.CompoundChar, _line.ValueDesc, m_TextType)
                    Else
                        Globals.ThisWorkbook.LocalCache.AddText(_line.NodeCharId, _line.Value, _formula.CompoundChar, _line.ValueDesc, m_TextType)
                    End If

                    _hierlevel = _line.HierLevel
                    ' _level keeps the deepest level seen over all hierarchies processed so far,
                    ' not per hierarchy.
                    If _hierlevel > _level Then
                        _level = _hierlevel
                    End If
                    _hasChildren = Not _line.IsLeaf

                    If optHorizontal.Checked Then
                        m_ActiveCell.Offset(0, _row).NumberFormat = "General"
                    Else
                        m_ActiveCell.Offset(_row, 0).NumberFormat = "General"
                    End If

                    ' Level colours are 1-based, so a node at HierLevel 0 uses
                    ' GetColorForLevel(1). Transparent means no colour; otherwise the whole sheet
                    ' column (horizontal) or row (vertical) is filled.
                    If chkColor.Checked AndAlso Not m_ColorSection.HierNodeColors.GetColorForLevel(_hierlevel + 1) = Color.Transparent Then
                        If optHorizontal.Checked Then
                            CType(m_ActiveSheet.Columns(m_ActiveCell.Offset(0, _row).Column), Excel.Range).Interior.Color = m_ColorSection.HierNodeColors.GetColorForLevel(_hierlevel + 1)
                        Else
                            CType(m_ActiveSheet.Rows(m_ActiveCell.Offset(_row, 0).Row), Excel.Range).Interior.Color = m_ColorSection.HierNodeColors.GetColorForLevel(_hierlevel + 1)
                        End If
                    End If

                    _formula.CharId = m_CharId
                    _formula.ValueId = _line.Value

                    _formula.HierLevel = _hierlevel
                    _formula.HierId = _item.ValueId
                    _formula.ParentCharId = _line.ParentCharId

                    ' Indent is set again for every node because the text-cell path below resets
                    ' it to 0.
                    If chkFormat.Checked Then
                        _formula.Indent = _hierlevel
                    Else
                        _formula.Indent = 0
                    End If
                    _formula.IsNode = _hasChildren
                    _formula.NodeCharId = _line.NodeCharId
                    _formula.LazyCompound = _lazy
                    _formula.ObjectId = _struc.ObjectID
                    ' With IDs shown, the node cell gets a formula with no text type, and a
                    ' separate text cell refers back to it.
                    If chkShowID.Checked Then
                        _formula.TextType = SAPConsBase.TextType.None
                        If optHorizontal.Checked Then
                            m_ActiveCell.Offset(0, _row).Formula = _formula.BuildFormula()
                            If chkFormat.Checked Then
                                m_ActiveCell.Offset(0, _row).VerticalAlignment = Excel.XlVAlign.xlVAlignTop
                            End If
                        Else
                            m_ActiveCell.Offset(_row, 0).Formula = _formula.BuildFormula()
                            If chkFormat.Checked Then
                                m_ActiveCell.Offset(_row, 0).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            End If
                        End If
                        If m_TextType <> SAPConsBase.TextType.None Then
                            _formula.ValueId = String.Empty
                            ' The text cell is never indented and takes its value through the
                            ' Reference to the node cell.
                            _formula.Indent = 0
                            _formula.TextType = m_TextType
                            If optHorizontal.Checked Then
                                _formula.Reference = m_ActiveCell.Offset(0, _row).Address(False, False, Excel.XlReferenceStyle.xlA1)
                                m_ActiveCell.Offset(1, _row).NumberFormat = "General"
                                m_ActiveCell.Offset(1, _row).Formula = _formula.BuildFormula()
                                If chkFormat.Checked Then
                                    m_ActiveCell.Offset(1, _row).VerticalAlignment = Excel.XlVAlign.xlVAlignTop
                                End If
                            Else
                                _formula.Reference = m_ActiveCell.Offset(_row, 0).Address(False, False, Excel.XlReferenceStyle.xlA1)
                                m_ActiveCell.Offset(_row, 1).NumberFormat = "General"
                                m_ActiveCell.Offset(_row, 1).Formula = _formula.BuildFormula()
                            End If
                            ' Only Reference needs clearing here; TextType is set again for each
                            ' node on either path.
                            _formula.Reference = String.Empty
                        End If
                    Else
                        _formula.TextType = m_TextType
                        If optHorizontal.Checked Then
                            m_ActiveCell.Offset(0, _row).NumberFormat = "General"
                            m_ActiveCell.Offset(0, _row).Formula = _formula.BuildFormula()
                            If chkFormat.Checked Then
                                m_ActiveCell.Offset(0, _row).VerticalAlignment = Excel.XlVAlign.xlVAlignTop
                            End If
                        Else
                            m_ActiveCell.Offset(_row, 0).NumberFormat = "General"
                            m_ActiveCell.Offset(_row, 0).Formula = _formula.BuildFormula()
                        End If
                    End If
                    ' _row counts every node written, so after the loops it equals the total
                    ' number of cells in the block.
                    _row += 1
                Next

                ' numLevel is only ever lowered, never raised, so the level shown below never
                ' exceeds the deepest node level found.
                If numLevel.Value > _level Then
                    numLevel.Value = _level
                End If

            Next

            If optVertical.Checked Then
                m_ActiveCell.Columns.EntireColumn.AutoFit()
                If m_TextType <> SAPConsBase.TextType.None Then
                    m_ActiveCell.Offset(0, 1).Columns.EntireColumn.AutoFit()
                End If
            End If

            ' The range covers every node cell. When inverted, parents follow their children, so
            ' the outline summary goes to the right or below; otherwise it goes left or above,
            ' before GroupHierarchy groups the block.
            If optHorizontal.Checked Then
                Call CSapRange.CreateRange("'" & m_ActiveSheet.Name & "'!" & _
                        m_ActiveSheet.Range(m_ActiveCell, m_ActiveCell.Offset(0, _row - 1)).Address(, , Excel.XlReferenceStyle.xlA1), _
                        m_CharId, m_MatrixHeader, False, False, False, False, False)
                If chkInvert.Checked Then
                    m_ActiveSheet.Outline.SummaryColumn = Excel.XlSummaryColumn.xlSummaryOnRight
                Else
                    m_ActiveSheet.Outline.SummaryColumn = Excel.XlSummaryColumn.xlSummaryOnLeft
                End If
                Call CHierarchy.GroupHierarchy(m_ActiveSheet.Range(m_ActiveCell, m_ActiveCell.Offset(0, _row - 1)), True)
            Else
                Call CSapRange.CreateRange("'" & m_ActiveSheet.Name & "'!" & _
                        m_ActiveSheet.Range(m_ActiveCell, m_ActiveCell.Offset(_row - 1, 0)).Address(, , Excel.XlReferenceStyle.xlA1), _
                        m_CharId, m_MatrixHeader, False, False, False, False, False)
                If chkInvert.Checked Then
                    m_ActiveSheet.Outline.SummaryRow = Excel.XlSummaryRow.xlSummaryBelow
                Else
                    m_ActiveSheet.Outline.SummaryRow = Excel.XlSummaryRow.xlSummaryAbove
                End If
                Call CHierarchy.GroupHierarchy(m_ActiveSheet.Range(m_ActiveCell, m_ActiveCell.Offset(_row - 1, 0)), True)
            End If

            ' Collapses the outline to the level chosen in numLevel, after it was capped above.
            m_ActiveSheet.Outline.ShowLevels(Convert.ToInt32(numLevel.Value))


            ' The ribbon buttons are enabled only when every hierarchy was written without an
            ' exception.
            Globals.Ribbons.SAPRibbon.btnImportDataStructure.Enabled = True

            Globals.Ribbons.SAPRibbon.btnStructures.Enabled = True

        Catch ex As ApplicationException
            ' Only ApplicationException is caught here; other exceptions propagate once Finally
            ' has unfrozen Excel.
            m_Log.Error("Exception when reading hierarchies: ", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Globals.ThisWorkbook.UnFreezeExcel()
        End Try
    End Sub

End Class
