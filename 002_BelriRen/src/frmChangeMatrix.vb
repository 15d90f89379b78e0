' Lets the user edit the matrix on the active worksheet in a dialog. The constructor finds the
' worksheet and its matrix header. Initialize copies each visible characteristic into a form-local
' Characteristic object and copies the header settings into controls and m_Options. One shared
' list of those objects feeds the characteristics, constants and dynamic grids through separate
' filtered views, so an edit made on one tab shows on the others once their filters are reapplied.
' Nothing reaches the header until Save runs ProcessData, which creates or removes SAP ranges,
' checks range sizes and writes values and settings back. Automatic data refresh is switched off
' while the dialog is open and restored in FormClosing.
Imports BelriRen.CEventHandling
Imports Excel = Microsoft.Office.Interop.Excel

Imports SAPConsBase
Imports SAPConsBase.Logging

Friend Class frmChangeMatrix

  ''' <summary>
  ''' Shared by all instances; written to only from the error handlers in FormClosing,
  ''' cmdConfirm_Click and ProcessData.
  ''' </summary>
  Private Shared ReadOnly m_Logger As ILog = CLogManager.GetLogger(GetType(frmChangeMatrix))
  ' The initialisation flag.
  Private ReadOnly m_IsInitializing As Boolean
  ' The handle for the parent Window of this form.
  Private ReadOnly m_OriginalParenthWnd As Integer
  ''' <summary>
  ''' Captured once in the constructor; Initialize uses its code name to find the matrix header, and
  ''' CurrentChanged selects it when a characteristic has no value.
  ''' </summary>
  Private ReadOnly m_Worksheet As Excel.Worksheet
  ''' <summary>
  ''' The single list behind all three binding list views, so each view holds the same
  ''' Characteristic objects and differs only in its filter. ProcessData walks this list, not the
  ''' views, so hidden items are saved too.
  ''' </summary>
  Private ReadOnly m_Characteristics As New List(Of Characteristic)
  ''' <summary>
  ''' View for the first tab; filtered by ApplyCharacteristicFilter.
  ''' </summary>
  Private m_blvCharacteristic As CBindingListView(Of Characteristic)
  ''' <summary>
  ''' View for the constants tab; filtered by ApplyConstantFilter.
  ''' </summary>
  Private m_blvConstant As CBindingListView(Of Characteristic)
  ''' <summary>
  ''' Data source for cboSign; the combo shows Value and its SelectedValue is the Key enum.
  ''' </summary>
  Private ReadOnly m_SignLogicCollection As New List(Of CLookupData(Of SignHandlingType, String))
  ''' <summary>
  ''' Data source for cboUpdMode, holding only the update modes that the aspect's UpdateModes mask
  ''' allows.
  ''' </summary>
  Private ReadOnly m_UpdateModeCollection As New List(Of CLookupData(Of UpdateModeType, String))
  ''' <summary>
  ''' Bound to cboSign, numUpDownScale and cboUpdMode; ProcessData reads sign logic, scaling factor
  ''' and update mode from here rather than from the controls.
  ''' </summary>
  Private ReadOnly m_Options As New CMatrixOptions
  ''' <summary>
  ''' Set in Initialize and changed only by ProcessData.
  ''' </summary>
  Private m_MatrixHeader As CMatrixHeader
  ''' <summary>
  ''' Last accepted spinner value; numUpDownScale_ValueChanged compares each new value with it to
  ''' step by a factor of ten.
  ''' </summary>
  Private m_ScalePrevious As Decimal = 1
  'Utility Variables for other class behaviour
  Private m_IsRefreshDataAvailable As Boolean
  ''' <summary>
  ''' Both styles are created on the first paint of a required row and then reused for every row.
  ''' </summary>
  Private m_OriginalCellStyle As DataGridViewCellStyle
  Private m_RedCellStyle As DataGridViewCellStyle

