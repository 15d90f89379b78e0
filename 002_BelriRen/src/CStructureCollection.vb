' Keeps the workbook's CStructure objects in memory, keyed by ObjectID, and moves them to and from
' the XML storage object on Globals.ThisWorkbook. New ids come from the workbook's ObjectNumber
' counter, which Clear and Load leave alone, so ids keep rising. Callers fetch, update and filter
' structures by sheet or matrix here. Save then writes every structure back, while Load discards
' whatever was in memory first.
Imports SAPConsBase.Logging

Friend Class CStructureCollection

    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CStructureCollection))

    ''' <summary>
    ''' Keyed by each structure's ObjectID; every insert assigns by index, so a repeated id replaces
    ''' the older entry.
    ''' </summary>
    Private ReadOnly m_Structures As Dictionary(Of Integer, CStructure)

    Public Sub New()
        m_Structures = New Dictionary(Of Integer, CStructure)
    End Sub

    Public Function GetStructure(ByVal aObjectId As Integer) As CStructure
        Dim [structure] As CStructure = Nothing
        ' Unknown ids throw CSapWorkbookException instead of returning Nothing; TryGetStructure
        ' tests without throwing.
        If Not m_Structures.TryGetValue(aObjectId, [structure]) Then
            Throw New CSapWorkbookException("No object with Id=" & aObjectId.ToString(System.Globalization.CultureInfo.InvariantCulture), MessageBoxIcon.Error)
        End If

        Return [structure]
    End Function

    Public Function GetNewStructure(ByVal aSheetName As String) As CStructure
        '-------------------------------------------------------------
        ' Creates a new CStructure object and returns it.
        '-------------------------------------------------------------

        Dim structureId As Integer = Globals.ThisWorkbook.ObjectNumber
        ' Example: with ObjectNumber at 7 the new structure gets id 8 and the counter is stored as
        ' 8, so the next call yields 9.
        structureId += 1

        Dim [structure] As CStructure = New CStructure(structureId, aSheetName)
        Globals.ThisWorkbook.ObjectNumber = structureId
        m_Structures(structureId) = [structure]
        Return [structure]
    End Function

    Public Sub RemoveStructure(ByVal aObjectId As Integer)
        m_Structures.Remove(aObjectId)
    End Sub

    Public Sub UpdateStructure(ByVal aStructure As CStructure)
        If (aStructure Is Nothing) Then Throw New ArgumentNullException("aStructure", "Parameter aStructure is nothing.")

        ' Unchanged structures are skipped entirely, even when their id is unknown.
        If aStructure.HasValueChanged Then
            Dim [structure] As CStructure = Nothing
            If m_Structures.TryGetValue(aStructure.ObjectID, [structure]) Then
                ' If the caller holds the stored instance itself, its edits are already in the
                ' collection; otherwise a clone of the caller's object replaces the stored one.
                If Not aStructure Is [structure] Then
                    m_Structures.Remove(aStructure.ObjectID)
                    m_Structures(aStructure.ObjectID) = aStructure.Clone()
                End If
            Else
                Throw New CSapWorkbookException("No object with Id=" & aStructure.ObjectID.ToString(System.Globalization.CultureInfo.InvariantCulture), MessageBoxIcon.Error)
            End If
        End If
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Structures.Count
        End Get
    End Property

    Friend Function GetStructuresForMatrix(ByVal aMatrixHeader As CMatrixHeader) As IEnumerable(Of CStructure)
        If (aMatrixHeader Is Nothing) Then Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing.")

        ' The query is deferred and reads the dictionary when enumerated. Sheet and matrix names
        ' are compared case-sensitively with invariant culture rules, and a structure matches if
        ' any of its AssignedMatrixes equals the header's MatrixName.
        Return From [structure] In m_Structures.Values
               Where String.Compare([structure].SheetName, aMatrixHeader.SheetCodeName, StringComparison.InvariantCulture) = 0 AndAlso _
               [structure].AssignedMatrixes.Any(Function(matrix As String) String.Compare(matrix, aMatrixHeader.MatrixName, StringComparison.InvariantCulture) = 0)
    End Function

    Friend Function GetStructuresForSheet(ByVal aSheetCodeName As String) As IEnumerable(Of CStructure)
        ' An empty name is rejected with the same exception as Nothing.
        If String.IsNullOrEmpty(aSheetCodeName) Then Throw New ArgumentNullException("aSheetCodeName", "Parameter aSheetCodeName null or empty.")

        Return From [structure] In m_Structures.Values
               Where String.Compare([structure].SheetName, aSheetCodeName, StringComparison.InvariantCulture) = 0
    End Function

    Public Sub Clear()
        m_Structures.Clear()
    End Sub

    Public Function ContainsStructure(ByVal aObjectId As Integer) As Boolean
        Return m_Structures.ContainsKey(aObjectId)
    End Function

    Public Function TryGetStructure(ByVal aObjectId As Integer, ByRef aStructure As CStructure) As Boolean
        Return m_Structures.TryGetValue(aObjectId, aStructure)
    End Function

    Public Sub Load()
        Load(Globals.ThisWorkbook.StructureCollectionStorage)
    End Sub

    Public Sub Save()
        ' Storage is created on first save so the overload below never receives Nothing from here.
        If Globals.ThisWorkbook.StructureCollectionStorage Is Nothing Then Globals.ThisWorkbook.StructureCollectionStorage = New CStructureCollectionXml
        Save(Globals.ThisWorkbook.StructureCollectionStorage)
    End Sub

    Public Sub Load(ByVal aStructureCollectionXml As CStructureCollectionXml)
        ' Loading replaces rather than merges: existing entries are dropped even when the storage
        ' is Nothing, which leaves the collection empty.
        m_Structures.Clear()
        Dim [structure] As CStructure
        If aStructureCollectionXml IsNot Nothing Then
            For Each structureXml As CStructureXml In aStructureCollectionXml.Structures
                [structure] = CStructure.Parse(structureXml)
                ' If the XML holds duplicate ids, the last one read is kept.
                m_Structures([structure].ObjectID) = [structure]
            Next
        End If
    End Sub

    Public Sub Save(ByVal aStructureCollectionXml As CStructureCollectionXml)
        If aStructureCollectionXml Is Nothing Then Throw New ArgumentNullException("aStructureCollectionXml", "Parameter aStructureCollectionXml is nothing.")

        ' The storage list is emptied first so structures removed from memory do not survive a
        ' save.
        aStructureCollectionXml.Structures.Clear()
        For Each [structure] As CStructure In m_Structures.Values
            Dim structureXml As CStructureXml = [structure].Write()
            aStructureCollectionXml.Structures.Add(structureXml)
        Next
    End Sub

End Class
