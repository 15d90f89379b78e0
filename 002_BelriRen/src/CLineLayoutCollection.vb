' Keeps two maps from sheet name to an array of Double, one for row line layouts and one for
' column line layouts, and mirrors them into the workbook's LineLayoutStorage object. Load empties
' both maps and refills them from the stored RowLayouts and ColumnLayouts lists. Save creates the
' storage object when it is missing, clears both of its lists and rebuilds them from the maps.
' Setting a null or zero-length array removes the sheet's entry, so no empty layout is ever kept.
Option Strict On
Option Explicit On 

Imports SAPConsBase.Logging


Friend Class CLineLayoutCollection

    ' fields:
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CLineLayoutCollection))

    Private ReadOnly m_RowLayouts As Dictionary(Of String, Double())
    Private ReadOnly m_ColumnLayouts As Dictionary(Of String, Double())

    ' construction
    Public Sub New()

        MyBase.New()
        m_RowLayouts = New Dictionary(Of String, Double())(StringComparer.InvariantCulture)
        ' Unlike the row map, this map uses the default comparer, which compares ordinally.
        m_ColumnLayouts = New Dictionary(Of String, Double())

    End Sub

    Public Function GetRowLineLayout(ByVal aSheetName As String) As Double()

        Dim LineLayout As Double() = Nothing
        ' A sheet with no stored layout yields Nothing, so callers must test for it before
        ' indexing.
        If (Not m_RowLayouts.TryGetValue(aSheetName, LineLayout)) Then
            LineLayout = Nothing
        End If
        Return LineLayout

    End Function

    Public Function GetColumnLineLayout(ByVal aSheetName As String) As Double()

        Dim LineLayout As Double() = Nothing
        If (Not m_ColumnLayouts.TryGetValue(aSheetName, LineLayout)) Then
            LineLayout = Nothing
        End If
        Return LineLayout

    End Function

    Public Sub SetRowLineLayout(ByVal aSheetName As String, ByVal aLineLayout As Double())

        If (aSheetName Is Nothing) Then
            Throw New ArgumentNullException("aSheetName", "Parameter aSheetName is nothing.")
        End If
        ' Nothing and a zero-length array both count as no layout, and either one removes the
        ' entry.
        If (aLineLayout Is Nothing OrElse aLineLayout.Length = 0) Then
            m_RowLayouts.Remove(aSheetName)
        Else
            ' The array is stored as it was passed, so later changes the caller makes to the same
            ' array show up here.
            m_RowLayouts.Item(aSheetName) = aLineLayout
        End If

    End Sub

    Public Sub SetColumnLineLayout(ByVal aSheetName As String, ByVal aLineLayout As Double())

        If (aSheetName Is Nothing) Then
            Throw New ArgumentNullException("aSheetName", "Parameter aSheetName is nothing.")
        End If
        If (aLineLayout Is Nothing OrElse aLineLayout.Length = 0) Then
            m_ColumnLayouts.Remove(aSheetName)
        Else
            m_ColumnLayouts.Item(aSheetName) = aLineLayout
        End If

    End Sub

    Public Sub Clear()
        m_RowLayouts.Clear()
        m_ColumnLayouts.Clear()
    End Sub

    Public Sub Load()
        Load(Globals.ThisWorkbook.LineLayoutStorage)
    End Sub

    Public Sub Save()
        If (Globals.ThisWorkbook.LineLayoutStorage Is Nothing) Then
            Globals.ThisWorkbook.LineLayoutStorage = New CLineLayoutCollectionXml()
        End If
        Save(Globals.ThisWorkbook.LineLayoutStorage)
    End Sub

    Public Sub Load(ByVal aLineLayoutCollectionXml As CLineLayoutCollectionXml)

        ' Both maps are emptied before refilling, so layouts missing from storage are dropped;
        ' null storage leaves both maps empty.
        m_RowLayouts.Clear()
        m_ColumnLayouts.Clear()
        If (aLineLayoutCollectionXml IsNot Nothing) Then
            For Each LineLayoutEntryXml As CLineLayoutEntryXml In aLineLayoutCollectionXml.RowLayouts
                ' ToArray gives the map a new array separate from the storage list, and a
                ' duplicate sheet name keeps its last entry.
                m_RowLayouts(LineLayoutEntryXml.SheetName) = LineLayoutEntryXml.Values.ToArray()
            Next
            For Each LineLayoutEntryXml As CLineLayoutEntryXml In aLineLayoutCollectionXml.ColumnLayouts
                m_ColumnLayouts(LineLayoutEntryXml.SheetName) = LineLayoutEntryXml.Values.ToArray()
            Next
        End If

    End Sub

    Public Sub Save(ByVal aLineLayoutCollectionXml As CLineLayoutCollectionXml)

        If (aLineLayoutCollectionXml Is Nothing) Then
            Throw New ArgumentNullException("aLineLayoutCollectionXml", "Parameter aLineLayoutCollectionXml is nothing.")
        End If
        ' Both stored lists are rebuilt in full, so a layout removed from a map is also removed
        ' from storage.
        aLineLayoutCollectionXml.RowLayouts.Clear()
        aLineLayoutCollectionXml.ColumnLayouts.Clear()
        For Each Entry As KeyValuePair(Of String, Double()) In m_RowLayouts
            Dim LineLayoutEntryXml As New CLineLayoutEntryXml()
            LineLayoutEntryXml.SheetName = Entry.Key
            ' AddRange copies the values in order, so a layout of {12.75, 15} becomes two items in
            ' the entry's list.
            LineLayoutEntryXml.Values.AddRange(Entry.Value)
            aLineLayoutCollectionXml.RowLayouts.Add(LineLayoutEntryXml)
        Next
        For Each Entry As KeyValuePair(Of String, Double()) In m_ColumnLayouts
            Dim LineLayoutEntryXml As New CLineLayoutEntryXml()
            LineLayoutEntryXml.SheetName = Entry.Key
            LineLayoutEntryXml.Values.AddRange(Entry.Value)
            aLineLayoutCollectionXml.ColumnLayouts.Add(LineLayoutEntryXml)
        Next

    End Sub

End Class
