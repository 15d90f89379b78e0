' Handles the events of a value-selection form whose grid is bound to CCompound rows, each holding
' a characteristic, its value, an enabled flag and an optional lookup table. Rows without a lookup
' table cannot be edited, disabled rows are painted grey, and cell values are taken from
' m_LastSelectedValue. The filter controls are kept in step by UpdateStatusForFilterItems.
Imports SAPConsBase
Imports SAPConsBase.Logging

Partial Friend Class frmValue
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Several handlers cast its Current item to CCompound, so it must hold CCompound rows.
    ''' </summary>
    Private WithEvents CompoundBindingSource As System.Windows.Forms.BindingSource

    Private Class CTextLookupData
        Inherits CLookupData(Of TextType, String)
    End Class

#Region "Classes"
    ''' <summary>
    ''' Represents one grid row; each setter raises PropertyChanged with its property name so that
    ''' bound cells refresh.
    ''' </summary>
    Friend Class CCompound
        Implements System.ComponentModel.INotifyPropertyChanged

        Private m_CharId As String = String.Empty
        Private m_CharDescr As String = String.Empty
        Private m_Value As String = String.Empty
        Private m_IsEnabled As Boolean
        ''' <summary>
        ''' When this is Nothing, gridCompound_CellBeginEdit cancels editing while this row is
        ''' current.
        ''' </summary>
        Public LookupTable As List(Of CLookupData(Of String, String))

        Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Property CharId() As String
            Get
                Return m_CharId
            End Get
            Set(ByVal value As String)
                m_CharId = value
                NotifyPropertyChanged("CharId")
            End Set
        End Property

        Property CharDescription() As String
            Get
                Return m_CharDescr
            End Get
            Set(ByVal Value As String)
                m_CharDescr = Value
                NotifyPropertyChanged("CharDescription")
            End Set
        End Property

        Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal Value As String)
                m_Value = Value
                NotifyPropertyChanged("Value")
            End Set
        End Property

        Property IsEnabled() As Boolean
            Get
                Return m_IsEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_IsEnabled = Value
                NotifyPropertyChanged("IsEnabled")
            End Set
        End Property

        Protected Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
        End Sub
    End Class
#End Region

#Region "Events"

    ''' <summary>
    ''' Preselects the current row's stored value when the editing combo opens; an empty value
    ''' leaves the combo's selection alone.
    ''' </summary>
    Private Sub comboBox_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim comboBox As DataGridViewComboBoxEditingControl = TryCast(sender, DataGridViewComboBoxEditingControl)
        If comboBox IsNot Nothing AndAlso CompoundBindingSource.Current IsNot Nothing Then
            Dim curCompound As CCompound = CType(CompoundBindingSource.Current, CCompound)
            If Not String.IsNullOrEmpty(curCompound.Value) Then
                comboBox.SelectedValue = curCompound.Value
            End If
        End If

    End Sub

    Private Sub comboBox_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Marking the wheel event handled stops the combo from scrolling through its items and
        ' changing the value.
        CType(e, Windows.Forms.HandledMouseEventArgs).Handled = True
    End Sub

    Private Sub gridCompound_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        ' Cancels only when a current row exists and lacks a lookup table; otherwise editing
        ' proceeds.
        If CompoundBindingSource.Current IsNot Nothing AndAlso DirectCast(CompoundBindingSource.Current, CCompound).LookupTable Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    Private Sub gridCompound_RowPostPaint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs)
        ' Indexes m_CompoundList by grid row index, so that list must stay in grid row order.
        If Not m_CompoundList(e.RowIndex).IsEnabled Then
            gridCompound.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightGray
        End If
    End Sub

    Private Sub gridCompound_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clears the selection at once, so rows never appear highlighted.
        gridCompound.ClearSelection()
    End Sub

    Private Sub gridCompound_CellParsing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs)
        ' Commits m_LastSelectedValue whatever the cell's text is; setting ParsingApplied stops
        ' the grid from running its own conversion.
        e.Value = m_LastSelectedValue
        e.ParsingApplied = True
    End Sub

    Private Sub frmValue_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Try
            ' Returns focus to m_OriginalParenthWnd; failures are only logged, so closing still
            ' proceeds.
            Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmValue_FormClosing", ex)
        End Try
    End Sub

    Private Sub numLevel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        numLevel.Select(0, numLevel.Text.Length)
    End Sub

    Private Sub tbtxtFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call UpdateStatusForFilterItems()
    End Sub

    Private Sub tsMenuID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call UpdateStatusForFilterItems()
    End Sub

    Private Sub tbtxtFilter_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Enter clears the filter when the box is empty and applies it otherwise, in each case
        ' only if that button is enabled.
        If e.KeyValue = Keys.Enter Then
            If String.IsNullOrEmpty(tbtxtFilter.Text) Then
                If tbButtonClearFilter.Enabled Then
                    tbButtonClearFilter.PerformClick()
                End If
            Else
                If tbButtonApplyFilter.Enabled Then
                    tbButtonApplyFilter.PerformClick()
                End If
            End If
            e.Handled = True
        End If

    End Sub

    Private Sub tbtxtFilter_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Removing the accept button while the filter has focus stops Enter from also triggering
        ' cmdOK.
        Me.AcceptButton = Nothing
    End Sub

    Private Sub tbtxtFilter_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.AcceptButton = cmdOK
    End Sub
#End Region

    Private Sub UpdateStatusForFilterItems()
        If tsMenuID.Checked OrElse tsMenuDescription.Checked Then
            tbtxtFilter.Enabled = True
            ' Apply stays off for empty text or for text equal to m_Filter ignoring case; with
            ' m_Filter "abc", typing "ABC" keeps it off, while "abd" enables it.
            If String.IsNullOrEmpty(tbtxtFilter.Text) OrElse String.Compare(tbtxtFilter.Text, m_Filter, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                tbButtonApplyFilter.Enabled = False
            Else
                tbButtonApplyFilter.Enabled = True
            End If
        Else
            tbtxtFilter.Enabled = False
            tbButtonApplyFilter.Enabled = False
        End If

        ' Clear depends only on whether a filter is active, not on the menu checks.
        If String.IsNullOrEmpty(m_Filter) Then
            tbButtonClearFilter.Enabled = False
        Else
            tbButtonClearFilter.Enabled = True
        End If
    End Sub

End Class
