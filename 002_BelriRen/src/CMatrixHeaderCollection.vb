' Keeps the workbook's matrix headers in a list and moves them to and from the workbook's XML
' storage objects. Load clears the list and parses every stored header into it. It then runs
' StructureHelper.OBJInit and, when connected, CheckBackup. Save first runs Backup(False) and then
' rewrites the storage list from the current headers. Lookups match a header by sheet code name
' plus matrix name, using culture-invariant comparison. Headers whose InteractiveMode is Error are
' left out of queries unless the caller asks to include deactivated ones, and UpdateMatrixOnline
' sets that mode on headers whose aspect definition cannot be read.
Imports System.ComponentModel
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Partial Friend Class CMatrixHeaderCollection
	Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CMatrixHeaderCollection))

	''' <summary>
	''' Declared WithEvents so that any add, remove, clear or item change raises ListChanged and
	''' sets m_isListChanged.
	''' </summary>
	Private WithEvents m_MatrixHeaderData As BindingList(Of CMatrixHeader)

	''' <summary>
	''' Set to True by ListChangedEventHandler on every list change; this class never sets it back
	''' to False.
	''' </summary>
	Private m_isListChanged As Boolean

	''' <summary>
	''' Stays Nothing after the parameterless constructor. In that case Backup, CheckBackup, Load
	''' and Save throw InvalidOperationException, UpdateMatrixOnline throws the ZCL exception, and
	''' NewMatrix adds no characteristics.
	''' </summary>
	Private m_SapWorkbook As ThisWorkbook

	Private Sub ListChangedEventHandler(sender As Object, e As System.ComponentModel.ListChangedEventArgs) _
		Handles m_MatrixHeaderData.ListChanged
		m_isListChanged = True
	End Sub

	Public Sub New()
		''' initialize member
		m_MatrixHeaderData = New BindingList(Of CMatrixHeader)
	End Sub

	''' <summary>
	''' Only this constructor supplies the workbook needed by the persistence and online members,
	''' and it rejects Nothing.
	''' </summary>
	Public Sub New(aSapWorkbook As ThisWorkbook)
		''' initialize member
		m_MatrixHeaderData = New BindingList(Of CMatrixHeader)

		If aSapWorkbook Is Nothing Then
			Throw New ArgumentNullException("aSapWorkbook", "Parameter aSapWorkbook is nothing.")
		End If
		''' assign construction parameter(s)
		m_SapWorkbook = aSapWorkbook
	End Sub

	''' <summary>
	''' Merges the current headers into the workbook's backup collection and creates that collection
	''' on first use. With aIsForRelease, every existing backup is first marked Released and every
	''' matching backup is then overwritten. Otherwise a matching backup is overwritten only when
	''' its timestamp is in the past and the header is dirty or the backup is flagged Metadata. A
	''' dirty header whose backup timestamp is not in the past only sets the Metadata flag, so a
	''' later call will copy it.
	''' </summary>
	Friend Sub Backup(aIsForRelease As Boolean)
		''' sanity check(s)
		If (m_SapWorkbook Is Nothing) Then
			Throw New InvalidOperationException("Cannot work with persistance inside CMatrixHeaderCollection object without valid CSapWorkbook instance.")
		End If
		''' perform save logic
		If (Globals.ThisWorkbook.MatrixHeadersBackups Is Nothing) Then
			Globals.ThisWorkbook.MatrixHeadersBackups = New CMatrixBackupHeaderCollectionXml()
		End If
		If (aIsForRelease) Then
			For Each matrixBackupHeader As CMatrixBackupHeaderXml In Globals.ThisWorkbook.MatrixHeadersBackups.MatrixHeaders
				matrixBackupHeader.Action = MatrixHeaderUndoType.Released
			Next
		End If
		For Each matrixHeader As CMatrixHeader In m_MatrixHeaderData
			Dim sheetCodeName = matrixHeader.SheetCodeName
			Dim matrixName = matrixHeader.MatrixName
			' SingleOrDefault throws if two backups share the same sheet code name and matrix
			' name, so the backup list must hold at most one entry per pair.
			Dim matrixBackupHeader As CMatrixBackupHeaderXml = Globals.ThisWorkbook.MatrixHeadersBackups.MatrixHeaders.SingleOrDefault(Function(p)
				Return ((String.Compare(sheetCodeName, p.SheetCodeName, StringComparison.InvariantCulture) = 0) AndAlso (String.Compare(matrixName, p.MatrixName, StringComparison.InvariantCulture) = 0))
			End Function)
			' A header with no backup always gets one, whether or not it is dirty and whether or
			' not this is a release.
			If (matrixBackupHeader Is Nothing) Then
				matrixBackupHeader = New CMatrixBackupHeaderXml()
				matrixHeader.AssignHeaderTo(matrixBackupHeader)
				matrixHeader.AssignCharacteristicsTo(matrixBackupHeader, Nothing)
				matrixBackupHeader.Timestamp = DateTime.Now
				Globals.ThisWorkbook.MatrixHeadersBackups.MatrixHeaders.Add(matrixBackupHeader)
			ElseIf aIsForRelease OrElse DateTime.Now > matrixBackupHeader.Timestamp Then
				If aIsForRelease OrElse matrixHeader.IsDirty OrElse (matrixBackupHeader.Action = MatrixHeaderUndoType.Metadata) Then
					matrixHeader.AssignHeaderTo(matrixBackupHeader)
					matrixHeader.AssignCharacteristicsTo(matrixBackupHeader, Nothing)
					matrixBackupHeader.Timestamp = DateTime.Now
				End If
			ElseIf matrixHeader.IsDirty Then
				matrixBackupHeader.Action = MatrixHeaderUndoType.Metadata
			End If
		Next
	End Sub

	''' <summary>
	''' The undo dialog is considered only when lock information exists. Its mode depends on whether
	''' the workbook has its own password, and it is shown only if Initialize put at least one node
	''' into the tree.
	''' </summary>
	Friend Sub CheckBackup()
		''' sanity check(s)
		If (m_SapWorkbook Is Nothing) Then
			Throw New InvalidOperationException("Cannot work with persistance inside CMatrixHeaderCollection object without valid CSapWorkbook instance.")
		End If
		''' perform load logic
		If (Globals.ThisWorkbook.LockInfoStorage IsNot Nothing) Then
			Using form = New frmUndo()
				If (m_SapWorkbook.HasMyPassword) Then
					form.Initialize(frmUndo.Mode.LogonToReleasedAndLockedSheet, Globals.ThisWorkbook.MatrixHeadersBackups)
				Else
					form.Initialize(frmUndo.Mode.LogonToReleasedSheet, Globals.ThisWorkbook.MatrixHeadersBackups)
				End If
				If (form.tvList.Nodes.Count > 0) Then
					form.ShowDialog()
				End If
			End Using
		End If
	End Sub

	''' <summary>
	''' Returns False for null or empty input instead of throwing, and also finds headers in Error
	''' mode.
	''' </summary>
	Public Function ExistMatrixHeader(aSheetCodeName As String, aMatrixName As String) As Boolean
		''' sanity check(s)
		If (String.IsNullOrEmpty(aSheetCodeName)) Then
			Return False
		End If
		If (String.IsNullOrEmpty(aMatrixName)) Then
			Return False
		End If
		''' obtain the index for matrix definition
		Dim matrixData As CMatrixHeader = Nothing
		Return GetProperData(aSheetCodeName, aMatrixName, matrixData)
	End Function

	''' <summary>
	''' Has three outcomes: the header when found; Nothing when it is in Error mode and
	''' aIncludingDeactive is False; and a CSapWorkbookException when no header matches the pair.
	''' </summary>
	Public Function GetMatrixHeader(aSheetCodeName As String, aMatrixName As String, Optional aIncludingDeactive As Boolean = False) As CMatrixHeader
		''' sanity check(s)
		If (String.IsNullOrEmpty(aSheetCodeName)) Then
			Throw New ArgumentException("Parameter is null or empty string.", "aSheetCodeName")
		End If
		If (String.IsNullOrEmpty(aMatrixName)) Then
			Throw New ArgumentException("Parameter is null or empty string.", "aMatrixName")
		End If
		''' obtain the index for matrix definition
		Dim matrixData As CMatrixHeader = Nothing
		If (GetProperData(aSheetCodeName, aMatrixName, matrixData)) Then
			If (aIncludingDeactive) Then
				Return matrixData
			Else
				If (matrixData.InteractiveMode = MatrixModeType.Error) Then
					Return Nothing
				Else
					Return matrixData
				End If
			End If
		End If
		Throw New CSapWorkbookException("Matrix (sheetCodeName=" + aSheetCodeName + "; MatrixName=" + aMatrixName + ") does not exist.", System.Windows.Forms.MessageBoxIcon.Error)
	End Function

	''' <summary>
	''' Without aIncludingDeactive, headers in Error mode are not counted.
	''' </summary>
	Public Function Count(Optional aIncludingDeactive As Boolean = False) As Integer
		If aIncludingDeactive Then
			Return m_MatrixHeaderData.Count
		Else
			Return m_MatrixHeaderData.Where(Function(p) p.InteractiveMode <> MatrixModeType.Error).Count()
		End If
	End Function

	Public Function GetMatrixHeaders(Optional aIncludingDeactive As Boolean = False) As IEnumerable(Of CMatrixHeader)
		If aIncludingDeactive Then
			' ToArray returns a snapshot, so a caller such as Update can delete headers while
			' iterating. The filtered branch instead returns a lazy query over the live list.
			Return m_MatrixHeaderData.ToArray()
		Else
			Return m_MatrixHeaderData.Where(Function(p) p.InteractiveMode <> MatrixModeType.Error)
		End If
	End Function

	''' <summary>
	''' Both branches return lazy queries over the live list. A null aSheetCodeName matches headers
	''' whose SheetCodeName is also null, because String.Compare treats two nulls as equal.
	''' </summary>
	Public Function GetMatrixHeaders(aSheetCodeName As String, Optional aIncludingDeactive As Boolean = False) As IEnumerable(Of CMatrixHeader)
		If aIncludingDeactive Then
			Return m_MatrixHeaderData.Where(Function(p) String.Compare(aSheetCodeName, p.SheetCodeName, StringComparison.InvariantCulture) = 0)
		Else
			Return m_MatrixHeaderData.Where(Function(p)
				Return ((String.Compare(aSheetCodeName, p.SheetCodeName, StringComparison.InvariantCulture) = 0) AndAlso Not (p.InteractiveMode = MatrixModeType.Error))
			End Function)
		End If

	End Function

	''' <summary>
	''' Collects distinct CharIds, compared case-sensitively, across all headers including those in
	''' Error mode.
	''' </summary>
	Public Function GetCharIds() As IEnumerable(Of String)
		Dim charIdCollector = New HashSet(Of String)(StringComparer.InvariantCulture)
		For Each matrixHeader As CMatrixHeader In m_MatrixHeaderData
			For Each characteristic As CCharacteristic In matrixHeader.Characteristics
				charIdCollector.Add(characteristic.CharId)
			Next
		Next
		Return charIdCollector
	End Function

	''' <summary>
	''' Calls Delete on the header before removing it from the list. If the removal succeeds and the
	''' header was the active matrix of its sheet, the first remaining header on that sheet (Error
	''' mode included) becomes active, or the active name is set to an empty string when none
	''' remain.
	''' </summary>
	Public Function DeleteMatrixHeader(aMatrixHeader As CMatrixHeader, Optional aRemoveFromSheet As Boolean = False) As Boolean
		''' sanity check(s)
		If aMatrixHeader Is Nothing Then
			Return False
		End If
		aMatrixHeader.Delete(aRemoveFromSheet)
		Dim retVal = m_MatrixHeaderData.Remove(aMatrixHeader)
		'set active matrix to next available matrix on same sheet
		If (retVal AndAlso String.Compare(Globals.ThisWorkbook.ActiveMatrixes.GetActiveMatrixName(aMatrixHeader.SheetCodeName), aMatrixHeader.MatrixName, StringComparison.InvariantCulture) = 0) Then
			Dim firstMatrix As CMatrixHeader = m_MatrixHeaderData.FirstOrDefault(Function(p) String.Compare(aMatrixHeader.SheetCodeName, p.SheetCodeName, StringComparison.InvariantCulture) = 0)

			If firstMatrix Is Nothing Then
				Globals.ThisWorkbook.ActiveMatrixes.SetActiveMatrixName(aMatrixHeader.SheetCodeName, String.Empty)
			Else
				Globals.ThisWorkbook.ActiveMatrixes.SetActiveMatrixName(aMatrixHeader.SheetCodeName, firstMatrix.MatrixName)
			End If
		End If

		Return retVal
	End Function

	''' <summary>
	''' Rejects a sheet/matrix pair that already exists with the MNA message, then creates a dirty
	''' header in Initialization mode with the defaults below.
	''' </summary>
	Public Function NewMatrix(aSheetCodeName As String, aMatrixName As String, aAspectId As String) As CMatrixHeader
		''' sanity check(s)
		If (String.IsNullOrEmpty(aSheetCodeName)) Then
			Throw New ArgumentException("Parameter aSheetCodeName is null or empty string.", "aSheetCodeName")
		End If
		If (String.IsNullOrEmpty(aMatrixName)) Then
			Throw New ArgumentException("Parameter aMatrixName is null or empty string.", "aMatrixName")
		End If
		''' obtain the index for matrix definition
		Dim matrixData As CMatrixHeader = Nothing
		If (GetProperData(aSheetCodeName, aMatrixName, matrixData)) Then
			Throw New CSapWorkbookException(R3Text("MNA", Nothing), Windows.Forms.MessageBoxIcon.Error)
		End If

		''' create new matrix
		matrixData = New CMatrixHeader(aSheetCodeName, aMatrixName, aAspectId)
		''' further defaults
		matrixData.IsDirty = True
		matrixData.IsShowCurrency = False
		matrixData.SignHandling = SignHandlingType.ReverseIfNegative
		matrixData.InteractiveMode = MatrixModeType.Initialization
		matrixData.OutputCol = 0
		matrixData.OutputRow = 0
		matrixData.IsDataEntry = False
		matrixData.ScalingFactor = 1
		matrixData.UpdateMode = UpdateModeType.ValueUpdate
		matrixData.CanAddDefaults = False
		matrixData.IsPostEmpty = False
		matrixData.CanDisplayEmptyCol = True
		matrixData.CanDisplayEmptyRow = True
		matrixData.CanDoPreparation = True
		' When not connected, the new header has no characteristics; UpdateMatrixOnline later adds
		' any that the aspect definition lists.
		If (m_SapWorkbook IsNot Nothing AndAlso m_SapWorkbook.IsConnected) Then
			For Each characteristic As CCharDefinition In m_SapWorkbook.SAPConnection.AspectDefinitionList(matrixData.AspectId)
				matrixData.Characteristics.Add(New CCharacteristic(characteristic))
			Next
		End If
		''' add to local collection
		m_MatrixHeaderData.Add(matrixData)
		''' return
		Return matrixData
	End Function

	''' <summary>
	''' Parses the XML, rejects a duplicate sheet/matrix pair, and registers workbook names before
	''' the header joins the list.
	''' </summary>
	Public Function AddMatrix(aMatrixHeaderXml As CMatrixHeaderXml) As CMatrixHeader
		''' sanity check(s)
		If aMatrixHeaderXml Is Nothing Then
			Throw New ArgumentNullException("aMatrixHeaderXml", "Parameter aMatrixHeaderXml is nothing")
		End If
		''' declaration(s) and parse from xml
		Dim matrixHeader As CMatrixHeader = CMatrixHeader.Parse(aMatrixHeaderXml)
		''' obtain the index for matrix definition
		Dim matrixData As CMatrixHeader = Nothing
		If (GetProperData(matrixHeader.SheetCodeName, matrixHeader.MatrixName, matrixData)) Then
			Throw New CSapWorkbookException(R3Text("MNA", Nothing), Windows.Forms.MessageBoxIcon.Error)
		End If
		For Each characteristic As CCharacteristicXml In aMatrixHeaderXml.Characteristics
			' Characteristics without RefersTo register no workbook name.
			If String.IsNullOrEmpty(characteristic.RefersTo) Then
			Else
				''' by location
				m_SapWorkbook.Names.Add(characteristic.Id, characteristic.RefersTo)
			End If
		Next
		''' add to local collection
		m_MatrixHeaderData.Add(matrixHeader)
		''' return
		Return matrixHeader
	End Function

	''' <summary>
	''' Linear scan where the first match wins; aMatrixData is left unchanged when nothing matches.
	''' </summary>
	Private Function GetProperData(aSheetCodeName As String, aMatrixName As String, ByRef aMatrixData As CMatrixHeader) As Boolean
		For Each matrixDataCandidate As CMatrixHeader In m_MatrixHeaderData
			If ((String.Compare(aSheetCodeName, matrixDataCandidate.SheetCodeName, StringComparison.InvariantCulture) = 0) AndAlso (String.Compare(aMatrixName, matrixDataCandidate.MatrixName, StringComparison.InvariantCulture) = 0)) Then
				aMatrixData = matrixDataCandidate
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Refreshes each header's characteristics from its aspect definition. A header in Error mode
	''' is switched to Update so that it is retried. Characteristics missing from the header are
	''' added with a ST5 warning, existing ones are refreshed with AssignFromCharDef, and
	''' characteristics not in the definition are kept.
	''' </summary>
	Friend Sub UpdateMatrixOnline()
		Dim charId As String
		If m_SapWorkbook Is Nothing OrElse Not m_SapWorkbook.IsConnected Then
			Throw New CSapWorkbookException(R3Text("ZCL", Nothing), Windows.Forms.MessageBoxIcon.Error)
		End If
		Dim characteristic As CCharacteristic
		' One message object is shared across headers and replaced only after it has collected
		' messages. A header that produces no messages leaves it in place, and its MessageText is
		' overwritten by the next header.
		Dim headerMessage As CHeaderMessage = New CHeaderMessage()
		Dim headerMessages As List(Of CHeaderMessage) = New List(Of CHeaderMessage)()
		For Each current As CMatrixHeader In m_MatrixHeaderData
			If current.InteractiveMode = MatrixModeType.Error Then
				current.InteractiveMode = MatrixModeType.Update
			End If
			headerMessage.MessageText = current.MatrixName
			Try
				For Each item As CCharDefinition In m_SapWorkbook.SAPConnection.AspectDefinitionList(current.AspectId)
					charId = item.CharId
					characteristic = current.Characteristics.SingleOrDefault(Function(p) String.Compare(p.CharId, charId, StringComparison.InvariantCulture) = 0)

					If characteristic Is Nothing Then
						current.Characteristics.Add(New CCharacteristic(item))
						headerMessage.MessageType = MessageType.Warning
						headerMessage.Messages.Add(New CMessage() With {
								.MessageText = R3Message("ST5", current.MatrixName, charId, Nothing),
								.MessageType = MessageType.Warning
							})
						m_Log.Warn(R3Message("ST5", current.MatrixName, charId, Nothing))
					Else
						characteristic.AssignFromCharDef(item)
					End If
				Next
			Catch ex As Exception
				If m_Log.IsErrorEnabled Then
					m_Log.Error(current.MatrixName & ": " & R3Text("ST4", Nothing), ex)
				End If
				headerMessage.MessageType = MessageType.Warning
				headerMessage.Messages.Add(New CMessage() With {
						.MessageText = R3Text("ST4", Nothing),
						.MessageType = MessageType.Warning
					})
				current.InteractiveMode = MatrixModeType.Error
				If String.Compare(current.AspectId, Globals.ThisWorkbook.AspectId, StringComparison.InvariantCulture) = 0 Then
					Globals.ThisWorkbook.AspectId = String.Empty
				End If
			Finally
				' Runs whether or not an exception occurred, so a header's warnings are kept even
				' when its update failed.
				If headerMessage.Messages.Count > 0 Then
					headerMessages.Add(headerMessage)
					headerMessage = New CHeaderMessage()
				End If
			End Try
		Next
		Dim isNewInstance As Boolean
		If headerMessages.Count > 0 Then
			' The message log form is shown non-modally, and only when at least one header
			' produced messages.
			Dim messageLogForm As frmMessageLog = DirectCast(Globals.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmMessageLog), isNewInstance), frmMessageLog)
			messageLogForm.AddMessages(headerMessages)
			messageLogForm.Show()
		End If
	End Sub

	Public Sub Clear()
		m_MatrixHeaderData.Clear()
	End Sub

	''' <summary>
	''' Deletes, without removing anything from the sheet, each header whose sheet code name matches
	''' no worksheet in the workbook. It iterates the snapshot from GetMatrixHeaders(True), so
	''' removals do not disturb the loop.
	''' </summary>
	Public Sub Update()
		Dim aSheetCodeNames = New List(Of String)()
		For Each worksheet As Microsoft.Office.Interop.Excel.Worksheet In Globals.ThisWorkbook.Worksheets
			aSheetCodeNames.Add(worksheet.GetCodeName())
		Next
		Dim data = GetMatrixHeaders(True)
		For Each matrixHeader In data
			If Not aSheetCodeNames.Exists(Function(p)
				Return (p = matrixHeader.SheetCodeName)
			End Function) Then
				DeleteMatrixHeader(matrixHeader)
			End If
		Next
	End Sub

	Friend Sub Load()
		''' sanity check(s)
		If (m_SapWorkbook Is Nothing) Then
			Throw New InvalidOperationException("Cannot work with persistance inside CMatrixHeaderCollection object without valid CSapWorkbook instance.")
		End If
		''' perform load logic
		m_MatrixHeaderData.Clear()
		If (Globals.ThisWorkbook.MatrixCollectionStorage IsNot Nothing) Then
			For Each storage As CMatrixHeaderXml In Globals.ThisWorkbook.MatrixCollectionStorage.MatrixHeaders
				m_MatrixHeaderData.Add(CMatrixHeader.Parse(storage))
			Next
		End If


		' Runs after the list is filled and before the undo check.
		StructureHelper.OBJInit()
		If (m_SapWorkbook.IsConnected) Then
			CheckBackup()
		End If
	End Sub

	''' <summary>
	''' Backup(False) runs before the storage is rewritten, so the backups reflect the headers being
	''' saved. An existing storage list is cleared rather than replaced.
	''' </summary>
	Friend Sub Save()
		''' sanity check(s)
		If (m_SapWorkbook Is Nothing) Then
			Throw New InvalidOperationException("Cannot work with persistance inside CMatrixHeaderCollection object without valid CSapWorkbook instance.")
		End If
		m_Log.Info("Saving matrix definitions BEGIN")
		Backup(False)
		If (Globals.ThisWorkbook.MatrixCollectionStorage Is Nothing) Then
			Globals.ThisWorkbook.MatrixCollectionStorage = New CMatrixHeaderCollectionXml()
		Else
			Globals.ThisWorkbook.MatrixCollectionStorage.MatrixHeaders.Clear()
		End If
		For Each matrixHeader As CMatrixHeader In m_MatrixHeaderData
			Globals.ThisWorkbook.MatrixCollectionStorage.MatrixHeaders.Add(matrixHeader.Write)
		Next
		' Lets pending Windows messages be processed before the end of the save is logged.
		System.Windows.Forms.Application.DoEvents()
		m_Log.Info("Saving matrix definitions END")

	End Sub

	''' <summary>
	''' Writes each header's AsString on one line, followed by its characteristics, each indented by
	''' four spaces.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim builder As Text.StringBuilder = New Text.StringBuilder()
		For Each matrixHeader In m_MatrixHeaderData
			builder.AppendLine(matrixHeader.AsString)
			For Each characteristic As CCharacteristic In matrixHeader.Characteristics
				builder.Append("    ")
				builder.AppendLine(characteristic.ToString(Nothing))
			Next

		Next
		Return builder.ToString()
	End Function

End Class
