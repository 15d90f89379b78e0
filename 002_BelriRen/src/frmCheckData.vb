' Checks the open workbook's matrix definitions, workbook names, stored pivot tables, a helper
' name and cell styles, and shows each finding as a coloured node in a tree. The tree is ordered
' by workbook, sheet, matrix, object and characteristic. Initialize runs CheckAndRepair in
' report-only mode. The Repair button reruns it with aIsBruteForce set, which also applies the
' fixes that the report-only pass only flags by enabling that button. Every finding goes through
' AddLogLine, which builds '@'-joined node keys and stores a reference tag on the node; clicking a
' node passes that tag to List_NodeClick, which selects the matching range, sheet or object in
' Excel, and the tree can be saved as XML.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports SAPConsBase.Logging
Imports SAPConsBase.Configuration
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Globalization
Imports Microsoft.VisualBasic

Partial Friend Class frmCheckData
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared logger, used only for exceptions caught in the closing handler and the repair
    ''' handler.
    ''' </summary>
    Private Shared ReadOnly m_log As ILog = CLogManager.GetLogger(GetType(frmCheckData))
    ''' <summary>
    ''' Value returned by FocusChild for this form's handle during construction; FormClosing hands
    ''' it back to FocusParent together with the form handle.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    ''' <summary>
    ''' The first character of a node's Tag tells List_NodeClick how to read the rest of the tag: R
    ''' for a range name or address, S for a sheet code name, O for a numeric structure id.
    ''' CheckAndRepair writes R tags as "R" followed by a name's RefersTo formula or an external A1
    ''' address.
    ''' </summary>
    Private Const TAG_RANGE As Char = "R"c
	Private Const TAG_SHEET As Char = "S"c
	Private Const TAG_OBJECT As Char = "O"c

	''' <summary>
	''' AddLogLine maps each reason to message text and prefixes the node label with the reason's
	''' ordinal plus one, so inserting or reordering members renumbers every displayed finding.
	''' ObjectDefinesACharNotUsedByAnyFormula and FrameDimensionInconclusive have no message case
	''' and produce an empty message.
	''' </summary>
	Public Enum LogReason
		AddObject
		ChangeObject
		DanglingReference
		BogusName
        ExternalReference
        UnusedName
        SuspiciousImmediateValue
		OverlappingMatrix
		InactiveMatrix
		MatrixWithMissingRequiredCharacteristics
		ValueIsUsedForDifferentCharacteristics
        HeaderPointsToSpace
        CharacteristicIsBothExplicitelyAndImplicitelyDefined
        MisallignedVectorPartsInRowDefinition
        MisallignedVectorPartsInColumnDefinition
		ImplicitAndExplicitDefinitionsDiffer
		DefinitionpartsInOutputAreaAreDeleted
        AutocalculationTurnedOff
        CellClaimsToBelongToAnObjectWhichDoesNotHaveAnEntryForThisChar
        CellClaimsToBelongToAnObjectWhichDoesNotExist
        CharBelongsToAnObjectButThereAreNotCorrespondingCells
		CellClaimsToBelongToAnObjectWhichClaimsToBelongToAnotherWorksheet
		ObjectContainsBothHorizontalAndVerticalElements
		ObjectDefinedButNoCellsAtAll
		LocalSAPRangeName
		BogusSAPRangeName
		MissingPivot
        HeaderRangeCreated
        HeaderRangeNotCreated
        ObjectDefinesACharNotUsedByAnyFormula
        FrameDimensionInconclusive
	End Enum

	''' <summary>
	''' Selects the node image (green, yellow, red) and the tooltip prefix in AddLogLine; any value
	''' other than Info or Warn takes the red branch.
	''' </summary>
	Public Enum LogSeverity
		Info
		Warn
		[Error]
	End Enum

	''' <summary>
	''' Bounding box of one matrix on its sheet, in Excel's 1-based column and row numbers. A Width
	''' or Height of 0 means no element has set that axis yet. A value of -1 marks an axis whose
	''' elements were already reported as misaligned, so later elements on that axis are not
	''' compared again.
	''' </summary>
	Private Class CMatrixArea
		Public Left As Integer
		Public Top As Integer
		Public Width As Integer
		Public Height As Integer
	End Class

#Region "frmCheckData"
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Call SetFontSettings(Me)

        m_OriginalParenthWnd = FocusChild(Handle)

        ' The icon and all tree images come from the ribbon's shared image list, and this form
        ' uses its keys overview, XLS, report, template, characteristic, green, yellow and red, so
        ' those keys must exist there.
        Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))
        Text = R3Text("ERZ", Nothing)
        AccessibleName = Text
		' The header joins two texts; CheckAndRepair clears it when the check finds nothing.
		lblheader.Text = R3Text("ERV", Nothing) & " " & R3Text("ERW", Nothing)
		cmdPrint.Text = R3Text("SAV", Nothing)
        ToolTip1.SetToolTip(cmdPrint, R3Text("CHS", Nothing))
		cmdRepair.Text = R3Text("REP", Nothing)
		ToolTip1.SetToolTip(cmdRepair, R3Text("976", Nothing))
		cmdClose.Text = R3Text("CLS", Nothing)
        ToolTip1.SetToolTip(cmdClose, R3Text("CLW", Nothing))

        tvMain.ImageList = Globals.Ribbons.SAPRibbon.ImgListMagenta

    End Sub

    Private Sub frmCheckData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim oScreen As Screen

		oScreen = Screen.FromControl(Me)
        ' The form can be resized between 500x400 and the working area of the screen it opens on.
        MinimumSize = New System.Drawing.Size(500, 400)
        MaximumSize = New System.Drawing.Size(oScreen.WorkingArea.Width, oScreen.WorkingArea.Height)
    End Sub

	Private Sub frmCheckData_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Try
            ' Wrapped in Try so that a failure to hand focus back is only logged and never stops
            ' the form from closing.
            FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_log.Error(NameOf(frmCheckData_FormClosing), ex)
		End Try
	End Sub

    ''' <summary>
    ''' Runs the report-only pass. On any exception the form is closed first and the exception is
    ''' then rethrown, so the caller never keeps a half-filled dialog.
    ''' </summary>
    Friend Sub Initialize()
        Try

            CheckAndRepair(False)

        Catch
            Me.Close()
            Throw
        End Try
    End Sub

#End Region
#Region "User events"

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Dim dlgSave As New SaveFileDialog()

        ' Saves the current tree through TreeViewData as indented XML. FileMode.Create overwrites
        ' an existing file with the same name, and a Nothing encoding makes XmlTextWriter write
        ' UTF-8.
        dlgSave.Filter = "XML Image|*.xml"
        dlgSave.Title = R3Text("CHS", Nothing)
        dlgSave.FileName = "AXLCheckResult.xml"

        If (dlgSave.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            Dim xWriter As XmlTextWriter
            Dim xSer As XmlSerializer
            Dim fs As FileStream
            xSer = New XmlSerializer(GetType(TreeViewData))
            fs = New FileStream(dlgSave.FileName, FileMode.Create)
            xWriter = New XmlTextWriter(fs, Nothing)
            xWriter.Formatting = Formatting.Indented

            xSer.Serialize(xWriter, New TreeViewData(tvMain))
            xWriter.Close()
            fs.Close()
            fs = Nothing
            ' The "&1" placeholder in the confirmation text is replaced by the chosen path.
            MessageBox.Show(R3Text("SAA", Nothing).Replace("&1", dlgSave.FileName), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub


    ''' <summary>
    ''' Runs the full check and rebuilds the tree from scratch on every call. With aIsBruteForce
    ''' False, fixable findings only enable Repair; with True those fixes are applied. Some changes
    ''' happen in both modes: deleting two-dimensional or unresolvable names, clearing dangling
    ''' characteristic values, recreating header ranges, dropping stored pivots that no longer
    ''' exist, and restoring the F4 help name.
    ''' </summary>
    Private Sub CheckAndRepair(ByVal aIsBruteForce As Boolean)
        ' Areas of the matrices already seen on the current sheet. The list is cleared for each
        ' sheet, so overlaps are only detected within one sheet.
        Dim arPositions As New List(Of CMatrixArea)
        Dim strCodeName As String
        Dim rngActive As Excel.Range
        Dim objName As Excel.Name
        Dim oNodeRoot As TreeNode
        Dim blnHasPivot As Boolean


        ' Paired with UnFreezeExcel in Finally, so Excel is released even when a check throws.
        Globals.ThisWorkbook.FreezeExcel(False)
        Try
            ' Starts disabled; during a report-only pass, only findings that have a deferred fix
            ' enable it again.
            cmdRepair.Enabled = False
            tvMain.Nodes.Clear()
            ' The root key "@" is the anchor that AddLogLine searches for when it builds every
            ' child key.
            oNodeRoot = tvMain.Nodes.Add("@", Globals.ThisWorkbook.Name, "overview", "overview")

            For Each wksActive As Excel.Worksheet In Globals.ThisWorkbook.Worksheets


                ' Lets the form repaint between sheets during a long pass.
                Application.DoEvents()


                ' A sheet without a code name gets a newly generated one, retried until it is
                ' unique, because matrix headers are fetched by code name right below.
                If (String.IsNullOrEmpty(wksActive.GetCodeName)) Then
                    Do
                        strCodeName = CSapWorksheet.GenerateSheetCodeName
                    Loop While Not CSapWorksheet.IsUniqueCodeName(strCodeName)

                    wksActive.SetCodeName(strCodeName)
                End If

                ' get the matrix positions on the sheet
                arPositions.Clear()
                ' For each matrix on this sheet, validates the named range behind every
                ' characteristic and builds the matrix's area from those ranges.
                For Each objMatrix In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(wksActive.GetCodeName, False)
                    Dim objArea As New CMatrixArea

                    ' A matrix in BorderMode is reported as inactive; nothing is repaired for it.
                    If objMatrix.InteractiveMode = SAPConsBase.MatrixModeType.BorderMode Then
                        AddLogLine(LogReason.InactiveMatrix, LogSeverity.Error, wksActive.GetCodeName, objMatrix.MatrixName)
                    End If

                    For Each objChar In objMatrix.Characteristics
                        ' An empty value only matters when the characteristic is required.
                        If String.IsNullOrEmpty(objChar.Value) Then
                            If objChar.IsRequired Then
                                AddLogLine(LogReason.MatrixWithMissingRequiredCharacteristics, LogSeverity.Error, wksActive.GetCodeName, objMatrix.MatrixName, objChar.CharId)
                                ' ok, nothing to repair here
                            End If
                        Else
                            Try
                                ' Names.Item throws when the name does not exist, which lands in
                                ' the outer Catch below.
                                objName = Globals.ThisWorkbook.Names.Item(objChar.Value)

                                Try
                                    ' RefersToRange throws when the name does not resolve to a
                                    ' range. That lands in the inner Catch, which deletes the name
                                    ' in either mode.
                                    rngActive = objName.RefersToRange
                                    ' A "[" in the formula marks a reference into another
                                    ' workbook. The name is dropped only when repairing, and the
                                    ' shape checks below still run on the range read above.
                                    If Not (String.IsNullOrEmpty(CStr(objName.RefersTo))) AndAlso CStr(objName.RefersTo).IndexOf("[", StringComparison.InvariantCulture) <> (-1) Then
                                        AddLogLine(LogReason.ExternalReference, LogSeverity.Info, wksActive.GetCodeName, objMatrix.MatrixName, objChar.CharId)
                                        If (aIsBruteForce) Then
                                            objChar.Value = String.Empty
                                            objName.Delete()
                                        Else
                                            cmdRepair.Enabled = True
                                        End If
                                    End If

                                    ' The range's shape decides the case: a single cell, a block
                                    ' with several rows and columns (the name is deleted in either
                                    ' mode), one row over several columns (a horizontal element),
                                    ' or one column over several rows (a vertical element).
                                    If rngActive.Columns.Count = 1 AndAlso rngActive.Rows.Count = 1 Then
                                        If String.IsNullOrEmpty(CStr(rngActive.Value2)) Then
                                            ' An empty single header cell is only reported as
                                            ' info, and its R tag lets a click jump to the cell.
                                            AddLogLine(LogReason.HeaderPointsToSpace, LogSeverity.Info, wksActive.GetCodeName, objMatrix.MatrixName, objChar.CharId, "", 0, "R" & CStr(objName.RefersTo))
                                        End If
                                    ElseIf rngActive.Columns.Count <> 1 Then
                                        ' ah, this is - sneaky
                                        If rngActive.Rows.Count <> 1 Then
                                            ' really bad - two-dimensional range used - delete!
                                            AddLogLine(LogReason.BogusName, LogSeverity.Error, wksActive.GetCodeName, objMatrix.MatrixName, objChar.CharId, "", 0, "R" & CStr(objName.RefersTo))
                                            objChar.Value = String.Empty
                                            objName.Delete()
                                        Else
                                            ' its a horizontal element
                                            If objArea.Width = 0 Then
                                                ' The first horizontal element fixes the matrix's
                                                ' columns, and later ones must match exactly. For
                                                ' example, B5:D5 sets Left 2 and Width 3; a later
                                                ' B7:E7 has 4 columns, so it is reported and Width
                                                ' becomes -1, which stops further comparisons for
                                                ' this matrix.
                                                objArea.Left = rngActive.Column
                                                objArea.Width = rngActive.Columns.Count
                                            ElseIf objArea.Width <> (-1) AndAlso (objArea.Width <> rngActive.Columns.Count OrElse objArea.Left <> rngActive.Column) Then
                                                AddLogLine(LogReason.MisallignedVectorPartsInColumnDefinition, LogSeverity.Error, wksActive.GetCodeName, objMatrix.MatrixName)
                                                objArea.Width = -1
                                            End If
                                        End If
                                    Else
                                        ' its a vertical element
                                        If objArea.Height = 0 Then
                                            ' The same rule applies along the rows. For example,
                                            ' A10:A14 sets Top 10 and Height 5; a later A10:A12 is
                                            ' then reported once and Height becomes -1.
                                            objArea.Top = rngActive.Row
                                            objArea.Height = rngActive.Rows.Count
                                        ElseIf objArea.Height <> (-1) AndAlso (objArea.Height <> rngActive.Rows.Count OrElse objArea.Top <> rngActive.Row) Then
                                            AddLogLine(LogReason.MisallignedVectorPartsInRowDefinition, LogSeverity.Error, wksActive.GetCodeName, objMatrix.MatrixName)
                                            objArea.Height = -1
                                        End If
                                    End If
                                Catch exp As Exception
                                    ' Reached when resolving or inspecting the name fails. The
                                    ' characteristic is emptied and the name removed regardless of
                                    ' mode.
                                    AddLogLine(LogReason.BogusName, LogSeverity.Error, wksActive.GetCodeName, objMatrix.MatrixName, objChar.CharId)
                                    objChar.Value = (String.Empty)
                                    objName.Delete()
                                End Try
                            Catch exp As Exception
                                ' The name lookup failed. A value that is a well-formed range name
                                ' counts as a dangling reference and is cleared in both modes. A
                                ' value containing "$" looks like a typed cell address and is
                                ' cleared only when repairing. Any other value is left alone.
                                If (CSapRangeName.IsValidName(objChar.Value)) Then
                                    AddLogLine(LogReason.DanglingReference, LogSeverity.Error, wksActive.GetCodeName, objMatrix.MatrixName, objChar.CharId)
                                    objChar.Value = (String.Empty)
                                ElseIf objChar.Value.IndexOf("$", StringComparison.InvariantCulture) <> (-1) Then
                                    AddLogLine(LogReason.SuspiciousImmediateValue, LogSeverity.Warn, wksActive.GetCodeName, objMatrix.MatrixName, objChar.CharId)
                                    If (aIsBruteForce) Then
                                        objChar.Value = String.Empty
                                    Else
                                        cmdRepair.Enabled = True
                                    End If
                                End If
                            End Try
                        End If
                    Next

                    ' With no horizontal element, a nonzero output column gives the matrix a
                    ' one-column width so it can still take part in the overlap test; the next
                    ' block does the same for rows.
                    If objArea.Width = 0 AndAlso objMatrix.OutputCol <> 0 Then
                        ' add the output area as well
                        objArea.Left = objMatrix.OutputCol
                        objArea.Width = 1
                    End If

                    If objArea.Height = 0 AndAlso objMatrix.OutputRow <> 0 Then
                        ' add the output area as well
                        objArea.Top = objMatrix.OutputRow
                        objArea.Height = 1
                    End If

                    ' is there any overlapping matrixs?
                    For Each item In arPositions
                        ' Tests half-open ranges [Left, Left+Width) and [Top, Top+Height) on both
                        ' axes. For example, a stored area over columns 2..4 (Left 2, Width 3) and
                        ' a new Left of 4 overlap on columns because 2<=4<5. Stored rows 10..14
                        ' against a new Top of 20 fail both row tests, so nothing is logged.
                        If (((item.Left <= objArea.Left) AndAlso (objArea.Left < (item.Left + item.Width))) OrElse ((objArea.Left <= item.Left) AndAlso (item.Left < (objArea.Left + objArea.Width)))) _
                       AndAlso (((item.Top <= objArea.Top) AndAlso (objArea.Top < (item.Top + item.Height))) OrElse ((objArea.Top <= item.Top) AndAlso (item.Top < (objArea.Top + objArea.Height)))) Then
                            ' The tag holds the new matrix's area as an external A1 address, which
                            ' includes the workbook and sheet, prefixed with R so a click can
                            ' select it.
                            AddLogLine(LogReason.OverlappingMatrix, LogSeverity.Info, wksActive.GetCodeName, objMatrix.MatrixName, "", objMatrix.MatrixName, 0, "R" & wksActive.Range(wksActive.Cells(objArea.Top, objArea.Left), wksActive.Cells(objArea.Top + objArea.Height - 1, objArea.Left + objArea.Width - 1)).Address(, , Excel.XlReferenceStyle.xlA1, True))
                        End If
                    Next

                    ' An area with no extent on one axis is not stored, so later matrices are
                    ' never compared against it.
                    If objArea.Width <> 0 AndAlso objArea.Height <> 0 Then
                        arPositions.Add(objArea)
                    End If

                    Try
                        ' If the header range name is missing or does not resolve,
                        ' RecreateHeaderRange is tried; on success the new name's formula becomes
                        ' the node's tag.
                        objName = Globals.ThisWorkbook.Names.Item(objMatrix.HeaderRangeName)
                        rngActive = objName.RefersToRange
                    Catch exp As Exception
                        If (objMatrix.RecreateHeaderRange()) Then
                            AddLogLine(LogReason.HeaderRangeCreated, LogSeverity.Info, wksActive.GetCodeName, objMatrix.MatrixName, "", objMatrix.HeaderRangeName, 0, String.Concat("R"c, Globals.ThisWorkbook.Names.Item(objMatrix.HeaderRangeName).RefersTo))
                        Else
                            AddLogLine(LogReason.HeaderRangeNotCreated, LogSeverity.Warn, wksActive.GetCodeName, objMatrix.MatrixName, "", objMatrix.HeaderRangeName)
                        End If
                    End Try
                Next
            Next

            'check the ranges
            Dim arNamesToDelete As New List(Of Excel.Name)
            ' Second phase: walks every workbook name that contains the range-name marker.
            ' Deletions are collected and carried out after the loop, so the Names collection is
            ' not changed while it is being enumerated.
            For Each objName In Globals.ThisWorkbook.Names
                Application.DoEvents()

                If (objName.Name.Contains("SAPRange")) Then
                    ' Names scoped to a sheet are reported as local and deleted only when
                    ' repairing.
                    If (TypeOf objName.Parent Is Excel.Worksheet) Then
                        AddLogLine(LogReason.LocalSAPRangeName, LogSeverity.Warn, "", "", "", objName.Name)
                        If (aIsBruteForce) Then
                            arNamesToDelete.Add(objName)
                        Else
                            cmdRepair.Enabled = True
                        End If
                    ElseIf CSapRangeName.IsValidName(objName.Name) Then
                        Try
                            rngActive = objName.RefersToRange
                        Catch
                            AddLogLine(LogReason.BogusSAPRangeName, LogSeverity.Warn, "", "", "", objName.Name)
                            If (aIsBruteForce) Then
                                arNamesToDelete.Add(objName)
                            Else
                                cmdRepair.Enabled = True
                            End If

                            Continue For
                        End Try

                        ' A valid name counts as used if any matrix in the workbook has it as its
                        ' header range name or as a characteristic value, compared
                        ' case-sensitively. The inner Exit For only leaves the characteristic
                        ' loop, so found is checked again to leave the matrix loop.
                        Dim found As Boolean = False
                        For Each objMatrix In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
                            If String.Compare(objMatrix.HeaderRangeName, objName.Name, StringComparison.InvariantCulture) = 0 Then
                                found = True
                                Exit For
                            End If

                            For Each objChar In objMatrix.Characteristics

                                If String.Compare(objChar.Value, objName.Name, StringComparison.InvariantCulture) = 0 Then
                                    found = True
                                    Exit For
                                End If
                            Next

                            If found Then Exit For
                        Next

                        If Not found Then
                            ' An unused name is reported with its formula as the tag and deleted
                            ' only when repairing.
                            AddLogLine(LogReason.UnusedName, LogSeverity.Warn, "", "", "", objName.Name, 0, "R" & CStr(objName.RefersTo))
                            If (aIsBruteForce) Then
                                arNamesToDelete.Add(objName)
                            Else
                                cmdRepair.Enabled = True
                            End If

                        End If
                    End If
                End If
            Next

            For Each objNameToDelete As Excel.Name In arNamesToDelete
                objNameToDelete.Delete()
            Next

            'Check to see if all pivots still exist
            If (Globals.ThisWorkbook.PivotTableStorage IsNot Nothing) Then
                ' A stored pivot definition whose name matches no pivot table on any sheet is
                ' reported and removed from storage in both modes. Removal waits until the scan is
                ' complete, so the enumerated collection is not changed.
                Dim arPivotsToDelete As New List(Of CPivotTableXml)

                For Each objPivot In Globals.ThisWorkbook.PivotTableStorage.PivotTables
                    blnHasPivot = False

                    For Each objSheet As Excel.Worksheet In Globals.ThisWorkbook.Worksheets
                        For Each xlPivot As Excel.PivotTable In CType(objSheet.PivotTables(), Excel.PivotTables)
                            If String.Compare(xlPivot.Name, objPivot.Name, StringComparison.InvariantCulture) = 0 Then
                                blnHasPivot = True
                                Exit For
                            End If
                        Next
                        If blnHasPivot Then
                            Exit For
                        End If
                    Next

                    If Not blnHasPivot Then
                        AddLogLine(LogReason.MissingPivot, LogSeverity.Warn, "", "", "", objPivot.Name)
                        arPivotsToDelete.Add(objPivot)
                    End If
                Next

                For Each objPivot In arPivotsToDelete
                    Globals.ThisWorkbook.PivotTableStorage.PivotTables.Remove(objPivot)
                Next

            End If

            'check the F4-Help name
            Try
                ' Names.Item throws when the name is missing, and the Catch then creates it as a
                ' visible name. Either way, the check that follows forces the expected formula.
                objName = Globals.ThisWorkbook.Names.Item("SAPFuncF4Help")
            Catch exp As Exception
                objName = Globals.ThisWorkbook.Names.Add("SAPFuncF4Help", "=SAPF4Help()", True)
                AddLogLine(LogReason.AddObject, LogSeverity.Info, "", "", "", objName.Name)
            End Try
            ' The comparison is case-sensitive, so a formula that differs only in letter case is
            ' also rewritten.
            If String.Compare(CStr(objName.RefersTo), "=SAPF4Help()", StringComparison.InvariantCulture) <> 0 Then
                AddLogLine(LogReason.ChangeObject, LogSeverity.Info, "", "", "", objName.Name)
                objName.RefersTo = ("=SAPF4Help()")
            End If

            'Cell-Styles
            If (Globals.ThisWorkbook.GetStyle(ThisWorkbook.CellStyle.SAPLocked) Is Nothing) Then
                AddLogLine(LogReason.AddObject, LogSeverity.Info, "", "", "", ThisWorkbook.CellStyle.SAPLocked.ToString())
            End If
            If (Globals.ThisWorkbook.GetStyle(ThisWorkbook.CellStyle.SAPUnLocked) Is Nothing) Then
                AddLogLine(LogReason.AddObject, LogSeverity.Info, "", "", "", ThisWorkbook.CellStyle.SAPUnLocked.ToString())
            End If
            If (Globals.ThisWorkbook.GetStyle(ThisWorkbook.CellStyle.SAPOutput) Is Nothing) Then
                AddLogLine(LogReason.AddObject, LogSeverity.Info, "", "", "", ThisWorkbook.CellStyle.SAPOutput.ToString())
            End If
            If (Globals.ThisWorkbook.GetStyle(ThisWorkbook.CellStyle.SAPKey) Is Nothing) Then
                AddLogLine(LogReason.AddObject, LogSeverity.Info, "", "", "", ThisWorkbook.CellStyle.SAPKey.ToString())
            End If
            If (Globals.ThisWorkbook.GetStyle(ThisWorkbook.CellStyle.SAPSpace) Is Nothing) Then
                AddLogLine(LogReason.AddObject, LogSeverity.Info, "", "", "", ThisWorkbook.CellStyle.SAPSpace.ToString())
            End If
            If (Globals.ThisWorkbook.GetStyle(ThisWorkbook.CellStyle.SAPText) Is Nothing) Then
                AddLogLine(LogReason.AddObject, LogSeverity.Info, "", "", "", ThisWorkbook.CellStyle.SAPText.ToString())
            End If
            If (Globals.ThisWorkbook.GetStyle(ThisWorkbook.CellStyle.SAPError) Is Nothing) Then
                AddLogLine(LogReason.AddObject, LogSeverity.Info, "", "", "", ThisWorkbook.CellStyle.SAPError.ToString())
            End If

            Globals.ThisWorkbook.CreateStyle()
        Finally
            Globals.ThisWorkbook.UnFreezeExcel()
        End Try

        ' This sits outside the Try, so it runs only when every check above completed without an
        ' exception.
        If (Globals.ThisWorkbook.Calculation = Excel.XlCalculation.xlCalculationManual) Then
            AddLogLine(LogReason.AutocalculationTurnedOff, LogSeverity.Warn)
        End If

        ' AddLogLine is Friend, so this helper can add findings to the same tree before the empty
        ' check below.
        StructureHelper.OBJCheck(Me)

        ' An empty root means there were no findings: a single green OK node is added and both
        ' labels are cleared. Otherwise the note explains the list.
        If (oNodeRoot.Nodes.Count = 0) Then
            tvMain.Nodes.Find("@", True)(0).Nodes.Add("OK", R3Text("ESZ", Nothing), "green", "green")
            lblNote.Text = String.Empty
            lblheader.Text = String.Empty
        Else
            lblNote.Text = R3Text("ESX", Nothing) & " " & R3Text("ESY", Nothing)
        End If

        tvMain.ExpandAll()
    End Sub

    Private Sub cmdRepair_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRepair.Click
        Try
            ' Reruns the whole pass in repair mode, which rebuilds the tree from scratch. Any
            ' exception is logged and shown, and the form stays open.
            CheckAndRepair(True)
        Catch exp As Exception
            m_log.Error(NameOf(cmdRepair_Click), exp)
            MessageBox.Show(exp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Friend Sub AddLogLine(ByVal aLogReason As LogReason, ByVal aLogSeverity As LogSeverity, Optional ByVal aSheetName As String = "", Optional ByVal aMatrixName As String = "", Optional ByVal aCharId As String = "", Optional ByVal aParam As String = "", Optional ByVal aObjectId As Integer = 0, Optional ByVal aReference As String = "", Optional ByVal aKey As String = "")
        Dim strMessage As String          'message for log file
        Dim strParentKey As String        'treeview Key of parent Node
        Dim strChildKey As String         'treeview Key of actual Node
        Dim strImageKey As String         'image added in front of each treeList Node
        Dim strTooltip As String          'message for tooltip
        Dim oNodeFound As TreeNode

        'get the message
        Select Case aLogReason
            ' Each message is built from one to four R3Message codes, each given aParam; reasons
            ' without a case get an empty message.
            Case LogReason.AddObject
                strMessage = R3Message("ER0", aParam, Nothing, Nothing)

            Case LogReason.ChangeObject
                strMessage = R3Message("ER1", aParam, Nothing, Nothing) _
                & " " & R3Message("ER2", aParam, Nothing, Nothing)

            Case LogReason.DanglingReference
                strMessage = R3Message("ER3", aParam, Nothing, Nothing) _
                & " " & R3Message("ER4", aParam, Nothing, Nothing) _
                & " " & R3Message("ER5", aParam, Nothing, Nothing)

            Case LogReason.BogusName
                strMessage = R3Message("ER6", aParam, Nothing, Nothing) _
                & " " & R3Message("ER7", aParam, Nothing, Nothing) _
                & " " & R3Message("ER8", aParam, Nothing, Nothing)

            Case LogReason.ExternalReference
                strMessage = R3Message("ER9", aParam, Nothing, Nothing) _
                & " " & R3Message("ERA", aParam, Nothing, Nothing) _
                & " " & R3Message("ERB", aParam, Nothing, Nothing)

            Case LogReason.UnusedName
                strMessage = R3Message("ERC", aParam, Nothing, Nothing) _
                & " " & R3Message("ERD", aParam, Nothing, Nothing) _
                & " " & R3Message("ERE", aParam, Nothing, Nothing)

            Case LogReason.SuspiciousImmediateValue
                strMessage = R3Message("ERF", aParam, Nothing, Nothing) _
                & " " & R3Message("ERG", aParam, Nothing, Nothing) _
                & " " & R3Message("ERH", aParam, Nothing, Nothing) _
                & " " & R3Message("ERI", aParam, Nothing, Nothing)

            Case LogReason.OverlappingMatrix
                strMessage = R3Message("ERJ", aParam, Nothing, Nothing) & " " & R3Message("ERK", aParam, Nothing, Nothing)

            Case LogReason.InactiveMatrix
                strMessage = R3Message("ERL", aParam, Nothing, Nothing)

            Case LogReason.MatrixWithMissingRequiredCharacteristics
                strMessage = R3Message("ERM", aParam, Nothing, Nothing)

            Case LogReason.ValueIsUsedForDifferentCharacteristics
                strMessage = R3Message("ERN", aParam, Nothing, Nothing) _
                & " " & R3Message("ERO", aParam, Nothing, Nothing)

            Case LogReason.HeaderPointsToSpace
                strMessage = R3Message("ERQ", aParam, Nothing, Nothing)

            Case LogReason.CharacteristicIsBothExplicitelyAndImplicitelyDefined
                strMessage = R3Message("ERS", aParam, Nothing, Nothing) _
                & " " & R3Message("ERT", aParam, Nothing, Nothing) _
                & " " & R3Message("ERU", aParam, Nothing, Nothing)

            Case LogReason.MisallignedVectorPartsInRowDefinition
                strMessage = R3Message("ES0", aParam, Nothing, Nothing) _
                & " " & R3Message("ES1", aParam, Nothing, Nothing)

            Case LogReason.MisallignedVectorPartsInColumnDefinition
                strMessage = R3Message("ES2", aParam, Nothing, Nothing) _
                & " " & R3Message("ES3", aParam, Nothing, Nothing)

            Case LogReason.ImplicitAndExplicitDefinitionsDiffer
                strMessage = R3Message("ES4", aParam, Nothing, Nothing) _
                & " " & R3Message("ES5", aParam, Nothing, Nothing) _
                & " " & R3Message("ES6", aParam, Nothing, Nothing)

            Case LogReason.DefinitionpartsInOutputAreaAreDeleted
                strMessage = R3Message("ES7", aParam, Nothing, Nothing) _
                & " " & R3Message("ES8", aParam, Nothing, Nothing) _
                & " " & R3Message("ES9", aParam, Nothing, Nothing)

            Case LogReason.AutocalculationTurnedOff
                strMessage = R3Message("ESA", aParam, Nothing, Nothing) _
                & " " & R3Message("ESB", aParam, Nothing, Nothing)

            Case LogReason.CellClaimsToBelongToAnObjectWhichDoesNotHaveAnEntryForThisChar
                strMessage = R3Message("ESC", aParam, Nothing, Nothing) _
                & " " & R3Message("ESD", aParam, Nothing, Nothing)

            Case LogReason.CellClaimsToBelongToAnObjectWhichDoesNotExist
                strMessage = R3Message("ESE", aParam, Nothing, Nothing) _
                & " " & R3Message("ESF", aParam, Nothing, Nothing)

            Case LogReason.CharBelongsToAnObjectButThereAreNotCorrespondingCells
                strMessage = R3Message("ESG", aParam, Nothing, Nothing) _
                & " " & R3Message("ESH", aParam, Nothing, Nothing) _
                & " " & R3Message("ESI", aParam, Nothing, Nothing)

            Case LogReason.CellClaimsToBelongToAnObjectWhichClaimsToBelongToAnotherWorksheet
                strMessage = R3Message("ESJ", aParam, Nothing, Nothing) _
                & " " & R3Message("ESK", aParam, Nothing, Nothing)

            Case LogReason.ObjectContainsBothHorizontalAndVerticalElements
                strMessage = R3Message("ESL", aParam, Nothing, Nothing) & " " & R3Message("ESM", aParam, Nothing, Nothing)

            Case LogReason.ObjectDefinedButNoCellsAtAll
                strMessage = R3Message("ESN", aParam, Nothing, Nothing)

            Case LogReason.LocalSAPRangeName
                strMessage = R3Message("ESO", aParam, Nothing, Nothing) & " " & R3Message("ESP", aParam, Nothing, Nothing) _
                & " " & R3Message("ESQ", aParam, Nothing, Nothing)

            Case LogReason.BogusSAPRangeName
                strMessage = R3Message("ESR", aParam, Nothing, Nothing) _
                & " " & R3Message("ESS", aParam, Nothing, Nothing)

            Case LogReason.MissingPivot
                strMessage = R3Message("EST", aParam, Nothing, Nothing)

            Case LogReason.HeaderRangeCreated
                strMessage = R3Message("ESU", aParam, Nothing, Nothing)

            Case LogReason.HeaderRangeNotCreated
                strMessage = R3Message("ESV", aParam, Nothing, Nothing)

            Case Else
                strMessage = String.Empty

        End Select

        If Not (String.IsNullOrEmpty(aSheetName)) Then
            strParentKey = "@"
            strChildKey = "@" & aSheetName

            ' do we know the sheet already?
            oNodeFound = tvMain.Nodes.Find(strChildKey, True).FirstOrDefault()

            If (oNodeFound Is Nothing) Then
                ' Parent lookups index the Find result with (0) directly, so they rely on the
                ' parent having been added in an earlier step.
                tvMain.Nodes.Find(strParentKey, True)(0).Nodes.Add(strChildKey, aSheetName, "XLS", "XLS")
            End If

            If Not (String.IsNullOrEmpty(aMatrixName)) Then
                strParentKey = "@" & aSheetName
                strChildKey = "@" & aSheetName & "@" & aMatrixName
                ' do we know the matrix already?
                oNodeFound = tvMain.Nodes.Find(strChildKey, True).FirstOrDefault()

                If (oNodeFound Is Nothing) Then
                    tvMain.Nodes.Find(strParentKey, True)(0).Nodes.Add(strChildKey, aMatrixName, "report", "report")
                End If
            End If

            If (aObjectId <> 0) Then
                ' The object node hangs under the matrix node if a matrix name is given, otherwise
                ' under the sheet. Its key always contains the matrix segment, even an empty one,
                ' as in "@S1@@7".
                strChildKey = "@" & aSheetName & "@" & aMatrixName & "@" & aObjectId.ToString(CultureInfo.InvariantCulture)
                ' do we know the object already?
                oNodeFound = tvMain.Nodes.Find(strChildKey, True).FirstOrDefault()

                If (oNodeFound Is Nothing) Then
                    If (String.IsNullOrEmpty(aMatrixName)) Then
                        strParentKey = "@" & aSheetName
                    Else
                        strParentKey = "@" & aSheetName & "@" & aMatrixName
                    End If

                    tvMain.Nodes.Find(strParentKey, True)(0).Nodes.Add(strChildKey, aObjectId.ToString(CultureInfo.InvariantCulture), "template", "template")
                End If
            End If
            If Not (String.IsNullOrEmpty(aCharId)) Then
                strChildKey = "@" & aSheetName & "@" & aMatrixName & "@" & aObjectId.ToString(CultureInfo.InvariantCulture) & "@" & aCharId
                ' The characteristic node is labelled with its text from LocalCache; the same
                ' variable is reused later for the finding's tooltip.
                strTooltip = Globals.ThisWorkbook.LocalCache.GetText(String.Empty, aCharId, SAPConsBase.TextType.CharacteristicsText, String.Empty)
                ' do we know the characteristic already?
                oNodeFound = tvMain.Nodes.Find(strChildKey, True).FirstOrDefault()

                If (oNodeFound Is Nothing) Then
                    ' The parent is the most specific ancestor built above: the object when the id
                    ' is nonzero, otherwise the matrix, otherwise the sheet.
                    If Not (String.IsNullOrEmpty(aMatrixName)) Then
                        If (aObjectId <> 0) Then
                            strParentKey = "@" & aSheetName & "@" & aMatrixName & "@" & aObjectId.ToString(CultureInfo.InvariantCulture)
                        Else
                            strParentKey = "@" & aSheetName & "@" & aMatrixName
                        End If
                    Else
                        If (aObjectId <> 0) Then
                            strParentKey = "@" & aSheetName & "@" & aMatrixName & "@" & aObjectId.ToString(CultureInfo.InvariantCulture)
                        Else
                            strParentKey = "@" & aSheetName
                        End If
                    End If
                    tvMain.Nodes.Find(strParentKey, True)(0).Nodes.Add(strChildKey, strTooltip, "characteristic", "characteristic")
                End If

            End If
        End If
        ' The finding attaches to the deepest node built above, in this order of priority:
        ' characteristic, then object, then matrix, then sheet.
        If (String.IsNullOrEmpty(aSheetName)) Then
            strParentKey = "@"
        ElseIf Not (String.IsNullOrEmpty(aCharId)) Then

            strParentKey = "@" & aSheetName & "@" & aMatrixName & "@" & aObjectId.ToString(CultureInfo.InvariantCulture) & "@" & aCharId
        ElseIf (aObjectId <> 0) Then

            strParentKey = "@" & aSheetName & "@" & aMatrixName & "@" & aObjectId.ToString(CultureInfo.InvariantCulture)
        ElseIf Not (String.IsNullOrEmpty(aMatrixName)) Then
            strParentKey = "@" & aSheetName & "@" & aMatrixName
        Else
            strParentKey = "@" & aSheetName
        End If


        'get tooltip  and Message image
        Select Case aLogSeverity
            Case LogSeverity.Info
                strImageKey = "green"
                strTooltip = R3Text("M13", Nothing) & " " & strMessage

            Case LogSeverity.Warn
                strImageKey = "yellow"
                strTooltip = R3Text("M12", Nothing) & " " & strMessage

            Case Else
                strImageKey = "red"
                strTooltip = R3Text("M11", Nothing) & " " & strMessage
        End Select

        'add image and message to treelist 
        If (String.IsNullOrEmpty(aKey)) Then
            ' The label is prefixed with the reason's ordinal plus one; for example, BogusName
            ' (ordinal 3) shows as "4: " followed by the message. A nonempty aKey lets the node be
            ' found later by that key.
            oNodeFound = tvMain.Nodes.Find(strParentKey, True)(0).Nodes.Add(String.Empty, (CInt(aLogReason) + 1).ToString(CultureInfo.InvariantCulture) & ": " & strMessage, strImageKey, strImageKey)
        Else
            oNodeFound = tvMain.Nodes.Find(strParentKey, True)(0).Nodes.Add(aKey, (CInt(aLogReason) + 1).ToString(CultureInfo.InvariantCulture) & ": " & strMessage, strImageKey, strImageKey)
        End If

        ' List_NodeClick reads this tag; an empty tag makes a click only show the general note.
        oNodeFound.Tag = aReference
        oNodeFound.ToolTipText = strTooltip

    End Sub

    ''' <summary>
    ''' Reads the clicked node's tag and brings the referenced range, sheet or object into view in
    ''' Excel.
    ''' </summary>
    Private Sub List_NodeClick(ByVal eventSender As Object, ByVal eventArgs As TreeNodeMouseClickEventArgs) Handles tvMain.NodeMouseClick
        Dim strTag As String = CStr(eventArgs.Node.Tag)
        Dim chrRefType As Char
        Dim strAddress As String
		Dim objRange As Excel.Range

		' The tag must hold the type character plus at least one more character.
		If Not (String.IsNullOrEmpty(strTag)) AndAlso strTag.Length > 1 Then

			chrRefType = strTag.Chars(0)
			strAddress = strTag.Substring(1)

			' Shows the wait cursor; the Finally below restores the default cursor even when
			' navigation throws.
			Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait
            Try
                Application.DoEvents()
                Select Case chrRefType
                    Case TAG_RANGE

                        'a RangeName or range address with worksheet qualification was clicked.
                        objRange = Globals.ThisWorkbook.GetAppRange(strAddress)

                        ' The sheet is activated before Select, then focus moves to the Excel
                        ' window so the selection is visible.
                        objRange.Worksheet.Activate()
                        objRange.Select()
                        FocusExcelWindow()

                        lblNote.Text = strAddress
                    Case TAG_SHEET
                        'Sheet was clicked.

                        For Each objSheet As Excel.Worksheet In Globals.ThisWorkbook.Worksheets
                            ' Every sheet whose code name matches is activated; the loop does not
                            ' stop at the first match.
                            If String.Compare(objSheet.GetCodeName, strAddress, StringComparison.InvariantCulture) = 0 Then
                                objSheet.Activate()
                            End If
                        Next

                        lblNote.Text = strAddress
                    Case TAG_OBJECT
                        ' A Template or a Matrix.

                        Dim objStruct As CStructure
                        Dim objMatrix As CMatrixHeader

                        Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait
                        ' The rest of the tag is converted with CInt as a structure id, and the
                        ' matrix is looked up from that structure's sheet and active matrix.
                        objStruct = Globals.ThisWorkbook.Structures.GetStructure(CInt(strAddress))

                        objMatrix = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(objStruct.SheetName, objStruct.ActiveMatrix, False)

                        Try
                            ' Only CSapWorkbookException is caught here and shown with its own
                            ' icon; other exceptions propagate after the Finally restores the
                            ' cursor.
                            objRange = objStruct.ShSelect(objMatrix)
                            objRange.Worksheet.Activate()
                            objRange.Select()
                            Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlDefault
                            FocusExcelWindow()
                        Catch exp As CSapWorkbookException

                            MessageBox.Show(exp.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, exp.MessageIcon)
                        End Try

                        ' The note shows whatever is selected afterwards, including when the
                        ' selection above failed.
                        lblNote.Text = Globals.ThisWorkbook.GetAppSelection().Address(, , Excel.XlReferenceStyle.xlA1)

                    Case Else
                        ' An unknown type character falls back to the general note.
                        lblNote.Text = R3Text("ESX", Nothing) & " " & R3Text("ESY", Nothing)
                End Select
                Application.DoEvents()
            Finally
                Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlDefault
            End Try
        Else
            lblNote.Text = R3Text("ESX", Nothing) & " " & R3Text("ESY", Nothing)
        End If
    End Sub
#End Region
End Class