#Region "#################### INNER CLASS Characteristic ####################"
  ''' <summary>
  ''' Editable copy of one matrix characteristic. Every setter raises PropertyChanged so the bound
  ''' grids redraw the changed cell.
  ''' </summary>
  Private Class Characteristic
    Implements ComponentModel.INotifyPropertyChanged
    ' Readonly properties
    Private m_CharName As String
    Private m_CharID As String
    Private m_Value As String
    Private m_IsRequired As Boolean
    Private m_IsRequested As Boolean
    Private m_IsConstant As Boolean
    Private m_IsDynamic As Boolean
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub New()
    End Sub

    Public Property CharName() As String
      Get
        Return m_CharName
      End Get
      Set(value As String)
        m_CharName = value
        NotifyPropertyChanged("CharName")
      End Set
    End Property

    Public Property CharID() As String
      Get
        Return m_CharID
      End Get
      Set(value As String)
        m_CharID = value
        NotifyPropertyChanged("CharID")
      End Set
    End Property

    Public Property Value() As String
      Get
        Return m_Value
      End Get
      Set(value As String)
        m_Value = value
        NotifyPropertyChanged("Value")
        ' Location is derived from m_Value, so a change to Value must also refresh any column
        ' bound to Location.
        NotifyPropertyChanged("Location")
      End Set
    End Property

    ''' <summary>
    ''' Shows the sheet address when the value names a referenced range whose name starts with
    ''' "SAPRange"; any other value, including a typed address, is shown as it is.
    ''' </summary>
    Public ReadOnly Property Location() As String
      Get
        If Globals.ThisWorkbook.IsRangeReferenced(m_Value) AndAlso m_Value.StartsWith("SAPRange", StringComparison.InvariantCulture) Then
          Return Globals.ThisWorkbook.GetReferencedRangeAddress(m_Value)
        Else
          Return m_Value
        End If
      End Get
    End Property

    Public Property IsRequired() As Boolean
      Get
        Return m_IsRequired
      End Get
      Set(value As Boolean)
        m_IsRequired = value
        NotifyPropertyChanged("IsRequired")
      End Set
    End Property

    Public Property IsRequested() As Boolean
      Get
        ' A required characteristic always reads as requested, so setting IsRequested to False on
        ' it has no visible effect. For example, with IsRequired True the getter returns True
        ' whatever was last set.
        Return m_IsRequired OrElse m_IsRequested
      End Get
      Set(value As Boolean)
        m_IsRequested = value
        NotifyPropertyChanged("IsRequested")
      End Set
    End Property

    Public Property IsConstant() As Boolean
      Get
        Return m_IsConstant
      End Get
      Set(value As Boolean)
        m_IsConstant = value
        NotifyPropertyChanged("IsConstant")
      End Set
    End Property

    Public Property IsDynamic() As Boolean
      Get
        Return m_IsDynamic
      End Get
      Set(value As Boolean)
        m_IsDynamic = value
        NotifyPropertyChanged("IsDynamic")
      End Set
    End Property

    Public ReadOnly Property IsSAPRange() As Boolean
      Get
        ' Case-sensitive prefix test on the stored value; ProcessData uses it to tell values
        ' already turned into SAP range names from plain references.
        Return m_Value.StartsWith("SAPRange", StringComparison.InvariantCulture)
      End Get
    End Property

    Protected Sub NotifyPropertyChanged(info As String)
      ' Sender is the item itself, so listeners can tell which row changed.
      RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(info))
    End Sub
  End Class
