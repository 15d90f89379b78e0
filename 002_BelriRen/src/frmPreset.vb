' Shows characteristic values from a matrix editor in a checkable grid and lets the user choose
' which ones to preset, and whether references are linked or copied. The caller first passes an
' enumerator of frmNewMatrix.CCharUI to FillData, which turns the qualifying items into PresetData
' rows in a BindingList bound to the grid and checks them all. The user toggles rows with the
' toolbar buttons or by double-clicking, and picks link or copy from the menu; Continue stores
' that choice in the options configuration. The caller then passes the same items to Evaluate,
' which blanks the source and value of every item whose row was left unchecked. The window handle
' from FocusChild is kept from construction until FormClosing hands it back to FocusParent.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Globalization
Imports SAPConsBase.Configuration
Imports SAPConsR3
Friend Class frmPreset
    ''' <summary>
    ''' One logger shared by all instances; every handler logs a caught exception here before
    ''' showing its message.
    ''' </summary>
    Private Shared ReadOnly m_log As SAPConsBase.Logging.ILog = SAPConsBase.Logging.CLogManager.GetLogger(GetType(frmPreset))

    ''' <summary>
    '''  Classe dati da esporre al binding
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PresetData
    Implements INotifyPropertyChanged
        ''' <summary>
        ''' Backing fields of one grid row; each setter raises PropertyChanged even when the value
        ''' is the same, so rows changed in code repaint in the bound grid.
        ''' </summary>
        Private m_isChecked As Boolean
        Private m_id As String = String.Empty
        Private m_desc As String = String.Empty
        Private m_reference As String = String.Empty
        Private m_valueId As String = String.Empty
        Private m_valueDesc As String = String.Empty

        Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
        End Sub

        Public Property IsChecked() As Boolean
            Get
                Return m_isChecked
            End Get
            Set
                m_isChecked = Value
                NotifyPropertyChanged("IsChecked")
            End Set
        End Property

        Public Property Id() As String
            Get
                Return m_id
            End Get
            Set
                m_id = Value
                NotifyPropertyChanged("Id")
            End Set
        End Property

        Public Property Desc() As String
            Get
                Return m_desc
            End Get
            Set
                m_desc = Value
                NotifyPropertyChanged("Desc")
            End Set
        End Property

        Public Property Reference() As String
            Get
                Return m_reference
            End Get
            Set
                m_reference = Value
                NotifyPropertyChanged("Reference")
            End Set
        End Property

        Public Property ValueID() As String
            Get
                Return m_valueId
            End Get
            Set
                m_valueId = Value
                NotifyPropertyChanged("ValueID")
            End Set
        End Property

        Public Property ValueDesc() As String
            Get
                Return m_valueDesc
            End Get
            Set
                m_valueDesc = Value
                NotifyPropertyChanged("ValueDesc")
            End Set
        End Property

        ''' <summary>
        ''' The name passed here must match the property name exactly, or the binding will not
        ''' refresh that column.
        ''' </summary>
        Protected Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
        End Sub
    End Class ' class PresetData

    ''' <summary>
    ''' Bindinglist degla elementi da gestore nella form
    ''' </summary>
    Private ReadOnly m_dataCollection As New BindingList(Of PresetData)
    ''' <summary> Oggetto finestra iniziale, da riallacciare al termine della form </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    ''' <summary>
    ''' InitializeComponent must run first, because every later line uses designer-created controls.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        SetFontSettings(Me)
        ' Kept until FormClosing, where it is passed back to FocusParent together with this form's
        ' handle.
        m_OriginalParenthWnd = FocusChild(Me.Handle)

        ' icona giusta (di excel)
        Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

        Text = R3Text("PRE", Nothing)
        AccessibleName = Text

        btnContinue.Text = R3Text("CNT", Nothing)
        btnCancel.Text = R3Text("CNL", Nothing)

        ToolTipPreset.SetToolTip(btnContinue, R3Text("913", Nothing))
        ToolTipPreset.SetToolTip(gridData, R3Text("914", Nothing))

        ColumnIsChecked.HeaderText = R3Text("PRE", Nothing)
        ColumnDesc.HeaderText = R3Text("CHR", Nothing)
        ColumnReference.HeaderText = R3Text("ORI", Nothing)
        ColumnValueID.HeaderText = R3Text("ID_", Nothing)
        ColumnValueDesc.HeaderText = R3Text("DES", Nothing)

        chkAll.ToolTipText = R3Text("MKA", Nothing)
        chkAll.AccessibleName = R3Text("MKA", Nothing)
        chkNone.ToolTipText = R3Text("MKN", Nothing)
        chkNone.AccessibleName = R3Text("MKN", Nothing)

        ToolStripMenuItemLink.Text = R3Text("VLR", Nothing)
        ToolStripMenuItemCopy.Text = R3Text("VLI", Nothing)

        ' Exactly one of the two menu items starts checked, following the saved option; the Link
        ' and Copy handlers keep it that way afterwards.
        If CSettings.LoadOptionsSettings().CanPresetReferences.Value Then
            tbReference.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("link")
            tbReference.ToolTipText = R3Text("VLR", Nothing)
            ToolStripMenuItemLink.Checked = True
        Else
            tbReference.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("unlink")
            tbReference.ToolTipText = R3Text("VLI", Nothing)
            ToolStripMenuItemCopy.Checked = True
        End If

    End Sub

    '************************ 
    ' Event handlers
    '************************ 


    Private Sub frmPreset_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Size limits come from the screen that holds the form, not always the primary screen.
        Dim workingArea As Rectangle = Screen.FromControl(Me).WorkingArea

        ' asymmetric min/max dimensions
        Me.MinimumSize = Me.Size
        ' The designer size becomes the minimum, so the form can only grow, and at most to the
        ' working area.
        Me.MaximumSize = New Size(workingArea.Width, workingArea.Height)

        ' does the grid have a vertical scrollbar ?
        Dim v = gridData.Controls.OfType(Of VScrollBar)().SingleOrDefault()

        ' yes -> increase list height
        Do While v IsNot Nothing AndAlso v.Visible AndAlso Me.Height + 50 <= workingArea.Height
            ' Grows in steps of 50 pixels while the grid still shows a vertical scrollbar and the
            ' next step fits; for example, with a working height of 1000 a form of 850 becomes
            ' 900, 950, 1000 and then stops, because 1050 would not fit.
            Me.Height = Me.Height + 50
        Loop

    End Sub


    ''' <summary>
    ''' Rows are appended to the existing list, which nothing clears, so calling this twice
    ''' duplicates rows. A null enumerator throws ArgumentNullException.
    ''' </summary>
    Public Sub FillData(ByVal aDataEnumerator As IEnumerator(Of frmNewMatrix.CCharUI), Optional ByVal aIsPivot As Boolean = False)

        If aDataEnumerator Is Nothing Then
            Throw New ArgumentNullException("aDataEnumerator", "Parameter aDataEnumerator is nothing.")
        End If

        m_log.Info("FillData start.")

        ' In pivot mode the reference column and its toolbar button are hidden, and every item is
        ' listed even if its SheetSource is empty.
        If aIsPivot Then
            ' colonna link non utile in PIVOT (tutto da sintesi)
            tbReference.Visible = False
            ColumnReference.Visible = False
        Else
            tbReference.Visible = True
            ColumnReference.Visible = True
        End If

        Do While aDataEnumerator.MoveNext
            ' Outside pivot mode, items with an empty SheetSource are skipped; Evaluate applies
            ' the same filter.
            If aIsPivot OrElse Not String.IsNullOrEmpty(aDataEnumerator.Current.SheetSource) Then
                ' popolo solo se in pivot o se non vuoto nel foglio di provenienza
                Dim preset As New PresetData
                preset.Id = aDataEnumerator.Current.CharId
                preset.Desc = aDataEnumerator.Current.CharDesc
                preset.Reference = aDataEnumerator.Current.SheetSource
                preset.ValueID = aDataEnumerator.Current.ValueId
                preset.ValueDesc = aDataEnumerator.Current.ValueDesc
                m_dataCollection.Add(preset)
            End If
        Loop
        ' The binding is set only after the list is complete.
        DataBindingSource.DataSource = m_dataCollection

        ' Runs the shared toolbar handler with chkAll as sender, so every row starts checked.
        chkAll.PerformClick()

        m_log.Info("FillData DONE.")

    End Sub

    ''' <summary>
    ''' Call after the dialog with the same items given to FillData. Each qualifying item is matched
    ''' by CharId to an unchecked row; on a match its SheetSource, ValueId and ValueDesc are
    ''' cleared. For example, if row "A" is unchecked, the item with CharId "A" loses its source and
    ''' value, while items of checked rows stay as they are.
    ''' </summary>
    Public Sub Evaluate(ByVal aDataEnumerator As IEnumerator(Of frmNewMatrix.CCharUI), Optional ByVal aIsPivot As Boolean = False)

        If aDataEnumerator Is Nothing Then
            Throw New ArgumentNullException("aDataEnumerator", "Parameter aDataEnumerator is nothing.")
        End If

        m_log.Info("Evaluate start.")

        Do While aDataEnumerator.MoveNext
            If aIsPivot OrElse Not String.IsNullOrEmpty(aDataEnumerator.Current.SheetSource) Then
                Dim rowData As PresetData = m_dataCollection.SingleOrDefault(
                Function(p As PresetData)
                    ' A case-sensitive comparison in the invariant culture; if two unchecked rows
                    ' share one Id, SingleOrDefault throws InvalidOperationException.
                    Return String.Compare(p.Id, aDataEnumerator.Current.CharId, False, CultureInfo.InvariantCulture) = 0 AndAlso Not p.IsChecked
                End Function)
                If rowData IsNot Nothing Then
                    aDataEnumerator.Current.SheetSource = String.Empty
                    aDataEnumerator.Current.ValueId = String.Empty
                    aDataEnumerator.Current.ValueDesc = String.Empty
                End If
            End If
        Loop
        m_log.Info("Evaluate DONE.")
    End Sub

    ''' <summary>
    ''' Shared by both toolbar buttons, told apart by comparing the sender's reference; the
    ''' IsChecked setters raise PropertyChanged, so the grid shows the new state without being
    ''' re-bound.
    ''' </summary>
    Private Sub chkAll_chkNone_ButtonClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkAll.Click, chkNone.Click

        Try

            Dim b As System.Windows.Forms.ToolStripItem = CType(eventSender, System.Windows.Forms.ToolStripItem)

            If b Is chkNone Then

                For Each row As PresetData In m_dataCollection
                    row.IsChecked = False
                Next
                chkNone.Select()

            ElseIf b Is chkAll Then

                For Each row As PresetData In m_dataCollection
                    row.IsChecked = True
                Next
                chkAll.Select()

            End If

        Catch ex As Exception
            m_log.Error("Toolbar1_ButtonClick", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Checks Link, unchecks Copy and swaps the toolbar image and tooltip; the choice is saved only
    ''' when Continue is clicked.
    ''' </summary>
    Private Sub ToolStripMenuItemLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemLink.Click
        Try
            tbReference.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("link")
            tbReference.ToolTipText = R3Text("VLR", Nothing)

            ToolStripMenuItemLink.Checked = True
            ToolStripMenuItemCopy.Checked = False

        Catch ex As Exception
            m_log.Error("ToolStripMenuItem1_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' The mirror of the Link handler, so exactly one menu item stays checked.
    ''' </summary>
    Private Sub ToolStripMenuItemCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemCopy.Click
        Try
            tbReference.Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("unlink")
            tbReference.ToolTipText = R3Text("VLI", Nothing)

            ToolStripMenuItemCopy.Checked = True
            ToolStripMenuItemLink.Checked = False

        Catch ex As Exception
            m_log.Error("ToolStripMenuItem2_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnContinue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnContinue.Click
        Try

            ' Stores the Link state as CanPresetReferences; Minimal save mode writes only the
            ' settings that were changed.
            Dim prm As COptionsConfigSection = CSettings.LoadOptionsSettings()
            prm.CanPresetReferences.Value = ToolStripMenuItemLink.Checked
            prm.CurrentConfiguration.Save(System.Configuration.ConfigurationSaveMode.Minimal)

        Catch ex As Exception
            m_log.Error("btnContinue_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' True when Copy is checked, which, since the menu handlers keep the items exclusive, is the
    ''' opposite of the value Continue saves.
    ''' </summary>
    Public ReadOnly Property IsLdCopy As Boolean
        Get
            Return ToolStripMenuItemCopy.Checked
        End Get
    End Property

    ''' <summary>
    ''' Errors are caught and shown rather than rethrown, so the form still closes if restoring the
    ''' previous window fails.
    ''' </summary>
    Private Sub frmPreset_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try

            ' riallaccio la finestra precedente
            FocusParent(Me.Handle, m_OriginalParenthWnd)

        Catch ex As Exception
            m_log.Error("frmPreset_FormClosing", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub gridData_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridData.CellDoubleClick
        ' Row index -1 (the header) and any index past the list are ignored.
        If e.RowIndex >= 0 AndAlso e.RowIndex < m_dataCollection.Count Then
            ' Toggles the row's check through the property, so the change shows in the grid and is
            ' what Evaluate reads later.
            If m_dataCollection(e.RowIndex).IsChecked Then
                m_dataCollection(e.RowIndex).IsChecked = False
            Else
                m_dataCollection(e.RowIndex).IsChecked = True
            End If
        End If
    End Sub


End Class
