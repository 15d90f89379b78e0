' Keeps the active matrix name for each sheet name in memory and copies that map to and from the
' workbook's ActiveMatrixesStorage object. Load throws away the current map and refills it from
' storage. Save creates the storage object if it is missing, then rebuilds its entry list from the
' map. A null or empty matrix name removes the sheet's entry, so the map never holds empty names.
Option Strict On
Option Explicit On 

Imports SAPConsBase.Logging


Friend Class CActiveMatrixCollection

    ' fields:
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CActiveMatrixCollection))

    Private ReadOnly m_ActiveMatrixes As Dictionary(Of String, String)

    ' construction
    Public Sub New()

        MyBase.New()
        ' Sheet names are compared case-sensitively under the invariant culture.
        m_ActiveMatrixes = New Dictionary(Of String, String)(StringComparer.InvariantCulture)

    End Sub

    Friend Sub SetActiveMatrixName(ByVal aSheetName As String, ByVal aMatrixName As String)

        If (aSheetName Is Nothing) Then
            Throw New ArgumentNullException("aSheetName", "Parameter aSheetName is nothing")
        End If

        ' An empty name clears the entry instead of storing it, so GetActiveMatrixName returns
        ' String.Empty in both cases.
        If (String.IsNullOrEmpty(aMatrixName)) Then
            m_ActiveMatrixes.Remove(aSheetName)
        Else
            ' The Item setter adds a new entry or overwrites an old one, so only the last name set
            ' for a sheet is kept.
            m_ActiveMatrixes.Item(aSheetName) = aMatrixName
        End If

    End Sub

    Friend Function GetActiveMatrixName(ByVal aSheetName As String) As String

        If (aSheetName Is Nothing) Then
            Throw New ArgumentNullException("aSheetName", "Parameter aSheetName is nothing")
        End If

        Dim ActiveMatrix As String = String.Empty
        ' TryGetValue leaves Nothing in ActiveMatrix on a miss, so it is reset here and callers
        ' never get Nothing.
        If (Not m_ActiveMatrixes.TryGetValue(aSheetName, ActiveMatrix)) Then
            ActiveMatrix = String.Empty
        End If
        Return ActiveMatrix

    End Function

    Public Sub Clear()
        m_ActiveMatrixes.Clear()
    End Sub

    Public Sub Load()
        Load(Globals.ThisWorkbook.ActiveMatrixesStorage)
    End Sub

    Public Sub Save()
        If (Globals.ThisWorkbook.ActiveMatrixesStorage Is Nothing) Then
            Globals.ThisWorkbook.ActiveMatrixesStorage = New CActiveMatrixCollectionXml()
        End If
        Save(Globals.ThisWorkbook.ActiveMatrixesStorage)
    End Sub

    Private Sub Load(ByVal aActiveMatrixCollectionXml As CActiveMatrixCollectionXml)

        ' The map is emptied first so sheets missing from storage do not survive a reload; null
        ' storage leaves it empty.
        m_ActiveMatrixes.Clear()
        If (aActiveMatrixCollectionXml IsNot Nothing) Then
            For Each ActiveMatrixEntryXml As CActiveMatrixEntryXml In aActiveMatrixCollectionXml.ActiveMatrixes
                ' The indexer is used so a duplicate sheet in storage overwrites the earlier one
                ' instead of throwing; the last one wins.
                m_ActiveMatrixes(ActiveMatrixEntryXml.SheetName) = ActiveMatrixEntryXml.MatrixName
            Next
        End If

    End Sub

    Private Sub Save(ByVal aActiveMatrixCollectionXml As CActiveMatrixCollectionXml)

        If (aActiveMatrixCollectionXml Is Nothing) Then
            Throw New ArgumentNullException("aActiveMatrixCollectionXml", "Parameter aActiveMatrixCollectionXml is nothing.")
        End If
        ' The stored list is rebuilt in full, so entries removed from the map also disappear from
        ' storage.
        aActiveMatrixCollectionXml.ActiveMatrixes.Clear()
        For Each Entry As KeyValuePair(Of String, String) In m_ActiveMatrixes
            Dim ActiveMatrixEntryXml As New CActiveMatrixEntryXml()
            ActiveMatrixEntryXml.SheetName = Entry.Key
            ActiveMatrixEntryXml.MatrixName = Entry.Value
            aActiveMatrixCollectionXml.ActiveMatrixes.Add(ActiveMatrixEntryXml)
        Next

    End Sub

End Class
