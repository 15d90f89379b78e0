Imports System.Text.RegularExpressions
Imports SAPConsBase
Imports SAPConsBase.Logging

''' <summary>
''' Builds a matrix' vectors from its key cells and moves the data of its output area to and from SAP.
''' A vector list holds one Horizontal vector per data row and row characteristic, one Vertical
''' vector per data column and column characteristic, and Hidden vectors valid for every cell.
''' Towards the connector every data cell is one line, described by Display vectors (line i is the
''' i-th Display vector of each characteristic).
''' </summary>
Friend NotInheritable Class CGetSetDataAndVectors

    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CGetSetDataAndVectors))
    Private Const DECIMAL_PLACES As Integer = 2

    Private Sub New()
    End Sub

#Region "Vectors"
    Private Shared Function NewVector(ByVal aCharId As String, ByVal aDirection As DirectionType, Optional ByVal aCell As Excel.Range = Nothing) As CVector
        Dim lVector As New CVector With {.CharId = aCharId, .Direction = aDirection}
        If aCell IsNot Nothing Then CSapCellFormula.ResolveValue(aCell, lVector)
        Return lVector
    End Function

    Private Shared Function CopyVector(ByVal aVector As CVector, ByVal aDirection As DirectionType) As CVector
        Return New CVector With {.CharId = aVector.CharId, .ValueId = aVector.ValueId, .HierId = aVector.HierId, .ParentCharId = aVector.ParentCharId, .NodeCharId = aVector.NodeCharId, .CompoundChar = aVector.CompoundChar, .HierLevel = aVector.HierLevel, .IsSet = aVector.IsSet, .IsNode = aVector.IsNode, .Direction = aDirection}
    End Function

    ''' <summary>
    ''' Hidden vectors: characteristics with a plain value or a single key cell.
    ''' </summary>
    Private Shared Sub AddHiddenVectors(ByVal aMatrixHeader As CMatrixHeader, ByVal aVectors As List(Of CVector))
        For Each lChar As CCharacteristic In aMatrixHeader.Characteristics
            Dim lRange As Excel.Range = CMatrixHeader.GetCharRange(lChar)
            If lRange IsNot Nothing AndAlso CMatrixHeader.GetDirection(lRange) = DirectionType.Hidden Then
                aVectors.Add(NewVector(lChar.CharId, DirectionType.Hidden, lRange))
            ElseIf lRange Is Nothing AndAlso Not String.IsNullOrEmpty(lChar.Value) Then
                aVectors.Add(New CVector With {.CharId = lChar.CharId, .ValueId = lChar.Value, .CompoundChar = lChar.CompoundChar, .Direction = DirectionType.Hidden})
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the keys of the output area (only its part in the selection with aIntersectWithSelection).
    ''' aStartRow/aStartColumn get the number of data rows/columns, aOutputRow/aOutputCol the first
    ''' one; 0 where the matrix has no keys on that axis.
    ''' </summary>
    Public Shared Sub CreateVectors(ByVal aMatrixHeader As CMatrixHeader, ByVal aVectors As List(Of CVector), ByRef aStartColumn As Integer, ByRef aStartRow As Integer, ByRef aOutputRow As Integer, ByRef aOutputCol As Integer, ByVal aIntersectWithSelection As Boolean)
        aVectors.Clear()
        aMatrixHeader.GetKeyExtent(DirectionType.Horizontal, aOutputRow, aStartRow)
        aMatrixHeader.GetKeyExtent(DirectionType.Vertical, aOutputCol, aStartColumn)
        If aIntersectWithSelection Then
            Dim lSelection As Excel.Range = Globals.ThisWorkbook.GetAppSelection()
            If aOutputRow <> 0 Then Clip(aOutputRow, aStartRow, lSelection.Row, lSelection.Rows.Count)
            If aOutputCol <> 0 Then Clip(aOutputCol, aStartColumn, lSelection.Column, lSelection.Columns.Count)
        End If
        AddKeyVectors(aMatrixHeader, aVectors, DirectionType.Horizontal, aOutputRow, aStartRow)
        AddKeyVectors(aMatrixHeader, aVectors, DirectionType.Vertical, aOutputCol, aStartColumn)
        AddHiddenVectors(aMatrixHeader, aVectors)
    End Sub

    ''' <summary>
    ''' One vector per key of aDirection on each of the data lines aFirst .. aFirst+aCount-1.
    ''' </summary>
    Private Shared Sub AddKeyVectors(ByVal aMatrixHeader As CMatrixHeader, ByVal aVectors As List(Of CVector), ByVal aDirection As DirectionType, ByVal aFirst As Integer, ByVal aCount As Integer)
        For lLine As Integer = aFirst To aFirst + aCount - 1
            For Each lKey In aMatrixHeader.GetKeyRanges(aDirection)
                aVectors.Add(NewVector(lKey.Key.CharId, aDirection, CMatrixHeader.GetKeyCell(lKey.Value, aDirection, lLine)))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Narrows the lines aFirst .. aFirst+aCount-1 to those inside the selection (none if outside).
    ''' </summary>
    Private Shared Sub Clip(ByRef aFirst As Integer, ByRef aCount As Integer, ByVal aSelFirst As Integer, ByVal aSelCount As Integer)
        Dim lLast As Integer = Math.Min(aFirst + aCount, aSelFirst + aSelCount) - 1
        aFirst = Math.Max(aFirst, aSelFirst)
        aCount = Math.Max(0, lLast - aFirst + 1)
    End Sub

    ''' <summary>
    ''' For the listing: the column keys, the Hidden vectors and one Horizontal vector per row
    ''' characteristic, taken from its first key cell; the rows come from the data (GetMassData).
    ''' </summary>
    Public Shared Sub CreateDynamicVectors(ByVal aMatrixHeader As CMatrixHeader, ByVal aVectors As List(Of CVector), ByRef aColCount As Integer, ByRef aRowCount As Integer, ByRef aOutputRow As Integer, ByRef aOutputCol As Integer)
        aVectors.Clear()
        aRowCount = 0
        aMatrixHeader.GetKeyExtent(DirectionType.Horizontal, aOutputRow, 0)
        aMatrixHeader.GetKeyExtent(DirectionType.Vertical, aOutputCol, aColCount)
        For Each lKey In aMatrixHeader.GetKeyRanges(DirectionType.Horizontal)
            aVectors.Add(NewVector(lKey.Key.CharId, DirectionType.Horizontal, lKey.Value.Worksheet.GetCell(lKey.Value.Row, lKey.Value.Column)))
        Next
        AddKeyVectors(aMatrixHeader, aVectors, DirectionType.Vertical, aOutputCol, aColCount)
        AddHiddenVectors(aMatrixHeader, aVectors)
    End Sub

    ''' <summary>
    ''' A line whose keys are all empty is a free line of the sheet: it is not read or written.
    ''' </summary>
    Private Shared Function IsFree(ByVal aKeys As IEnumerable(Of CVector)) As Boolean
        Return aKeys.Any() AndAlso aKeys.All(Function(v) String.IsNullOrEmpty(v.ValueId) OrElse v.ValueId = "@@")
    End Function

    ''' <summary>
    ''' The cells (row, column offsets in the output area) that are read or written, and the vectors
    ''' that describe them to the connector.
    ''' </summary>
    Private Shared Function BuildLines(ByVal aVectors As List(Of CVector), ByVal aColCount As Integer, ByVal aRowCount As Integer, ByVal aRequest As List(Of CVector)) As List(Of Point)
        Dim lRowKeys As List(Of CVector) = aVectors.Where(Function(v) v.Direction = DirectionType.Horizontal).ToList()
        Dim lColKeys As List(Of CVector) = aVectors.Where(Function(v) v.Direction = DirectionType.Vertical).ToList()
        Dim lPerRow As Integer = If(aRowCount > 0, lRowKeys.Count \ aRowCount, 0)
        Dim lPerCol As Integer = If(aColCount > 0, lColKeys.Count \ aColCount, 0)
        Dim lCells As New List(Of Point)
        aRequest.Clear()
        aRequest.AddRange(aVectors.Where(Function(v) v.Direction = DirectionType.Hidden))
        For lRow As Integer = 0 To Math.Max(aRowCount, 1) - 1
            Dim lRowLine As List(Of CVector) = lRowKeys.Skip(lRow * lPerRow).Take(lPerRow).ToList()
            If IsFree(lRowLine) Then Continue For
            For lCol As Integer = 0 To Math.Max(aColCount, 1) - 1
                Dim lColLine As List(Of CVector) = lColKeys.Skip(lCol * lPerCol).Take(lPerCol).ToList()
                If IsFree(lColLine) Then Continue For
                aRequest.AddRange(lRowLine.Concat(lColLine).Select(Function(v) CopyVector(v, DirectionType.Display)))
                lCells.Add(New Point(lCol, lRow))
            Next
        Next
        Return lCells
    End Function
