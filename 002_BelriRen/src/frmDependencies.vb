' Shows a dialog where the user picks a value for each characteristic that a matrix depends on.
' Initialize turns every characteristic/value pair into a grid row bound to m_Dependencies. Rows
' that arrive with a value are fixed. Rows without one get a combo list fetched from the SAP
' connection. A committed combo choice is stored in m_LastSelectedValue before EndEdit, so that
' CellParsing writes the key into the bound Value. OK is enabled once no row is left empty, and
' callers then read the results by row index through GetDependency.
Option Strict On

Imports SAPConsBase

Friend Class frmDependencies

    Shared ReadOnly m_Log As Logging.ILog = Logging.CLogManager.GetLogger(GetType(frmNewMatrix))

    ''' <summary>
    ''' Window handle returned by Utils.FocusChild in the constructor; FormClosing hands it back to
    ''' Utils.FocusParent.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    ''' <summary>
    ''' One entry per dependency, in input order; as the grid's data source, its index equals the
    ''' row index, which GetDependency and RowPostPaint rely on.
    ''' </summary>
    Private ReadOnly m_Dependencies As New List(Of frmValue.CCompound)
    ''' <summary>
    ''' Key of the last committed combo choice; CellParsing substitutes it for the parsed cell text.
    ''' </summary>
    Private m_LastSelectedValue As String
    ''' <summary>
    ''' Set by Initialize before FillDependencies, which reads its AspectId for every value-list
    ''' request.
    ''' </summary>
    Private m_MatrixHeader As CMatrixHeader

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Utils.SetFontSettings(Me)

        ' The handle is kept so that closing the form can give focus back.
        m_OriginalParenthWnd = Utils.FocusChild(Me.Handle)

        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("XLS"))

        ' <language dependend texts>
        Me.Text = Declaration.R3Text("SPD", Nothing)
        Me.AccessibleName = Me.Text

        lblCaption.Text = Declaration.R3Text("PSD", Nothing)

        ToolTip1.SetToolTip(gridDependencies, Declaration.R3Text("923", Nothing))

        gridcolCharDescription.ToolTipText = Declaration.R3Text("923", Nothing)
        gridcolCharValue.ToolTipText = Declaration.R3Text("923", Nothing)

        btOK.Text = Declaration.R3Text("OKY", Nothing)
        ' </language dependend texts>

    End Sub

    ''' <summary>
    ''' Must run before the form is shown: it fills the grid. OK starts disabled and is enabled only
    ''' by a committed selection.
    ''' </summary>
    Public Sub Initialize(ByVal aMatrixHeader As CMatrixHeader,
                  ByVal aCharid As String,
                  ByVal aDeps As IEnumerable(Of CCharIdValueId))

        btOK.Enabled = False

        ' Assigned first because FillDependencies needs the aspect id when it queries value lists.
        m_MatrixHeader = aMatrixHeader

        FillDependencies(aDeps)
    End Sub

    ''' <summary>
    ''' aIndex follows the order of the pairs passed to Initialize; the result is the preset value
    ''' id or the chosen key, and may be empty for an untouched row.
    ''' </summary>
    Friend Function GetDependency(ByVal aIndex As Integer) As String
        Return m_Dependencies(aIndex).Value
    End Function

    Private Sub FillDependencies(ByVal aDependencies As IEnumerable(Of CCharIdValueId))
        ' Accumulates copies of the pairs processed so far, including the current one, so each
        ' value list is filtered by all earlier pairs. For A=1 followed by B with no value, B's
        ' list is requested with context [A=1, B=empty].
        Dim context As New List(Of CCharIdValueId)(aDependencies.Count)

        For Each aDependency As CCharIdValueId In aDependencies
            context.Add(New CCharIdValueId With {.CharId = aDependency.CharId, .ValueId = aDependency.ValueId})

            ' A row is editable only when no value id was given; the description comes from the
            ' local cache as a 40-character text.
            m_Dependencies.Add(New frmValue.CCompound With {.CharId = aDependency.CharId,
                                                            .CharDescription = Globals.ThisWorkbook.LocalCache.GetText(String.Empty, aDependency.CharId, TextType.TEXT_40, String.Empty),
                                                            .IsEnabled = String.IsNullOrEmpty(aDependency.ValueId),
                                                            .Value = aDependency.ValueId})

            If String.IsNullOrEmpty(aDependency.ValueId) Then
                Dim lookupTable As New List(Of CLookupData(Of String, String))
                ' Leading blank entry; picking it stores an empty key, so OK stays disabled.
                lookupTable.Add(New CLookupData(Of String, String) With {.Key = String.Empty, .Value = String.Empty})

                For Each aValue As CValue In Globals.ThisWorkbook.SAPConnection.CharValueList(m_MatrixHeader.AspectId,
                                                                                              aDependency.CharId,
                                                                                              context,
                                                                                              TextType.Technical)
                    lookupTable.Add(New CLookupData(Of String, String) With {.Key = aValue.ValueId,
                                                                             .Value = aValue.Text})
                Next
                ' Attached to the entry just added; only editable rows get a lookup table, and
                ' CellBeginEdit cancels editing on the rest.
                m_Dependencies.Last.LookupTable = lookupTable
            End If

        Next

        gridcolCharValue.DataPropertyName = "Value"
        DependencyBindingSource.DataSource = m_Dependencies
    End Sub

    ''' <summary>
    ''' The grid reuses one editing control across cells, so each handler is removed before it is
    ''' added to avoid duplicate subscriptions. The list is rebound to the current row's lookup
    ''' table on each edit. A row without a table leaves the control disabled.
    ''' </summary>
    Private Sub gridDependecies_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles gridDependencies.EditingControlShowing
        Dim combobox As DataGridViewComboBoxEditingControl = TryCast(e.Control, DataGridViewComboBoxEditingControl)
        If combobox IsNot Nothing Then
            If DependencyBindingSource.Current IsNot Nothing Then
                Dim compound As frmValue.CCompound = CType(DependencyBindingSource.Current, frmValue.CCompound)
                If compound.LookupTable IsNot Nothing Then
                    combobox.Enabled = True
                    combobox.FormattingEnabled = True
                    combobox.DisplayMember = "Value"
                    combobox.ValueMember = "Key"
                    combobox.DataSource = compound.LookupTable
                    RemoveHandler combobox.MouseWheel, AddressOf comboBox_MouseWheel
                    AddHandler combobox.MouseWheel, AddressOf comboBox_MouseWheel
                    RemoveHandler combobox.SelectionChangeCommitted, AddressOf comboBox_SelectionChangeCommitted
                    AddHandler combobox.SelectionChangeCommitted, AddressOf comboBox_SelectionChangeCommitted
                    RemoveHandler combobox.DropDown, AddressOf comboBox_DropDown
                    AddHandler combobox.DropDown, AddressOf comboBox_DropDown
                    Return
                End If

                combobox.Enabled = False
                combobox.FormattingEnabled = False

            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires only on a user choice, not on programmatic changes such as the preselection in
    ''' comboBox_DropDown.
    ''' </summary>
    Private Sub comboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim combobox As DataGridViewComboBoxEditingControl = TryCast(sender, DataGridViewComboBoxEditingControl)
        If combobox IsNot Nothing Then
            Try
                If TypeOf combobox.SelectedValue Is String Then
                    ' The column has no list of its own, so each chosen key is added to the cell's Items.
                    ' Otherwise the cell value is rejected when it is formatted. Not to the column's:
                    ' Mono refills the open editing control from those, and the choice is lost.
                    Dim lItems As DataGridViewComboBoxCell.ObjectCollection = CType(gridDependencies.CurrentCell, DataGridViewComboBoxCell).Items
                    If Not lItems.Contains(CType(combobox.SelectedValue, String)) Then
                        lItems.Add(CType(combobox.SelectedValue, String))
                    End If

                    ' Must be set before EndEdit below, because EndEdit runs CellParsing, which
                    ' reads this field. (Mono runs no CellParsing and stores the shown text, which
                    ' is the key: the values are listed with technical texts.)
                    m_LastSelectedValue = CType(combobox.SelectedValue, String)

                    gridDependencies.EndEdit()

                    ' only enable OK if ALL values are selected
                    If Not m_Dependencies.Any(Function(compound As frmValue.CCompound) String.IsNullOrEmpty(compound.Value)) Then
                        ' Nothing here disables OK again, so once every value is set it stays
                        ' enabled.
                        btOK.Enabled = True
                    End If
                End If
            Catch exc As Exception
                m_Log.Error("comboBox_SelectionChangeCommitted", exc)

                MessageBox.Show(exc.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

                ' Reverts the cell so a failed commit leaves the previous value in place.
                gridDependencies.CancelEdit()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Preselects the row's stored key so that a reopened list shows the earlier choice instead of
    ''' the first entry.
    ''' </summary>
    Private Sub comboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim combobox As DataGridViewComboBoxEditingControl = TryCast(sender, DataGridViewComboBoxEditingControl)
        If combobox IsNot Nothing Then
            If DependencyBindingSource.Current IsNot Nothing Then
                Dim compound As frmValue.CCompound = CType(DependencyBindingSource.Current, frmValue.CCompound)
                If Not String.IsNullOrEmpty(compound.Value) Then
                    combobox.SelectedValue = compound.Value
                End If
            End If
        End If
    End Sub

    Private Sub comboBox_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Swallows the wheel so that scrolling over the combo cannot change the selection.
        DirectCast(e, HandledMouseEventArgs).Handled = True
    End Sub

    Private Sub gridDependecies_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles gridDependencies.CellBeginEdit
        ' Fixed rows, those without a lookup table, cannot be edited.
        If DependencyBindingSource.Current IsNot Nothing AndAlso CType(DependencyBindingSource.Current, frmValue.CCompound).LookupTable Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    Private Sub gridDependecies_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles gridDependencies.RowPostPaint
        ' Runs on every row paint, so fixed rows are greyed again each time they repaint.
        If Not m_Dependencies(e.RowIndex).IsEnabled Then
            gridDependencies.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightGray
        End If
    End Sub

    Private Sub gridDependecy_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridDependencies.SelectionChanged
        ' Clearing the selection keeps no row highlighted at any time.
        gridDependencies.ClearSelection()
    End Sub

    Private Sub gridDependecies_CellParsing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs) Handles gridDependencies.CellParsing
        ' Stores the key, not the displayed text, in the bound Value.
        e.Value = m_LastSelectedValue
        e.ParsingApplied = True
    End Sub

    Private Sub frmDependencies_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Errors are only logged, so a failure to restore focus never stops the form from
            ' closing.
            Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmDependencies_FormClosing", ex)
        End Try
    End Sub

End Class
