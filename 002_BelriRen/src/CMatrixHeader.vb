Imports System.Text
Imports SAPConsBase

''' <summary>
''' The definition of one matrix on a sheet. CMatrixHeaderXml is its saved form.
''' A characteristic whose Value names a range of several rows gives the matrix its rows (one key
''' per row), one of several columns gives its columns; the data area is where both meet.
''' </summary>
Friend Class CMatrixHeader

#Region "Instance members"
    Private ReadOnly m_SheetCodeName As String
    Private ReadOnly m_MatrixName As String
    Private ReadOnly m_Characteristics As New List(Of CCharacteristic)
    Private m_UserName As String = String.Empty
    Private m_SystemName As String = String.Empty
    Private m_TimeLastUpdate As Date = Date.MinValue
#End Region

#Region "Construction"
    Public Sub New(ByVal aSheetCodeName As String, ByVal aMatrixName As String, ByVal aAspectId As String)
        If String.IsNullOrEmpty(aSheetCodeName) Then
            Throw New ArgumentNullException("aSheetCodeName", "Parameter aSheetCodeName is empty string or nothing")
        End If
        If String.IsNullOrEmpty(aMatrixName) Then
            Throw New ArgumentNullException("aMatrixName", "Parameter aMatrixName is empty string or nothing")
        End If
        m_SheetCodeName = aSheetCodeName
        m_MatrixName = aMatrixName
        AspectId = aAspectId
        ScalingFactor = 1
    End Sub

    Public Shared Function Parse(ByVal aXml As CMatrixHeaderXml) As CMatrixHeader
        If aXml Is Nothing Then
            Throw New ArgumentNullException("aXml", "Parameter aXml is nothing")
        End If
        Dim lHeader As New CMatrixHeader(aXml.SheetCodeName, aXml.MatrixName, aXml.AspectId)
        lHeader.AssignHeaderFrom(aXml)
        lHeader.AssignCharacteristicsFrom(aXml, Nothing)
        Return lHeader
    End Function

    Public Function Write() As CMatrixHeaderXml
        Dim lXml As New CMatrixHeaderXml
        AssignHeaderTo(lXml)
        AssignCharacteristicsTo(lXml, Nothing)
        Return lXml
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property SheetCodeName As String
        Get
            Return m_SheetCodeName
        End Get
    End Property

    Public ReadOnly Property MatrixName As String
        Get
            Return m_MatrixName
        End Get
    End Property

    Public Property AspectId As String
    Public ReadOnly Property Characteristics As List(Of CCharacteristic)
        Get
            Return m_Characteristics
        End Get
    End Property
    Public Property OutputRow As Integer
    Public Property OutputCol As Integer
    Public Property InteractiveMode As MatrixModeType
    Public Property IsDirty As Boolean
    Public Property IsShowCurrency As Boolean
    Public Property IsDataEntry As Boolean
    Public Property ScalingFactor As Integer
    Public Property SignHandling As SignHandlingType
    Public Property UpdateMode As UpdateModeType
    Public Property CanAddDefaults As Boolean
    Public Property CanDisplayEmptyRow As Boolean
    Public Property CanDisplayEmptyCol As Boolean
    Public Property IsPostEmpty As Boolean
    Public Property CanDoPreparation As Boolean

    Public ReadOnly Property UserName As String
        Get
            Return m_UserName
        End Get
    End Property

    Public ReadOnly Property SystemName As String
        Get
            Return m_SystemName
        End Get
    End Property

    ''' <summary>
    ''' Date.MinValue means the matrix was never read.
    ''' </summary>
    Public ReadOnly Property TimeLastUpdate As Date
        Get
            Return m_TimeLastUpdate
        End Get
    End Property

    ''' <summary>
    ''' The workbook name that holds the whole matrix box (keys and data).
    ''' </summary>
    Public ReadOnly Property HeaderRangeName As String
        Get
            Return "SAPRangeHeader_" & m_SheetCodeName & "_" & m_MatrixName
        End Get
    End Property

    Public ReadOnly Property AsString As String
        Get
            Return String.Join(",", New String() {m_SheetCodeName, m_MatrixName, AspectId, InteractiveMode.ToString(), OutputRow.ToString(Globalization.CultureInfo.InvariantCulture), OutputCol.ToString(Globalization.CultureInfo.InvariantCulture), IsDataEntry.ToString(), ScalingFactor.ToString(Globalization.CultureInfo.InvariantCulture), SignHandling.ToString(), UpdateMode.ToString()})
        End Get
    End Property
#End Region

#Region "Persistence"
    ''' <summary>
    ''' Copies the header fields (not the characteristics) into aXml, e.g. a backup.
    ''' </summary>
    Public Sub AssignHeaderTo(ByVal aXml As CMatrixHeaderXml)
        aXml.SheetCodeName = m_SheetCodeName
        aXml.MatrixName = m_MatrixName
        aXml.AspectId = AspectId
        aXml.OutputRow = OutputRow
        aXml.OutputCol = OutputCol
        aXml.InteractiveMode = InteractiveMode
        aXml.IsReturnUnit = IsShowCurrency
        aXml.IsForUpload = IsDataEntry
        aXml.ScalingFactor = ScalingFactor
        aXml.SignHandling = SignHandling
        aXml.UpdateMode = UpdateMode
        aXml.CanAddDefaults = CanAddDefaults
        aXml.CanDisplayEmptyRow = CanDisplayEmptyRow
        aXml.CanDisplayEmptyCol = CanDisplayEmptyCol
        aXml.IsPostEmpty = IsPostEmpty
        aXml.CanDoPreparation = CanDoPreparation
        aXml.UserName = m_UserName
        aXml.SystemName = m_SystemName
        aXml.TimeLastUpdate = m_TimeLastUpdate
    End Sub

    ''' <summary>
    ''' Restores the header fields from aXml; the key (sheet code name, matrix name) stays.
    ''' </summary>
    Public Sub AssignHeaderFrom(ByVal aXml As CMatrixHeaderXml)
        AspectId = aXml.AspectId
        OutputRow = aXml.OutputRow
        OutputCol = aXml.OutputCol
        InteractiveMode = aXml.InteractiveMode
        IsShowCurrency = aXml.IsReturnUnit
        IsDataEntry = aXml.IsForUpload
        ScalingFactor = If(aXml.ScalingFactor = 0, 1, aXml.ScalingFactor)
        SignHandling = aXml.SignHandling
        UpdateMode = aXml.UpdateMode
        CanAddDefaults = aXml.CanAddDefaults
        CanDisplayEmptyRow = aXml.CanDisplayEmptyRow
        CanDisplayEmptyCol = aXml.CanDisplayEmptyCol
        IsPostEmpty = aXml.IsPostEmpty
        CanDoPreparation = aXml.CanDoPreparation
        m_UserName = If(aXml.UserName, String.Empty)
        m_SystemName = If(aXml.SystemName, String.Empty)
        m_TimeLastUpdate = aXml.TimeLastUpdate
    End Sub

    ''' <summary>
    ''' With a workbook, RefersTo of each range characteristic is written too (see CCharacteristic.Write).
    ''' </summary>
    Public Sub AssignCharacteristicsTo(ByVal aXml As CMatrixHeaderXml, ByVal aSapWorkbook As ThisWorkbook)
        aXml.Characteristics.Clear()
        For Each lChar As CCharacteristic In m_Characteristics
            aXml.Characteristics.Add(lChar.Write(aSapWorkbook))
        Next
    End Sub

    ''' <summary>
    ''' The characteristics become those of aXml; known ones keep their definition. With a workbook,
    ''' each saved RefersTo is given back to its range name.
    ''' </summary>
    Public Sub AssignCharacteristicsFrom(ByVal aXml As CMatrixHeaderXml, ByVal aSapWorkbook As ThisWorkbook)
        Dim lOld As New List(Of CCharacteristic)(m_Characteristics)
        m_Characteristics.Clear()
        For Each lCharXml As CCharacteristicXml In aXml.Characteristics
            Dim lChar As CCharacteristic = lOld.FirstOrDefault(Function(p) String.Compare(p.CharId, lCharXml.Id, StringComparison.InvariantCulture) = 0)
            If lChar Is Nothing Then
                lChar = New CCharacteristic(lCharXml)
            Else
                lChar.Value = lCharXml.Value
                lChar.IsConstant = lCharXml.IsConstant
                lChar.IsDynamic = lCharXml.IsDynamic
            End If
            m_Characteristics.Add(lChar)
            If aSapWorkbook IsNot Nothing AndAlso Not String.IsNullOrEmpty(lCharXml.RefersTo) AndAlso CSapRangeName.IsValidName(lCharXml.Value) Then
                aSapWorkbook.Names.Add(lCharXml.Value, lCharXml.RefersTo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records who read the matrix, from which system, and when.
    ''' </summary>
    Friend Sub SetLastUpdate(ByVal aUserName As String, ByVal aSystemName As String)
        m_UserName = If(aUserName, String.Empty)
        m_SystemName = If(aSystemName, String.Empty)
        m_TimeLastUpdate = Date.Now
    End Sub
#End Region

#Region "Sheet layout"
    Friend Function GetSheet() As Excel.Worksheet
        Return Globals.ThisWorkbook.GetSheetForCodeName(m_SheetCodeName)
    End Function

    ''' <summary>
    ''' The cells that the characteristic's Value refers to, or Nothing for a plain value.
    ''' </summary>
    Friend Shared Function GetCharRange(ByVal aChar As CCharacteristic) As Excel.Range
        If Not CSapRangeName.IsValidName(aChar.Value) OrElse Not Globals.ThisWorkbook.IsRangeReferenced(aChar.Value) Then
            Return Nothing
        End If
        Return Globals.ThisWorkbook.GetAppRange(aChar.Value)
    End Function

    ''' <summary>
    ''' Horizontal: the keys run down a column and each gives a data row. Vertical: the keys run
    ''' along a row and each gives a data column. Hidden: a single cell or a plain value, valid for
    ''' the whole matrix.
    ''' </summary>
    Friend Shared Function GetDirection(ByVal aRange As Excel.Range) As DirectionType
        If aRange Is Nothing Then Return DirectionType.Hidden
        If aRange.Columns.Count > 1 Then Return DirectionType.Vertical
        If aRange.Rows.Count > 1 Then Return DirectionType.Horizontal
        Return DirectionType.Hidden
    End Function

    ''' <summary>
    ''' The key ranges of one direction on the matrix sheet, by characteristic.
    ''' </summary>
    Friend Function GetKeyRanges(ByVal aDirection As DirectionType) As List(Of KeyValuePair(Of CCharacteristic, Excel.Range))
        Dim lResult As New List(Of KeyValuePair(Of CCharacteristic, Excel.Range))
        For Each lChar As CCharacteristic In m_Characteristics
            Dim lRange As Excel.Range = GetCharRange(lChar)
            If lRange IsNot Nothing AndAlso GetDirection(lRange) = aDirection AndAlso String.Compare(lRange.Worksheet.GetCodeName(), m_SheetCodeName, StringComparison.InvariantCulture) = 0 Then
                lResult.Add(New KeyValuePair(Of CCharacteristic, Excel.Range)(lChar, lRange))
            End If
        Next
        Return lResult
    End Function

    ''' <summary>
    ''' The cell of the key range aKey on data line aLine: in that row for Horizontal keys, in that
    ''' column for Vertical ones.
    ''' </summary>
    Friend Shared Function GetKeyCell(ByVal aKey As Excel.Range, ByVal aDirection As DirectionType, ByVal aLine As Integer) As Excel.Range
        Return If(aDirection = DirectionType.Horizontal, aKey.Worksheet.GetCell(aLine, aKey.Column), aKey.Worksheet.GetCell(aKey.Row, aLine))
    End Function

    ''' <summary>
    ''' First data line and number of lines along one axis, taken from the key ranges of aDirection
    ''' (rows for Horizontal, columns for Vertical). 0 when the matrix has no keys of that direction.
    ''' </summary>
    Friend Sub GetKeyExtent(ByVal aDirection As DirectionType, ByRef aFirst As Integer, ByRef aCount As Integer)
        aFirst = 0
        aCount = 0
        Dim lLast As Integer = 0
        For Each lKey In GetKeyRanges(aDirection)
            Dim lStart As Integer = If(aDirection = DirectionType.Horizontal, lKey.Value.Row, lKey.Value.Column)
            Dim lEnd As Integer = lStart - 1 + If(aDirection = DirectionType.Horizontal, lKey.Value.Rows.Count, lKey.Value.Columns.Count)
            If aFirst = 0 OrElse lStart < aFirst Then aFirst = lStart
            If lEnd > lLast Then lLast = lEnd
        Next
        If aFirst <> 0 Then aCount = lLast - aFirst + 1
    End Sub

    ''' <summary>
    ''' Recomputes OutputRow and OutputCol where they are 0: from the keys of that axis, else the first
    ''' line after the other axis' keys (and their text cells) that holds no SAPCell formula.
    ''' </summary>
    Public Sub GetOutputColRow()
        Dim lFirst, lCount As Integer
        If OutputRow = 0 Then
            GetKeyExtent(DirectionType.Horizontal, lFirst, lCount)
            OutputRow = If(lFirst <> 0, lFirst, GetLineAfterKeys(DirectionType.Vertical))
        End If
        If OutputCol = 0 Then
            GetKeyExtent(DirectionType.Vertical, lFirst, lCount)
            OutputCol = If(lFirst <> 0, lFirst, GetLineAfterKeys(DirectionType.Horizontal))
        End If
    End Sub

    Private Function GetLineAfterKeys(ByVal aDirection As DirectionType) As Integer
        Dim lKeys = GetKeyRanges(aDirection)
        If lKeys.Count = 0 Then Return 0
        Dim lSheet As Excel.Worksheet = lKeys(0).Value.Worksheet
        Dim lIsRow As Boolean = (aDirection = DirectionType.Vertical)
        Dim lLine As Integer = lKeys.Max(Function(p) If(lIsRow, p.Value.Row + p.Value.Rows.Count, p.Value.Column + p.Value.Columns.Count))
        Dim lCross As Integer = If(lIsRow, lKeys(0).Value.Column, lKeys(0).Value.Row)
        Do While CSapCellFormula.IsValidFormula(If(lIsRow, lSheet.GetCellFormula(lLine, lCross), lSheet.GetCellFormula(lCross, lLine)))
            lLine += 1
        Loop
        Return lLine
    End Function

    ''' <summary>
    ''' The output (data) area: first row, first column, number of rows (Y) and of columns (X).
    ''' An axis without keys has one line.
    ''' </summary>
    Public Sub GetOutputArea(ByRef aRow As Integer, ByRef aCol As Integer, ByRef aLengthY As Integer, ByRef aLengthX As Integer)
        Dim lFirst As Integer
        GetOutputColRow()
        GetKeyExtent(DirectionType.Horizontal, lFirst, aLengthY)
        aRow = If(lFirst <> 0, lFirst, OutputRow)
        GetKeyExtent(DirectionType.Vertical, lFirst, aLengthX)
        aCol = If(lFirst <> 0, lFirst, OutputCol)
        If aLengthY = 0 AndAlso aRow <> 0 Then aLengthY = 1
        If aLengthX = 0 AndAlso aCol <> 0 Then aLengthX = 1
    End Sub

    ''' <summary>
    ''' The cells of the output area, or Nothing while it is unknown.
    ''' </summary>
    Public ReadOnly Property GetOutputRange As Excel.Range
        Get
            Dim lRow, lCol, lLengthY, lLengthX As Integer
            GetOutputArea(lRow, lCol, lLengthY, lLengthX)
            Dim lSheet As Excel.Worksheet = GetSheet()
            If lSheet Is Nothing OrElse lRow = 0 OrElse lCol = 0 Then Return Nothing
            Return lSheet.Range(lSheet.GetCell(lRow, lCol), lSheet.GetCell(lRow + lLengthY - 1, lCol + lLengthX - 1))
        End Get
    End Property

    ''' <summary>
    ''' The output area is derived from the keys again at the next use.
    ''' </summary>
    Public Sub InvalidateOutputRange()
        OutputRow = 0
        OutputCol = 0
    End Sub

    ''' <summary>
    ''' The output area; with aWithKeys the whole box with the key ranges of this sheet; with
    ''' aOnlySelected only its part inside the current selection (Nothing if none).
    ''' </summary>
    Public Function GetMatrixArea(ByVal aWithKeys As Boolean, ByVal aOnlySelected As Boolean) As Excel.Range
        Dim lArea As Excel.Range = GetOutputRange
        If lArea IsNot Nothing AndAlso aWithKeys Then
            Dim lTop As Integer = lArea.Row, lLeft As Integer = lArea.Column
            Dim lBottom As Integer = lTop + lArea.Rows.Count - 1, lRight As Integer = lLeft + lArea.Columns.Count - 1
            For Each lKey In GetKeyRanges(DirectionType.Horizontal).Concat(GetKeyRanges(DirectionType.Vertical))
                lTop = Math.Min(lTop, lKey.Value.Row)
                lLeft = Math.Min(lLeft, lKey.Value.Column)
                lBottom = Math.Max(lBottom, lKey.Value.Row + lKey.Value.Rows.Count - 1)
                lRight = Math.Max(lRight, lKey.Value.Column + lKey.Value.Columns.Count - 1)
            Next
            Dim lSheet As Excel.Worksheet = lArea.Worksheet
            lArea = lSheet.Range(lSheet.GetCell(lTop, lLeft), lSheet.GetCell(lBottom, lRight))
        End If
        If lArea IsNot Nothing AndAlso aOnlySelected Then
            lArea = Globals.ThisWorkbook.RangeIntersect(lArea, Globals.ThisWorkbook.GetAppSelection())
        End If
        Return lArea
    End Function

    ''' <summary>
    ''' Rows (numbers) and columns (letters) of the output area whose keys are all empty, comma separated.
    ''' </summary>
    Public Sub GetFreeRowAndCol(ByRef aFreeRows As String, ByRef aFreeCols As String)
        aFreeRows = GetFreeLines(DirectionType.Horizontal)
        aFreeCols = GetFreeLines(DirectionType.Vertical)
    End Sub

    Private Function GetFreeLines(ByVal aDirection As DirectionType) As String
        Dim lFirst, lCount As Integer
        Dim lFree As New List(Of String)
        GetKeyExtent(aDirection, lFirst, lCount)
        Dim lKeys = GetKeyRanges(aDirection)
        For lLine As Integer = lFirst To lFirst + lCount - 1
            Dim lIsFree As Boolean = True
            For Each lKey In lKeys
                If Not String.IsNullOrEmpty(CStr(GetKeyCell(lKey.Value, aDirection, lLine).Formula)) Then lIsFree = False
            Next
            If lIsFree Then
                lFree.Add(If(aDirection = DirectionType.Horizontal, lLine.ToString(Globalization.CultureInfo.InvariantCulture), GetSheet().GetCellAddress(1, lLine).TrimEnd("1"c)))
            End If
        Next
        Return String.Join(",", lFree)
    End Function
#End Region

#Region "Workbook names"
    ''' <summary>
    ''' Names the current matrix box under HeaderRangeName; False when the box is unknown.
    ''' </summary>
    Public Function RecreateHeaderRange() As Boolean
        Dim lArea As Excel.Range = GetMatrixArea(True, False)
        If lArea Is Nothing Then Return False
        Globals.ThisWorkbook.Names.Add(HeaderRangeName, "='" & lArea.Worksheet.Name.Replace("'", "''") & "'!" & CStr(lArea.Address))
        Return True
    End Function

    ''' <summary>
    ''' After a download or upload: the header name follows the matrix box.
    ''' </summary>
    Public Sub Refresh()
        RecreateHeaderRange()
    End Sub

    ''' <summary>
    ''' Removes the matrix' workbook names (header and key ranges) and, with aRemoveFromSheet, the
    ''' contents of its box.
    ''' </summary>
    Public Sub Delete(ByVal aRemoveFromSheet As Boolean)
        If aRemoveFromSheet AndAlso GetSheet() IsNot Nothing Then
            Dim lArea As Excel.Range = GetMatrixArea(True, False)
            If lArea IsNot Nothing Then lArea.ClearContents()
        End If
        Dim lSuffix As String = "_" & m_SheetCodeName & "_" & m_MatrixName
        Dim lNames As New List(Of String) From {HeaderRangeName}
        lNames.AddRange(From p In m_Characteristics Where CSapRangeName.IsValidName(p.Value) AndAlso p.Value.EndsWith(lSuffix, StringComparison.InvariantCulture) Select p.Value)
        For Each lName As String In lNames
            Dim lExcelName As Excel.Name = Globals.ThisWorkbook.TryGetExcelName(lName)
            If lExcelName IsNot Nothing Then lExcelName.Delete()
        Next
    End Sub
#End Region

End Class
