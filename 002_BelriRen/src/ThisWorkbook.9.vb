' Keeps shared workbook-level state and helpers for the rest of the add-in. Nonmodal forms are
' cached per type, and scheduling requests are forwarded to the scheduler field. A buffer
' describes a matrix's characteristic layout, read from worksheet formulas. That buffer is keyed
' by sheet code name and matrix name and is rebuilt only when either changes or it is empty. The
' range wrappers, IsRangeReferenced among them, give that analysis and other callers direct
' Application access. The workbook signature text summarises the oldest and newest matrix update
' times.
Option Explicit On

Imports Microsoft.Office.Interop

Imports SAPConsBase
Imports SAPConsBase.Interfaces
Imports SAPConsR3.Enums
Imports SAPConsR3.Utils
Imports SAPConsR3.Utils.UtilsType
Imports SAPConsR3.Utils.Configuration

Imports BelriRen.Actions
Imports BelriRen.Controls

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Reflection
Imports System.ComponentModel
Imports System.Linq

Imports Microsoft.Office.Tools.Excel
Imports System.Collections.Generic

Partial Public NotInheritable Class ThisWorkbook

#Region "Nonmodal forms control"

  ''' <summary>
  ''' Returns the cached form for aType, or creates one through its parameterless constructor and
  ''' caches it. aIsNewInstance tells the caller whether the form still needs initialising rather
  ''' than just re-showing.
  ''' </summary>
  Friend Function GetInstanceOfNonModalForm(ByVal aType As Type, ByRef aIsNewInstance As Boolean) As Form
    Dim lRes As Form = Nothing

    If m_NonmodalForms.TryGetValue(aType, lRes) Then
      ' A closed form is disposed and cannot be shown again, so its cache entry is treated as
      ' absent and replaced below.
      If lRes.IsDisposed Then
        lRes = Nothing
      End If
    End If

    If lRes Is Nothing Then
      Try
        ' Reflection wraps any exception thrown by the form's constructor in
        ' TargetInvocationException. The inner exception is rethrown so callers see the
        ' constructor's own error.
        lRes = CType(aType.GetConstructor(New Type() {}).Invoke(Nothing), Form)
      Catch ex As Reflection.TargetInvocationException
        Throw ex.InnerException
      End Try
      m_NonmodalForms(aType) = lRes
      aIsNewInstance = True
    Else
      aIsNewInstance = False
    End If

    Return lRes
  End Function

#End Region

#Region "Operation scheduler"

  ''' <summary>
  ''' Each scheduling method only forwards to m_Scheduler, so queuing and execution order are
  ''' decided there.
  ''' </summary>
  Friend Sub SheduleOperationGetMatrix(ByVal aMatrixHeader As CMatrixHeader)
    Me.m_Scheduler.SheduleOperationGetMatrix(aMatrixHeader)
  End Sub

  Friend Sub SheduleOperationGetWKB(Optional ByVal aSilent As Boolean = False)
    Me.m_Scheduler.ScheduleOperationGetWKB(aSilent)
  End Sub

  Friend Sub SheduleOperationGetWKS(ByVal aSheetCodeName As String,
                                    Optional ByVal aSilent As Boolean = False)
    Me.m_Scheduler.ScheduleOperationGetWKS(aSheetCodeName, aSilent)
  End Sub

  Friend Sub SheduleOperationRefreshObject(ByVal aObjectId As Integer)
    Me.m_Scheduler.SheduleOperationRefreshObject(aObjectId)
  End Sub
#End Region

#Region "Matrix structure buffer"

  ''' <summary>
  ''' These names record which sheet and matrix m_MatrixStructure was built for. While they are
  ''' empty, no complete buffer is cached.
  ''' </summary>
  Private m_MatrixStructureName As String = String.Empty
  Private m_SheetStructureName As String = String.Empty

  Friend ReadOnly Property MatrixStructure() As IList(Of CMatrixStructureItem)
    Get
      Return Me.m_MatrixStructure
    End Get
  End Property

  Friend Sub MatrixStructureInvalidate()
    Me.m_MatrixStructure.Clear()
    Me.m_MatrixStructureName = String.Empty
    Me.m_SheetStructureName = String.Empty
  End Sub

  Friend Sub MatrixStructureAnalyse(ByVal aMatrixHeader As CMatrixHeader)
    If aMatrixHeader Is Nothing Then
      Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing.")
    End If

    ' The buffer is rebuilt only when the sheet or matrix differs, or the buffer is empty. For
    ' example, a second call for the same sheet and matrix with items already present does
    ' nothing.
    If String.Compare(aMatrixHeader.SheetCodeName, m_SheetStructureName, StringComparison.InvariantCulture) <> 0 Or
       String.Compare(aMatrixHeader.MatrixName, m_MatrixStructureName, StringComparison.InvariantCulture) <> 0 Or
       (Me.m_MatrixStructure.Count <= 0) Then

      ' Clearing first means a failed analysis leaves an empty buffer with blank names, so the
      ' next call retries.
      Me.MatrixStructureInvalidate()

      Me.StatusBarText = R3Message("SHA",
                                   Me.GetSheetNameForCodeName(aMatrixHeader.SheetCodeName),
                                   aMatrixHeader.MatrixName,
                                   Nothing)

      Try
        ' Lets Excel repaint so the status bar message becomes visible before the slow worksheet
        ' reads.
        System.Windows.Forms.Application.DoEvents()

        ' Nothing is stored for a matrix without characteristics, so every later call analyses it
        ' again. Exit Sub still runs the Finally block.
        If aMatrixHeader.Characteristics.Count = 0 Then
          Me.m_MatrixStructure.Clear()
          Me.StatusBarText = String.Empty
          Exit Sub
        End If

        For Each lChar As CCharacteristic In aMatrixHeader.Characteristics
          Dim lItem As New CMatrixStructureItem
          lItem.CharId = lChar.CharId
          lItem.ValueId = lChar.Value

          If String.IsNullOrEmpty(lChar.Value) Then
            lItem.KeyReference = 0
            lItem.TextReference = 0
            GoTo AddItem
          End If

          ' Values that do not resolve to a worksheet range still get an item, with zero key and
          ' text references.
          If Not IsRangeReferenced(lChar.Value) Then
            lItem.KeyReference = 0
            lItem.TextReference = 0
            GoTo AddItem
          End If

          Dim lRange As excel.Range = GetAppRange(lChar.Value)

          ' The direction follows the range shape. A5:A9 (5 rows, 1 column) gives Horizontal with
          ' KeyReference 1. B2:F2 gives Vertical with KeyReference 2. For a block like B2:D4, the
          ' second test wins, giving Vertical with KeyReference 2. A single cell matches neither
          ' test.
          If (lRange.Rows.Count <> 1) Then
            lItem.Direction = DirectionType.Horizontal
            lItem.KeyReference = lRange.Column
          End If

          If (lRange.Columns.Count <> 1) Then
            lItem.Direction = DirectionType.Vertical
            lItem.KeyReference = lRange.Row
          End If

          If (lItem.Direction <> DirectionType.None) Then
            Dim lHasTextLazyCompounding As Boolean = False

            For Each lCell As Excel.Range In lRange.Cells
              Dim lHasFormatting As Boolean = False
              ' Every cell's formula is parsed in turn. Later valid formulas overwrite the item's
              ' key-column settings, so the last one read before the loop ends or exits wins.
              Dim lText As String = CStr(lCell.Formula)

              If CSapCellFormula.IsValidFormula(lText) Then
                Dim lFormula As CSapCellFormula = CSapCellFormula.ParseFormula(lText)
                lItem.TextTypeKeyColumn = lFormula.TextType

                lItem.CanIndentHierarchy = lFormula.Indent <> 0
                lItem.LazyCompound = lFormula.LazyCompound

                lHasFormatting = lHasFormatting Or lItem.CanIndentHierarchy
              End If

              ' The text cell sits next to the key cell: one column right for Horizontal, one row
              ' down for Vertical. A horizontal key in C7 therefore gives TextReference 4. If that
              ' neighbour holds no valid formula, TextReference is reset to 0.
              If CSapRange.IsTextCell(lCell, lItem.Direction, False) Then
                If lItem.Direction = DirectionType.Horizontal Then
                  lItem.TextReference = lCell.Column + 1
                  lText = CStr(lCell.Offset(0, 1).Formula)
                Else
                  lItem.TextReference = lCell.Row + 1
                  lText = CStr(lCell.Offset(1, 0).Formula)
                End If
                If CSapCellFormula.IsValidFormula(lText) Then

                  Dim lFormula As CSapCellFormula = CSapCellFormula.ParseFormula(lText)
                  lItem.TextTypeTextColumn = lFormula.TextType

                  lItem.CanIndentText = lFormula.Indent <> 0

                  lHasTextLazyCompounding = lHasTextLazyCompounding Or lItem.CanIndentText
                Else
                  lItem.TextReference = 0
                End If
              End If

              ' lHasFormatting is re-initialised for every cell, but lHasTextLazyCompounding
              ' accumulates. The scan stops at the first indented key cell found once any indented
              ' text cell has been seen.
              If lHasFormatting Then
                If lHasTextLazyCompounding Then Exit For
              End If
            Next
          End If

AddItem:
          Me.m_MatrixStructure.Add(lItem)
        Next

        ' Names are stored only after every characteristic was added, so the cache key always
        ' matches a complete buffer.
        Me.m_SheetStructureName = aMatrixHeader.SheetCodeName
        Me.m_MatrixStructureName = aMatrixHeader.MatrixName
      Finally
        ' Runs on success, early exit and exceptions, so the status bar message never lingers.
        Me.StatusBarText = String.Empty
      End Try

      System.Windows.Forms.Application.DoEvents()
    End If
  End Sub

#End Region

#Region "Unknown purpose"

  ''' <summary>
  ''' Tests whether the string resolves to a range through Application.Range, for example an address
  ''' or a defined name. Excel reports an unresolvable string as a COMException. Other exception
  ''' types propagate.
  ''' </summary>
  Friend Function IsRangeReferenced(ByVal aStrRange As String) As Boolean
    If String.IsNullOrEmpty(aStrRange) Then Return False

    Dim lResult As Boolean = False

    Try
      Dim lCount As Integer = Me.Application.Range(aStrRange).Rows.Count
      lResult = True
    Catch lEx As System.Runtime.InteropServices.COMException
      lResult = False
    End Try

    Return lResult
  End Function

