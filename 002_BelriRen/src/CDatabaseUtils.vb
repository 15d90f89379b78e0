Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Imports System.Reflection

''' <summary>
''' Helpers for the temporary Access database that holds pivot data, and for loading key-figure
''' listings into sheets.
''' </summary>
Friend Class CDatabaseUtils
#Region " member variables "

    Public Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(CDatabaseUtils))

    Public Const PIVOT_TABLE_NAME As String = "SAPPivot"
    Public Const PIVOT_VALUE_FIELD_NAME As String = "PivotData"
    Public Const PIVOT_DB_NAME As String = "SAPActiveXL.mdb"

    ''' <summary>
    ''' A single fixed file in the user's temp folder. Every call reuses it, and the pivot table
    ''' inside it is replaced on each call.
    ''' </summary>
    Public Shared ReadOnly PivotFilePath As String

#End Region

#Region " constructors "
    Shared Sub New()
        PivotFilePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), PIVOT_DB_NAME)

    End Sub


    Public Sub New()

    End Sub

#End Region

#Region " methods - public "

    ''' <summary>
    ''' Returns an open ADO connection to the pivot database, with table SAPPivot newly created.
    ''' It has one TEXT column per field name plus the Double column PivotData. Field names go
    ''' into the SQL unquoted, so they must be valid column names. With no field names the
    ''' statement is malformed and creation throws.
    ''' </summary>
    Public Shared Function CreateOrOpenDatabaseADO(aFieldNames As IEnumerable(Of String)) As ADODB.Connection

        CreateOrOpenDatabaseADO = Nothing

        If System.IO.File.Exists(PivotFilePath) Then
            Try
                CreateOrOpenDatabaseADO = New ADODB.Connection()
                CreateOrOpenDatabaseADO.Open("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & PivotFilePath, "")
            Catch ex As Exception
                Throw New CSapWorkbookException("Cannot open temporary database for pivot table: " & Environment.NewLine & PivotFilePath, ex, MessageBoxIcon.Error)
            End Try

            'remove old values when the database is reused
            Try
                ' A failed drop only warns the user. If the old table is still there, the
                ' CREATE TABLE below then fails and throws.
                CreateOrOpenDatabaseADO.Execute("DROP TABLE SAPPivot")
            Catch
                MessageBox.Show("Could not delete table 'SAPPivot' from the database.", Declaration.R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            m_Log.Debug("PVT: Database opened and old data deleted.")

        Else
            Try
                ' ADOX Catalog.Create creates the file and returns a connection that is
                ' already open.
                CreateOrOpenDatabaseADO = New ADOX.Catalog().Create("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & PivotFilePath)
            Catch ex As Exception
                Throw New CSapWorkbookException("Cannot create temporary database for pivot table: " & Environment.NewLine & PivotFilePath, ex, MessageBoxIcon.Error)
            End Try

            m_Log.Debug("PVT: Created database")
        End If

        ' For example, fields "A" and "B" give "CREATE TABLE SAPPivot (A TEXT, B TEXT,
        ' PivotData Double)".
        Dim sql As StringBuilder = New StringBuilder()

        For Each lFieldName As String In aFieldNames
            If sql.Length > 0 Then
                sql.Append(", ")
            Else
                sql.Append("(")
            End If
            sql.Append(lFieldName & " TEXT")
        Next

        sql.Append(", " & PIVOT_VALUE_FIELD_NAME & " Double)")
        ' The prefix is inserted last because the loop uses an empty builder to decide when to
        ' write the opening "(".
        sql.Insert(0, "CREATE TABLE " & PIVOT_TABLE_NAME & " ")

        Try
            CreateOrOpenDatabaseADO.Execute(sql.ToString())
        Catch ex As Exception
            Try
                CreateOrOpenDatabaseADO.Close()
            Catch
            End Try
            Throw New CSapWorkbookException("Cannot create table 'SAPPivot' in the temporary database for pivot data:" & Environment.NewLine & sql.ToString(), ex, MessageBoxIcon.Error)
        End Try

    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Function:  BuildDatabaseListing
    '
    ' Purpose:   Creates the list of key figures to be presented as a list
    '            in the Excel file for every node combination
    '            The matrix data is gathered, the list of table items is created in the sheet
    '            if CAT_STD then table items are copied from the dictionary (layout area)
    '            The table items and the key figures are connected in the matrix service
    '
    Public Shared Sub BuildDatabaseListing(aMatrixHeader As CMatrixHeader)

        '**********************************************************************
        'PURPOSE
        'Creates the list of key figures to be presented as a list
        ' in the Excel file for every node combination
        '
        'METHOD
        'The matrix data is gathered, the list of table items is created in the sheet
        'if CAT_STD then table items are copied from the dictionary (layout area)
        'The table items and the key figures are connected in the matrix service
        '**********************************************************************


        If aMatrixHeader Is Nothing Then
            Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing")
        End If

        Dim lDynamicVectors As List(Of CVector) = New List(Of CVector)()
        Dim lSortedDefinition As List(Of CSortDef)


        lSortedDefinition = New List(Of CSortDef)()

        ' AutoUnlock is called before the Try, so the AutoLock in Finally only runs once the
        ' Try has been entered.
        Globals.ThisWorkbook.AutoUnlock()


        Try
            Globals.ThisWorkbook.MatrixStructureAnalyse(aMatrixHeader)

            StructureHelper.ShPrepareDynamicObjects(aMatrixHeader, lSortedDefinition)


            Globals.ThisWorkbook.StatusBarText = Declaration.R3Text("PDL") & " " & aMatrixHeader.MatrixName
            '*****************************Data aquisition**************************************************************************************
            'methods described here:
            '   make sure that no required charvalue is missing


            For Each lCharacteristic As CCharacteristic In aMatrixHeader.Characteristics
                ' A required characteristic without a value stops the listing before any data
                ' is loaded.
                If (String.IsNullOrEmpty(lCharacteristic.Value)) AndAlso lCharacteristic.IsRequired Then
                    Throw New CSapWorkbookException(Declaration.R3Text("VNS") & ": " & lCharacteristic.CharDesc, MessageBoxIcon.Error)
                End If
            Next


            Dim lColCount, lRowCount, lOutputRow, lOutputColumn As Integer


            'the key figures are loaded as a list with every combination of nodes
            lColCount = 0
            lRowCount = 0


            CGetSetDataAndVectors.CreateDynamicVectors(aMatrixHeader, lDynamicVectors, lColCount, lRowCount, lOutputRow, lOutputColumn)

            If lDynamicVectors.Count = 0 Then
                Throw New CSapWorkbookException(Declaration.R3Text("ECV"), MessageBoxIcon.Error)
            End If

            ' A zero output column means none was determined. The column count is then forced
            ' to 1 and the header keeps its previous OutputCol; rows are handled the same way.
            If lOutputColumn = 0 Then
                lColCount = 1

            Else
                aMatrixHeader.OutputCol = lOutputColumn
            End If

            If lOutputRow = 0 Then
                lRowCount = 1
            Else
                aMatrixHeader.OutputRow = lOutputRow
            End If

            ' Falls back to the header's own position lookup when either coordinate is still
            ' zero.
            If aMatrixHeader.OutputRow = 0 OrElse aMatrixHeader.OutputCol = 0 Then
                aMatrixHeader.GetOutputColRow()
            End If


            Dim lWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Globals.ThisWorkbook.GetSheetForCodeName(aMatrixHeader.SheetCodeName)

            ' If no sheet has the given code name, nothing is loaded and no message is shown.
            If lWorksheet IsNot Nothing Then
                Try
                    CGetSetDataAndVectors.GetMassData(lWorksheet, aMatrixHeader, lColCount, lDynamicVectors, lSortedDefinition)
                    aMatrixHeader.InteractiveMode = MatrixModeType.CellReading
                Catch ex As CSapWorkbookException
                    ' An exception with MessageBoxIcon.None is swallowed silently, and
                    ' InteractiveMode is left unchanged.
                    If ex.MessageIcon <> MessageBoxIcon.None Then
                        MessageBox.Show(ex.Message, Declaration.R3Text("EXC"), MessageBoxButtons.OK, ex.MessageIcon)
                    End If
                Catch ex As Exception
                    m_Log.Error("Error raised by GetMassData.", ex)

                    MessageBox.Show(ex.Message, Declaration.R3Text("EXC"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                    aMatrixHeader.InteractiveMode = MatrixModeType.Error
                End Try
            End If
        Catch ex As CSapWorkbookException
            If ex.MessageIcon <> MessageBoxIcon.None Then
                MessageBox.Show(ex.Message, Declaration.R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
            End If
        Finally
            Globals.ThisWorkbook.StatusBarText = String.Empty

            Globals.ThisWorkbook.AutoLock()
        End Try

    End Sub

#End Region

#Region " methods - private "

#End Region

End Class
