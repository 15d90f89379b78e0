' A dialog that lists the workbook's matrix headers and deletes the one the user picks. The
' constructor records the window that had focus, Initialize fills a binding list from the
' workbook, and closing hands focus back to that window. Moving the selection selects the header's
' worksheet and shows its area address. The toolbar button, a double-click and the Delete key all
' run the same delete handler, which removes the entry from the list only when the workbook
' reports success.
Imports SAPConsBase.Logging
Imports SAPConsBase.Configuration
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class frmDeleteMatrix

    Private Shared m_log As ILog = CLogManager.GetLogger(GetType(frmDeleteMatrix))
    Private ReadOnly m_dataCollection As New System.ComponentModel.BindingList(Of CMatrixHeader)
    ''' <summary>
    ''' Handle returned by FocusChild at construction; FocusParent receives it on closing so focus
    ''' goes back where it started.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Utils.SetFontSettings(Me)
        ' Mono grows an auto-sized box around a filling panel without end, squeezing the list.
        TableLayoutPanelRefEdit.Dock = DockStyle.Top
        m_OriginalParenthWnd = Utils.FocusChild(Me.Handle)

        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

        Me.Text = R3Text("DDM")
        Me.AccessibleName = Me.Text
        tsbDelete.Text = R3Text("DEL")
        btnClose.Text = R3Text("CLS")
        grpboxRefEdit.Text = R3Text("SMD")
        ' The box only displays the area of the current header, which CurrentChanged fills in.
        RefMatrix.tboxAddress.ReadOnly = True
    End Sub 'New

    Public Sub Initialize()
        Try

            'Fill data matrix headers from worksheets
            For Each dataObject As CMatrixHeader In Globals.ThisWorkbook.MatrixHeaders.GetMatrixHeaders(False)
                m_dataCollection.Add(dataObject)
            Next

            ' With no headers the list stays empty, so deleting is disabled from the start.
            If m_dataCollection.Count = 0 Then
                tsbDelete.Enabled = False
            End If

            Me.CMatrixHeaderBindingSource.DataSource = m_dataCollection

        Catch
            ' A failed fill closes the dialog rather than leaving it half built, then rethrows so
            ' the caller still sees the error.
            Me.Close()
            Throw
        End Try
    End Sub 'Initialize

    Private Sub tsbDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDelete.Click
        Dim matrix As CMatrixHeader

        matrix = TryCast(CMatrixHeaderBindingSource.Current, CMatrixHeader)
        If Not matrix Is Nothing Then
            ' The current auto-refresh setting is saved and switched off for the deletion; Finally
            ' puts the saved value back even when the delete throws.
            Dim blnAutoRefresh As Boolean = Globals.ThisWorkbook.CanRefreshDataAutomatically

            Globals.ThisWorkbook.CanRefreshDataAutomatically = False

            Try
                ' When this returns False, the list, the ribbon and the dialog stay as they were.
                If Globals.ThisWorkbook.MatrixHeaders.DeleteMatrixHeader(matrix, True) Then

                    Me.CMatrixHeaderBindingSource.RemoveCurrent()
                    ' Once the last entry is gone, closing goes through the button so it takes the
                    ' same Hide-then-Close path as a user click.
                    If CMatrixHeaderBindingSource.Count = 0 Then
                        Me.btnClose.PerformClick()
                    End If

                    Globals.ThisWorkbook.UpdateRibbon()
                End If
            Catch ex As Exception
                m_log.Error("tsbDelete_Click", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Globals.ThisWorkbook.CanRefreshDataAutomatically = blnAutoRefresh
            End Try
        End If
    End Sub

    Private Sub frmDeleteMatrix_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_log.Error("frmDeleteMatrix_FormClosing", ex)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Hide()
        Me.Close()
    End Sub

    Private Sub CMatrixHeaderBindingSource_CurrentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMatrixHeaderBindingSource.CurrentChanged
        Try
            Dim matrix As CMatrixHeader

            matrix = TryCast(CMatrixHeaderBindingSource.Current, CMatrixHeader)
            ' Current is Nothing when the list is empty, for example right after the last entry is
            ' removed.
            If matrix Is Nothing Then
                Exit Sub
            End If

            If Globals.ThisWorkbook IsNot Nothing Then
                CType(Globals.ThisWorkbook.GetSheetForCodeName(matrix.SheetCodeName), Excel.Worksheet).Select()
            End If

            Dim rangematrixbox As Excel.Range = matrix.GetMatrixArea(True, False)
            'From the selected data matrix header get the D matrix from the worksheet
            'fill in the GUI element
            RefMatrix.Address = rangematrixbox.Address
        Catch ex As Exception
            ' Errors are logged and shown, but the dialog stays open.
            m_log.Error("CMatrixHeaderBindingSource_CurrentChanged", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lstMatrixName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstMatrixName.DoubleClick
        ' Routing through the button keeps one delete path for the mouse, the keyboard and the
        ' toolbar.
        tsbDelete.PerformClick()
    End Sub

    Private Sub lstMatrixName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstMatrixName.KeyDown
        If e.KeyCode = Keys.Delete Then
            tsbDelete.PerformClick()
            ' Marking the key handled keeps the list control from processing Delete any further.
            e.Handled = True
        End If
    End Sub
End Class