#End Region

#Region "Hot-key handling"

  Friend Sub SetF4Key(ByVal aKey As String)
    If String.IsNullOrEmpty(aKey) Then Exit Sub

    ' "^{" marks Ctrl in OnKey syntax, so aKey "F4" binds Ctrl+F4 to the F4 help macro. An empty
    ' key is ignored.
    Me.Application.OnKey("^{" & aKey & "}", SAP_F4HELP_HOTKEY_FUNC)
  End Sub

  Friend Sub RemoveF4Key(ByVal aKey As String)
    If String.IsNullOrEmpty(aKey) Then Exit Sub

    ' Omitting the procedure argument with Type.Missing restores Excel's normal handling of the
    ' key combination.
    Me.Application.OnKey("^{" & aKey & "}", Type.Missing)
  End Sub

#End Region

#Region "Range wrappers - implementation of the COM facade for Application object"

  ''' <summary>
  ''' Value2 returns dates and currency as plain numbers. The result is converted to String by
  ''' late-bound conversion.
  ''' </summary>
  Friend Function GetAppRangeValue(ByVal aCell1 As Object) As String
    Return Me.Application.Range(aCell1).Value2
  End Function

  Friend Function GetAppRangeValue(ByVal aCell1 As Object, ByVal aCell2 As Object) As String
    Return Me.Application.Range(aCell1, aCell2).Value2
  End Function

  Friend Function GetAppRangeFormula(ByVal aCell1 As Object) As String
    Return Me.Application.Range(aCell1).Formula
  End Function

  Friend Function GetAppRangeFormula(ByVal aCell1 As Object, ByVal aCell2 As Object) As String
    Return Me.Application.Range(aCell1, aCell2).Formula
  End Function

  Friend Function GetAppRange(ByVal aCell1 As Object) As Excel.Range
    Return Me.Application.Range(aCell1)
  End Function
  Friend Function GetAppRange(ByVal aCell1 As Object, ByVal aCell2 As Object) As Excel.Range
    Return Me.Application.Range(aCell1, aCell2)
  End Function

  Friend Function GetAppRangeAddress(ByVal aCell1 As Object) As String
    Return Me.Application.Range(aCell1).Address
  End Function

  Friend Function GetAppRangeAddress(ByVal aCell1 As Object, ByVal aCell2 As Object) As String
    Return Me.Application.Range(aCell1, aCell2).Address
  End Function

  ''' <summary>
  ''' A Nothing argument counts as an empty range, so callers can accumulate a union starting from
  ''' Nothing. Excel cannot unite ranges on different sheets, so that case returns Nothing. The
  ''' Type.Missing arguments fill the interop method's remaining optional parameters.
  ''' </summary>
  Friend Function RangeUnion(ByVal aRange1 As Excel.Range, ByVal aRange2 As Excel.Range) As Excel.Range
    If aRange1 Is Nothing Then Return aRange2
    If aRange2 Is Nothing Then Return aRange1

    If aRange1.Worksheet IsNot aRange2.Worksheet Then
      Return Nothing
    End If

    Return Me.Application.Union(aRange1, aRange2,
                                Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                Type.Missing)
  End Function

  ''' <summary>
  ''' A Nothing result covers a missing input, ranges on different sheets, and Excel's own Nothing
  ''' for ranges that do not overlap.
  ''' </summary>
  Friend Function RangeIntersect(ByVal aRange1 As Excel.Range, ByVal aRange2 As Excel.Range) As Excel.Range
    If aRange1 Is Nothing OrElse aRange2 Is Nothing Then Return Nothing

    If aRange1.Worksheet IsNot aRange2.Worksheet Then
      Return Nothing
    End If

    Return Me.Application.Intersect(aRange1, aRange2,
                                    Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                    Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                    Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                    Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                    Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                    Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                    Type.Missing)
  End Function

#End Region

  ''' <summary>
  ''' Rebuilds TextReadTime from the earliest and latest TimeLastUpdate across all matrix headers.
  ''' Headers with no update time are skipped. User and host come from the newest matrix. For
  ''' example, A at 10:00 and B at 12:00 give A as oldest and B as newest. On equal times the first
  ''' header found is kept, because the comparisons are strict.
  ''' </summary>
  Friend Sub UpdateSignature()
    If Not Globals.ThisWorkbook.HasMyPassword Then Exit Sub

    Dim lMinTime As Date = Date.MaxValue
    Dim lMaxTime As Date = Date.MinValue

    Dim lUserName As String = String.Empty
    Dim lHostName As String = String.Empty

    Dim lMinMatrix As String = String.Empty
    Dim lMaxMatrix As String = String.Empty

    For Each lMatrix As CMatrixHeader In MatrixHeaders.GetMatrixHeaders(False)
      If lMatrix.TimeLastUpdate <> Nothing Then
        If lMatrix.TimeLastUpdate > lMaxTime Then
          lMaxTime = lMatrix.TimeLastUpdate
          lMaxMatrix = lMatrix.MatrixName
          lUserName = lMatrix.UserName
          lHostName = lMatrix.SystemName
        End If

        If lMatrix.TimeLastUpdate < lMinTime Then
          lMinTime = lMatrix.TimeLastUpdate
          lMinMatrix = lMatrix.MatrixName
        End If
      End If
    Next

    ' If no header had a time, lMaxTime is still Date.MinValue, which equals Nothing for Date, so
    ' the "no update" text is used.
    If lMaxTime = Nothing Then
      Me.TextReadTime = R3Text("PNO", Nothing)
    Else
      ' The multi-line text is assembled from R3Text resource texts, with each time followed by
      ' its matrix name in parentheses.
      Me.TextReadTime = R3Text("PLO", Nothing) & Environment.NewLine &
                        R3Text("POL", Nothing) &
                        lMinTime.ToString() & " (" & lMinMatrix & ")" & Environment.NewLine &
                        R3Text("PNW", Nothing) &
                        lMaxTime.ToString() & " (" & lMaxMatrix & ")" & Environment.NewLine &
                        R3Text("ULA", Nothing) & Environment.NewLine &
                        R3Text("USN", Nothing) & ": " &
                        lUserName & " (" & lHostName & ")"

    End If
  End Sub


End Class
