' Shared helpers act on the structures held in Globals.ThisWorkbook.Structures, each addressed by
' an integer object ID. Refresh, delete and select wrap a loop over IDs in a frozen Excel session,
' with a try/catch per ID so that one failing ID is logged and the rest still run.
' ShPrepareDynamicObjects merges a matrix's horizontal structures into one, reloads it, and fills
' the caller's sort list. OBJInit and OBJCheck scan every sheet's formula cells that show text or
' errors and parse the SAP cell formulas among them. They use the object ID in each formula to
' drop structures, or to find and unlink broken references, and OBJCheck reports its findings to a
' check form.
Imports SAPConsBase
Imports System.Linq
Imports SAPConsBase.Configuration

''' <summary>
''' Class all functions for support of SAP object concept
''' </summary>
''' <remarks></remarks>
Friend Class StructureHelper
#Region "Private constants"
	Private Const TAG_RANGE As Char = "R"c
	''' <summary>
	''' Single-letter prefixes put before a sheet code name or an object ID to build one of the
	''' reference values passed to AddLogLine, for example "O" &amp; 12 gives "O12".
	''' </summary>
	Private Const TAG_SHEET As Char = "S"c
	Private Const TAG_OBJECT As Char = "O"c
#End Region


#Region "Private variables"
	''' <summary>
	''' Shared logger that records the per-structure failures which the loops below catch and do not
	''' rethrow.
	''' </summary>
	Private Shared ReadOnly m_Log As SAPConsBase.Logging.ILog = SAPConsBase.Logging.CLogManager.GetLogger(GetType(StructureHelper))
#End Region