#End Region

  ''' <summary>
  ''' The order matters: controls must exist before Initialize touches them, the worksheet must be
  ''' known before the header lookup, and the flag must be set around Initialize so handlers fired
  ''' by data binding and tab selection return early.
  ''' </summary>
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()
    ' Mono grows an auto-sized box around a filling panel without end, squeezing the grid.
    RefEditTableLayoutPanel.Dock = DockStyle.Top

    m_Worksheet = Globals.ThisWorkbook.ActiveWorksheet
    ' Fails before Initialize, so refresh state and focus have not yet been changed.
    If m_Worksheet Is Nothing Then
      Throw New CSapWorkbookException("No active sheet found.", MessageBoxIcon.Error)
    End If

    ' The initialisation flag is set to TRUE to prevent any index changed events firing during initialisation
    m_IsInitializing = True

    ' May close the form and rethrow, in which case construction does not complete.
    Initialize()

    ' Focus the Parent Window
    m_OriginalParenthWnd = Utils.FocusChild(Handle)

    ' Set the font to be the same as used in Microsoft Excel
    Utils.SetFontSettings(Me)

    ' From here on the CheckedChanged, CurrentChanged, SelectedIndexChanged and RowPostPaint
    ' handlers react to changes.
    m_IsInitializing = False
  End Sub

  ''' <summary>
  ''' Fills every control from the matrix header, builds the characteristic list and views, and
  ''' selects the starting tab. Any failure closes the form and rethrows.
  ''' </summary>
  Private Sub Initialize()

    Try
      ' The header is looked up by the sheet's code name, so a sheet without an active matrix
      ' aborts the dialog.
      m_MatrixHeader = Globals.ThisWorkbook.GetActiveMatrixHeader(m_Worksheet.GetCodeName())
      If m_MatrixHeader Is Nothing Then
        Throw New CSapWorkbookException("There is no active matrix to be edited.", MessageBoxIcon.Error)
      End If

      ' Set the form icon
      Const MATRIX As String = "XLS"
      ' The icon comes from the ribbon image list under the key "XLS".
      Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images(MATRIX))

      ' Set the form text to include the application name and the name of the active matrix
      Me.Text = Declaration.R3Text("DOM", Nothing) & ": " & m_MatrixHeader.MatrixName
      ' The accessible name follows the title so that it also carries the matrix name.
      Me.AccessibleName = Me.Text

      ' Apply custom renderers
      ColumnIsRequired.CellTemplate = New CDataGridViewCheckBoxCellFlat

      ' Apply translated text
      ddbtInsert.Text = Declaration.R3Text("PRN", Nothing)
      ddbtInsert.ToolTipText = Declaration.R3Text("PRN", Nothing)

      btRemove.Text = Declaration.R3Text("REM", Nothing)
      btRemove.ToolTipText = Declaration.R3Text("REM", Nothing)

      lblLocation.Text = Declaration.R3Text("LOC", Nothing)
      cmdConfirm.Text = Declaration.R3Text("SVL", Nothing)
      cmdSave.Text = Declaration.R3Text("SAV", Nothing)
      cmdCancel.Text = Declaration.R3Text("CNL", Nothing)

      ' Apply translated text
      Tab1_Characteristics.Text = Declaration.R3Text("CHR", Nothing)
      Tab3_Settings.Text = Declaration.R3Text("STG", Nothing)
      Tab4_Constant.Text = Declaration.R3Text("FIX", Nothing)
      Tab5_DBListing.Text = Declaration.R3Text("DBL", Nothing)

      ColumnCharRequired.HeaderText = Declaration.R3Text("CHR", Nothing)
      ColumnValueRequired.HeaderText = Declaration.R3Text("DSO", Nothing)
      ColumnIsRequired.HeaderText = Declaration.R3Text("REQ", Nothing)
      ColumnIsRequired.ToolTipText = Declaration.R3Text("REQ", Nothing)

      grpMatrixProperties.Text = Declaration.R3Text("MPR", Nothing)
      lblSign.Text = Declaration.R3Text("DCS", Nothing)
      ToolTip1.SetToolTip(lblSign, Declaration.R3Text("909", Nothing))
      ToolTip1.SetToolTip(cboSign, Declaration.R3Text("909", Nothing))
      lblScale.Text = Declaration.R3Text("SCL", Nothing)
      ToolTip1.SetToolTip(lblScale, Declaration.R3Text("907", Nothing))
      ToolTip1.SetToolTip(numUpDownScale, Declaration.R3Text("907", Nothing))

      chkShowCurrency.Text = Declaration.R3Text("RUN", Nothing)
      ToolTip1.SetToolTip(chkShowCurrency, Declaration.R3Text("905", Nothing))
      chkDisplayEmptyRows.Text = Declaration.R3Text("NUL", Nothing)
      ' Tooltips made from several texts are joined with single spaces, in the same way for the
      ' other multi-part tooltips below.
      ToolTip1.SetToolTip(chkDisplayEmptyRows, Declaration.R3Text("9U0", Nothing) & " " &
                                                Declaration.R3Text("9U1", Nothing) & " " &
                                                Declaration.R3Text("9U2", Nothing))

      chkDisplayEmptyColumns.Text = Declaration.R3Text("NUS", Nothing)
      ToolTip1.SetToolTip(chkDisplayEmptyColumns, Declaration.R3Text("9U5", Nothing) & " " &
                                                Declaration.R3Text("9U6", Nothing) & " " &
                                                Declaration.R3Text("9U7", Nothing))

      grpDataEntry.Text = Declaration.R3Text("UPL", Nothing)
      chkDataEntry.Text = Declaration.R3Text("FUP", Nothing)
      ToolTip1.SetToolTip(chkDataEntry, Declaration.R3Text("9D0", Nothing) & " " &
                                        Declaration.R3Text("9D1", Nothing) & " " &
                                        Declaration.R3Text("9D2", Nothing))
      lblUpdMode.Text = Declaration.R3Text("UMS", Nothing)
      ToolTip1.SetToolTip(lblUpdMode, Declaration.R3Text("9Y0", Nothing) & " " &
                                        Declaration.R3Text("9Y1", Nothing))
      ToolTip1.SetToolTip(cboUpdMode, Declaration.R3Text("9Y0", Nothing) & " " &
                                        Declaration.R3Text("9Y1", Nothing))
      chkPostEmpty.Text = Declaration.R3Text("PEM", Nothing)
      ToolTip1.SetToolTip(chkPostEmpty, Declaration.R3Text("977", Nothing))
      chkPreparation.Text = Declaration.R3Text("GUC", Nothing)
      ToolTip1.SetToolTip(chkPreparation, Declaration.R3Text("994", Nothing))

      ' Initialise the Sign Logic Combo
      m_SignLogicCollection.Add(New CLookupData(Of SignHandlingType, String) With {.Key = SignHandlingType.Keep, .Value = Declaration.R3Text("SN0", Nothing)})
      ' The order of these Add calls sets the order of the entries in the sign combo.
      m_SignLogicCollection.Add(New CLookupData(Of SignHandlingType, String) With {.Key = SignHandlingType.Reverse, .Value = Declaration.R3Text("SN+", Nothing)})
      m_SignLogicCollection.Add(New CLookupData(Of SignHandlingType, String) With {.Key = SignHandlingType.Invert, .Value = Declaration.R3Text("SN-", Nothing)})

      cboSign.DisplayMember = "Value"
      cboSign.ValueMember = "Key"
      ' With these members set, the combo displays the translated text and binds its SelectedValue
      ' to the SignHandlingType key.
      cboSign.DataSource = m_SignLogicCollection

      ' Set the combo and the numeric up-down.
      cboSign.DataBindings.Add("SelectedValue", m_Options, "SignLogic")
      ' Start from the header's sign setting.
      m_Options.SignLogic = m_MatrixHeader.SignHandling

      ' Adjust the scaling factor
      ' This is set before the scaling factor reaches the spinner, so the stored header value is
      ' taken as it is and is not snapped by the ValueChanged handler.
      m_ScalePrevious = m_MatrixHeader.ScalingFactor
      m_Options.ScalingFactor = m_MatrixHeader.ScalingFactor
      numUpDownScale.DataBindings.Add("Value", m_Options, "ScalingFactor")

      ' Set the checkboxes
      chkShowCurrency.Checked = m_MatrixHeader.IsShowCurrency
      chkDataEntry.Checked = m_MatrixHeader.IsDataEntry
      chkDisplayEmptyRows.Checked = m_MatrixHeader.CanDisplayEmptyRow
      chkDisplayEmptyColumns.Checked = m_MatrixHeader.CanDisplayEmptyCol
      chkPostEmpty.Checked = m_MatrixHeader.IsPostEmpty
      ' Post-empty and update-mode controls are usable only when data entry is on;
      ' chkDataEntry_CheckedChanged keeps them in step after initialization.
      chkPostEmpty.Enabled = m_MatrixHeader.IsDataEntry
      lblUpdMode.Enabled = m_MatrixHeader.IsDataEntry
      cboUpdMode.Enabled = m_MatrixHeader.IsDataEntry
      m_Options.UpdateMode = m_MatrixHeader.UpdateMode

      ' Get the supported update modes
      Dim supportedUpdateModes As UpdateModeType = Globals.ThisWorkbook.SAPConnection.Aspect(m_MatrixHeader.AspectId).UpdateModes
      ' Initialise the Update Mode Combo
      For Each lUpdateMode As UpdateModeType In [Enum].GetValues(GetType(UpdateModeType))
        ' The aspect's UpdateModes is treated as a bit mask, and each enum member whose bits
        ' overlap it becomes an entry, in enum order. A member whose value is zero never passes
        ' this test.
        If (supportedUpdateModes And lUpdateMode) <> 0 Then
          ' The display text key is "UM" followed by the mapped string of the mode.
          m_UpdateModeCollection.Add(New CLookupData(Of UpdateModeType, String) With {.Key = lUpdateMode, .Value = Declaration.R3Text("UM" & UpdateModeMapping.MapToString(lUpdateMode), Nothing)})
          ' If no update mode is set yet, use the first supported one.
          If m_Options.UpdateMode = 0 Then
            ' A header mode of zero falls back to the first supported mode, so the combo binding
            ' below starts on a real entry.
            m_Options.UpdateMode = lUpdateMode
          End If
        End If
      Next
      cboUpdMode.DisplayMember = "Value"
      cboUpdMode.ValueMember = "Key"
      ' Items are added before DataSource is set, so the combo receives the full list at once.
      cboUpdMode.DataSource = m_UpdateModeCollection

      ' Set the combo
      cboUpdMode.DataBindings.Add("SelectedValue", m_Options, "UpdateMode")

      chkPreparation.Checked = m_MatrixHeader.CanDoPreparation
      ' Follows the checkbox just set from the header's IsDataEntry, because its CheckedChanged
      ' handler returns early during initialization.
      chkPreparation.Enabled = chkDataEntry.Checked

      ' Check whether we want the first line with default characteristics
      chkAddDef.Text = Declaration.R3Text("GDF", Nothing)
      chkAddDef.Checked = m_MatrixHeader.CanAddDefaults

      ' The refreshing of the data ranges should only happen at one point, therefore switch it off when this dialog is activated
      ' It is switch on again upon closing this dialog.
      m_IsRefreshDataAvailable = Globals.ThisWorkbook.CanRefreshDataAutomatically
      ' Restored from m_IsRefreshDataAvailable in FormClosing.
      Globals.ThisWorkbook.CanRefreshDataAutomatically = False

      ' Enabled below only once a selectable entry is added.
      ddbtInsert.Enabled = False

      ' Retrieve all visible characteristics present in the matrix
      For Each lCharacteristic As CCharacteristic In m_MatrixHeader.Characteristics
        ' Invisible characteristics are never copied, so ProcessData leaves them unchanged.
        If lCharacteristic.IsVisible Then
          ' A characteristic counts as requested when it is required or already has a value, so
          ' existing assignments appear on the first tab.
          Dim lChar As New Characteristic With {.CharName = lCharacteristic.CharDesc,
                                                .CharID = lCharacteristic.CharId,
                                                .Value = lCharacteristic.Value,
                                                .IsConstant = lCharacteristic.IsConstant,
                                                .IsRequired = lCharacteristic.IsRequired,
                                                .IsDynamic = lCharacteristic.IsDynamic,
                                                .IsRequested = lCharacteristic.IsRequired OrElse Not String.IsNullOrEmpty(lCharacteristic.Value)}
          ' Populate the dropdown with all the characteristics that can be inserted
          If Not lCharacteristic.IsRequired Then
            ' The entry falls back to the ID when there is no description. The Tag holds the ID,
            ' which the click handler and SetDropDownItemVisibility match against.
            Dim lToolStripItem As ToolStripItem = ddbtInsert.DropDownItems.Add(If(String.IsNullOrEmpty(lCharacteristic.CharDesc), lCharacteristic.CharId, lCharacteristic.CharDesc))
            lToolStripItem.Tag = lCharacteristic.CharId
            ' Required characteristics get no entry at all; an entry whose characteristic already
            ' has a value exists but stays hidden until Remove makes it available.
            If Not String.IsNullOrEmpty(lCharacteristic.Value) Then
              ' Characteristics that already have a value are not selectable in the dropdown list
              lToolStripItem.Available = False
            Else
              lToolStripItem.Available = True
              ddbtInsert.Enabled = True
            End If
          End If

          ' Every visible characteristic is added, required ones included.
          m_Characteristics.Add(lChar)
        End If
      Next

      'Initialise the characteristic grid
      m_blvCharacteristic = New CBindingListView(Of Characteristic)(m_Characteristics)
      BindingSourceCharacteristic.DataSource = m_blvCharacteristic
      ' The filter must be applied after the data source is set so the grid opens with only
      ' requested, non-constant rows.
      ApplyCharacteristicFilter()

      'Initialise the constant grid
      m_blvConstant = New CBindingListView(Of Characteristic)(m_Characteristics)
      BindingSourceConstant.DataSource = m_blvConstant
      ' Both views wrap the same list, so toggling IsConstant here changes what the first tab
      ' shows after it refilters.
      ApplyConstantFilter()

      ' Without the mass interface the dynamic tab is removed, and ProcessData skips IsDynamic and
      ' CanAddDefaults for the same condition.
      If Not Globals.ThisWorkbook.SAPConnection.Aspect(m_MatrixHeader.AspectId).HasMassInterface Then
        ' hide db listing tab
        TabControlChangeMatrix.Controls.Remove(Tab5_DBListing)
      Else
        'Initialize the grid_dynamic params
        Dim blvDynamic As New CBindingListView(Of Characteristic)(m_Characteristics)
        'Filter blvDynamic : referenced ranges with a single column and several rows
        blvDynamic.ApplyFilter(Function(aChar As Characteristic)
                                 ' Only values that name a referenced range of exactly one column
                                 ' and more than one row qualify. For example, a 1-column by 5-row
                                 ' range is listed, while a 2-column or single-cell range is not.
                                 ' The view lives only in the binding source and its filter is not
                                 ' reapplied later.
                                 If Globals.ThisWorkbook.IsRangeReferenced(aChar.Value) Then
                                   Dim lRange As Excel.Range = Globals.ThisWorkbook.GetAppRange(aChar.Value)
                                   If lRange IsNot Nothing AndAlso lRange.Columns.Count = 1 AndAlso lRange.Rows.Count > 1 Then
                                     Return True
                                   End If
                                 End If
                                 Return False
                               End Function)
        BindingSourceDynamicChars.DataSource = blvDynamic
      End If

      ' Caption with no characteristic name, replaced below when a current row exists.
      grpValue.Text = Declaration.R3Message("NWV", String.Empty, Nothing, Nothing)
      RefEdit.Address = String.Empty
      'Initialize the active tab
      If BindingSourceCharacteristic.Count > 0 Then
        ' While the initialization flag is set, the SelectedIndexChanged and CurrentChanged
        ' handlers exit early, so this block fills the address, caption and Remove state itself.
        TabControlChangeMatrix.SelectTab(Tab1_Characteristics)
        Dim lCurrentCharacteristic As Characteristic = Nothing
        If BindingSourceCharacteristic.Current IsNot Nothing Then
          lCurrentCharacteristic = CType(BindingSourceCharacteristic.Current, CObjectView(Of Characteristic)).Object
          If lCurrentCharacteristic IsNot Nothing Then
            RefEdit.Address = lCurrentCharacteristic.Value
            grpValue.Text = Declaration.R3Message("NWV", lCurrentCharacteristic.CharName, Nothing, Nothing)
            If lCurrentCharacteristic.IsRequired Then
              ' Required characteristics cannot be removed.
              btRemove.Enabled = False
            Else
              btRemove.Enabled = True
            End If
          Else
            btRemove.Enabled = False
          End If
        End If
      End If

    Catch ex As Exception
      ' Close the Dialog if the initialisation has failed.
      Me.Close()
      ' Rethrowing lets the exception leave the constructor, so the caller never gets a usable
      ' form.
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' The form can shrink to 400 by 400 and can grow no larger than the working area of the screen
  ''' it is on.
  ''' </summary>
  Private Sub frmChangeMatrix_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    ' Limit the size of the form
    Dim lScreen As Screen = Screen.FromControl(Me)
    Me.MinimumSize = New Size(400, 400)
    Me.MaximumSize = New Size(lScreen.WorkingArea.Width, lScreen.WorkingArea.Height)
  End Sub

  ''' <summary>
  ''' Undoes what the constructor and Initialize changed: the refresh flag and the focus on the
  ''' parent window. It then updates the ribbon. Errors are only logged, so closing always goes
  ''' ahead.
  ''' </summary>
  Private Sub frmChangeMatrix_FormClosing(ByVal eventSender As Object, ByVal eventArgs As FormClosingEventArgs) Handles MyBase.FormClosing
    Try
      ' Set the property value that indicated whether data ranges can be refreshed automatically.
      Globals.ThisWorkbook.CanRefreshDataAutomatically = m_IsRefreshDataAvailable

      ' Focus the original Parent Window
      Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)

      ' Update the ribbon since by leaving this dialog, the matrix is now activated.
      Globals.ThisWorkbook.UpdateRibbon()
    Catch ex As Exception
      m_Logger.Error("frmChangeMatrix_FormClosing", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Makes the RefEdit address box the active control, so focus returns to it when the form is
  ''' activated again.
  ''' </summary>
  Private Sub frmChangeMatrix_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Deactivate
    ActiveControl = RefEdit.tboxAddress
  End Sub

  Private Sub ApplyCharacteristicFilter()
    ' Shows requested characteristics that are not constant. For example, a requested item marked
    ' constant on the constants tab leaves this view at the next filter call.
    m_blvCharacteristic.ApplyFilter(Function(p As Characteristic) p.IsRequested AndAlso (p.IsConstant = False))
  End Sub

  Private Sub ApplyConstantFilter()
    ' Lists every characteristic whose value is not a referenced range, so empty and literal
    ' values appear here.
    m_blvConstant.ApplyFilter(Function(p As Characteristic) Not Globals.ThisWorkbook.IsRangeReferenced(p.Value))
  End Sub

  Private Sub ddbtInsert_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ddbtInsert.DropDownItemClicked
    ' Add the new characteristic, change its IsRequested prop
    Dim lChar As Characteristic = m_Characteristics.SingleOrDefault(Function(p As Characteristic) p.CharID = CStr(e.ClickedItem.Tag))
    If lChar IsNot Nothing Then
      lChar.IsRequested = True
      ' Hides the chosen entry and rechecks whether any entry is still available for Insert.
      SetDropDownItemVisibility(lChar.CharID, False)
      ' Update the dataview
      ApplyCharacteristicFilter()
    End If
  End Sub

  ''' <summary>
  ''' Removing only clears IsRequested; the value stays until ProcessData blanks it for unrequested
  ''' items. For a required item the button is only disabled.
  ''' </summary>
  Private Sub btRemove_Click(sender As Object, e As EventArgs) Handles btRemove.Click
    If BindingSourceCharacteristic.Current IsNot Nothing Then
      Dim lChar As Characteristic = CType(BindingSourceCharacteristic.Current, CObjectView(Of Characteristic)).Object
      If lChar.IsRequired Then
        btRemove.Enabled = False
      Else
        lChar.IsRequested = False
        SetDropDownItemVisibility(lChar.CharID, True)
        ApplyCharacteristicFilter()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Sets Available on each entry whose Tag equals the ID, then enables Insert when any entry in
  ''' the whole menu is still available. For example, with three entries and two already hidden,
  ''' hiding the third disables the button.
  ''' </summary>
  Private Sub SetDropDownItemVisibility(aCharId As String, aVisible As Boolean)
    Dim lEnabled As Boolean = False
    For Each lToolStripItem As ToolStripMenuItem In ddbtInsert.DropDownItems
      If String.Compare(DirectCast(lToolStripItem.Tag, String), aCharId, StringComparison.InvariantCulture) = 0 Then
        lToolStripItem.Available = aVisible
      End If

      If lToolStripItem.Available Then
        lEnabled = True
      End If
    Next
    If lEnabled Then
      ddbtInsert.Enabled = True
    Else
      ddbtInsert.Enabled = False
    End If
  End Sub

  ''' <summary>
  ''' Skipped during initialization because Initialize sets these enable states directly from the
  ''' header.
  ''' </summary>
  Private Sub chkDataEntry_CheckedChanged(sender As Object, e As EventArgs) Handles chkDataEntry.CheckedChanged
    If Not m_IsInitializing Then
      chkPostEmpty.Enabled = chkDataEntry.Checked
      lblUpdMode.Enabled = chkDataEntry.Checked
      cboUpdMode.Enabled = chkDataEntry.Checked
      chkPreparation.Enabled = chkDataEntry.Checked
    End If
  End Sub

  Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
    ' The dialog is hidden while ProcessData works on the workbook and shows its message boxes.
    ' ProcessData reports its own errors, so the form is closed afterwards.
    Me.Hide()
    ProcessData()
    Me.Close()
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
    ' Closes without ProcessData, so no edit reaches the header; FormClosing still restores the
    ' refresh flag and focus.
    Me.Close()
  End Sub

  Private Sub cmdConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConfirm.Click
    Try
      ' Only the first tab holds the address picker. Writing Value raises change events for Value
      ' and Location so the grid shows the new reference at once.
      If TabControlChangeMatrix.SelectedIndex = 0 AndAlso BindingSourceCharacteristic.Current IsNot Nothing Then ' First tab
        CType(BindingSourceCharacteristic.Current, CObjectView(Of Characteristic)).Object.Value = RefEdit.Address
      End If
    Catch ex As Exception
      m_Logger.Error("Exception in method cmdConfirm_Click: ", ex)
      MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' Keeps the address box, the value caption and the Remove button in step with the selected row.
  ''' </summary>
  Private Sub BindingSourceCharacteristic_CurrentChanged(sender As Object, e As EventArgs) Handles BindingSourceCharacteristic.CurrentChanged
    If m_IsInitializing Then
      Exit Sub
    End If
    If BindingSourceCharacteristic.Current IsNot Nothing Then
      Dim lCurrentCharacteristic As Characteristic = CType(BindingSourceCharacteristic.Current, CObjectView(Of Characteristic)).Object

      ' An empty value selects the worksheet, with Missing for the optional argument, and clears
      ' the address. Otherwise the value's text is selected so the next pick replaces it.
      If String.IsNullOrEmpty(lCurrentCharacteristic.Value) Then
        m_Worksheet.Select(Reflection.Missing.Value)
        RefEdit.Address = lCurrentCharacteristic.Value
      Else
        RefEdit.Address = lCurrentCharacteristic.Value
        RefEdit.SelectAll()
      End If

      grpValue.Text = Declaration.R3Message("NWV", lCurrentCharacteristic.CharName, Nothing, Nothing)

      If lCurrentCharacteristic.IsRequired Then
        btRemove.Enabled = False
      Else
        btRemove.Enabled = True
      End If

    End If
  End Sub

  Private Sub TabControlChangeMatrix_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControlChangeMatrix.SelectedIndexChanged
    If Not m_IsInitializing Then
      ' Returning to the first tab reloads the current address and refilters, which picks up
      ' constant flags changed on the constants tab.
      If TabControlChangeMatrix.SelectedTab Is Tab1_Characteristics Then
        grpValue.Visible = True
        RefEdit.Address = String.Empty
        Dim lCurrentCharacteristic As Characteristic = Nothing
        If BindingSourceCharacteristic.Current IsNot Nothing Then
          lCurrentCharacteristic = CType(BindingSourceCharacteristic.Current, CObjectView(Of Characteristic)).Object
          If lCurrentCharacteristic IsNot Nothing Then
            RefEdit.Address = lCurrentCharacteristic.Value
            grpValue.Text = Declaration.R3Message("NWV", lCurrentCharacteristic.CharName, Nothing, Nothing)
          End If
        End If
        ApplyCharacteristicFilter()
      ElseIf TabControlChangeMatrix.SelectedTab Is Tab4_Constant Then
        ' Refiltering picks up values confirmed on the first tab. grpValue keeps whatever
        ' visibility it had before, so it stays hidden when coming from another tab.
        ApplyConstantFilter()
      Else
        grpValue.Visible = False
      End If
      ' Forces the newly selected tab to repaint at once with the refiltered rows.
      TabControlChangeMatrix.SelectedTab.Refresh()
      TabControlChangeMatrix.SelectedTab.Update()
    End If
  End Sub

  Private Sub numUpDownScale_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numUpDownScale.ValueChanged
    ' Any increase becomes the previous value times ten and any decrease the previous value
    ' divided by ten. For example, with a previous value of 1, typing 5 yields 10. The nested
    ' ValueChanged raised by that assignment sees 10 against the still-old previous value, sets 10
    ' again without a further event, and both calls then store 10.
    If numUpDownScale.Value > m_ScalePrevious Then
      numUpDownScale.Value = m_ScalePrevious * 10
    ElseIf numUpDownScale.Value < m_ScalePrevious Then
      numUpDownScale.Value = m_ScalePrevious / 10
    End If
    m_ScalePrevious = numUpDownScale.Value
    ' Selects the whole text so that typing replaces it.
    numUpDownScale.Select(0, numUpDownScale.Text.Length)
  End Sub

  Private Sub gridConstants_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridConstants.CellClick
    ' A click anywhere in the row except FixedColumn toggles IsConstant on the current row; clicks
    ' in FixedColumn are left to the grid.
    If e.ColumnIndex <> FixedColumn.Index Then
      Dim lChar As Characteristic = Nothing
      If BindingSourceConstant.Current IsNot Nothing Then
        lChar = CType(BindingSourceConstant.Current, CObjectView(Of Characteristic)).Object
        If lChar IsNot Nothing Then
          lChar.IsConstant = Not lChar.IsConstant
        End If
      End If
    End If
  End Sub

  Private Sub gridDynamic_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridDynamic.CellClick
    ' Works the same way for IsDynamic, with IsDynamicColumn as the excluded column.
    If e.ColumnIndex <> IsDynamicColumn.Index Then
      Dim lChar As Characteristic = Nothing
      If BindingSourceDynamicChars.Current IsNot Nothing Then
        lChar = CType(BindingSourceDynamicChars.Current, CObjectView(Of Characteristic)).Object
        If lChar IsNot Nothing Then
          lChar.IsDynamic = Not lChar.IsDynamic
        End If
      End If
    End If
  End Sub

  Private Sub gridCharacteristics_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles gridCharacteristics.RowPostPaint
    ' Grid rows are assumed to line up with BindingSourceCharacteristic indexes. Painting is
    ' ignored during initialization.
    If Not m_IsInitializing AndAlso BindingSourceCharacteristic.Item(e.RowIndex) IsNot Nothing Then
      Dim lCurrentItem As Characteristic = CType(BindingSourceCharacteristic.Item(e.RowIndex), CObjectView(Of Characteristic)).Object
      If lCurrentItem.IsRequired Then
        If m_OriginalCellStyle Is Nothing Then
          m_OriginalCellStyle = gridCharacteristics.Rows(e.RowIndex).DefaultCellStyle
          ' A copy, so making the text red does not alter the style kept as the original.
          m_RedCellStyle = New DataGridViewCellStyle(m_OriginalCellStyle)
          m_RedCellStyle.ForeColor = Drawing.Color.Red
          'I tried a lot of things and finally it works with this. I couldn't find an explanation but this works:
          m_RedCellStyle.SelectionForeColor = Drawing.Color.Red
        End If
        If String.IsNullOrEmpty(lCurrentItem.Value) Then
          ' A required characteristic without a value is drawn red until one is confirmed; rows
          ' that are not required keep their style.
          gridCharacteristics.Rows(e.RowIndex).DefaultCellStyle = m_RedCellStyle
        Else
          gridCharacteristics.Rows(e.RowIndex).DefaultCellStyle = m_OriginalCellStyle
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Applies the dialog's edits in two passes. The first pass turns new references into SAP ranges,
  ''' drops ranges that are no longer used and warns about size mismatches. The second pass copies
  ''' values and flags into the header's characteristics. Header settings are set last.
  ''' </summary>
  Private Sub ProcessData()
    Dim lCharId As String
    Dim lValueOfRows As Integer = 0, lValueOfCols As Integer = 0
    ' One name builder is reused; all three of its parts are overwritten on every pass of the
    ' loop.
    Dim lRangeName As New CSapRangeName

    'Setting the app cursor to wait
    Dim lSaveCursor As Excel.XlMousePointer = Globals.ThisWorkbook.AppCursor
    ' The cursor is restored and Excel unfrozen in Finally, even when an item fails.
    Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait
    Globals.ThisWorkbook.FreezeExcel(False)

    Try
      For Each lFormChar As Characteristic In m_Characteristics

        lRangeName.CharId = lFormChar.CharID
        lRangeName.SheetCodeName = m_MatrixHeader.SheetCodeName
        lRangeName.MatrixName = m_MatrixHeader.MatrixName
        ' lCharId is the SAP range name for this characteristic in this matrix. It is the name
        ' removed below and the one assigned as the new value.
        lCharId = lRangeName.BuildName()

        ' A requested item whose value is still a plain referenced range becomes a SAP range. Its
        ' description is cached first so CreateRange can read it, and the value is then replaced
        ' by the range name.
        If Not lFormChar.IsSAPRange AndAlso lFormChar.IsRequested AndAlso Globals.ThisWorkbook.IsRangeReferenced(lFormChar.Value) Then
          ' Create SapRange if it's being added; CreateRange takes the description from the cache
          Globals.ThisWorkbook.LocalCache.AddText(String.Empty, lFormChar.CharID, String.Empty, lFormChar.CharName, TextType.CharacteristicLong)
          CSapRange.CreateRange(lFormChar.Value, lFormChar.CharID, m_MatrixHeader, True, False, False, False, False)
          lFormChar.Value = lCharId
        End If

        ' Any item whose value is not a SAP range name, or that is not requested, has its range
        ' name removed.
        If Not lFormChar.IsSAPRange OrElse Not lFormChar.IsRequested Then
          ' Dispose SapRange if it's being removed
          CSapRange.TryRemoveSAPRange(lCharId)
        End If

        ' Unrequested items lose their value, so the header receives an empty value for them.
        If Not lFormChar.IsRequested AndAlso Not String.IsNullOrEmpty(lFormChar.Value) Then
          ' If the current range is not requested but has a value, remove the value
          lFormChar.Value = String.Empty
        End If

        ' Check the number of rows and columns of the referenced SAP ranges.
        If lFormChar.IsSAPRange AndAlso Globals.ThisWorkbook.IsRangeReferenced(lFormChar.Value) Then
          Dim lCurrentRange As Excel.Range
          ' The first non-dynamic range with more than one row sets the expected row count, and
          ' later ones that differ only raise a warning. For example, ranges of 5 and then 7 rows
          ' warn once and the expected count stays 5.
          lCurrentRange = Globals.ThisWorkbook.GetAppRange(lFormChar.Value)
          ' Check data type for dynamic range
          If Not lFormChar.IsDynamic AndAlso lCurrentRange.Rows.Count > 1 Then
            If lValueOfRows = 0 Then
              lValueOfRows = lCurrentRange.Rows.Count
            ElseIf lCurrentRange.Rows.Count <> lValueOfRows Then
              MessageBox.Show(Declaration.R3Text("XSS", Nothing), Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            If Not lFormChar.IsDynamic AndAlso lCurrentRange.Columns.Count > 1 Then
              ' Reached only for multi-row, non-dynamic ranges, and shown once for each such range
              ' that also spans several columns.
              MessageBox.Show(Declaration.R3Text("SRC", Nothing), Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
          End If

          ' The column check also covers dynamic ranges: the first multi-column range sets the
          ' expected width and later mismatches warn without stopping.
          If lCurrentRange.Columns.Count > 1 Then
            If lValueOfCols = 0 Then
              lValueOfCols = lCurrentRange.Columns.Count
            ElseIf lCurrentRange.Columns.Count <> lValueOfCols Then
              MessageBox.Show(Declaration.R3Text("YSS", Nothing), Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
          End If
        End If  ' saprange characteristic with value
      Next

      ' Called after all ranges are created or removed and before the values are copied back.
      m_MatrixHeader.InvalidateOutputRange()

      'Then sync the changed values with the characteristics
      For Each lFormChar As Characteristic In m_Characteristics
        Dim lCurrentCharId As String = lFormChar.CharID
        ' Matching by ID is case-sensitive. A missing ID is reported and logged, and the loop goes
        ' on with the next item.
        Dim lCurrentChar As CCharacteristic = m_MatrixHeader.Characteristics.SingleOrDefault(Function(p As CCharacteristic) String.Compare(p.CharId, lCurrentCharId, False, Globalization.CultureInfo.InvariantCulture) = 0)
        If lCurrentChar IsNot Nothing Then
          lCurrentChar.Value = lFormChar.Value
          ' Only Value, IsConstant and, with the mass interface, IsDynamic are copied back;
          ' IsRequested lives only in the form.
          lCurrentChar.IsConstant = lFormChar.IsConstant

          ' Update the IsDynamic prop.
          If Globals.ThisWorkbook.SAPConnection.Aspect(m_MatrixHeader.AspectId).HasMassInterface Then
            lCurrentChar.IsDynamic = lFormChar.IsDynamic
          End If
        Else
          MessageBox.Show("Could not find characteristic with ID = '" & lCurrentCharId & "' in matrixheader!", Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
          m_Logger.Error("Method ProcessData: Could not find characteristic with ID = '" & lCurrentCharId & "' in matrixheader!")
        End If
      Next

      If Globals.ThisWorkbook.SAPConnection.Aspect(m_MatrixHeader.AspectId).HasMassInterface Then
        ' Same condition as removing the DB listing tab, so the checkbox counts only when that tab
        ' exists.
        m_MatrixHeader.CanAddDefaults = chkAddDef.Checked
      End If
      ' Settings bound through m_Options are read from it, and the others straight from their
      ' checkboxes.
      m_MatrixHeader.SignHandling = m_Options.SignLogic
      m_MatrixHeader.ScalingFactor = m_Options.ScalingFactor
      m_MatrixHeader.IsDataEntry = chkDataEntry.Checked
      m_MatrixHeader.IsShowCurrency = chkShowCurrency.Checked
      m_MatrixHeader.CanDisplayEmptyRow = chkDisplayEmptyRows.Checked
      m_MatrixHeader.CanDisplayEmptyCol = chkDisplayEmptyColumns.Checked

      m_MatrixHeader.IsPostEmpty = chkPostEmpty.Checked
      m_MatrixHeader.CanDoPreparation = chkPreparation.Checked
      m_MatrixHeader.UpdateMode = m_Options.UpdateMode

    Catch ex As Exception
      ' The error is shown and the method ends; any header fields written before the failure keep
      ' their new values.
      m_Logger.Error("Exception in method ProcessData: ", ex)
      MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      ' Undoes FreezeExcel and restores the saved cursor whatever happened, then updates the
      ' ribbon for the changed matrix.
      Globals.ThisWorkbook.UnFreezeExcel()
      ' update the ribbon
      Globals.ThisWorkbook.UpdateRibbon()
      'Restore the saved app cursor
      Globals.ThisWorkbook.AppCursor = lSaveCursor
    End Try
  End Sub

End Class
