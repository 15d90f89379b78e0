' Builds Excel outline groups and subtotal formulas from hierarchy data kept in cell formulas,
' which CSapCellFormula parses into an object id, a hierarchy id and a level. GroupHierarchy walks
' a single row or column of header cells. It first removes the existing outline, then groups each
' run of deeper-level cells next to its parent, on the side where Excel places summaries.
' InsertFormula reads the levels along a hierarchy column or row and writes relative SUM formulas
' that add each node's direct children, filling them across the data area. Errors inside the main
' work are logged rather than rethrown, and InsertFormula also shows them in a message box.
Option Strict On
Imports SAPConsBase.Logging
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class CHierarchy

    Private Shared ReadOnly m_log As ILog = CLogManager.GetLogger(GetType(CHierarchy))

    ''' <summary>
    ''' Expects a one-row or one-column range of header cells; a range with several rows and several
    ''' columns is left untouched. When aCanGroup is False the method only clears the existing
    ''' outline and unhides the lines.
    ''' </summary>
    Public Shared Sub GroupHierarchy(ByVal aRange As Microsoft.Office.Interop.Excel.Range, ByVal aCanGroup As Boolean)

        ' Deepest level that is grouped; cells with a higher level are skipped. For each level,
        ' l_maxList holds the position where the open group for that level starts: -1 means none,
        ' and 0 means a level that must not be grouped.
        Const C_MaxHierLevel As Integer = 8

        Dim l_maxList() As Integer
        Dim l_hierLevel As CSapCellFormula
        Dim l_cellIndex As Integer
        Dim l_gHierId As Long
        Dim l_i As Integer
        Dim l_rangeLevel As Integer
        Dim l_step As Integer
        Dim l_counter As Integer
        Dim l_up As Boolean
        Dim l_isCol As Boolean

        If aRange Is Nothing Then
            Throw New ArgumentNullException("aRange", "Parameter aRange is nothing.")
        End If

        If aRange.Columns.Count <= 1 OrElse aRange.Rows.Count <= 1 Then
            ' An upper bound of 8 gives nine slots, one for each level from 0 to 8.
            ReDim l_maxList(C_MaxHierLevel)
            l_gHierId = 0

            ' The matching UnFreezeExcel call is in Finally, so it runs on every exit, including
            ' the Exit Try below.
            Globals.ThisWorkbook.FreezeExcel()

            Try
                Dim l_first As Boolean = True
                Dim l_rangeRef As Microsoft.Office.Interop.Excel.Range

                ' Ungrouping
                Try
                    If aRange.Columns.Count > 1 Then
                        l_isCol = True
                        l_rangeRef = aRange.EntireColumn
                        ' l_up is True when summaries sit after their details (on the right or
                        ' below); the cells are then walked backwards, so that a parent is seen
                        ' before its children.
                        l_up = CBool(aRange.Worksheet.Outline.SummaryColumn = Excel.XlSummaryColumn.xlSummaryOnRight)
                    Else
                        l_rangeRef = aRange.EntireRow
                        l_up = CBool(aRange.Worksheet.Outline.SummaryRow = Excel.XlSummaryRow.xlSummaryBelow)
                    End If
                    ' Each Ungroup lowers the outline level by one, so the loop repeats until
                    ' level 1 is reached.
                    Do While CInt(l_rangeRef.OutlineLevel) > 1
                        l_rangeRef.Ungroup()
                    Loop
                    l_rangeRef.Hidden = False
                Catch l_ex As System.Runtime.InteropServices.COMException
                    ' 440 Error in menu: this method cannot be processed or was unsuccessful
                    m_log.Debug("CHierarchy.GroupHierarchy: ", l_ex)
                End Try

                ' Exit Try goes straight to Finally and leaves the lines ungrouped and visible.
                If Not aCanGroup Then
                    Exit Try
                End If

                For l_i = 0 To C_MaxHierLevel
                    l_maxList(l_i) = -1
                Next l_i

                ' When l_up is True the walk runs from the last cell down to 1; otherwise it runs
                ' from 1 up to the count. Here l_rangeLevel serves only as the end bound.
                If l_up Then
                    l_rangeLevel = 1
                    l_cellIndex = aRange.Cells.Count
                    l_step = -1
                Else
                    l_rangeLevel = aRange.Cells.Count
                    l_cellIndex = 1
                    l_step = 1
                End If

                ' l_counter is a 1-based position within aRange; l_counter - l_step is the cell
                ' visited just before, which is the last cell of any group closed at this step.
                For l_counter = l_cellIndex To l_rangeLevel Step l_step
                    If l_isCol Then
                        l_rangeRef = CType(aRange.Cells(1, l_counter), Excel.Range)
                    Else
                        l_rangeRef = CType(aRange.Cells(l_counter, 1), Excel.Range)
                    End If

                    l_hierLevel = CSapCellFormula.ParseFormula(CStr(l_rangeRef.Formula))

                    If l_hierLevel.HierLevel > C_MaxHierLevel Then
                        Continue For
                    End If

                    ' Same hierarchy object as the previous cell, or no id on either side: only
                    ' the groups deeper than this cell's level are closed, because this cell ends
                    ' them. Example walking rows forward with levels 1,2,2,1 at positions 1 to 4:
                    ' at position 4 the level-2 group opened at 2 is closed and covers positions 2
                    ' to 3.
                    If l_hierLevel.ObjectId = l_gHierId OrElse l_hierLevel.ObjectId = 0 OrElse l_gHierId = 0 Then

                        For l_i = C_MaxHierLevel To l_hierLevel.HierLevel + 1 Step -1
                            If l_maxList(l_i) > 0 Then
                                If l_isCol Then
                                    Globals.ThisWorkbook.GetAppRange( _
                                            aRange.Cells(1, l_maxList(l_i)), _
                                            aRange.Cells(1, l_counter - l_step)).EntireColumn.Group()
                                Else
                                    Globals.ThisWorkbook.GetAppRange( _
                                            aRange.Cells(l_maxList(l_i), 1), _
                                            aRange.Cells(l_counter - l_step, 1)).EntireRow.Group()
                                End If
                            End If
                            l_maxList(l_i) = -1
                        Next l_i

                    Else
                        ' First group after Level 0 has to be up!!!
                        For l_i = C_MaxHierLevel To 1 Step -1
                            If l_maxList(l_i) > 0 Then
                                If l_isCol Then
                                    Globals.ThisWorkbook.GetAppRange( _
                                           aRange.Cells(1, l_maxList(l_i)), _
                                           aRange.Cells(1, l_counter - l_step)).EntireColumn.Group()
                                Else
                                    Globals.ThisWorkbook.GetAppRange( _
                                           aRange.Cells(l_maxList(l_i), 1), _
                                           aRange.Cells(l_counter - l_step, 1)).EntireRow.Group()
                                End If
                            End If
                            l_maxList(l_i) = -1
                        Next l_i
                        ' A different hierarchy object starts here. All open groups have just been
                        ' closed, and l_first turns this cell's level into an ungrouped root for
                        ' the new object.
                        l_first = True

                    End If

                    ' The first cell of a hierarchy marks its own level with 0, so that level
                    ' never opens a group; only the deeper levels that follow it are grouped.
                    If l_first Then
                        l_first = False
                        l_maxList(l_hierLevel.HierLevel) = 0
                    End If

                    ' Records where a run at this level begins; later cells at the same level keep
                    ' the earlier start.
                    If l_maxList(l_hierLevel.HierLevel) = -1 Then
                        l_maxList(l_hierLevel.HierLevel) = l_counter
                    End If

                    ' A cell with object id 0 does not change the current hierarchy object.
                    If l_hierLevel.ObjectId <> 0 Then
                        l_gHierId = l_hierLevel.ObjectId
                    End If
                Next l_counter

                ' After the loop, l_counter is one step past the end bound, so l_counter - l_step
                ' is the last cell walked: the count when walking forward, 1 when walking
                ' backward. Every group still open is closed there. This loop stops at index 1, so
                ' level 0 is not closed here.
                For l_i = C_MaxHierLevel To 1 Step -1
                    If l_maxList(l_i) > 0 Then
                        If l_isCol Then
                            Globals.ThisWorkbook.GetAppRange( _
                                    aRange.Cells(1, l_maxList(l_i)), _
                                    aRange.Cells(1, l_counter - l_step)).EntireColumn.Group()
                        Else
                            Globals.ThisWorkbook.GetAppRange( _
                                    aRange.Cells(l_maxList(l_i), 1), _
                                    aRange.Cells(l_counter - l_step, 1)).EntireRow.Group()
                        End If
                    End If
                    l_maxList(l_i) = -1
                Next l_i

            Catch l_ex As Exception
                m_log.Debug("CHierarchy_GroupHierarchy", l_ex)
            Finally
                Globals.ThisWorkbook.UnFreezeExcel()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes SUM formulas into the data area so that each hierarchy node adds up its direct
    ''' children. When aHierRow is 0 the hierarchy runs down the rows and is read from aHierColumn,
    ''' or from a found characteristic column when aHierColumn is also 0. Otherwise the hierarchy
    ''' runs across the columns and is read from aHierRow.
    ''' </summary>
    Public Shared Sub InsertFormula(ByVal aSheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal aMatrixHeader As CMatrixHeader, _
                                    ByVal aHierColumn As Integer, ByVal aHierRow As Integer, _
                                    ByVal aDataRow As Integer, ByVal aDataCol As Integer, _
                                    ByVal aLengthX As Integer, ByVal aLengthY As Integer)

        If Not Globals.ThisWorkbook.IsConnected Then Exit Sub
        Dim l_groups As New List(Of Integer)
        ' Avoid the occurance of null pointer JIRA 20803
        Dim l_formula As New System.Text.StringBuilder

        Try
            ' Any zero coordinate or length makes the method take the output area from the matrix
            ' header; if the area is still incomplete afterwards, nothing is written.
            If aDataRow = 0 OrElse aDataCol = 0 OrElse aLengthX = 0 OrElse aLengthY = 0 Then
                aMatrixHeader.GetOutputArea(aDataRow, aDataCol, aLengthY, aLengthX)
            End If

            If aDataRow = 0 OrElse aDataCol = 0 OrElse aLengthX = 0 OrElse aLengthY = 0 Then
                Exit Sub
            End If

            ' l_groups gets one level per data line. A line gets -1 when its formula is not valid,
            ' or when it is level 0 with no hierarchy id.
            If aHierRow = 0 Then
                l_groups.Capacity = aLengthY

                ' Standard hierarchy
                If aHierColumn = 0 Then
                    ' No column is given, so each characteristic whose value is a referenced
                    ' multi-row range is tried in turn, using that range's sheet column. The first
                    ' column that yields at least one real hierarchy level is kept, and its levels
                    ' stay in l_groups.
                    Dim l_found As Boolean = False
                    Dim l_codeName As String = aSheet.GetCodeName()

                    For Each l_characteristic As CCharacteristic In aMatrixHeader.Characteristics
                        If Globals.ThisWorkbook.IsRangeReferenced(l_characteristic.Value) Then
                            Dim l_range As Microsoft.Office.Interop.Excel.Range = _
                                    Globals.ThisWorkbook.GetAppRange(l_characteristic.Value)
                            If l_range.Rows.Count > 1 Then
                                ' Get the value (0 or 1)
                                aHierColumn = l_range.Column
                                For l_row As Integer = aDataRow To aDataRow + aLengthY - 1
                                    If CSapCellFormula.IsValidFormula(aSheet.GetCellFormula(l_row, aHierColumn)) Then

                                        Dim l_sapCellFormula As CSapCellFormula = _
                                    CSapCellFormula.ParseFormula(aSheet.GetCellFormula(l_row, aHierColumn))
                                        Dim l_hierLevel As Integer = l_sapCellFormula.HierLevel

                                        If l_hierLevel = 0 AndAlso String.IsNullOrEmpty(l_sapCellFormula.HierId) Then
                                            l_hierLevel = -1
                                        Else
                                            l_found = True
                                        End If
                                        l_groups.Add(l_hierLevel)
                                    Else
                                        l_groups.Add(-1)
                                    End If
                                Next
                                If l_found Then
                                    Exit For
                                Else
                                    l_groups.Clear()
                                End If

                            End If
                        End If
                    Next l_characteristic
                    ' When no characteristic gives a hierarchy column, no sums are written.
                    If Not l_found Then Exit Sub
                Else
                    For l_row As Integer = aDataRow To aDataRow + aLengthY - 1
                        If CSapCellFormula.IsValidFormula(aSheet.GetCellFormula(l_row, aHierColumn)) Then

                            Dim l_sapCellFormula As CSapCellFormula = _
                        CSapCellFormula.ParseFormula(aSheet.GetCellFormula(l_row, aHierColumn))
                            Dim l_hierLevel As Integer = l_sapCellFormula.HierLevel

                            If l_hierLevel = 0 AndAlso String.IsNullOrEmpty(l_sapCellFormula.HierId) Then
                                l_hierLevel = -1
                            End If

                            l_groups.Add(l_hierLevel)
                        Else
                            l_groups.Add(-1)
                        End If
                    Next
                End If

                ' For each node, the lines below it are scanned until the next line at the same or
                ' a higher level (a smaller number); lines marked -1 do not end the scan. Only
                ' children exactly one level deeper are summed, as relative R1C1 row offsets.
                ' Example: levels 1,2,3,2,1 starting at the first data row give that row
                ' =SUM(R[1]C,R[3]C); the level-3 line is summed by its own parent.
                For l_row As Integer = aDataRow To aDataRow + l_groups.Count - 1
                    Dim l_level As Integer = l_groups(l_row - aDataRow)
                    If l_level <> -1 Then
                        l_formula.Clear()
                        For l_temp As Integer = l_row - aDataRow + 1 To l_groups.Count - 1
                            If l_groups(l_temp) <= l_level AndAlso l_groups(l_temp) > -1 Then Exit For
                            If l_groups(l_temp) = l_level + 1 Then
                                If l_formula.Length > 0 Then l_formula.Append(",")
                                l_formula.Append("R[")
                                ' Offset from the node's line to the child's line, that is l_temp
                                ' - (l_row - aDataRow).
                                l_formula.Append(l_temp - l_row + aDataRow)
                                l_formula.Append("]C")
                            End If
                        Next l_temp

                        If l_formula.Length > 0 Then
                            l_formula.Insert(0, "=SUM(")
                            l_formula.Append(")")
                            ' The formula goes into the first data column. AutoFill copies it
                            ' across the other aLengthX - 1 columns, and the relative references
                            ' keep pointing at the same rows.
                            aSheet.SetCellFormulaR1C1(CInt(l_row), CInt(aDataCol), l_formula.ToString)
                            If aLengthX > 1 Then
                                aSheet.Range(aSheet.GetCellAddress(CInt(l_row), CInt(aDataCol))).AutoFill( _
                                         aSheet.Range(aSheet.GetCellAddress(CInt(l_row), CInt(aDataCol)) & _
                                                          ":" & aSheet.GetCellAddress(CInt(l_row), CInt((aDataCol + aLengthX - 1)))), _
                                         Excel.XlAutoFillType.xlFillDefault)
                            End If
                        End If
                    End If
                Next l_row

            Else
                ' Column hierarchy: the same level rules, with levels read from aHierRow across
                ' the data columns.
                l_groups.Capacity = aLengthX

                For l_col As Integer = aDataCol To aDataCol + aLengthX - 1
                    If CSapCellFormula.IsValidFormula(aSheet.GetCellFormula(aHierRow, l_col)) Then

                        Dim l_sapCellFormula As CSapCellFormula = _
                    CSapCellFormula.ParseFormula(aSheet.GetCellFormula(aHierRow, l_col))
                        Dim l_hierLevel As Integer = l_sapCellFormula.HierLevel

                        If l_hierLevel = 0 AndAlso String.IsNullOrEmpty(l_sapCellFormula.HierId) Then
                            l_hierLevel = -1
                        End If

                        l_groups.Add(l_hierLevel)
                    Else
                        l_groups.Add(-1)
                    End If
                Next

                ' The same child scan as for rows, but it uses column offsets RC[n] and writes
                ' into the first data row.
                For l_col As Integer = aDataCol To aDataCol + l_groups.Count - 1
                    Dim l_level As Integer = l_groups(l_col - aDataCol)
                    If l_level <> -1 Then
                        For l_temp As Integer = l_col - aDataCol + 1 To l_groups.Count - 1
                            If l_groups(l_temp) <= l_level AndAlso l_groups(l_temp) > -1 Then Exit For
                            If l_groups(l_temp) = l_level + 1 Then
                                If l_formula.Length > 0 Then l_formula.Append(",")
                                l_formula.Append("RC[")
                                l_formula.Append(l_temp - l_col + aDataCol)
                                l_formula.Append("]")
                            End If
                        Next l_temp

                        If l_formula.Length > 0 Then
                            l_formula.Insert(0, "=SUM(")
                            l_formula.Append(")")
                            aSheet.SetCellFormulaR1C1(CInt(aDataRow), CInt(l_col), l_formula.ToString)
                            ' Clearing after each write stops the next node's formula from being
                            ' appended to this one; when nothing was written, the builder is
                            ' already empty.
                            l_formula.Length = 0
                        End If

                        ' The fill down over aLengthY rows depends on whether the cell now holds a
                        ' formula containing SUM, so a SUM already present in that cell is filled
                        ' down as well.
                        If aLengthY > 1 AndAlso aSheet.GetCellFormula(aDataRow, l_col).IndexOf("SUM", StringComparison.InvariantCulture) <> -1 Then
                            aSheet.Range(aSheet.GetCellAddress(CInt(aDataRow), CInt(l_col))).AutoFill( _
                                     aSheet.Range(aSheet.GetCellAddress(CInt(aDataRow), CInt(l_col)) & _
                                                      ":" & aSheet.GetCellAddress(CInt(aDataRow + aLengthY - 1), CInt(l_col))), _
                                     Excel.XlAutoFillType.xlFillDefault)
                        End If
                    End If
                Next l_col
            End If

        Catch l_ex As Exception
            ' The error is logged and shown to the user; the method does not rethrow it.
            m_log.Error("Exception in method InsertFormula.", l_ex)
            System.Windows.Forms.MessageBox.Show("Could not calculate sums for nodes due to an unexpected error:" & Environment.NewLine & l_ex.Message, Declaration.R3Text("SAX"), System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub
End Class