#Region "Object handling - Excel"


	''' <summary>
	''' Refresh all given objects (no long task control)
	''' </summary>
	''' <param name="aObjIdList">List of objects</param>
	''' <remarks></remarks>
	Friend Shared Sub RefreshObjects(ByVal aObjIdList As IEnumerable(Of Integer), Optional ByVal aMatrixHeader As CMatrixHeader = Nothing)

		' An empty list is allowed; the method then only freezes, unlocks, relocks and unfreezes
		' the workbook.
		If aObjIdList Is Nothing Then
			Throw New ArgumentNullException("aObjIds", "Parameter aObjIds is nothing.")
		End If

		' The workbook is frozen and unlocked before any structure is touched. The Finally block
		' below undoes both in reverse order, even if enumerating the list itself throws.
		Globals.ThisWorkbook.FreezeExcel(True)
		Globals.ThisWorkbook.AutoUnlock()
		Try
			For Each wObjID As Integer In aObjIdList
				Try
					Dim wStructure As CStructure = Globals.ThisWorkbook.Structures.GetStructure(wObjID)
					' The optional header switches every structure to that matrix before Refresh.
					' Without it, each structure keeps whatever ActiveMatrix it already had.
					If aMatrixHeader IsNot Nothing Then
						wStructure.ActiveMatrix = aMatrixHeader.MatrixName
					End If
					wStructure.Refresh()
				Catch ex As Exception
					' A failure on one ID is only logged and the loop moves on, so the caller
					' cannot tell which IDs were refreshed.
					m_Log.Error("RefreshObjects: error when processing structure '" & wObjID & "'.", ex)
				End Try
			Next
		Finally
			Globals.ThisWorkbook.AutoLock()
			Globals.ThisWorkbook.UnFreezeExcel()
			Globals.ThisWorkbook.StatusBarText = String.Empty
		End Try


	End Sub

	''' <summary>
	''' Delete selected objects
	''' </summary>
	''' <param name="aObjectList">list of objects to delete and remove from the memory</param>
	''' <remarks></remarks>
	Friend Shared Sub DeleteObjects(ByVal aObjectList As IEnumerable(Of Integer), Optional ByVal aOnlyDefinition As Boolean = False)

		If aObjectList Is Nothing Then
			Throw New ArgumentNullException("aObjIds", "Argument aObjIds is nothing.")
		End If

		Globals.ThisWorkbook.FreezeExcel(True)
		Globals.ThisWorkbook.AutoUnlock()
		Try
			For Each wObjectID As Integer In aObjectList
				Try
					' With aOnlyDefinition set, the structure's own Delete is skipped and only the
					' in-memory entry is removed. If Delete throws, RemoveStructure is not reached
					' for that ID because both calls share one Try.
					If aOnlyDefinition = False Then
						Globals.ThisWorkbook.Structures.GetStructure(wObjectID).Delete()
					End If
					Globals.ThisWorkbook.Structures.RemoveStructure(wObjectID)
				Catch ex As Exception
					m_Log.Error("DeleteObjects: error when processing structure '" & wObjectID & "'.", ex)
				End Try
			Next
		Finally
			Globals.ThisWorkbook.AutoLock()
			Globals.ThisWorkbook.UnFreezeExcel()
			Globals.ThisWorkbook.StatusBarText = String.Empty
		End Try

	End Sub

	''' <summary>
	''' Loop cells with structure information and select all cells
	''' </summary>
	''' <param name="aObjIdList">List of objects</param>
	''' <param name="aMatrixHeader">Matrix header of the current sheet</param>
	''' <remarks></remarks>
	Friend Shared Sub SelectObjects(ByVal aObjIdList As IEnumerable(Of Integer), ByVal aMatrixHeader As CMatrixHeader)

		If aObjIdList Is Nothing Then
			Throw New ArgumentNullException("aObjIds", "Parameter aObjIds is nothing.")
		End If

		If aMatrixHeader Is Nothing Then
			Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing.")
		End If

		Dim wStructure As CStructure
		' Starts as Nothing, so the first RangeUnion call receives Nothing as its first argument;
		' later calls add each structure's range to the running union.
		Dim wObjRangeAll As Microsoft.Office.Interop.Excel.Range = Nothing

		Globals.ThisWorkbook.FreezeExcel(True)
		Try

			For Each wObjID As Integer In aObjIdList
				Try
					wStructure = Globals.ThisWorkbook.Structures.GetStructure(wObjID)
					'*** Determine Acitve Matrix
					wStructure.ActiveMatrix = aMatrixHeader.MatrixName
					wObjRangeAll = Globals.ThisWorkbook.RangeUnion(wObjRangeAll, wStructure.ShSelect(aMatrixHeader))
				Catch ex As CSapWorkbookException
					' Workbook exceptions are shown to the user with the icon they carry, while
					' any other exception is only logged; in both cases the loop continues with
					' the next ID.
					MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, ex.MessageIcon)
				Catch ex As Exception
					m_Log.Error("SelectObjects: error when processing structure '" & wObjID & "'.", ex)
				End Try
			Next

			' If no structure contributed a range, the current selection is left unchanged. The
			' owning sheet is activated first because Excel cannot select a range on a sheet that
			' is not active.
			If wObjRangeAll IsNot Nothing Then
				wObjRangeAll.Worksheet.Activate()
				wObjRangeAll.Select()
			End If

			Globals.ThisWorkbook.StatusBarText = String.Empty
			' DoEvents runs while Excel is still frozen; the Finally block unfreezes it
			' afterwards.
			System.Windows.Forms.Application.DoEvents()

		Finally
			Globals.ThisWorkbook.UnFreezeExcel()
		End Try
	End Sub

	''' <summary>
	''' Load all dynamic structures from SAP to ensure properly working links
	''' </summary>
	Friend Shared Sub RefreshAllObjects()
		' Structures are collected for all matrix headers first and refreshed afterwards. There is
		' no de-duplication, so a structure returned for two headers is refreshed twice.
		Dim wStructuresToCheck As New List(Of CStructure)

		For Each wMatrixHeader As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
			wStructuresToCheck.AddRange(Globals.ThisWorkbook.Structures.GetStructuresForMatrix(wMatrixHeader))
		Next

		For Each wStructure As CStructure In wStructuresToCheck
			Try
				' Only dynamic structures are refreshed, and unlike RefreshObjects there is no
				' freeze or unlock around this loop.
				If wStructure.IsDynamic Then
					wStructure.Refresh()
				End If
			Catch ex As Exception
				m_Log.Error("RefreshAllObjects: error when processing structure '" & wStructure.ObjectID & "'.", ex)
			End Try
		Next wStructure
	End Sub

	''' <summary>
	''' Load all structure components
	''' </summary>
	''' <param name="aMatrixHeader">Matrix of the current sheet</param>
	''' <param name="aSortDef">Array with structure sort information</param>
	''' <remarks></remarks>
	Friend Shared Sub ShPrepareDynamicObjects(ByVal aMatrixHeader As CMatrixHeader, ByVal aSortDef As IList(Of CSortDef))

		If aMatrixHeader Is Nothing Then
			Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing.")
		End If
		If aSortDef Is Nothing Then
			Throw New ArgumentNullException("aSortDef", "Parameter aSortDef is nothing.")
		End If

		' aSortDef is an output list; it is cleared first, so it stays empty when the matrix has
		' no horizontal structure.
		aSortDef.Clear()

		'*** Prepare dynamic object for sheet
		Dim wStructuresDynamicForMatrix As New List(Of CStructure)
		For Each wStructure As CStructure In Globals.ThisWorkbook.Structures.GetStructuresForMatrix(aMatrixHeader)
			' ActiveMatrix is set on every structure of the matrix, including those that are not
			' horizontal, before its direction is read.
			wStructure.ActiveMatrix = aMatrixHeader.MatrixName
			If wStructure.GetDirection = DirectionType.Horizontal Then
				wStructuresDynamicForMatrix.Add(wStructure)
			End If
		Next

		Dim wStructureAssigned As CStructure = Nothing
		' With one horizontal structure, that structure is used as it is. With several, for
		' example IDs 5, 7 and 9, a new structure is created on the sheet and assigned to the
		' matrix, and each of the three is copied into it and removed, so only the new one
		' remains. With none, nothing is loaded.
		If wStructuresDynamicForMatrix.Count = 1 Then
			wStructureAssigned = wStructuresDynamicForMatrix(0)
		ElseIf wStructuresDynamicForMatrix.Count > 1 Then
			wStructureAssigned = Globals.ThisWorkbook.Structures.GetNewStructure(aMatrixHeader.SheetCodeName)
			wStructureAssigned.AssignToMatrix(aMatrixHeader.MatrixName)
			For Each wStructure As CStructure In wStructuresDynamicForMatrix
				wStructure.CopyTo(wStructureAssigned)
				' Removing during the loop is possible because the loop walks the separate
				' wStructuresDynamicForMatrix list, not the workbook collection.
				Globals.ThisWorkbook.Structures.RemoveStructure(wStructure.ObjectID)
			Next
		End If

		'*** If we have a structure as working one (by itself or assigned), then load it and prepare sort object
		If wStructureAssigned IsNot Nothing Then
			' The working structure is reloaded before its components are read, and the components
			' are requested for the header's aspect.
			wStructureAssigned.ShReload(aMatrixHeader)
			'*** Expand sort information for group lines
			Dim wSortDef As IEnumerable(Of CSortDef) = wStructureAssigned.GetObjectComponents(aMatrixHeader.AspectId)
			For Each wSortline As CSortDef In wSortDef
				Dim wCharId As String = wSortline.CharId
				' A linear search tags only the first MatrixStructure line whose CharId matches
				' exactly, using a case-sensitive invariant comparison. The sort line is added
				' whether or not a match was found, and aSortDef keeps the order returned by
				' GetObjectComponents.
				For Each wMatLine As CMatrixStructureItem In Globals.ThisWorkbook.MatrixStructure
					If String.Compare(wMatLine.CharId, wCharId, StringComparison.InvariantCulture) = 0 Then
						'*** Add object ID
						wMatLine.ObjectId = wStructureAssigned.ObjectID
						Exit For
					End If
				Next
				aSortDef.Add(wSortline)
			Next
		End If
	End Sub

#End Region

#Region "Object handling - not necessarily related to current workbook"


	''' <summary>
	''' Clear all formulas on all sheets with SAP functions
	''' </summary>
	Friend Shared Sub OBJInit()

		' Each sheet's used range is filtered to formula cells whose result is text or an error.
		For Each wWorksheet As Microsoft.Office.Interop.Excel.Worksheet In Globals.ThisWorkbook.Worksheets
			Dim wFormulaRange As Microsoft.Office.Interop.Excel.Range
			Try
				' Excel's SpecialCells throws when no cell matches, so a sheet without such
				' formulas ends up with Nothing here and is skipped.
				wFormulaRange = wWorksheet.UsedRange.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeFormulas, Microsoft.Office.Interop.Excel.XlSpecialCellsValue.xlErrors Or Microsoft.Office.Interop.Excel.XlSpecialCellsValue.xlTextValues)
			Catch ex As Exception
				wFormulaRange = Nothing
			End Try

			If wFormulaRange IsNot Nothing Then
				For Each wArea As Microsoft.Office.Interop.Excel.Range In wFormulaRange.Areas
					If wArea.Formula IsNot Nothing Then
						Dim wAreaMatrix As Object(,)
						' Formula returns a plain String for a one-cell area and a 2-D array for
						' larger areas. The single value is wrapped in a 1x1 array so that both
						' cases share the loop below.
						If TypeOf wArea.Formula Is String Then
							Dim wValueContainer As Object(,) = {{wArea.Formula}}
							wAreaMatrix = wValueContainer
						ElseIf TypeOf wArea.Formula Is Object(,) Then
							wAreaMatrix = CType(wArea.Formula, Object(,))
						Else
							wAreaMatrix = Nothing
						End If
						If wAreaMatrix IsNot Nothing Then
							'*** Check all cell in the current area
							For Each wFormula As String In wAreaMatrix
								If CSapCellFormula.IsValidFormula(wFormula) Then
									Dim wSapFormula As CSapCellFormula = CSapCellFormula.ParseFormula(wFormula)

									' An object ID of 0 means the formula references no structure.
									' Only the referenced structure is removed from the
									' collection; the cell formulas themselves are not changed.
									If wSapFormula.ObjectId <> 0 Then
										Globals.ThisWorkbook.Structures.RemoveStructure(wSapFormula.ObjectId)
									End If
								End If
							Next wFormula
						End If
					End If
				Next
			End If

		Next wWorksheet

	End Sub

	''' <summary>
	''' Check current workbook for wrong ranges and objects
	''' </summary>
	''' <param name="aFrmCheckData">Form for log</param>
	''' <remarks></remarks>
	Friend Shared Sub OBJCheck(ByVal aFrmCheckData As frmCheckData)
		If aFrmCheckData Is Nothing Then
			Throw New ArgumentNullException("aFrmCheckData", "Parameter aFrmCheckData is nothing.")
		End If

		' Holds clones of every parsed formula on the current sheet. The clones keep the original
		' object ID even when the cell is unlinked below, so the later checks still see that
		' reference.
		Dim wFormulaList As New List(Of CSapCellFormula) 'used to check for duplicate ranges

		For Each wWorksheet As Microsoft.Office.Interop.Excel.Worksheet In Globals.ThisWorkbook.Worksheets
			Dim wFormulaRange As Microsoft.Office.Interop.Excel.Range
			Try
				wFormulaRange = wWorksheet.UsedRange.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeFormulas, Microsoft.Office.Interop.Excel.XlSpecialCellsValue.xlErrors Or Microsoft.Office.Interop.Excel.XlSpecialCellsValue.xlTextValues)
			Catch
				wFormulaRange = Nothing
			End Try
			If wFormulaRange IsNot Nothing Then
				Try
					wFormulaList.Clear()

					For Each wArea As Microsoft.Office.Interop.Excel.Range In wFormulaRange.Areas
						' DoEvents lets pending window messages run between areas during a long
						' scan.
						System.Windows.Forms.Application.DoEvents()
						If wArea.Formula IsNot Nothing Then
							Dim wStructObj As CStructure = Nothing
							If TypeOf wArea.Formula Is String Then
								Dim wFormula As String = wArea.Formula
								If CSapCellFormula.IsValidFormula(wFormula) Then
									Dim wSapFormula As CSapCellFormula = CSapCellFormula.ParseFormula(wFormula)
									wFormulaList.Add(CType(wSapFormula.Clone, CSapCellFormula))
									If wSapFormula.ObjectId <> 0 Then
										' Two faults are checked: the referenced object does not
										' exist, or it exists but lists no entry for the formula's
										' CharId. In either case a warning is logged, the object
										' ID is set to 0 and the rebuilt formula is written to the
										' cell at once. The last log argument joins object ID,
										' sheet code name and CharId, for example "12Sheet1X".
										If Globals.ThisWorkbook.Structures.TryGetStructure(wSapFormula.ObjectId, wStructObj) = False Then
											aFrmCheckData.AddLogLine(frmCheckData.LogReason.CellClaimsToBelongToAnObjectWhichDoesNotExist, _
											 frmCheckData.LogSeverity.Warn, wWorksheet.Name, String.Empty, wSapFormula.CharId, String.Empty, wSapFormula.ObjectId, String.Empty, _
											 wSapFormula.ObjectId.ToString(Globalization.CultureInfo.InvariantCulture) & wWorksheet.GetCodeName & wSapFormula.CharId)
											wSapFormula.ObjectId = 0
											wArea.Formula = wSapFormula.BuildFormula()
										Else
											If Not wStructObj.StructureCharList.Any(Function(p) String.Compare(p.CharId, wSapFormula.CharId, StringComparison.InvariantCulture) = 0) Then
												aFrmCheckData.AddLogLine(frmCheckData.LogReason.CellClaimsToBelongToAnObjectWhichDoesNotHaveAnEntryForThisChar, _
												  frmCheckData.LogSeverity.Warn, wWorksheet.Name, String.Empty, wSapFormula.CharId, Globals.ThisWorkbook.LocalCache.GetText(String.Empty, wSapFormula.CharId, TextType.Char, String.Empty), wSapFormula.ObjectId, TAG_OBJECT & wSapFormula.ObjectId, _
												  wSapFormula.ObjectId.ToString(Globalization.CultureInfo.InvariantCulture) & wWorksheet.GetCodeName & wSapFormula.CharId)
												wSapFormula.ObjectId = 0
												wArea.Formula = wSapFormula.BuildFormula()
											End If
										End If
									End If
								End If
							ElseIf TypeOf wArea.Formula Is Object(,) Then
								Dim wAreaMatrix As Object(,) = CType(wArea.Formula, Object(,))
								Dim wAreaModified As Boolean = False
								' Arrays returned by Excel's Formula are 1-based, so both loops
								' run from 1 to the length of each dimension.
								For lRow As Integer = 1 To wAreaMatrix.GetLength(0)
									For lColumn As Integer = 1 To wAreaMatrix.GetLength(1)
										Dim wFormula As String = wAreaMatrix(lRow, lColumn)
										If CSapCellFormula.IsValidFormula(wFormula) Then
											Dim wSapFormula As CSapCellFormula = CSapCellFormula.ParseFormula(wFormula)
											wFormulaList.Add(CType(wSapFormula.Clone, CSapCellFormula))
											If wSapFormula.ObjectId <> 0 Then
												If Globals.ThisWorkbook.Structures.TryGetStructure(wSapFormula.ObjectId, wStructObj) = False Then
													aFrmCheckData.AddLogLine(frmCheckData.LogReason.CellClaimsToBelongToAnObjectWhichDoesNotExist, _
													 frmCheckData.LogSeverity.Warn, wWorksheet.Name, String.Empty, wSapFormula.CharId, String.Empty, wSapFormula.ObjectId, String.Empty, _
													 wSapFormula.ObjectId.ToString(Globalization.CultureInfo.InvariantCulture) & wWorksheet.GetCodeName & wSapFormula.CharId)
													wSapFormula.ObjectId = 0
													wAreaMatrix(lRow, lColumn) = wSapFormula.BuildFormula()
													wAreaModified = True
												Else
													If Not wStructObj.StructureCharList.Any(Function(p) String.Compare(p.CharId, wSapFormula.CharId, StringComparison.InvariantCulture) = 0) Then
														aFrmCheckData.AddLogLine(frmCheckData.LogReason.CellClaimsToBelongToAnObjectWhichDoesNotHaveAnEntryForThisChar, _
														 frmCheckData.LogSeverity.Warn, wWorksheet.Name, String.Empty, wSapFormula.CharId, Globals.ThisWorkbook.LocalCache.GetText(String.Empty, wSapFormula.CharId, TextType.Char, String.Empty), wSapFormula.ObjectId, TAG_OBJECT & wSapFormula.ObjectId, _
														 wSapFormula.ObjectId.ToString(Globalization.CultureInfo.InvariantCulture) & wWorksheet.GetCodeName & wSapFormula.CharId)
														wSapFormula.ObjectId = 0
														wAreaMatrix(lRow, lColumn) = wSapFormula.BuildFormula()
														wAreaModified = True
													End If
												End If
											End If
										End If
									Next
								Next
								' The whole array is written back in a single assignment, and only
								' when at least one cell was unlinked.
								If wAreaModified Then
									'*** In case that we changed a content of the array, save back to the cell
									wArea.Formula = wAreaMatrix
								End If
							End If
						End If
					Next wArea
					'** check for additional wrongly entered functions (wrong object/char tag)
					For Each wFormula As CSapCellFormula In wFormulaList
						System.Windows.Forms.Application.DoEvents()


						Dim wStructureObj As CStructure = Nothing
						' These checks run once per collected formula, so an object referenced by
						' several cells is checked, and its findings logged, once per cell.
						' Formulas with ID 0 or an unknown ID are skipped here.
						If Globals.ThisWorkbook.Structures.TryGetStructure(wFormula.ObjectId, wStructureObj) Then
							' The matrix used is the structure's active matrix, falling back to
							' the first assigned matrix, or Nothing when none is assigned.
							Dim wMatrixName As String = If(String.IsNullOrEmpty(wStructureObj.ActiveMatrix), wStructureObj.AssignedMatrixes.ElementAtOrDefault(0), wStructureObj.ActiveMatrix)
							Dim wDirection As DirectionType = DirectionType.None

							For Each lStructChar As String In wStructureObj.StructureCharList.Select(Function(p) p.CharId).ToArray
								Dim lCheckChar As String = lStructChar
								' A characteristic of the object that no formula on this sheet
								' uses, whatever its object, is reported and excluded from the
								' direction check.
								If wFormulaList.Any(Function(p) String.Compare(p.CharId, lCheckChar, StringComparison.InvariantCulture) = 0) = False Then 'character is not used in formulas at all -> not relevant
									aFrmCheckData.AddLogLine(frmCheckData.LogReason.ObjectDefinesACharNotUsedByAnyFormula, frmCheckData.LogSeverity.Warn, wWorksheet.Name, String.Empty, lStructChar, Globals.ThisWorkbook.LocalCache.GetText(String.Empty, lStructChar, TextType.Char, String.Empty), wStructureObj.ObjectID, TAG_OBJECT & wStructureObj.ObjectID.ToString(Globalization.CultureInfo.InvariantCulture), wStructureObj.ObjectID.ToString(Globalization.CultureInfo.InvariantCulture) & lStructChar & "20")
									Continue For
								End If

								'*** Check frame dimension
								' Single throws when the matrix header has no characteristic with
								' this CharId, or more than one. The outer Catch then ends every
								' remaining check for this sheet, including the removal of objects
								' without formulas.
								Dim lDefC As CCharacteristic = Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeader(wWorksheet.GetCodeName, wMatrixName, False).Characteristics.Single(Function(p) String.Compare(p.CharId, lCheckChar, StringComparison.InvariantCulture) = 0)
								' The first characteristic fixes the direction: Horizontal if its
								' referenced range spans more than one column, otherwise Vertical.
								' A later one that disagrees logs an error. For example, a first
								' range B2:D2 (3 columns) and a second range B5 (1 column) give
								' Horizontal and then a FrameDimensionInconclusive error.
								If Globals.ThisWorkbook.GetReferencedRange(lDefC.Value).Columns.Count > 1 Then
									If wDirection = DirectionType.None Then
										wDirection = DirectionType.Horizontal
									ElseIf wDirection <> DirectionType.Horizontal Then
										aFrmCheckData.AddLogLine(frmCheckData.LogReason.FrameDimensionInconclusive, frmCheckData.LogSeverity.Error, wWorksheet.Name, String.Empty, String.Empty, String.Empty, wStructureObj.ObjectID, TAG_OBJECT & wStructureObj.ObjectID.ToString(Globalization.CultureInfo.InvariantCulture), wStructureObj.ObjectID.ToString(Globalization.CultureInfo.InvariantCulture) & "22")
									End If
								Else
									If wDirection = DirectionType.None Then
										wDirection = DirectionType.Vertical
									ElseIf wDirection <> DirectionType.Vertical Then
										aFrmCheckData.AddLogLine(frmCheckData.LogReason.FrameDimensionInconclusive, frmCheckData.LogSeverity.Error, wWorksheet.Name, String.Empty, String.Empty, String.Empty, wStructureObj.ObjectID, TAG_OBJECT & wStructureObj.ObjectID.ToString(Globalization.CultureInfo.InvariantCulture), wStructureObj.ObjectID.ToString(Globalization.CultureInfo.InvariantCulture) & "22")
									End If
								End If
							Next

							' When the object's sheet code name differs from this sheet's, an info
							' line names the other sheet. It uses the sheet's display name if a
							' sheet with that code name exists, and the raw code name otherwise.
							If String.Compare(wStructureObj.SheetName, wWorksheet.GetCodeName, StringComparison.InvariantCulture) <> 0 Then
								Dim lSheet As Microsoft.Office.Interop.Excel.Worksheet = Globals.ThisWorkbook.GetSheetForCodeName(wStructureObj.SheetName)
								If lSheet Is Nothing Then
									aFrmCheckData.AddLogLine(frmCheckData.LogReason.CellClaimsToBelongToAnObjectWhichClaimsToBelongToAnotherWorksheet, _
									  frmCheckData.LogSeverity.Info, wWorksheet.Name, String.Empty, String.Empty, wStructureObj.SheetName, wStructureObj.ObjectID, TAG_SHEET & wStructureObj.SheetName, String.Empty)
								Else
									aFrmCheckData.AddLogLine(frmCheckData.LogReason.CellClaimsToBelongToAnObjectWhichClaimsToBelongToAnotherWorksheet, _
									  frmCheckData.LogSeverity.Info, wWorksheet.Name, String.Empty, String.Empty, lSheet.Name, wStructureObj.ObjectID, TAG_SHEET & wStructureObj.SheetName, String.Empty)
								End If
							End If
						End If
					Next
					' IDs are collected first and removed afterwards, so the collection is not
					' changed while wSheetStructureList, which comes from it, is still being
					' enumerated.
					Dim wObjectsToRemove As New List(Of Integer)

					'** Check for objects with no formulas
					Dim wSheetStructureList As IEnumerable(Of CStructure) = Globals.ThisWorkbook.Structures.GetStructuresForSheet(wWorksheet.GetCodeName)
					For Each wStructure As CStructure In wSheetStructureList
						Dim lCheckObjectId As Integer = wStructure.ObjectID
						' An object on this sheet that no collected formula references is reported
						' and removed. Cells unlinked earlier in this pass still count as
						' references, because the list holds their original IDs.
						If wFormulaList.Any(Function(p) p.ObjectId = lCheckObjectId) = False Then
							aFrmCheckData.AddLogLine(frmCheckData.LogReason.ObjectDefinedButNoCellsAtAll, frmCheckData.LogSeverity.Info, wWorksheet.Name, String.Empty, String.Empty, String.Empty, lCheckObjectId, lCheckObjectId.ToString(Globalization.CultureInfo.InvariantCulture) & "23", String.Empty)
							wObjectsToRemove.Add(lCheckObjectId)
						End If
					Next

					For Each lId As Integer In wObjectsToRemove
						Globals.ThisWorkbook.Structures.RemoveStructure(lId)
					Next lId
				Catch ex As Exception
					' Any exception ends the remaining checks for this sheet only. It is shown to
					' the user and logged, and the scan continues with the next worksheet.
					MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
					m_Log.Error("Unexpected exception when checking structure.", ex)
				End Try
			End If
		Next

	End Sub

#End Region
End Class
