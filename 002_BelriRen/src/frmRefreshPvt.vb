' Shows a dialog listing the active worksheet's pivot tables that also have a stored definition in
' the workbook's pivot table storage, and lets the user refresh, change or delete the selected
' one. The constructor fills a binding list by filtering the sheet's pivot tables by name against
' that storage, then binds the list to the grid. OK, or a double-click on a grid cell, looks up
' the stored definition for the current row and passes it to ExecuteAction. ExecuteAction either
' routes the definition through a non-modal pivot form or clears the sheet range and removes the
' definition. Closing the dialog returns focus to the window handle captured when the form was
' built.
Imports System.ComponentModel
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class frmRefreshPvt
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmRefreshPvt))

    ''' <summary>
    ''' Handle returned by FocusChild during construction; FormClosing hands it back to FocusParent.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    ''' <summary>
    ''' Holds names present both on the sheet and in storage, bound to the grid through
    ''' BindingSourcePivotTables, so removing an entry after a deletion also removes its grid row.
    ''' </summary>
    Private ReadOnly m_PivotTableNames As New BindingList(Of CData)

    Private m_ActiveSheet As Excel.Worksheet
    Private m_PivotAction As PivotAction
    Private m_PivotTableCollectionXml As CPivotTableCollectionXml

    ''' <summary>
    ''' Read-only row item for the grid; the name is fixed once constructed.
    ''' </summary>
    Public Class CData
        Implements INotifyPropertyChanged

        Private ReadOnly m_PivotTableName As String
        Public Sub New(aPivotName As String)
            m_PivotTableName = aPivotName
            NotifyPropertyChanged("PivotTableName")
        End Sub

        Public ReadOnly Property PivotTableName As String
            Get
                Return m_PivotTableName
            End Get
        End Property

        Protected Sub NotifyPropertyChanged(info As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    End Class

    ''' <summary>
    ''' aWorksheet must not be Nothing. Any action other than Refresh or Change gets the delete
    ''' caption, although only Delete is handled later in ExecuteAction.
    ''' </summary>
    Public Sub New(aWorksheet As Excel.Worksheet, aPivotAction As PivotAction)
        If aWorksheet Is Nothing Then Throw New ArgumentNullException("aWorksheet", "Parameter aWorksheet is nothing")

        m_PivotAction = aPivotAction

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_OriginalParenthWnd = FocusChild(Handle)

        SetFontSettings(Me)

        ' Set Icon
        Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

        ' apply the handed over values to the form
        If m_PivotAction = PivotAction.Refresh Then
            Text = R3Text("REF")
        ElseIf m_PivotAction = PivotAction.Change Then
            Text = R3Text("EDT")
        Else
            Text = R3Text("DEL")
        End If

        cmdOK.Text = R3Text("OKY")
        ToolTip1.SetToolTip(cmdOK, R3Text("900"))

        cmdCancel.Text = R3Text("CNL")
        ToolTip1.SetToolTip(cmdCancel, R3Text("901"))
        ToolTip1.SetToolTip(gridPivotTableNames, R3Text("936"))

        ' This check runs after the captions are set, so a workbook without pivot storage aborts
        ' construction with a CSapWorkbookException.
        If Globals.ThisWorkbook.PivotTableStorage Is Nothing Then
            Throw New CSapWorkbookException("Collection with pivot tables is empty.", MessageBoxIcon.Error)
        End If
        m_PivotTableCollectionXml = Globals.ThisWorkbook.PivotTableStorage
        m_ActiveSheet = aWorksheet

        m_PivotTableNames.Clear()
        Dim lPivotTables As Excel.PivotTables = m_ActiveSheet.PivotTables()
        For Each lPivotTable As Excel.PivotTable In lPivotTables
            Dim lName As String = lPivotTable.Name
            ' The comparison is case-sensitive, so a sheet pivot table whose name has no exact
            ' stored match is not offered in the list.
            If m_PivotTableCollectionXml.PivotTables.Any(Function(p) String.Compare(lName, p.Name, StringComparison.InvariantCulture) = 0) Then
                m_PivotTableNames.Add(New CData(lPivotTable.Name))
            End If
        Next
        BindingSourcePivotTables.DataSource = m_PivotTableNames
    End Sub

    Private Sub frmRefreshPvt_FormClosing(eventSender As Object, eventArgs As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            FocusParent(Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmRefreshPvt_FormClosing", ex)
        End Try
    End Sub

    Public Sub cmdOK_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdOK.Click
        Dim lData As CData = DirectCast(BindingSourcePivotTables.Current, CData)

        ' Current is Nothing when the grid is empty, so OK then does nothing.
        If lData Is Nothing Then Return

        ' Single throws if storage holds zero or several definitions with this name, and this
        ' happens outside the Try below.
        Dim lPivotTableXml As CPivotTableXml = m_PivotTableCollectionXml.PivotTables.Single(Function(p) String.Compare(p.Name, lData.PivotTableName, StringComparison.InvariantCulture) = 0)

        Try
            ExecuteAction(lPivotTableXml)
        Catch ex As Exception
            m_Log.Error("Exception in method cmdOK_Click:", ex)
            ' Any failure from the action is logged and shown to the user, and then the dialog
            ' closes.
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' For Change and Refresh, the shared non-modal frmPivot instance is loaded with the active
    ''' cell and the chosen definition before acting.
    ''' </summary>
    Public Sub ExecuteAction(aPivotTableXml As CPivotTableXml)
        If m_PivotAction = PivotAction.Change OrElse m_PivotAction = PivotAction.Refresh Then
            Dim lFormPivotRefresh As frmPivot = DirectCast(Globals.ThisWorkbook.GetInstanceOfNonModalForm(GetType(frmPivot), False), frmPivot)

            lFormPivotRefresh.SetExcelInfo(Globals.ThisWorkbook.ActiveCell, aPivotTableXml)

            If m_PivotAction = PivotAction.Change Then
                ' This dialog closes first; frmPivot is then synced to the sheet's live pivot
                ' table and shown.
                Close()
                lFormPivotRefresh.ReSyncStcPivot(m_ActiveSheet.PivotTables(aPivotTableXml.Name))
                lFormPivotRefresh.Show()
                lFormPivotRefresh.UpdateSize()
                Return
            ElseIf m_PivotAction = PivotAction.Refresh Then
                ' The dialog stays hidden while the data selection runs. A CSapWorkbookException
                ' is shown as information, any other error is only logged, and in either failure
                ' case the dialog reappears. frmPivot is closed in every case.
                Hide()
                Try
                    lFormPivotRefresh.DataSelection(False)
                    Close()
                Catch ex As Exception
                    If TypeOf ex Is CSapWorkbookException Then
                        MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        m_Log.Error("Exception during dataselection:", ex)
                    End If
                    Show()
                End Try
                lFormPivotRefresh.Close()
                Return
            End If
            'E022316
        ElseIf m_PivotAction = PivotAction.Delete Then
            ' Answering No cancels the deletion without touching the sheet or storage.
            If MessageBox.Show(R3Text("DEL") & " " & aPivotTableXml.Name & Environment.NewLine & Environment.NewLine & R3Text("CN?"), R3Text("SAX"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Exit Sub
            End If
            Try
                'S. NOTE 1436153. Remove the data range first from the sheet.
                Dim lPivotTables As Excel.PivotTables = m_ActiveSheet.PivotTables()
                ' Stays False when the sheet no longer has this table; in that case only the
                ' stored definition is removed and a warning is logged.
                Dim lCheck As Boolean = False
                For Each lPivotTable As Excel.PivotTable In lPivotTables
                    If String.Compare(lPivotTable.Name, aPivotTableXml.Name, StringComparison.InvariantCulture) = 0 Then
                        ' TableRange2 covers the whole pivot including its page fields, and it is
                        ' cleared before the definition leaves storage.
                        lPivotTable.TableRange2.Clear()
                        lCheck = True
                        Exit For
                    End If
                Next

                If Not lCheck Then
                    m_Log.Warn($"Pivot table '{aPivotTableXml.Name}' was not found on the sheet. Only its definition was deleted.")
                End If

                'S.Remove the PivotTable from collection
                Globals.ThisWorkbook.PivotTableStorage.PivotTables.Remove(aPivotTableXml)
                ' Removing the entry keeps the grid in step with storage while the dialog remains
                ' open for further deletions.
                Dim lEntry As CData = m_PivotTableNames.FirstOrDefault(Function(d) String.Compare(d.PivotTableName, aPivotTableXml.Name, StringComparison.InvariantCulture) = 0)
                If lEntry IsNot Nothing Then m_PivotTableNames.Remove(lEntry)
                'E. NOTE 1436153.
            Catch ex As Exception
                ' If clearing the range throws, the removal steps are skipped and the definition
                ' stays in storage.
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                m_Log.Error("Exception during pivot deletion:", ex)
            End Try
        End If
    End Sub

    Private Sub gridPivotTableNames_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridPivotTableNames.CellDoubleClick
        ' A double-click acts on the row that is current, just as OK does.
        cmdOK.PerformClick()
    End Sub
End Class
