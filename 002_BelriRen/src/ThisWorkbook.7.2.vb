' Provides the workbook-level helpers of the SAP add-in. It maps worksheet code names to sheets,
' finds the active matrix header of a sheet, and builds a read-time signature from the matrix
' update times. It caches non-modal forms by type and hands fetch and refresh requests to
' m_Scheduler. MatrixStructureAnalyse fills a matrix structure cache that is shared through
' m_MatrixStructure, m_MatrixStructureName and m_SheetStructureName, and MatrixStructureInvalidate
' must reset all three together. The remaining members are thin wrappers over Excel ranges, names
' and protection.
Option Strict On
Option Explicit On
Option Infer Off

Imports BelriRen.Configuration

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices

Imports Microsoft.Office.Interop.Excel

Imports SAPConsBase
Imports SAPConsBase.BaseClasses
Imports SAPConsBase.Configuration

Imports SAPConsAccess
Imports SAPConsAccess.R3Client
Imports SAPConsAccess.R3Component

Imports SAPConsR3
Imports SAPConsR3.Dashboards
Imports SAPConsR3.Transactions


<System.Runtime.InteropServices.ComVisible(True), Global.Microsoft.VisualBasic.ComClass()> Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    ''' <summary>
    ''' Returns the display name of the first worksheet whose code name matches aCodeName exactly
    ''' and case-sensitively; an empty input and a missing sheet both give an empty string, so
    ''' callers cannot tell them apart.
    ''' </summary>
    Friend Function GetSheetNameForCodeName(ByVal aCodeName As String) As String
        If String.IsNullOrEmpty(aCodeName) Then
            Return String.Empty
        End If

        For Each lWorksheet As Worksheet In Me.Worksheets
            If String.Compare(WorksheetExtensions.GetCodeName(lWorksheet), aCodeName, StringComparison.InvariantCulture) = 0 Then
                Return lWorksheet.Name
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same lookup as GetSheetNameForCodeName, but returns the worksheet object itself, or Nothing
    ''' when the input is empty or no sheet matches.
    ''' </summary>
    Friend Function GetSheetForCodeName(ByVal aCodename As String) As Worksheet
        If String.IsNullOrEmpty(aCodename) Then
            Return Nothing
        End If

        For Each lWorksheet As Worksheet In Me.Worksheets
            If String.Compare(WorksheetExtensions.GetCodeName(lWorksheet), aCodename, StringComparison.InvariantCulture) = 0 Then
                Return lWorksheet
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when the sheet has no active matrix name. If the recorded name no longer
    ''' resolves to a header, the name is cleared and a warning is logged, so later calls return
    ''' Nothing at once instead of failing again.
    ''' </summary>
    Friend Function GetActiveMatrixHeader(ByVal aSheetName As String) As CMatrixHeader
        Dim lMatrixName As String
        Dim lMatrixHeader As CMatrixHeader = Nothing

        lMatrixName = ActiveMatrixes.GetActiveMatrixName(aSheetName)
        If Not String.IsNullOrEmpty(lMatrixName) Then
            Try
                lMatrixHeader = MatrixHeaders.GetMatrixHeader(aSheetName, lMatrixName, False)
            Catch ex As CSapWorkbookException
                ActiveMatrixes.SetActiveMatrixName(aSheetName, String.Empty)
                m_Log.Warn("Matrix name """ & lMatrixName & """ does not exist on sheet """ & aSheetName & """. This matrix name was removed from the list of active matrix names.")
            End Try
        End If

        Return lMatrixHeader
    End Function

    Friend Sub UpdateSignature()
        ' Without the workbook password nothing is written and TextReadTime keeps its previous
        ' value.
        If Not Globals.ThisWorkbook.HasMyPassword Then
            Return
        End If

        Dim lSystemName, lUserName As String
        Dim lNewestTime As Date
        Dim lNewestMatrix As String
        ' Oldest starts at MaxValue and newest at MinValue, so the first real timestamp replaces
        ' both; headers whose TimeLastUpdate is MinValue count as never read and are skipped.
        Dim lOldestTime As Date = Date.MaxValue
        lNewestTime = Date.MinValue
        lUserName = String.Empty
        lSystemName = String.Empty
        Dim lOldestMatrix As String = String.Empty
        lNewestMatrix = String.Empty

        Dim lMatrixHeader As CMatrixHeader
        For Each lMatrixHeader In MatrixHeaders.GetMatrixHeaders(False)
            If Date.Compare(lMatrixHeader.TimeLastUpdate, Date.MinValue) <> 0 Then
                ' The strict comparisons keep the first header on ties. User and system names come
                ' from the newest matrix only. Example: A at 10:00, B at 12:00 and C at MinValue
                ' give oldest 10:00 (A) and newest 12:00 (B); C is ignored.
                If Date.Compare(lMatrixHeader.TimeLastUpdate, lNewestTime) > 0 Then
                    lNewestTime = lMatrixHeader.TimeLastUpdate
                    lNewestMatrix = lMatrixHeader.MatrixName
                    lUserName = lMatrixHeader.UserName
                    lSystemName = lMatrixHeader.SystemName
                End If
                If Date.Compare(lMatrixHeader.TimeLastUpdate, lOldestTime) < 0 Then
                    lOldestTime = lMatrixHeader.TimeLastUpdate
                    lOldestMatrix = lMatrixHeader.MatrixName
                End If
            End If
        Next

        ' A newest time still at MinValue means no header was ever updated, so only the single
        ' "PNO" text is shown.
        If Date.Compare(lNewestTime, Date.MinValue) = 0 Then
            TextReadTime = Declaration.R3Text("PNO", Nothing)
        Else
            Me.TextReadTime = String.Concat(Declaration.R3Text("PLO", Nothing), Environment.NewLine,
                                            Declaration.R3Text("POL", Nothing), lOldestTime, " (", lOldestMatrix, ")", Environment.NewLine,
                                            Declaration.R3Text("PNW", Nothing), lNewestTime, " (", lNewestMatrix, ")", Environment.NewLine,
                                            Declaration.R3Text("ULA", Nothing), Environment.NewLine,
                                            Declaration.R3Text("USN", Nothing), ": ", lUserName, " (", lSystemName, ")")
        End If
    End Sub

    ''' <summary>
    ''' Keeps one form per type in m_NonmodalForms and creates it through its public parameterless
    ''' constructor when it is absent, so aType must be a Form with such a constructor;
    ''' aIsNewInstance tells the caller whether the form still needs setting up.
    ''' </summary>
    Friend Function GetInstanceOfNonModalForm(ByVal aType As Type, ByRef aIsNewInstance As Boolean) As System.Windows.Forms.Form
        Dim lForm As System.Windows.Forms.Form = Nothing

        ' A form closed by the user is disposed, so it is treated as absent and replaced in the
        ' dictionary by a fresh instance.
        If m_NonmodalForms.TryGetValue(aType, lForm) AndAlso lForm.IsDisposed Then
            lForm = Nothing
        End If

        If lForm Is Nothing Then
            lForm = CType(aType.GetConstructor(New Type() {}).Invoke(Nothing), System.Windows.Forms.Form)
            m_NonmodalForms(aType) = lForm
            aIsNewInstance = True
        Else
            aIsNewInstance = False
        End If

        Return lForm
    End Function

    ''' <summary>
    ''' These four methods only forward to m_Scheduler; the actual fetch or refresh happens when the
    ''' scheduler runs it, not during this call.
    ''' </summary>
    Friend Sub SheduleOperationGetMatrix(ByVal aMatrixHeader As CMatrixHeader)
        m_Scheduler.SheduleOperationGetMatrix(aMatrixHeader)
    End Sub
    Friend Sub SheduleOperationGetAllOnWorkbook()
        m_Scheduler.ScheduleOperationGetWKB()
    End Sub
    Friend Sub SheduleOperationGetAllOnWorksheet(ByVal aWsCodename As String)
        m_Scheduler.ScheduleOperationGetWKS(aWsCodename)
    End Sub
    Friend Sub SheduleOperationRefreshObject(ByVal aObjectId As Integer)
        m_Scheduler.SheduleOperationRefreshObject(aObjectId)
    End Sub

    '** Private members (internal implementation) 
    Friend ReadOnly Property MatrixStructure() As IList(Of CMatrixStructureItem)
        Get
            Return m_MatrixStructure
        End Get
    End Property
    Friend Sub MatrixStructureInvalidate()
        ' Clearing both names along with the list makes sure the next MatrixStructureAnalyse
        ' rebuilds, even for the same matrix.
        m_MatrixStructure.Clear()
        m_MatrixStructureName = String.Empty
        m_SheetStructureName = String.Empty
    End Sub
    ''' <summary>
    ''' Builds one CMatrixStructureItem per characteristic, holding the orientation, the key row or
    ''' column, the text row or column and the indent flags read from the cell formulae, then caches
    ''' the list under the sheet code name and matrix name.
    ''' </summary>
    Friend Sub MatrixStructureAnalyse(ByVal aMatrixHeader As CMatrixHeader)

        If aMatrixHeader Is Nothing Then
            Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing.")
        End If

        ' Cache hit when sheet and matrix match and the list is not empty; an empty result never
        ' counts as cached, so a matrix without characteristics is analysed again on every call.
        If String.Compare(aMatrixHeader.SheetCodeName, m_SheetStructureName, StringComparison.InvariantCulture) = 0 AndAlso String.Compare(aMatrixHeader.MatrixName, m_MatrixStructureName, StringComparison.InvariantCulture) = 0 AndAlso m_MatrixStructure.Count > 0 Then
            Return
        End If

        MatrixStructureInvalidate()

        Me.StatusBarText = R3Message("SHA", Me.GetSheetNameForCodeName(aMatrixHeader.SheetCodeName), aMatrixHeader.MatrixName, Nothing)

        Try
            ' Lets Excel repaint the status bar message before the possibly long cell scan starts.
            System.Windows.Forms.Application.DoEvents()

            ' Returns before the names are stored, so nothing is cached; the Finally block still
            ' clears the status bar.
            If aMatrixHeader.Characteristics.Count = 0 Then
                m_MatrixStructure.Clear()
                Me.StatusBarText = String.Empty

                Return
            End If

            For Each lCharacteristic As CCharacteristic In aMatrixHeader.Characteristics

                Dim lMatrixStructureItem As New CMatrixStructureItem()
                lMatrixStructureItem.CharId = lCharacteristic.CharId
                lMatrixStructureItem.ValueId = lCharacteristic.Value

                ' A characteristic without a range, or whose range cannot be resolved, gets zero
                ' key and text references and keeps its direction as constructed.
                If String.IsNullOrEmpty(lCharacteristic.Value) Then
                    lMatrixStructureItem.KeyReference = 0
                    lMatrixStructureItem.TextReference = 0
                Else
                    If Not IsRangeReferenced(lCharacteristic.Value) Then
                        lMatrixStructureItem.KeyReference = 0
                        lMatrixStructureItem.TextReference = 0
                    Else
                        Dim lLocalRange As Range
                        lLocalRange = Me.GetAppRange(lCharacteristic.Value)

                        ' Orientation comes from the range shape. Example: A5:A20 has 16 rows and
                        ' one column, so Direction becomes Upper and KeyReference is 1. A range
                        ' with several rows and columns ends as Left, because the second check
                        ' overrides the first. A single cell sets neither, so the scan below is
                        ' skipped.
                        If lLocalRange.Rows.Count <> 1 Then
                            lMatrixStructureItem.Direction = DirectionType.Upper
                            lMatrixStructureItem.KeyReference = lLocalRange.Column
                        End If
                        If lLocalRange.Columns.Count <> 1 Then
                            lMatrixStructureItem.Direction = DirectionType.Left
                            lMatrixStructureItem.KeyReference = lLocalRange.Row
                        End If
                        If lMatrixStructureItem.Direction <> DirectionType.None Then
                            Dim lAnyKeyIndent As Boolean = False

                            ' Every valid formula overwrites the item's type and indent
                            ' properties, so the values of the last parsed cell win.
                            For Each lKeyCell As Range In lLocalRange.Cells
                                Dim lCellFormulaValue As String
                                ' The initializer resets this flag for each cell, while
                                ' lAnyKeyIndent accumulates across all cells of the range.
                                Dim lAddressManipulated As Boolean = False
                                lCellFormulaValue = CStr(lKeyCell.Formula)

                                If CSapCellFormula.IsValidFormula(lCellFormulaValue) Then
                                    Dim lKeyParsedFormula As CSapCellFormula
                                    lKeyParsedFormula = CSapCellFormula.ParseFormula(lCellFormulaValue)
                                    lMatrixStructureItem.TextTypeKeyColumn = lKeyParsedFormula.TextType

                                    lMatrixStructureItem.CanIndentHierarchy = lKeyParsedFormula.Indent <> 0
                                    lMatrixStructureItem.LazyCompound = lKeyParsedFormula.LazyCompound

                                    lAddressManipulated = lAddressManipulated OrElse lMatrixStructureItem.CanIndentHierarchy
                                End If

                                ' The text cell sits just after the key cell. Example: a key in
                                ' column 3 with direction Upper gives TextReference 4, and the
                                ' formula is read from the cell to its right.
                                If BelriRen.CSapRange.IsTextCell(lKeyCell, lMatrixStructureItem.Direction, False) Then
                                    If lMatrixStructureItem.Direction = DirectionType.Upper Then
                                        lMatrixStructureItem.TextReference = lKeyCell.Column + 1
                                        lCellFormulaValue = CStr(lKeyCell.Offset(0, 1).Formula)
                                    Else
                                        lMatrixStructureItem.TextReference = lKeyCell.Row + 1
                                        lCellFormulaValue = CStr(lKeyCell.Offset(1, 0).Formula)
                                    End If
                                    If CSapCellFormula.IsValidFormula(lCellFormulaValue) Then
                                        Dim lTextParsedFormula As CSapCellFormula
                                        lTextParsedFormula = CSapCellFormula.ParseFormula(lCellFormulaValue)
                                        lMatrixStructureItem.TextTypeTextColumn = lTextParsedFormula.TextType

                                        lMatrixStructureItem.CanIndentText = lTextParsedFormula.Indent <> 0

                                        lAnyKeyIndent = lAnyKeyIndent OrElse lMatrixStructureItem.CanIndentText
                                    Else
                                        ' A neighbour without a valid formula resets TextReference
                                        ' to 0, even if an earlier cell had set it.
                                        lMatrixStructureItem.TextReference = 0
                                    End If
                                End If

                                ' Scanning stops once the current key formula has an indent and
                                ' some text formula so far had one.
                                If lAddressManipulated AndAlso lAnyKeyIndent Then Exit For
                            Next
                        End If
                    End If
                End If

                m_MatrixStructure.Add(lMatrixStructureItem)

            Next

            ' The names are stored only after the loop ends, so a partial list left by an
            ' exception cannot match the cache check for this header.
            m_SheetStructureName = aMatrixHeader.SheetCodeName
            m_MatrixStructureName = aMatrixHeader.MatrixName
        Finally
            Me.StatusBarText = String.Empty
        End Try
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ' Checks whether a range is referenced (e. g. if a sap dashboard is copied and pasted into an other empty worksheet,
    ' no sap formula is broken, but the sap formulae still point to the defined range is an other worksheet.
    ' This copy and past operation is allowed right now.
    ' In this case the dashboard should not be visible, because the sap formulae so not point to cells of this worksheet.
    '
    ' See 'Remove unused range(s)' for an example.

    Friend Function IsRangeReferenced(ByVal aStrRange As String) As Boolean
        If String.IsNullOrEmpty(aStrRange) Then
            Return False
        End If

        Dim lIsReferenced As Boolean = False
        ' Resolving the address through Application.Range raises COMException when it cannot be
        ' resolved; the row count is read only to force that resolution.
        Try
            Dim aRowCount As Integer
            aRowCount = Me.Application.Range(aStrRange).Rows.Count
            lIsReferenced = True
        Catch ex As COMException
            lIsReferenced = False
        End Try

        Return lIsReferenced
    End Function

    Friend Sub SetF4Key(ByVal aKey As String)
        If Not String.IsNullOrEmpty(aKey) Then
            ' "^{key}" binds Ctrl plus the key to the F4 help macro; RemoveF4Key passes
            ' Type.Missing, which restores Excel's default handling of that key.
            Me.Application.OnKey("^{" + aKey + "}", SAP_F4HELP_HOTKEY_FUNC)
        End If
    End Sub
    Friend Sub RemoveF4Key(ByVal aKey As String)
        If Not String.IsNullOrEmpty(aKey) Then
            Me.Application.OnKey("^{" + aKey + "}", Type.Missing)
        End If
    End Sub

#Region "Application Range and Name Objects"

    ''' <summary>
    ''' These wrappers resolve addresses through Application.Range, so unqualified addresses refer
    ''' to the active sheet of the Excel application.
    ''' </summary>
    Friend Function GetAppRangeValue(ByVal aCell1 As Object) As String
        Return CStr(Me.Application.Range(aCell1).Value2)
    End Function
    Friend Function GetAppRangeValue(ByVal aCell1 As Object, ByVal aCell2 As Object) As String
        Return CStr(Me.Application.Range(aCell1, aCell2).Value2)
    End Function
    Friend Function GetAppRangeFormula(ByVal aCell1 As Object) As String
        Return CStr(Me.Application.Range(aCell1).Formula)
    End Function
    Friend Function GetAppRangeFormula(ByVal aCell1 As Object, ByVal aCell2 As Object) As String
        Return CStr(Me.Application.Range(aCell1, aCell2).Formula)
    End Function
    Friend Function GetAppRange(ByVal aCell1 As Object) As Range
        Return Me.Application.Range(aCell1)
    End Function
    Friend Function GetAppRange(ByVal aCell1 As Object, ByVal aCell2 As Object) As Range
        Return Me.Application.Range(aCell1, aCell2)
    End Function
    Friend Function GetAppRangeAddress(ByVal aCell1 As Object) As String
        Return Me.Application.Range(aCell1).Address()
    End Function
    Friend Function GetAppRangeAddress(ByVal aCell1 As Object, ByVal aCell2 As Object) As String
        Return Me.Application.Range(aCell1, aCell2).Address()
    End Function

    ''' <summary>
    ''' Nothing acts as an empty range, so a union with Nothing returns the other range; ranges on
    ''' different sheets give Nothing, because Union cannot span sheets.
    ''' </summary>
    Friend Function RangeUnion(ByVal aRange1 As Range, ByVal aRange2 As Range) As Range
        If aRange1 Is Nothing Then
            Return aRange2
        End If

        If aRange2 Is Nothing Then
            Return aRange1
        End If

        If aRange1.Worksheet IsNot aRange2.Worksheet Then
            Return Nothing
        End If

        Return Me.Application.Union(aRange1, aRange2)
    End Function
    ''' <summary>
    ''' Returns Nothing if either range is missing, if they sit on different sheets, or, through
    ''' Intersect, if they do not overlap.
    ''' </summary>
    Friend Function RangeIntersect(ByVal aRange1 As Range, ByVal aRange2 As Range) As Range
        If aRange1 Is Nothing OrElse aRange2 Is Nothing Then
            Return Nothing
        End If

        If aRange1.Worksheet IsNot aRange2.Worksheet Then
            Return Nothing
        End If

        Return Me.Application.Intersect(aRange1, aRange2)
    End Function
    ''' <summary>
    ''' With no overlap, aRange1 is returned unchanged. Otherwise aRange1 is walked cell by cell and
    ''' the cells outside aRange2 are joined together. Example: A1:A3 minus A2 gives A1 and A3, and
    ''' full coverage gives Nothing. The cost grows with the number of cells.
    ''' </summary>
    Friend Function RangeSubtract(ByVal aRange1 As Range, ByVal aRange2 As Range) As Range

        If RangeIntersect(aRange1, aRange2) Is Nothing Then
            Return aRange1
        End If

        Dim lResultRange As Range = Nothing
        Dim lLocalRange As Range
        For Each lLocalRange In aRange1
            If Me.Application.Intersect(lLocalRange, aRange2) Is Nothing Then
                If lResultRange Is Nothing Then
                    lResultRange = lLocalRange
                Else
                    lResultRange = Me.Application.Union(lResultRange, lLocalRange)
                End If
            End If
        Next

        Return lResultRange
    End Function

    Friend Property Calculation() As XlCalculation
        Get
            Return Me.Application.Calculation
        End Get
        Set(ByVal value As XlCalculation)
            Me.Application.Calculation = value
        End Set
    End Property
    Friend ReadOnly Property ActiveWorksheet() As Worksheet
        Get
            ' TryCast yields Nothing when the active sheet is a chart sheet.
            Return TryCast(Me.ActiveSheet, Worksheet)
        End Get
    End Property
    Friend ReadOnly Property ActiveCell() As Range
        Get
            Return Me.Application.ActiveCell
        End Get
    End Property

    ' workbook names
    Friend Function TryGetExcelName(ByVal aNameStr As String) As Name
        ' Any exception from Names.Item, for instance an unknown name, turns into Nothing.
        Dim lName As Name
        Try
            lName = Me.Names.Item(aNameStr)
        Catch ex As Exception
            lName = Nothing
        End Try
        Return lName
    End Function
    Friend Function GetReferencedRangeAddress(ByVal aNameStr As String) As String
        Dim lRangeAddress As String
        Try
            ' RefersTo is the formula text of the name; any failure gives an empty string.
            lRangeAddress = CStr(Me.Names.Item(aNameStr).RefersTo)
        Catch ex As Exception
            lRangeAddress = String.Empty
        End Try
        Return lRangeAddress
    End Function
    Friend Function GetReferencedRange(ByVal aNameStr As String) As Range
        Dim lRange As Range
        Try
            ' RefersToRange throws when the name does not refer to a range, which gives Nothing
            ' here.
            lRange = Me.Names.Item(aNameStr).RefersToRange
        Catch ex As Exception
            lRange = Nothing
        End Try
        Return lRange
    End Function

    ''' <summary>
    ''' True when another name has exactly the same RefersTo text. The comparison is textual, so the
    ''' same cells written differently do not match, and the name itself is skipped.
    ''' </summary>
    Friend Function IsRangeShared(ByVal aExcelNameStr As String) As Boolean
        If String.IsNullOrEmpty(aExcelNameStr) Then
            Throw New ArgumentNullException("aExcelNameStr", "Parameter aExcelNameStr is Nothing or empty.")
        End If

        Dim lRangeAdressToBeEvaluated As String

        lRangeAdressToBeEvaluated = Me.GetReferencedRangeAddress(aExcelNameStr)

        For Each lName As Name In Globals.ThisWorkbook.Names
            If String.Compare(lName.Name, aExcelNameStr, StringComparison.InvariantCulture) = 0 Then
                Continue For
            End If
            If String.Compare(CStr(lName.RefersTo), lRangeAdressToBeEvaluated, StringComparison.InvariantCulture) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same textual comparison as IsRangeShared, but collects the matching names and returns an
    ''' empty list when there are none.
    ''' </summary>
    Friend Function GetReferencedRangeNameList(ByVal aExcelNameStr As String) As IEnumerable(Of String)
        If String.IsNullOrEmpty(aExcelNameStr) Then
            Throw New ArgumentNullException("aExcelNameStr", "Parameter aExcelNameStr is Nothing or empty.")
        End If

        Dim lRangeAdressToBeEvaluated As String
        Dim lNameList As New List(Of String)

        lRangeAdressToBeEvaluated = Me.GetReferencedRangeAddress(aExcelNameStr)

        Dim lName As Name
        For Each lName In Globals.ThisWorkbook.Names
            If String.Compare(lName.Name, aExcelNameStr, StringComparison.InvariantCulture) = 0 Then
                Continue For
            End If
            If String.Compare(CStr(lName.RefersTo), lRangeAdressToBeEvaluated, StringComparison.InvariantCulture) = 0 Then
                lNameList.Add(lName.Name)
            End If
        Next
        Return lNameList
    End Function

    Friend Function GetAppSelection() As Range
        ' CType throws when the selection is not a range, for instance a selected shape.
        Return CType(Me.Application.Selection, Range)
    End Function
    Friend Function GetAppCellValue(ByVal aRow As Integer, ByVal aColumn As Integer) As String
        Return CStr(CType(Me.Application.Cells(aRow, aColumn), Range).Value2)
    End Function
    Friend Function GetAppCellAddress(ByVal aRow As Integer, ByVal aColumn As Integer, ByVal aIsRowAbsolute As Boolean, ByVal aIsColumnAbsolute As Boolean) As String
        Return CType(Me.Application.Cells(aRow, aColumn), Range).Address(aIsRowAbsolute, aIsColumnAbsolute)
    End Function

    Friend Property AppCursor() As XlMousePointer
        Get
            Return Me.Application.Cursor
        End Get
        Set(ByVal value As XlMousePointer)
            Me.Application.Cursor = value
        End Set
    End Property

    Friend ReadOnly Property CanEditWorkbook() As Boolean
        Get
            ' Editing is refused while a cell is in edit mode or Excel reports that it is not
            ' ready, since the object model rejects changes in those states.
            If m_ExcelModeEditor.IsExcelInEditMode OrElse Not Me.Application.Ready Then
                Return False
            End If
            Return True
        End Get
    End Property

#End Region ' Application Range and Name Objects

#Region "Protection"

    Public Sub Protection(ByVal aPassword As String, ByVal aIsLock As Boolean)
        ' Locking stamps LockInfo with the current time and the user and database of the SAP
        ' connection before protecting; unlocking leaves LockInfo as it is, and the ribbon is
        ' refreshed in both cases.
        If aIsLock Then
            Dim lLocalDocu As CDocuInstance = Globals.ThisWorkbook.SAPConnection.Documentation()
            Globals.ThisWorkbook.LockInfo.Released = Date.Now
            Globals.ThisWorkbook.LockInfo.User = lLocalDocu.User
            Globals.ThisWorkbook.LockInfo.Database = lLocalDocu.Database
            LockWorkbook(aPassword)
        Else
            UnlockWorkbook(aPassword)
        End If
        UpdateRibbon()
    End Sub

    Friend Sub AutoLock()
        ' Runs only when the workbook password exists; every worksheet and then the workbook
        ' itself are protected with the scrambled password.
        If Not Me.HasMyPassword Then
            Return
        End If

        Dim lLocalWorksheet As Worksheet
        For Each lLocalWorksheet In Me.Worksheets
            lLocalWorksheet.Protect(Declaration.Scramble(Me.MyPassword))
        Next
        Me.Protect(Declaration.Scramble(Me.MyPassword))
    End Sub

#End Region ' Protection

End Class
