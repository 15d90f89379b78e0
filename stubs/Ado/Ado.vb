' Stand-in for ADO and ADOX (ADODB.Connection, Recordset, Fields, Field; ADOX.Catalog) as the pivot code uses them:
' a database file holds named tables (kept as a DataSet in XML); SQL covers CREATE TABLE, DROP TABLE, DELETE FROM and
' SELECT * FROM.
Imports System.Data
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockOptimistic = 3
    End Enum

    ''' <summary>An open database file; changes are written to the file by Execute and Close.</summary>
    Public Class Connection
        Private m_Path As String
        Private m_Data As DataSet

        Public ReadOnly Property State As Integer
            Get
                Return If(m_Data Is Nothing, 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' Only the Data Source part of the connection string is read, as the path of a DataSet
        ''' saved as XML. The provider, UserID, Password and Options are ignored in this stub,
        ''' whereas ADO hands them to the provider.
        ''' </summary>
        Public Sub Open(Optional ConnectionString As String = "", Optional UserID As String = "", Optional Password As String = "", Optional Options As Integer = -1)
            If m_Data IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim lPath As String = DataSource(ConnectionString)
            If Not IO.File.Exists(lPath) Then Throw New IO.FileNotFoundException("Could not find file '" & lPath & "'.", lPath)
            Dim lData As New DataSet()
            lData.ReadXml(lPath, XmlReadMode.ReadSchema)
            m_Path = lPath
            m_Data = lData
        End Sub

        ''' <summary>Runs CREATE TABLE t (c TEXT|Double, ...), DROP TABLE t or DELETE [*] FROM t.</summary>
        Public Function Execute(CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Dim lMatch As Match = Regex.Match(CommandText, "^\s*CREATE\s+TABLE\s+(\w+)\s*\((.*)\)\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If lMatch.Success Then
                If Data.Tables.Contains(lMatch.Groups(1).Value) Then Throw New InvalidOperationException("Table '" & lMatch.Groups(1).Value & "' already exists.")
                Dim lTable As New DataTable(lMatch.Groups(1).Value)
                For Each lColumn As String In lMatch.Groups(2).Value.Split(","c)
                    Dim lParts() As String = lColumn.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If lParts.Length <> 2 Then Throw New ArgumentException("Syntax error in field definition '" & lColumn & "'.")
                    Select Case lParts(1).ToUpperInvariant()
                        Case "TEXT" : lTable.Columns.Add(lParts(0), GetType(String))
                        Case "DOUBLE" : lTable.Columns.Add(lParts(0), GetType(Double))
                        Case Else : Throw New ArgumentException("Unknown field type '" & lParts(1) & "'.")
                    End Select
                Next
                Data.Tables.Add(lTable)
                RecordsAffected = 0
            Else
                lMatch = Regex.Match(CommandText, "^\s*DROP\s+TABLE\s+(\w+)\s*$", RegexOptions.IgnoreCase)
                If lMatch.Success Then
                    Data.Tables.Remove(Table(lMatch.Groups(1).Value))
                    RecordsAffected = 0
                Else
                    lMatch = Regex.Match(CommandText, "^\s*DELETE\s+(\*\s+)?FROM\s+(\w+)\s*$", RegexOptions.IgnoreCase)
                    ' Only CREATE TABLE with TEXT or DOUBLE columns, DROP TABLE and DELETE FROM
                    ' without a WHERE clause are understood. Any other statement throws
                    ' NotSupportedException, while ADO passes the SQL on to the provider.
                    If Not lMatch.Success Then Throw New NotSupportedException("Statement not supported: " & CommandText)
                    Dim lTable As DataTable = Table(lMatch.Groups(2).Value)
                    RecordsAffected = lTable.Rows.Count
                    lTable.Rows.Clear()
                End If
            End If
            Save()
            ' Nothing is returned here, whereas ADO's Execute returns a Recordset object, a closed
            ' one when the statement yields no rows.
            Return Nothing
        End Function

        Public Sub Close()
            Save()
            m_Data = Nothing
        End Sub

        Friend ReadOnly Property Data As DataSet
            Get
                If m_Data Is Nothing Then Throw New InvalidOperationException("The connection is closed.")
                Return m_Data
            End Get
        End Property

        ''' <summary>The table named in aSource ("name" or "SELECT * FROM name").</summary>
        Friend Function Table(aSource As String) As DataTable
            ' A source is only a bare table name or SELECT * FROM one table. Column lists, WHERE
            ' and ORDER BY throw NotSupportedException here, unlike ADO, which runs whatever query
            ' the provider accepts.
            Dim lMatch As Match = Regex.Match(aSource, "^\s*(SELECT\s+\*\s+FROM\s+)?(\w+)\s*$", RegexOptions.IgnoreCase)
            If Not lMatch.Success Then Throw New NotSupportedException("Source not supported: " & aSource)
            If Not Data.Tables.Contains(lMatch.Groups(2).Value) Then Throw New ArgumentException("Table '" & lMatch.Groups(2).Value & "' does not exist.")
            Return Data.Tables(lMatch.Groups(2).Value)
        End Function

        Friend Sub Create(aConnectionString As String)
            Dim lPath As String = DataSource(aConnectionString)
            If IO.File.Exists(lPath) Then Throw New InvalidOperationException("Database '" & lPath & "' already exists.")
            m_Path = lPath
            m_Data = New DataSet("Database")
            Save()
        End Sub

        Private Sub Save()
            Data.AcceptChanges()
            Data.WriteXml(m_Path, XmlWriteMode.WriteSchema)
        End Sub

        Private Shared Function DataSource(aConnectionString As String) As String
            Dim lMatch As Match = Regex.Match(aConnectionString, "Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase)
            If Not lMatch.Success Then Throw New ArgumentException("The connection string names no data source.")
            Return lMatch.Groups(1).Value.Trim()
        End Function
    End Class

    ''' <summary>
    ''' The rows of one table with a current position. A client cursor (CursorLocation 3) works on a copy, so it stays
    ''' usable after ActiveConnection is set to Nothing; a server cursor works on the connection's table.
    ''' </summary>
    Public Class Recordset
        Private m_Table As DataTable
        Private m_Position As Integer
        Private m_NewRow As DataRow

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Public Property CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified
        Public Property LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified
        Public Property ActiveConnection As Object
        Public ReadOnly Property Fields As Fields

        Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
            If m_Table IsNot Nothing Then Throw New InvalidOperationException("The recordset is already open.")
            If ActiveConnection IsNot Nothing Then Me.ActiveConnection = ActiveConnection
            Dim lConnection As Connection = TryCast(Me.ActiveConnection, Connection)
            If lConnection Is Nothing Then Throw New InvalidOperationException("The recordset has no open connection.")
            If CursorType <> CursorTypeEnum.adOpenUnspecified Then Me.CursorType = CursorType
            If LockType <> LockTypeEnum.adLockUnspecified Then Me.LockType = LockType
            Dim lTable As DataTable = lConnection.Table(CStr(Source))
            ' Rows added through a client cursor go into a copy and never reach the connection or
            ' the file, while an optimistic client-side recordset in ADO sends each Update to the
            ' database. Rows added through a server cursor reach the file only at the connection's
            ' next Execute or Close.
            m_Table = If(CursorLocation = CursorLocationEnum.adUseClient, lTable.Copy(), lTable)
            m_Position = 0
        End Sub

        Public Sub Close()
            If m_Table Is Nothing Then Throw New InvalidOperationException("The recordset is closed.")
            m_Table = Nothing
            m_NewRow = Nothing
        End Sub

        ''' <summary>
        ''' This is the row count for every cursor type, while ADO can give -1 for a forward-only
        ''' cursor.
        ''' </summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return m_NewRow Is Nothing AndAlso m_Position >= Table.Rows.Count
            End Get
        End Property

        Public Sub AddNew()
            Update()
            m_NewRow = Table.NewRow()
        End Sub

        ''' <summary>Appends a row begun with AddNew and makes it current (values are written to the row at once).</summary>
        Public Sub Update()
            If m_NewRow Is Nothing Then Exit Sub
            Table.Rows.Add(m_NewRow)
            m_Position = Table.Rows.Count - 1
            m_NewRow = Nothing
        End Sub

        Public Sub MoveFirst()
            Update()
            m_Position = 0
        End Sub

        Public Sub MoveNext()
            Update()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
            m_Position += 1
        End Sub

        Public Sub Move(NumRecords As Integer)
            Update()
            Dim lPosition As Integer = m_Position + NumRecords
            If lPosition < 0 OrElse lPosition > Table.Rows.Count Then Throw New InvalidOperationException("Either BOF or EOF is True.")
            m_Position = lPosition
        End Sub

        Friend ReadOnly Property Table As DataTable
            Get
                If m_Table Is Nothing Then Throw New InvalidOperationException("The recordset is closed.")
                Return m_Table
            End Get
        End Property

        Friend ReadOnly Property CurrentRow As DataRow
            Get
                If m_NewRow IsNot Nothing Then Return m_NewRow
                If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
                Return Table.Rows(m_Position)
            End Get
        End Property
    End Class

    Public Class Fields
        Implements IEnumerable

        Private ReadOnly m_Recordset As Recordset

        Friend Sub New(aRecordset As Recordset)
            m_Recordset = aRecordset
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Recordset.Table.Columns.Count
            End Get
        End Property

        ''' <summary>By name or by 0-based position.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim lColumns As DataColumnCollection = m_Recordset.Table.Columns
                Dim lColumn As DataColumn = If(TypeOf Index Is String, lColumns(CStr(Index)), lColumns(CInt(Index)))
                If lColumn Is Nothing Then Throw New ArgumentException("Item cannot be found in the collection: " & CStr(Index))
                Return New Field(m_Recordset, lColumn)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return (From c As DataColumn In m_Recordset.Table.Columns Select New Field(m_Recordset, c)).GetEnumerator()
        End Function
    End Class

    ''' <summary>One column of the recordset's current row.</summary>
    Public Class Field
        Private ReadOnly m_Recordset As Recordset
        Private ReadOnly m_Column As DataColumn

        Friend Sub New(aRecordset As Recordset, aColumn As DataColumn)
            m_Recordset = aRecordset
            m_Column = aColumn
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_Column.ColumnName
            End Get
        End Property

        Public Property Value As Object
            Get
                Return m_Recordset.CurrentRow(m_Column)
            End Get
            Set(aValue As Object)
                m_Recordset.CurrentRow(m_Column) = If(aValue, DBNull.Value)
            End Set
        End Property
    End Class

End Namespace

Namespace ADOX

    Public Class Catalog
        ''' <summary>Creates the database file and returns an open connection to it.</summary>
        Public Function Create(ConnectString As String) As ADODB.Connection
            Dim lConnection As New ADODB.Connection()
            lConnection.Create(ConnectString)
            Return lConnection
        End Function
    End Class

End Namespace
