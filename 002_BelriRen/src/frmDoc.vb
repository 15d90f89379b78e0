' Shows documentation about one matrix header: user, system, last refresh, scaling factor, version
' numbers, and characteristics that hold a fixed value. Initialize must be called after
' construction and before any button is used, because it stores the header that every handler
' reads. One button selects the characteristic ranges on the matrix sheet, another marks SAPLocked
' output cells while caching their old color indices, and Print writes a documentation block at
' the active cell. On closing, the cached colors go back onto the locked cells in the same cell
' order, and focus returns to the window handle saved in the constructor.
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports Excel = Microsoft.Office.Interop.Excel
Imports BelriRen.Main

Partial Friend Class frmDoc
	''' <summary>
	''' Interior color indices of SAPLocked output cells, stored in enumeration order by
	''' cmdLocked_Click and read back in that same order by frmDoc_FormClosing.
	''' </summary>
	Private ReadOnly m_ColorIndex As New List(Of Integer)
	''' <summary>
	''' Handle returned by FocusChild in the constructor and passed to FocusParent when the form
	''' closes.
	''' </summary>
	Private ReadOnly m_OriginalParenthWnd As Integer
	Private m_MatrixHeader As CMatrixHeader
	''' <summary>
	''' Top-left cell of the block written by cmdPrint_Click; set in Initialize and read again on
	''' every print.
	''' </summary>
	Private m_ActiveCell As Excel.Range
	Private Shared ReadOnly m_log As Logging.ILog = Logging.CLogManager.GetLogger(GetType(frmDoc))

    Public Sub New()
        InitializeComponent()
        SetFontSettings(Me)
        m_OriginalParenthWnd = FocusChild(Handle)

        'Set form icon
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("info"))
        ' cmdPrint_Click reuses the same R3Text keys (USN, DBN, LRO, TV1, TV3, TV4, VIT, QRY, SCL,
        ' UUC) as row labels, so the sheet labels match the form captions.
        Me.Text = R3Text("TED")
        Me.AccessibleName = Me.Text
        Me.cmdClose.Text = R3Text("CLS")
        Me.cmdPrint.Text = R3Text("PRN")
        Me.tabDoc.TabPages(0).Text = R3Text("ATM")
        Me.tabDoc.TabPages(1).Text = R3Text("VRS")
        Me.lvCharID.Columns(0).Text = R3Text("CHR")
        Me.lvCharID.Columns(1).Text = R3Text("VID")
        Me.lblCharNoRef.Text = R3Text("GPS")
        Me.lblUser.Text = R3Text("USN")
        Me.lblSystem.Text = R3Text("DBN")
        Me.lblLastRefresh.Text = R3Text("LRO")
        Me.lblTemplateVersion.Text = R3Text("TV1")
        Me.lblDLLVersion.Text = R3Text("TV3")
        Me.lblDBVersion.Text = R3Text("TV4")
        Me.lblScalingFactor.Text = R3Text("SCL")
        Me.lblQueryDate.Text = R3Text("QRY")
        Me.lblInterfaceVersion.Text = R3Text("VIT")
        Me.cmdMatrixDefinition.Text = R3Text("DVC")
        Me.cmdLocked.Text = R3Text("UUC")
    End Sub

    ''' <summary>
    ''' A Nothing header raises ArgumentNullException. On any failure the form is closed and the
    ''' exception is rethrown to the caller.
    ''' </summary>
    Friend Sub Initialize(ByVal aMatrixHeader As CMatrixHeader)
		Dim mDoc As CDocuInstance
		Dim mItemLst As ListViewItem

		Try
			If (aMatrixHeader Is Nothing) Then
				Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing")
			End If
			m_MatrixHeader = aMatrixHeader
			Me.txtUser.Text = m_MatrixHeader.UserName
			Me.txtSystem.Text = m_MatrixHeader.SystemName
			Me.txtLastRefresh.Text = m_MatrixHeader.TimeLastUpdate.ToString
			Me.txtScalingFactor.Text = m_MatrixHeader.ScalingFactor.ToString
			Me.txtTemplateVersion.Text = Globals.ThisWorkbook.TemplateVersion.ToString
			Me.txtInterfaceVersion.Text = GetInterfaceVersion()
			For Each lMatrixCharacteristic As CCharacteristic In m_MatrixHeader.Characteristics
				' Only characteristics with a literal value are listed. Empty values and values
				' naming a workbook range are skipped, and cmdMatrixDefinition handles the
				' range-referenced ones instead.
				If Not String.IsNullOrEmpty(lMatrixCharacteristic.Value) AndAlso Not Globals.ThisWorkbook.IsRangeReferenced(lMatrixCharacteristic.Value) Then
					mItemLst = Me.lvCharID.Items.Add(Globals.ThisWorkbook.LocalCache.GetText(String.Empty, lMatrixCharacteristic.CharId, TextType.Characteristic, String.Empty))
					' Column 0 holds the cached characteristic text and column 1 holds the raw
					' value.
					mItemLst.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, lMatrixCharacteristic.Value))
				End If
			Next
			m_ActiveCell = Globals.ThisWorkbook.ActiveCell
			' If Documentation returns Nothing, the DLL, DB and query date boxes stay empty, and
			' Print then writes empty values for them.
			mDoc = Globals.ThisWorkbook.SAPConnection.Documentation()
			If Not mDoc Is Nothing Then
				Me.txtDLLVersion.Text = mDoc.Version
				Me.txtDBVersion.Text = mDoc.DbVersion
				Me.txtQueryDate.Text = mDoc.QueryDate
			End If

		Catch
			' Closing first means a half-filled form is not left open. A bare Throw keeps the
			' original stack trace.
			Me.Close()

			Throw
		End Try
	End Sub

    Private Sub frmDoc_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim curScreen As Screen = Screen.FromControl(Me)

        'The constraint MDI container form Left, Top are out of scope, only Width and hight are significant (because may not start top-left corner)

        Me.MinimumSize = New System.Drawing.Size(Me.Width, Me.Height)
        ' The design size becomes the minimum, so the user can only enlarge the form, up to the
        ' working area of the screen it is on.
        Me.MaximumSize = New System.Drawing.Size(curScreen.WorkingArea.Width, curScreen.WorkingArea.Height)


    End Sub

	Private Sub cmdMatrixDefinition_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMatrixDefinition.Click
		Dim mRng As Excel.Range = Nothing

		' Combines the ranges of all characteristics on the matrix's own sheet into one union,
		' comparing sheet code names exactly. References to other sheets are skipped, and if none
		' qualifies nothing is selected.
		For Each mCurrentCharacteristic As CCharacteristic In m_MatrixHeader.Characteristics
			If Globals.ThisWorkbook.IsRangeReferenced(mCurrentCharacteristic.Value) AndAlso String.Compare(Globals.ThisWorkbook.GetAppRange(mCurrentCharacteristic.Value).Worksheet.GetCodeName(), m_MatrixHeader.SheetCodeName, StringComparison.InvariantCulture) = 0 Then
				If (mRng Is Nothing) Then
					mRng = Globals.ThisWorkbook.GetAppRange(mCurrentCharacteristic.Value)
				Else
					mRng = Globals.ThisWorkbook.RangeUnion(mRng, Globals.ThisWorkbook.GetAppRange(mCurrentCharacteristic.Value))
				End If
			End If
		Next

		If Not mRng Is Nothing Then
			mRng.Select()
		End If
	End Sub

	Private Sub cmdLocked_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLocked.Click
		' The cache is cleared so it holds only this pass. Disabling the button allows only one
		' pass and tells FormClosing that colors must be restored.
		m_ColorIndex.Clear()
		Me.cmdLocked.Enabled = False
		Dim mCollection As Excel.Range = m_MatrixHeader.GetOutputRange

		If mCollection IsNot Nothing Then
			For Each mCell As Excel.Range In mCollection
				If String.Compare(ThisWorkbook.CellStyle.SAPLocked.ToString(), CType(mCell.Style(), Excel.Style).Name, StringComparison.InvariantCulture) = 0 Then
					' The original index is saved before the cell is overwritten with ColorIndex
					' 3.
					m_ColorIndex.Add(CInt(mCell.Interior.ColorIndex))
					mCell.Interior.ColorIndex = 3
				End If
			Next
		End If
	End Sub

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
		Dim mLockedAddress As New Text.StringBuilder
		Dim mFreeRowStr As String = String.Empty
		Dim mFreeColumnStr As String = String.Empty
		Dim mBlankFoundAJD As Integer

		' The anchor is read again so the block lands at the user's current cell.
		m_ActiveCell = Globals.ThisWorkbook.ActiveCell

		' Checks rows 0 to 14+N, where N is the number of non-empty characteristic values, across
		' columns 0–3. This covers the whole block: 2 header rows, N characteristic rows, then
		' rows through 2+N+12. For example, with N=3 it checks rows 0–17.
		For mCharCount As Integer = 0 To 14 + (From mCurrentCharacteristic As CCharacteristic In m_MatrixHeader.Characteristics Where Not String.IsNullOrEmpty(mCurrentCharacteristic.Value)).Count

			For mColumnCount As Integer = 0 To 3
				' At the first non-blank cell, Yes leaves only the column loop and moves on to the
				' next row, so the user may be asked again. No or Cancel abandons printing.
				If Not String.IsNullOrWhiteSpace(CType(m_ActiveCell.Offset(mCharCount, mColumnCount).Value, String)) Then
					If System.Windows.Forms.DialogResult.Yes = System.Windows.Forms.MessageBox.Show(R3Text("OWD"), String.Concat(R3Text("CEL"), ": ", m_ActiveCell.Offset(mCharCount, mColumnCount).Address(False, False, Excel.XlReferenceStyle.xlA1)), System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.Question) Then
						Exit For
					Else
						Exit Sub
					End If
				End If
			Next mColumnCount
		Next mCharCount

		' Paired with UnFreezeExcel in Finally, so Excel is released even when writing fails.
		Globals.ThisWorkbook.FreezeExcel(True)

		Try
			' The two header rows get text format before writing, so their values stay as entered.
			Globals.ThisWorkbook.GetAppRange(m_ActiveCell, m_ActiveCell.Offset(1, 1)).NumberFormat = "@"
			m_ActiveCell.Offset(0, 0).Value = String.Concat(R3Text("DMN"), ":")
			m_ActiveCell.Offset(0, 1).Value = m_MatrixHeader.MatrixName
			m_ActiveCell.Offset(1, 0).Value = String.Concat(R3Text("ASP"), ":")
			m_ActiveCell.Offset(1, 1).Value = m_MatrixHeader.AspectId
			' Row cursor: rows 0 and 1 hold the matrix name and aspect, so characteristics start
			' at row 2. After the loop the cursor equals 2 plus the number of characteristics
			' written.
			mBlankFoundAJD = 2 'Blank found for the Matrix Header information

			For Each mCurrentCharacteristic As CCharacteristic In m_MatrixHeader.Characteristics
				Dim mUntrimmedValue As String = mCurrentCharacteristic.Value
				Dim mValue As String = mUntrimmedValue.Trim()
				If Not String.IsNullOrEmpty(mValue) Then
					Dim mCharName As String = mCurrentCharacteristic.CharDesc.Trim()
					m_ActiveCell.Offset(mBlankFoundAJD, 0).Value = String.Concat(mCharName, ":")
					' A value containing "SAPRange" is treated as a workbook name. Column 1 gets
					' its RefersTo formula without the leading "=". For a single-cell range only,
					' column 2 gets the cell's value and column 3 gets the cached value text,
					' looked up by characteristic id and that cell's Value2.
					If mValue.IndexOf("SAPRange", StringComparison.InvariantCulture) <> -1 Then
						m_ActiveCell.Offset(mBlankFoundAJD, 1).Value = CStr(Globals.ThisWorkbook.Names.Item(mValue).RefersTo).Substring(1)
						If Globals.ThisWorkbook.Names.Item(mValue).RefersToRange.Cells.Count = 1 Then
							m_ActiveCell.Offset(mBlankFoundAJD, 2).NumberFormat = "@"
							m_ActiveCell.Offset(mBlankFoundAJD, 2).Value = Globals.ThisWorkbook.Names.Item(mValue).RefersToRange
							m_ActiveCell.Offset(mBlankFoundAJD, 3).NumberFormat = "@"
							m_ActiveCell.Offset(mBlankFoundAJD, 3).Value = Globals.ThisWorkbook.LocalCache.GetText(mCurrentCharacteristic.CharId, CStr(m_ActiveCell.Offset(mBlankFoundAJD, 2).Value2), TextType.CharacteristicValue, String.Empty)
						End If
					Else
						m_ActiveCell.Offset(mBlankFoundAJD, 1).NumberFormat = "@"
						m_ActiveCell.Offset(mBlankFoundAJD, 1).Value = mValue
					End If
					mBlankFoundAJD = mBlankFoundAJD + 1
				End If
			Next

			' Text format covers the nine fixed rows from the cursor to cursor+8, in columns 0 and
			' 1.
			Globals.ThisWorkbook.GetAppRange(m_ActiveCell.Offset(mBlankFoundAJD, 0), m_ActiveCell.Offset(mBlankFoundAJD + 8, 1)).NumberFormat = "@"
			m_ActiveCell.Offset(mBlankFoundAJD, 0).Value = String.Concat(R3Text("USN"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD, 1).Value = txtUser.Text
			m_ActiveCell.Offset(mBlankFoundAJD + 1, 0).Value = String.Concat(R3Text("DBN"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 1, 1).Value = txtSystem.Text
			m_ActiveCell.Offset(mBlankFoundAJD + 2, 0).Value = String.Concat(R3Text("LRO"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 2, 1).Value = txtLastRefresh.Text
			m_ActiveCell.Offset(mBlankFoundAJD + 3, 0).Value = String.Concat(R3Text("TV1"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 3, 1).Value = txtTemplateVersion.Text
			m_ActiveCell.Offset(mBlankFoundAJD + 4, 0).Value = String.Concat(R3Text("TV3"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 4, 1).Value = txtDLLVersion.Text
			m_ActiveCell.Offset(mBlankFoundAJD + 5, 0).Value = String.Concat(R3Text("TV4"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 5, 1).Value = txtDBVersion.Text
			m_ActiveCell.Offset(mBlankFoundAJD + 6, 0).Value = String.Concat(R3Text("VIT"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 6, 1).Value = txtInterfaceVersion.Text
			m_ActiveCell.Offset(mBlankFoundAJD + 7, 0).Value = String.Concat(R3Text("QRY"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 7, 1).Value = txtQueryDate.Text
			m_ActiveCell.Offset(mBlankFoundAJD + 8, 0).Value = String.Concat(R3Text("SCL"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 8, 1).Value = txtScalingFactor.Text
			' The locked-cell row and the formula row scan the same matrix area. Each builds a
			' comma-separated list of relative A1 addresses, such as "B4,C4", and then drops the
			' trailing comma.
			Dim mCollection As Excel.Range = m_MatrixHeader.GetMatrixArea(False, False)
			For Each mCellProtectionLocked As Excel.Range In mCollection
				If String.Compare(ThisWorkbook.CellStyle.SAPLocked.ToString(), CType(mCellProtectionLocked.Style(), Excel.Style).Name, StringComparison.InvariantCulture) = 0 Then
					mLockedAddress.Append(mCellProtectionLocked.Address(False, False, Excel.XlReferenceStyle.xlA1))
					mLockedAddress.Append(",")
				End If
			Next
			If 0 < mLockedAddress.Length Then mLockedAddress.Remove(mLockedAddress.Length - 1, 1)
			m_ActiveCell.Offset(mBlankFoundAJD + 9, 0).Value = String.Concat(R3Text("UUC"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 9, 1).Value = mLockedAddress.ToString
			' The same builder is emptied and reused for the formula-cell list.
			mLockedAddress.Clear()
			For Each mCellWithFormula As Excel.Range In mCollection
				Dim mFormula As String = CType(mCellWithFormula.Formula, String)
				' A cell counts as a formula cell when its Formula text begins with "=".
				If Not String.IsNullOrEmpty(mFormula) AndAlso mFormula.StartsWith("=") Then
					mLockedAddress.Append(mCellWithFormula.Address(False, False, Excel.XlReferenceStyle.xlA1))
					mLockedAddress.Append(",")
				End If
			Next
			If 0 < mLockedAddress.Length Then mLockedAddress.Remove(mLockedAddress.Length - 1, 1)
			m_ActiveCell.Offset(mBlankFoundAJD + 10, 0).Value = String.Concat(R3Text("FCL"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 10, 1).Value = mLockedAddress.ToString

			' Both strings start empty, and whatever they hold afterwards is written to rows
			' cursor+11 and cursor+12.
			m_MatrixHeader.GetFreeRowAndCol(mFreeRowStr, mFreeColumnStr)

			m_ActiveCell.Offset(mBlankFoundAJD + 11, 0).Value = String.Concat(R3Text("FRU"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 11, 1).NumberFormat = "@"
			m_ActiveCell.Offset(mBlankFoundAJD + 11, 1).Value = mFreeRowStr
			m_ActiveCell.Offset(mBlankFoundAJD + 12, 0).Value = String.Concat(R3Text("FCU"), ":")
			m_ActiveCell.Offset(mBlankFoundAJD + 12, 1).Value = mFreeColumnStr

			' Autofits the four columns the block can use, offsets 0 to 3.
			m_ActiveCell.Offset(0, 0).Columns.EntireColumn.AutoFit()
			m_ActiveCell.Offset(0, 1).Columns.EntireColumn.AutoFit()
			m_ActiveCell.Offset(0, 2).Columns.EntireColumn.AutoFit()
			m_ActiveCell.Offset(0, 3).Columns.EntireColumn.AutoFit()
		Finally
			Globals.ThisWorkbook.UnFreezeExcel()
		End Try
	End Sub

	Private Sub frmDoc_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Dim mIndex As Integer = 0
            ' The disabled button shows that highlighting ran. Cached indices are handed out in
            ' order to cells whose style is still SAPLocked. Cells with another style consume no
            ' entry, and the mIndex check stops once every cached value has been used.
            If Not Me.cmdLocked.Enabled Then 'Return Locked cells to the cached color except when they are corrected format or no longer SAPLocked.
                Dim mCollection As Excel.Range = m_MatrixHeader.GetOutputRange
                If mCollection IsNot Nothing Then
                    For Each mCell As Excel.Range In mCollection
                        If mIndex < m_ColorIndex.Count AndAlso String.Compare(ThisWorkbook.CellStyle.SAPLocked.ToString(), CType(mCell.Style(), Excel.Style).Name, StringComparison.InvariantCulture) = 0 Then
                            mCell.Interior.ColorIndex = m_ColorIndex(mIndex)
                            mIndex = mIndex + 1
                        End If
                    Next ' Next cell 
                End If
            End If
            ' Runs whether or not any colors were restored, so focus always returns to the saved
            ' handle.
            FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception

            ' Errors while closing are only logged, so the form can still close.
            m_log.Error("frmDoc_FormClosing", ex)
            'Ignore any error from closing 
        End Try

    End Sub
End Class