#End Region

#Region "Data"
    Private Shared Function GetDataCell(ByVal aSheet As Excel.Worksheet, ByVal aMatrixHeader As CMatrixHeader, ByVal aCell As Point) As Excel.Range
        Return aSheet.GetCell(aMatrixHeader.OutputRow + aCell.Y, aMatrixHeader.OutputCol + aCell.X)
    End Function

    Private Shared Function ToCellValue(ByVal aData As CDataInstance, ByVal aMatrixHeader As CMatrixHeader) As Double
        Return aData.Value / 10 ^ aData.DecimalPlaces / Math.Max(1, aMatrixHeader.ScalingFactor)
    End Function

    Private Shared Sub SetLastUpdate(ByVal aMatrixHeader As CMatrixHeader)
        Dim lDocu As CDocuInstance = Globals.ThisWorkbook.SAPConnection.Documentation()
        aMatrixHeader.SetLastUpdate(If(lDocu Is Nothing OrElse String.IsNullOrEmpty(lDocu.User), Environment.UserName, lDocu.User), If(lDocu Is Nothing, String.Empty, lDocu.Database))
    End Sub

    ''' <summary>
    ''' Reads the key figures of the output area and writes them into its cells (divided by the
    ''' scaling factor); aStartColumn/aStartRow are the numbers of data columns/rows.
    ''' </summary>
    Public Shared Sub GetData(ByVal aSheet As Excel.Worksheet, ByVal aMatrixHeader As CMatrixHeader, ByVal aStartColumn As Integer, ByVal aStartRow As Integer, ByVal aVectors As List(Of CVector), ByVal aLogText As String)
        Dim lRequest As New List(Of CVector)
        Dim lCells As List(Of Point) = BuildLines(aVectors, aStartColumn, aStartRow, lRequest)
        m_Log.Info(aLogText & ": GetData " & aMatrixHeader.MatrixName & ", cells=" & lCells.Count)
        If lCells.Count = 0 Then Exit Sub
        Dim lResult As CGetDataResult = Globals.ThisWorkbook.SAPConnection.GetData(aMatrixHeader.AspectId, aMatrixHeader.SignHandling, False, lRequest)
        Dim lFound As New HashSet(Of Integer)
        For Each lData As CDataInstance In lResult.Data
            GetDataCell(aSheet, aMatrixHeader, lCells(lData.Column)).Value2 = ToCellValue(lData, aMatrixHeader)
            lFound.Add(lData.Column)
        Next
        For i As Integer = 0 To lCells.Count - 1
            If Not lFound.Contains(i) Then GetDataCell(aSheet, aMatrixHeader, lCells(i)).ClearContents()
        Next
        SetLastUpdate(aMatrixHeader)
    End Sub

    ''' <summary>
    ''' Data entry: cells that SAP cannot update (aggregated or unknown keys) get the locked style,
    ''' the others the unlocked one.
    ''' </summary>
    Public Shared Sub GetNonUpdateable(ByVal aSheet As Excel.Worksheet, ByVal aMatrixHeader As CMatrixHeader, ByVal aVectors As List(Of CVector), ByVal aStartColumn As Integer, ByVal aStartRow As Integer, ByVal aLogText As String)
        Dim lRequest As New List(Of CVector)
        Dim lCells As List(Of Point) = BuildLines(aVectors, aStartColumn, aStartRow, lRequest)
        m_Log.Info(aLogText & ": GetNonUpdateable " & aMatrixHeader.MatrixName)
        If lCells.Count = 0 Then Exit Sub
        Dim lLocked As New HashSet(Of Integer)(Globals.ThisWorkbook.SAPConnection.GetNonUpdateable(aMatrixHeader.AspectId, lRequest))
        For i As Integer = 0 To lCells.Count - 1
            GetDataCell(aSheet, aMatrixHeader, lCells(i)).Style = If(lLocked.Contains(i), ThisWorkbook.CellStyle.SAPLocked, ThisWorkbook.CellStyle.SAPUnLocked).ToString()
        Next
    End Sub

    ''' <summary>
    ''' Uploads the numbers of the output area (times the scaling factor; empty cells as 0 when
    ''' IsPostEmpty). aCanValidate checks first and stops on errors; aTestrun only checks. The outcome's
    ''' text goes to aMsgOut and, for errors, to the matrix' header message and the message log.
    ''' </summary>
    Public Shared Function SetData(ByVal aSheet As Excel.Worksheet, ByVal aMatrixHeader As CMatrixHeader, ByVal aMatrices As List(Of CUploadMatrixInfo), ByVal aStartColumn As Integer, ByVal aStartRow As Integer, ByVal aTestrun As Boolean, ByVal aCanValidate As Boolean, ByVal aVectors As List(Of CVector), ByVal aCallNo As Integer, ByVal aLogText As String, ByRef aMsgOut As String) As SetDataResultType
        Dim lRequest As New List(Of CVector)
        Dim lCells As List(Of Point) = BuildLines(aVectors, aStartColumn, aStartRow, lRequest)
        Dim lData As New List(Of CDataInstance)
        For i As Integer = 0 To lCells.Count - 1
            Dim lValue As Object = GetDataCell(aSheet, aMatrixHeader, lCells(i)).Value2
            Dim lNumber As Double
            If (String.IsNullOrEmpty(CStr(lValue)) AndAlso aMatrixHeader.IsPostEmpty) OrElse Double.TryParse(CStr(lValue), lNumber) Then
                lData.Add(New CDataInstance With {.Column = i, .DecimalPlaces = DECIMAL_PLACES, .Value = Math.Round(lNumber * Math.Max(1, aMatrixHeader.ScalingFactor) * 10 ^ DECIMAL_PLACES)})
            End If
        Next
        Dim lResult As SetDataResultType
        If aCanValidate AndAlso Not aTestrun Then
            lResult = Globals.ThisWorkbook.SAPConnection.SetData(aMatrixHeader.AspectId, aMatrixHeader.SignHandling, True, lRequest, lData, aMsgOut)
        End If
        If lResult <> SetDataResultType.TestRunFaulty AndAlso lResult <> SetDataResultType.MissingRequiredChar Then
            lResult = Globals.ThisWorkbook.SAPConnection.SetData(aMatrixHeader.AspectId, aMatrixHeader.SignHandling, aTestrun, lRequest, lData, aMsgOut)
        End If
        m_Log.Info(aLogText & ": SetData " & aMatrixHeader.MatrixName & " " & lResult.ToString() & " " & aMsgOut)
        Select Case lResult
            Case SetDataResultType.AllVectorsUpLoaded, SetDataResultType.PartialUpload, SetDataResultType.PartialUploadWithErrors
                aMatrixHeader.InteractiveMode = MatrixModeType.Loaded
                SetLastUpdate(aMatrixHeader)
        End Select
        If lResult <> SetDataResultType.AllVectorsUpLoaded AndAlso lResult <> SetDataResultType.AllVectorsTested AndAlso aMatrices IsNot Nothing AndAlso aCallNo < aMatrices.Count Then
            Dim lHeaderMessage As CHeaderMessage = aMatrices(aCallNo).HeaderMessage
            lHeaderMessage.MessageText = aMatrixHeader.MatrixName
            lHeaderMessage.MessageType = If(lResult = SetDataResultType.PartialUpload, MessageType.Warning, MessageType.Fatal)
            ' One message per line of the outcome; a line that names a line of the request ("Line 3: ...")
            ' points at that line's data cell, so the message log can jump there.
            For Each lLine As String In aMsgOut.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                Dim lMatch As Match = Regex.Match(lLine, "^Line (\d+):")
                Dim lCellRef As String = Nothing
                If lMatch.Success AndAlso CInt(lMatch.Groups(1).Value) <= lCells.Count Then
                    lCellRef = "'" & aSheet.Name & "'!" & GetDataCell(aSheet, aMatrixHeader, lCells(CInt(lMatch.Groups(1).Value) - 1)).Address
                End If
                lHeaderMessage.Messages.Add(New CMessage With {.MessageText = lLine, .MessageType = lHeaderMessage.MessageType, .CellRef = lCellRef})
            Next
            Dim lIsNew As Boolean
            DirectCast(Globals.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmMessageLog), lIsNew), frmMessageLog).AddMessages(New CHeaderMessage() {lHeaderMessage})
        End If
        Return lResult
    End Function

    ''' <summary>
    ''' The listing: one row per combination of the row characteristics' members (aSortDef, else the
    ''' key's own value, else all values) that has data, or every combination with CanDisplayEmptyRow.
    ''' The key cells and data are written from OutputRow down and the key names follow the new rows.
    ''' </summary>
    Public Shared Sub GetMassData(ByVal aSheet As Excel.Worksheet, ByVal aMatrixHeader As CMatrixHeader, ByVal aColCount As Integer, ByVal aVectors As List(Of CVector), ByVal aSortDef As List(Of CSortDef))
        Dim lRowKeys As List(Of KeyValuePair(Of CCharacteristic, Excel.Range)) = aMatrixHeader.GetKeyRanges(DirectionType.Horizontal)
        Dim lTemplates As List(Of CVector) = aVectors.Where(Function(v) v.Direction = DirectionType.Horizontal).ToList()
        Dim lCombos As IEnumerable(Of List(Of String)) = {New List(Of String)}
        For Each lTemplate As CVector In lTemplates
            Dim lCharId As String = lTemplate.CharId
            Dim lSort As CSortDef = aSortDef.FirstOrDefault(Function(p) p.CharId = lCharId AndAlso p.ValueIds.Count > 0)
            Dim lValues As List(Of String)
            If lSort IsNot Nothing Then
                lValues = lSort.ValueIds
            ElseIf Not IsFree({lTemplate}) AndAlso Not lTemplate.IsNode AndAlso Not lTemplate.IsSet Then
                lValues = New List(Of String) From {lTemplate.ValueId}
            Else
                lValues = Globals.ThisWorkbook.SAPConnection.CharValueList(aMatrixHeader.AspectId, lCharId, New List(Of CCharIdValueId), TextType.None).Select(Function(p) p.ValueId).ToList()
            End If
            lCombos = (From c In lCombos From v In lValues Select New List(Of String)(c) From {v}).ToList()
        Next
        Dim lCombosList As List(Of List(Of String)) = lCombos.ToList()
        Dim lVectors As New List(Of CVector)
        For Each lCombo As List(Of String) In lCombosList
            For i As Integer = 0 To lTemplates.Count - 1
                lVectors.Add(New CVector With {.CharId = lTemplates(i).CharId, .ValueId = lCombo(i), .CompoundChar = lTemplates(i).CompoundChar, .Direction = DirectionType.Horizontal})
            Next
        Next
        lVectors.AddRange(aVectors.Where(Function(v) v.Direction <> DirectionType.Horizontal))
        Dim lRequest As New List(Of CVector)
        Dim lCells As List(Of Point) = BuildLines(lVectors, aColCount, If(lTemplates.Count = 0, 0, lCombosList.Count), lRequest)
        Dim lValuesByCell As New Dictionary(Of Point, Double)
        For Each lData As CDataInstance In Globals.ThisWorkbook.SAPConnection.GetData(aMatrixHeader.AspectId, aMatrixHeader.SignHandling, Not aMatrixHeader.CanDisplayEmptyRow, lRequest).Data
            lValuesByCell(lCells(lData.Column)) = ToCellValue(lData, aMatrixHeader)
        Next
        Dim lRows As List(Of Integer) = lCells.Select(Function(c) c.Y).Distinct().Where(Function(r) aMatrixHeader.CanDisplayEmptyRow OrElse lValuesByCell.Keys.Any(Function(c) c.Y = r)).ToList()
        Dim lOldLast As Integer = If(lRowKeys.Count = 0, aMatrixHeader.OutputRow, lRowKeys.Max(Function(k) k.Value.Row + k.Value.Rows.Count - 1))
        For lRow As Integer = aMatrixHeader.OutputRow + lRows.Count To lOldLast
            CType(aSheet.Rows(lRow), Excel.Range).ClearContents()
        Next
        For k As Integer = 0 To lRows.Count - 1
            Dim lTarget As Integer = aMatrixHeader.OutputRow + k
            For i As Integer = 0 To lRowKeys.Count - 1
                Dim lFormula As CSapCellFormula = CSapCellFormula.ParseFormula(aSheet.GetCellFormula(lRowKeys(i).Value.Row, lRowKeys(i).Value.Column))
                If lFormula Is Nothing OrElse lFormula.CharId Is Nothing Then lFormula = New CSapCellFormula With {.CharId = lRowKeys(i).Key.CharId}
                lFormula.ValueId = lCombosList(lRows(k))(lTemplates.FindIndex(Function(t) t.CharId = lRowKeys(i).Key.CharId))
                lFormula.IsNode = False
                lFormula.IsSet = False
                aSheet.GetCell(lTarget, lRowKeys(i).Value.Column).Formula = lFormula.BuildFormula()
            Next
            For lCol As Integer = 0 To Math.Max(aColCount, 1) - 1
                Dim lValue As Double
                Dim lCell As Excel.Range = aSheet.GetCell(lTarget, aMatrixHeader.OutputCol + lCol)
                If lValuesByCell.TryGetValue(New Point(lCol, lRows(k)), lValue) Then lCell.Value2 = lValue Else lCell.ClearContents()
            Next
        Next
        For Each lKey In lRowKeys
            Dim lColumn As String = aSheet.GetCellAddress(1, lKey.Value.Column).TrimEnd("0123456789".ToCharArray())
            Globals.ThisWorkbook.Names.Add(lKey.Key.Value, String.Format("='{0}'!${1}${2}:${1}${3}", aSheet.Name.Replace("'", "''"), lColumn, aMatrixHeader.OutputRow, aMatrixHeader.OutputRow + Math.Max(lRows.Count, 2) - 1))
        Next
        SetLastUpdate(aMatrixHeader)
    End Sub
#End Region

End Class
