' Wraps Excel application and workbook calls used across the add-in: range subtraction, name
' lookups, cell reads, and workbook and sheet protection. The name lookups swallow exceptions and
' return Nothing or an empty string. IsRangeShared and GetReferencedRangeNameList compare RefersTo
' texts against the address from GetReferencedRangeAddress. LockWorkbook stores a hash of the
' password in MyPassword and hands Scramble(MyPassword) to Excel, so UnlockWorkbook, AutoLock and
' AutoUnlock can reuse it. FreezeExcel and UnFreezeExcel must be called in pairs, and a shared
' counter makes only the outermost pair change Excel settings.
Imports System.Threading
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Excel

Partial Public NotInheritable Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

#Region " Public Interface Workbook - Excel.Workbook "

    ''' <summary>
    ''' Builds the difference cell by cell, unioning each cell of aRange1 that does not touch
    ''' aRange2. If every cell is covered, the result stays Nothing. Example: A1:A3 minus A2 gives
    ''' A1 and A3 as a two-area range.
    ''' </summary>
    Friend Function RangeSubtract(ByVal aRange1 As Excel.Range, ByVal aRange2 As Excel.Range) As Excel.Range
        ' When RangeIntersect finds no overlap, aRange1 itself is returned and the loop, which
        ' makes one Intersect call per cell, is skipped.
        If RangeIntersect(aRange1, aRange2) Is Nothing Then
            Return aRange1
        End If

        Dim lResult As Excel.Range = Nothing
        For Each lCell As Excel.Range In aRange1
            If Application.Intersect(lCell, aRange2) Is Nothing Then
                ' Union cannot take Nothing, so the first uncovered cell seeds the result.
                If lResult Is Nothing Then
                    lResult = lCell
                Else
                    lResult = Application.Union(lResult, lCell)
                End If
            End If
        Next
        Return lResult
    End Function

    Friend Property Calculation() As Excel.XlCalculation
        Get
            Return Application.Calculation
        End Get
        Set(ByVal aValue As Excel.XlCalculation)
            Application.Calculation = aValue
        End Set
    End Property

    Friend ReadOnly Property ActiveWorksheet() As Excel.Worksheet
        Get
            ' TryCast yields Nothing when the active sheet is a chart or another non-worksheet
            ' sheet.
            Return TryCast(ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    Friend ReadOnly Property ActiveCell() As Excel.Range
        Get
            Return Application.ActiveCell
        End Get
    End Property

#End Region

#Region " Public Interface Workbook "

    ''' <summary>
    ''' Names.Item throws when no name matches, and the catch turns that into Nothing; the next two
    ''' functions follow the same pattern.
    ''' </summary>
    Friend Function TryGetExcelName(ByVal aNameStr As String) As Excel.Name
        Try
            Return Names.Item(aNameStr)
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    Friend Function GetReferencedRangeAddress(ByVal aNameStr As String) As String
        Try
            ' RefersTo is formula text such as "=Sheet1!$A$1", so callers compare names by this
            ' text rather than by range identity.
            Return CStr(Names.Item(aNameStr).RefersTo)
        Catch e As Exception
            Return String.Empty
        End Try
    End Function

    Friend Function GetReferencedRange(ByVal aNameStr As String) As Excel.Range
        Try
            Return Names.Item(aNameStr).RefersToRange
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    Friend Function IsRangeShared(ByVal aExcelNameStr As String) As Boolean
        If String.IsNullOrEmpty(aExcelNameStr) Then
            Throw New ArgumentNullException("aExcelNameStr", "Parameter aExcelNameStr is Nothing or empty.")
        End If

        Dim lReferencedRangeAddress As String = GetReferencedRangeAddress(aExcelNameStr)
        For Each lNamedRange As Excel.Name In Globals.ThisWorkbook.Names
            ' The first condition excludes the name itself, which would always match its own
            ' address. Matching is textual, so the same cells written differently do not count as
            ' shared.
            If String.Compare(lNamedRange.Name, aExcelNameStr, StringComparison.InvariantCulture) <> 0 AndAlso _
                String.Compare(CStr(lNamedRange.RefersTo), lReferencedRangeAddress, StringComparison.InvariantCulture) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Uses the same matching as IsRangeShared but collects every other matching name; an empty
    ''' list means the range is not shared.
    ''' </summary>
    Friend Function GetReferencedRangeNameList(ByVal aExcelNameStr As String) As IEnumerable(Of String)
        If String.IsNullOrEmpty(aExcelNameStr) Then
            Throw New ArgumentNullException("aExcelNameStr", "Parameter aExcelNameStr is Nothing or empty.")
        End If

        Dim lNameList As New List(Of String)
        Dim lReferencedRangeAddress As String = GetReferencedRangeAddress(aExcelNameStr)
        For Each lNamedRange As Excel.Name In Globals.ThisWorkbook.Names
            If String.Compare(lNamedRange.Name, aExcelNameStr, StringComparison.InvariantCulture) <> 0 AndAlso _
                String.Compare(CStr(lNamedRange.RefersTo), lReferencedRangeAddress, StringComparison.InvariantCulture) = 0 Then
                lNameList.Add(lNamedRange.Name)
            End If
        Next
        Return lNameList
    End Function

    Friend Function GetAppSelection() As Excel.Range
        ' CType throws when the selection is not a range, for example a selected shape.
        Return CType(Application.Selection, Excel.Range)
    End Function

    Friend Function GetAppCellValue(ByVal aRow As Integer, ByVal aColumn As Integer) As String
        ' Cells refers to the active sheet with 1-based row and column; an empty cell's Value2 is
        ' Nothing, which CStr turns into an empty string.
        Return CStr((CType(Application.Cells(aRow, aColumn), Excel.Range)).Value2)
    End Function

    Friend Function GetAppCellAddress(ByVal aRow As Integer, ByVal aColumn As Integer, ByVal aIsRowAbsolute As Boolean, ByVal aIsColumnAbsolute As Boolean) As String
        ' Example: row 2, column 3 with both flags True gives "$C$2", and with both False gives
        ' "C2".
        Return (CType(Application.Cells(aRow, aColumn), Excel.Range)).Address(aIsRowAbsolute, aIsColumnAbsolute)
    End Function

    Friend Property AppCursor() As Excel.XlMousePointer
        Get
            Return Application.Cursor
        End Get
        Set(ByVal aValue As Excel.XlMousePointer)
            Application.Cursor = aValue
        End Set
    End Property
    ''' <Summary>
    '''   Prüft, ob R/3-Funktionen ausgeführt werden können.
    ''' </Summary>
    Friend ReadOnly Property CanEditWorkbook() As Boolean
        Get
            ' Object model calls fail in cell edit mode, and Application.Ready is False while
            ' Excel is busy.
            Return (Not m_ExcelModeEditor.IsExcelInEditMode) AndAlso Application.Ready
        End Get
    End Property

#End Region

#Region " Public Interface Workbook - Sperren "

    ''' <summary>
    ''' Holds the calculation mode saved by the outermost FreezeExcel for the matching
    ''' UnFreezeExcel.
    ''' </summary>
    Private m_Calculation As Excel.XlCalculation
    Private m_CanRefreshDataAutomaticallyOld As Boolean

    ''' <Summary>
    '''   Führt die Workbook-Protection durch. 
    ''' </Summary>
    Public Sub Protection(ByVal aPassword As String, ByVal aIsLock As Boolean)
        'Workbook sperren
        If aIsLock Then
            'Sperrinfos besorgen
            Dim lDocuInst As SAPConsBase.CDocuInstance = Globals.ThisWorkbook.SAPConnection.Documentation()
            ' LockInfo is filled only when the workbook was locked, not when LockWorkbook
            ' returns early over an already protected sheet.
            'lock me
            If LockWorkbook(aPassword) Then
                ' LockInfo records when and by whom the lock was applied; UnlockWorkbook clears
                ' it.
                Globals.ThisWorkbook.LockInfo.Released = DateTime.Now
                Globals.ThisWorkbook.LockInfo.User = lDocuInst.User
                Globals.ThisWorkbook.LockInfo.Database = lDocuInst.Database
            End If
        Else 'unprotect
            ' The Boolean result is not used; both failure paths inside UnlockWorkbook already
            ' show a message box.
            UnlockWorkbook(aPassword)
        End If

        ' update Controls..
        UpdateRibbon()
    End Sub

    Friend Sub AutoLock()
        If HasMyPassword Then

            For Each lSheet As Excel.Worksheet In Worksheets
                ' Sheets are protected before the workbook structure, in the same order as
                ' LockWorkbook.
                lSheet.Protect(Scramble(MyPassword))
            Next

            Protect(Scramble(MyPassword))
        End If
    End Sub

    Friend Sub AutoUnlock()
        If HasMyPassword Then

            ' Only what is currently protected gets unprotected, so calling this on an unlocked
            ' workbook changes nothing.
            If ProtectStructure Then
                Unprotect(Scramble(MyPassword))
            End If
            For Each lSheet As Excel.Worksheet In Worksheets
                If lSheet.ProtectContents Then
                    lSheet.Unprotect(Scramble(MyPassword))
                End If
            Next
        End If
    End Sub

    Friend Sub FreezeExcel(Optional ByVal aCanStopRefresh As Boolean = True)
        ' Only the first of nested calls saves state and changes settings. Example: two
        ' FreezeExcel calls and one UnFreezeExcel leave Excel frozen until a second UnFreezeExcel.
        If Interlocked.Increment(m_freezesCount) = 1 Then
            m_CanRefreshDataAutomaticallyOld = CanRefreshDataAutomatically
            If aCanStopRefresh AndAlso CanRefreshDataAutomatically Then
                CanRefreshDataAutomatically = False
                System.Windows.Forms.Application.DoEvents()
            End If

            Application.ScreenUpdating = False
            Application.EnableEvents = False
            m_Calculation = Calculation
            ' Manual calculation keeps formulas from recalculating after each write while frozen.
            If m_Calculation <> Excel.XlCalculation.xlCalculationManual Then
                Calculation = Excel.XlCalculation.xlCalculationManual
            End If
        End If
    End Sub

    Friend Sub UnFreezeExcel()
        ' Settings are restored only once the count drops to zero or below.
        If Interlocked.Decrement(m_freezesCount) <= 0 Then
            Application.ScreenUpdating = True
            Application.EnableEvents = True

            ' A saved manual mode was never changed, so it needs no restoring.
            If m_Calculation <> Excel.XlCalculation.xlCalculationManual Then
                Calculation = m_Calculation
            End If

            System.Windows.Forms.Application.DoEvents()
            ' Refresh is switched back on only if it was on before freezing and is off now; with
            ' aCanStopRefresh False it was never switched off.
            If Not CanRefreshDataAutomatically AndAlso m_CanRefreshDataAutomaticallyOld Then
                CanRefreshDataAutomatically = True
            End If
        End If
    End Sub

    ''' <Summary>
    '''   Sperrt das Tabbook. Hier geht es vor allem um die Sperrung der mit Ds gefüllten Tabellenblätter mit Paßwort. 
    '''   False when an already protected sheet cancels the lock.
    ''' </Summary>
    Friend Function LockWorkbook(Optional ByVal aPassword As String = "") As Boolean
        'prüft die Zustände der Blätter auf erkennbar gesperrte Blätter
        For Each lSheet As Excel.Worksheet In Worksheets
            ' Any already protected sheet stops the lock: the user is told which sheet and nothing
            ' is changed.
            If lSheet.ProtectContents Then
                System.Windows.Forms.MessageBox.Show(R3Message("PTD", lSheet.Name), R3Text("SAX"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If
        Next

        ' lock data
        LockUnlockDataArea(True)

        ' False leaves automatic refresh unchanged; the Finally releases the freeze count even
        ' when protection throws.
        FreezeExcel(False)
        Try
            System.Windows.Forms.Application.DoEvents()

            'Das Passwort
            If String.IsNullOrEmpty(aPassword) Then
                ' A fixed default is used when no password is given; UnlockWorkbook uses the same
                ' literal, so both sides match.
                aPassword = "SAPInteractiveExcel"
            End If

            ' Only the hash is stored, and Excel receives its scrambled form rather than the typed
            ' password.
            MyPassword = GetHashSHA1(aPassword)

            'Signatur automatisch aufbringen
            UpdateSignature()

            Dim lPwdForSpreadsheet As String = Scramble(MyPassword)


            'Worksheets durchgehen und sperren
            For Each lSheet As Excel.Worksheet In Worksheets
                lSheet.Protect(lPwdForSpreadsheet)
            Next

            'Fenster sperren (jetzt mit Kennwort)
            Protect(lPwdForSpreadsheet)

        Finally
            UnFreezeExcel()
        End Try
        Return True
    End Function


    ''' <Summary>
    '''   Entsperrt das gesamte Tabbook. Hier steht inbesondere die Abarbeitung der mit DS gefüllten Blätter im Fokus der Methode
    ''' </Summary>
    Friend Function UnlockWorkbook(Optional ByVal aPassword As String = "") As Boolean
        'Das Passwort
        If String.IsNullOrEmpty(aPassword) Then
            aPassword = "SAPInteractiveExcel"
        End If

        ' The check runs only when a hash is stored; a wrong password stops before anything is
        ' unprotected.
        If HasMyPassword AndAlso String.Compare(GetHashSHA1(aPassword), MyPassword, StringComparison.InvariantCulture) <> 0 Then
            System.Windows.Forms.MessageBox.Show(R3Text("PIV"), R3Text("SAX"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return False
        End If

        Dim lPassword As String = Scramble(MyPassword)
        Dim lSuccess As Boolean = True 'optimistisch
        Try
            ' Workbook structure is unprotected first, reversing the order used when locking.
            Unprotect(lPassword)

            'Worksheets durchgehen und entsperren
            For Each lSheet As Excel.Worksheet In Worksheets
                lSheet.Unprotect(lPassword)
            Next

            'Workbook entkoppeln (LockInfo + Datetime)
            Globals.ThisWorkbook.LockInfo.Clear()
            ' LockInfo and the read time are cleared only after every sheet was unprotected; an
            ' exception skips this and reports the error instead.
            TextReadTime = String.Empty
        Catch e As Exception
            System.Windows.Forms.MessageBox.Show(e.Message, R3Text("SAX"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            lSuccess = False
        End Try
        Return lSuccess
    End Function

#End Region

End Class
