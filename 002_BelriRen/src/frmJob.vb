' Runs a four-page wizard that creates or edits a job (CJob) for one characteristic of a matrix
' header: choose the characteristic and usage type, pick values, choose an operation, then review
' and save. Combo boxes are data-bound to a private COptions object, whose change notifications
' keep the controls and the selections in step, while the value and summary grids are bound to
' BindingLists of CValueData. Initialize must be called before the form is shown: it fills the
' lookups, proposes a unique job name and, for an existing job, replays its settings through
' LoadValues. Each page change goes through GotoSubscreen and FillSubscreen, which fetches values
' (GetCharValues, FillDependencies, the SAP connection) or builds the summary. Next on the last
' page runs SaveValues, and the caller reads the result from Job.
Imports System.Globalization
Imports Microsoft.Office.Interop
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Imports System.ComponentModel
Imports System.Windows.Forms
Imports SAPTypeLib
Imports SAPConsBase
Imports SAPConsAccess
Imports SAPConsR3
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class frmJob
    ''' <summary>
    ''' Shared by all instances; the event handlers log here and show a message box instead of
    ''' letting exceptions escape.
    ''' </summary>
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmJob))

  ''' <summary>
  ''' Tab indices of the wizard pages. GotoSubscreen assigns them to CWizardPages1.SelectedIndex, so
  ''' they must follow the tab page order, and Back and Next move by plus or minus one.
  ''' </summary>
  Private Const SUB_CHARID As Integer = 0
  Private Const SUB_CHARVAL As Integer = 1
  Private Const SUB_ACTION As Integer = 2
  Private Const SUB_SUMMARY As Integer = 3

  ''' <summary>
  ''' Index of the current page. HasError and ClearError switch on it to decide which controls to
  ''' check.
  ''' </summary>
  Private m_Subscreen As Integer
  ''' <summary>
  ''' Nothing for a new job until SaveValues creates one; otherwise the job passed to Initialize,
  ''' which is edited in place.
  ''' </summary>
  Private m_Job As CJob
  ''' <summary>
  ''' Ids of the characteristics the current one depends on, as returned by DependantChar. The count
  ''' decides how many of the four dependency rows are shown and how many entries
  ''' CreateDependencyList builds. Nothing until FillDependencies first runs.
  ''' </summary>
  Private m_Dependencies As IEnumerable(Of String)
  Private ReadOnly m_DependencyList As New List(Of CCharIdValueId)
  ''' <summary>
  ''' Id of the characteristic whose values were last requested; SaveValues copies it into the job.
  ''' </summary>
  Private m_CharId As String
  Private m_MatrixHeader As CMatrixHeader
  ''' <summary>
  ''' Taken from the header, and passed to every SAP connection call in this form.
  ''' </summary>
  Private m_AspectId As String
  ''' <summary>
  ''' Set by cboOperation_SelectedIndexChanged. True when the target cell is part of the action; it
  ''' picks summary sentences and is stored on the job.
  ''' </summary>
  Private m_IsCell As Boolean

  ''' <summary>
  ''' Loaded once per form instance; MaxListLength decides whether long value lists are shown in
  ''' groups.
  ''' </summary>
  Private ReadOnly m_OptionsSection As COptionsConfigSection = CSettings.LoadOptionsSettings()

  ''' <summary>
  ''' Full result of the last value fetch. Group rows store positions in this list, so
  ''' gridValues_CellClick can expand them; it must not be replaced while such rows are shown.
  ''' </summary>
  Private m_OList As IEnumerable(Of CValue)


    ''' <summary>
    ''' Window handle returned by FocusChild in the constructor and handed back to FocusParent when
    ''' the form closes.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer
#Region "Form tied variables"

  ''' <summary>
  ''' Holds the selections that the combo boxes bind to. Each setter raises PropertyChanged, so
  ''' assigning a property in code (as LoadValues and FillDependencies do) updates the bound control
  ''' as well.
  ''' </summary>
  Private Class COptions
    Implements INotifyPropertyChanged

    Private m_Characteristic As CCharacteristic
    Private m_Worksheet As Excel.Worksheet
    Private m_selectedDependency0 As String
    Private m_selectedDependency1 As String
    Private m_selectedDependency2 As String
    Private m_selectedDependency3 As String
    Private m_Operation As CJob.OperationType

    Public Property SelectedCharacteristic() As CCharacteristic
      Get
        Return m_Characteristic
      End Get
      Set(ByVal value As CCharacteristic)
        m_Characteristic = value
        ' The name passed here must match, letter for letter, the property name used in
        ' DataBindings.Add, or the bound combo is not refreshed.
        NotifyPropertyChanged("SelectedCharacteristic")
      End Set
    End Property

    Public Property SelectedWorksheet() As Excel.Worksheet
      Get
        Return m_Worksheet
      End Get
      Set(ByVal value As Excel.Worksheet)
        m_Worksheet = value
        NotifyPropertyChanged("SelectedWorksheet")
      End Set
    End Property

    Public Property SelectedDependency0() As String
      Get
        Return m_selectedDependency0
      End Get
      Set(ByVal value As String)
        m_selectedDependency0 = value
        NotifyPropertyChanged("SelectedDependency0")
      End Set
    End Property

    Public Property SelectedDependency1() As String
      Get
        Return m_selectedDependency1
      End Get
      Set(ByVal value As String)
        m_selectedDependency1 = value
        NotifyPropertyChanged("SelectedDependency1")
      End Set
    End Property

    Public Property SelectedDependency2() As String
      Get
        Return m_selectedDependency2
      End Get
      Set(ByVal value As String)
        m_selectedDependency2 = value
        NotifyPropertyChanged("SelectedDependency2")
      End Set
    End Property

    Public Property SelectedDependency3() As String
      Get
        Return m_selectedDependency3
      End Get
      Set(ByVal value As String)
        m_selectedDependency3 = value
        NotifyPropertyChanged("SelectedDependency3")
      End Set
    End Property

    Public Property Operation() As CJob.OperationType
      Get
        Return m_Operation
      End Get
      Set(ByVal value As CJob.OperationType)
        m_Operation = value
        NotifyPropertyChanged("Operation")
      End Set
    End Property

    ''' <summary>
    ''' Maps indices 0 to 3 onto the four fixed dependency slots, matching the positions in
    ''' m_CboDependencies. Any other index yields an empty string, which CreateDependencyList treats
    ''' as an unfilled slot.
    ''' </summary>
    Public Function GetSelectedDependency(ByVal aIndex As Integer) As String
      Select Case aIndex
        Case 0
          Return SelectedDependency0
        Case 1
          Return SelectedDependency1
        Case 2
          Return SelectedDependency2
        Case 3
          Return SelectedDependency3
        Case Else
          Return String.Empty
      End Select
    End Function

    ''' <summary>
    ''' An index outside 0 to 3 is ignored without error.
    ''' </summary>
    Public Sub SetSelectedDependency(ByVal aIndex As Integer, ByVal aValue As String)
      Select Case aIndex
        Case 0
          SelectedDependency0 = aValue
        Case 1
          SelectedDependency1 = aValue
        Case 2
          SelectedDependency2 = aValue
        Case 3
          SelectedDependency3 = aValue
      End Select
      End Sub

    ''' <summary>
    ''' Sent with the property name so that bindings listening on this object reread that one
    ''' property.
    ''' </summary>
    Protected Sub NotifyPropertyChanged(ByVal info As String)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
  End Class

  ''' <summary>
  ''' One row of the value or summary grid. Index is Nothing for a real value. When set, the row
  ''' stands for a group of m_OList entries that starts at that position and is expanded on click.
  ''' </summary>
  Public Class CValueData
    Public Property ValueId As String
    Public Property ValueDesc As String
    Public Index As Integer?
  End Class

  ''' <summary>
  ''' BindingLists, so entries added after the DataSource is set show up in the bound combos.
  ''' </summary>
  Private ReadOnly m_CharacteristicLookups As New BindingList(Of CLookupData(Of CCharacteristic, String))
  Private ReadOnly m_WorksheetLookups As New BindingList(Of CLookupData(Of Excel.Worksheet, String))
  ''' <summary>
  ''' A plain List filled once in the constructor and never changed afterwards.
  ''' </summary>
  Private ReadOnly m_OperationLookups As New List(Of CLookupData(Of CJob.OperationType, String))

  ''' <summary>
  ''' Value lists for the four dependency combos, one per slot, in the same order as the combos.
  ''' </summary>
  Private ReadOnly m_dependencyCharacteristics0 As New BindingList(Of CLookupData(Of String, String))
  Private ReadOnly m_dependencyCharacteristics1 As New BindingList(Of CLookupData(Of String, String))
  Private ReadOnly m_dependencyCharacteristics2 As New BindingList(Of CLookupData(Of String, String))
  Private ReadOnly m_dependencyCharacteristics3 As New BindingList(Of CLookupData(Of String, String))

  ''' <summary>
  ''' Rows of the value grid. The summary collection holds the rows that SaveValues writes into the
  ''' job's ValueIds.
  ''' </summary>
  Private ReadOnly m_ValueDataCollection As New BindingList(Of CValueData)
  Private ReadOnly m_SummaryDataCollection As New BindingList(Of CValueData)

  ''' <summary>
  ''' Parallel lists: index i in each belongs to the same dependency slot. A label's Tag holds the
  ''' id of the dependency characteristic, and an empty Tag marks the slot as unused.
  ''' </summary>
  Private ReadOnly m_LblDependencies As New List(Of Label)(4)
  Private ReadOnly m_CboDependencies As New List(Of ComboBox)(4)

  ''' <summary>
  ''' Same slot order as the labels and combos, so m_dependencyCharacteristics(i) feeds
  ''' m_CboDependencies(i).
  ''' </summary>
  Private ReadOnly m_dependencyCharacteristics As New List(Of BindingList(Of CLookupData(Of String, String)))(4)

  Private ReadOnly m_Options As New COptions()

#End Region 'Form tied variables

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Fonts are applied before the texts are set, so all controls share one font setup.
    Call SetFontSettings(Me)

    ' Kept so that FormClosing can return focus to this window.
    m_OriginalParenthWnd = FocusChild(Handle)

    ' Each caption and tooltip below comes from R3Text by a short code.
    Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))
    Text = R3Text("JOB", Nothing)
    AccessibleName = Text
    cmdBack.Text = R3Text("BCK", Nothing)
    ToolTip1.SetToolTip(cmdBack, R3Text("944", Nothing))
    cmdCancel.Text = R3Text("CNL", Nothing)
    ToolTip1.SetToolTip(cmdCancel, R3Text("901", Nothing))
    ToolTip1.SetToolTip(cmdNext, R3Text("900", Nothing))
    lblSelectCharID.Text = R3Text("9S0", Nothing) + " " + R3Text("9S1", Nothing) + " " + R3Text("9S2", Nothing) + " " + R3Text("9S3", Nothing)
    optSingleValues.Text = R3Text("SNL", Nothing)
    optSets.Text = R3Text("SET", Nothing)
    optHierarchy.Text = R3Text("HIE", Nothing)
    optAttributes.Text = R3Text("ATT", Nothing)
    ToolTip1.SetToolTip(optSingleValues, R3Text("903", Nothing))
    ToolTip1.SetToolTip(optSets, R3Text("931", Nothing))
    ToolTip1.SetToolTip(optHierarchy, R3Text("932", Nothing))
    ToolTip1.SetToolTip(optAttributes, R3Text("954", Nothing))
    lblCharid.Text = R3Text("CHR", Nothing)
    ToolTip1.SetToolTip(cboChar, R3Text("943", Nothing))
    ToolTip1.SetToolTip(lblCharid, R3Text("943", Nothing))
    ToolTip1.SetToolTip(TabPageCharId, R3Text("953", Nothing))

    ' Binding the grid to the collection here lets GetCharValues fill the grid by editing the
    ' collection alone.
    BindingSourceValues.DataSource = m_ValueDataCollection
    ToolTip1.SetToolTip(_cboDependency_0, R3Text("923", Nothing))
    ToolTip1.SetToolTip(_cboDependency_1, R3Text("923", Nothing))
    ToolTip1.SetToolTip(_cboDependency_2, R3Text("923", Nothing))
    ToolTip1.SetToolTip(_cboDependency_3, R3Text("923", Nothing))
    lblTarget.Text = R3Text("JWR", Nothing)
    ToolTip1.SetToolTip(TabPageCharVal, R3Text("945", Nothing))
    ToolTip1.SetToolTip(gridValues, R3Text("915", Nothing))
    cboOperation.Text = R3Text("JPW", Nothing)
    ToolTip1.SetToolTip(cboOperation, R3Text("9R0", Nothing) + " " + R3Text("9R1", Nothing))
    ToolTip1.SetToolTip(TabPageAction, R3Text("946", Nothing))
    ToolTip1.SetToolTip(inpMacro, R3Text("948", Nothing))
    inpMacro.Text = String.Empty
    lblMacro.Text = R3Text("MAC", Nothing)
    ToolTip1.SetToolTip(lblMacro, R3Text("948", Nothing))
    ToolTip1.SetToolTip(inpTarget, R3Text("950", Nothing))
    inpTarget.Text = String.Empty
    lblTarget.Text = R3Text("CEL", Nothing)
    ToolTip1.SetToolTip(lblTarget, R3Text("950", Nothing))
    lblPages.Text = R3Text("JPA", Nothing)
    ToolTip1.SetToolTip(lblPages, R3Text("955", Nothing))
    lblFrom.Text = R3Text("JFR", Nothing)
    ToolTip1.SetToolTip(lblFrom, R3Text("955", Nothing))
    ToolTip1.SetToolTip(inpFrom, R3Text("955", Nothing))
    lblTo.Text = R3Text("JTO", Nothing)
    ToolTip1.SetToolTip(lblTo, R3Text("955", Nothing))
    ToolTip1.SetToolTip(inpTo, R3Text("955", Nothing))
    lblSheets.Text = R3Text("JSH", Nothing)
    ToolTip1.SetToolTip(lblSheets, R3Text("956", Nothing))
    ToolTip1.SetToolTip(cboSheets, R3Text("956", Nothing))
    ToolTip1.SetToolTip(TabPageSummary, R3Text("947", Nothing))
    ToolTip1.SetToolTip(gridSummary, R3Text("962", Nothing))
    ToolTip1.SetToolTip(inpName, R3Text("949", Nothing))
    lblJobId.Text = R3Text("DES", Nothing)

    BindingSourceSummary.DataSource = m_SummaryDataCollection

    m_LblDependencies.Add(_lblDependency_0)
    m_LblDependencies.Add(_lblDependency_1)
    m_LblDependencies.Add(_lblDependency_2)
    m_LblDependencies.Add(_lblDependency_3)
    m_CboDependencies.Add(_cboDependency_0)
    m_CboDependencies.Add(_cboDependency_1)
    m_CboDependencies.Add(_cboDependency_2)
    m_CboDependencies.Add(_cboDependency_3)

    m_dependencyCharacteristics.Add(m_dependencyCharacteristics0)
    m_dependencyCharacteristics.Add(m_dependencyCharacteristics1)
    m_dependencyCharacteristics.Add(m_dependencyCharacteristics2)
    m_dependencyCharacteristics.Add(m_dependencyCharacteristics3)

    ' Each combo's SelectedValue is bound to SelectedDependencyN, where N is the combo's position
    ' in the list. For example, _cboDependency_2 at index 2 binds to SelectedDependency2, so the
    ' list order must match the property suffixes.
    For Each cbo As ComboBox In m_CboDependencies
      cbo.DisplayMember = "Value"
      cbo.ValueMember = "Key"
      cbo.DataBindings.Add("SelectedValue", m_Options, "SelectedDependency" + m_CboDependencies.IndexOf(cbo).ToString(CultureInfo.InvariantCulture))
    Next

    ' DataSource is set after DisplayMember and ValueMember, so the items show their Value text
    ' from the start.
    _cboDependency_0.DataSource = m_dependencyCharacteristics0
    _cboDependency_1.DataSource = m_dependencyCharacteristics1
    _cboDependency_2.DataSource = m_dependencyCharacteristics2
    _cboDependency_3.DataSource = m_dependencyCharacteristics3

    cboChar.DisplayMember = "Value"
    cboChar.ValueMember = "Key"
    cboChar.DataSource = m_CharacteristicLookups
    ' The lookup key is the CCharacteristic object itself, so SelectedCharacteristic receives the
    ' object, not an id string.
    cboChar.DataBindings.Add("SelectedValue", m_Options, "SelectedCharacteristic")

    cboSheets.DisplayMember = "Value"
    cboSheets.ValueMember = "Key"
    cboSheets.DataSource = m_WorksheetLookups
    cboSheets.DataBindings.Add("SelectedValue", m_Options, "SelectedWorksheet")


    ' The order of these entries is the order shown in the operation combo.
    m_OperationLookups.Add(New CLookupData(Of CJob.OperationType, String)() With {.Key = CJob.OperationType.PrintWorkbook, .Value = R3Text("JPW", Nothing)})
    m_OperationLookups.Add(New CLookupData(Of CJob.OperationType, String)() With {.Key = CJob.OperationType.PrintWorksheet, .Value = R3Text("JPS", Nothing)})
    m_OperationLookups.Add(New CLookupData(Of CJob.OperationType, String)() With {.Key = CJob.OperationType.PrintPages, .Value = R3Text("JPP", Nothing)})
    m_OperationLookups.Add(New CLookupData(Of CJob.OperationType, String)() With {.Key = CJob.OperationType.Save, .Value = R3Text("SAV", Nothing)})
    m_OperationLookups.Add(New CLookupData(Of CJob.OperationType, String)() With {.Key = CJob.OperationType.ExecuteMacro, .Value = R3Text("JEX", Nothing)})

    cboOperation.DisplayMember = "Value"
    cboOperation.ValueMember = "Key"
    cboOperation.DataSource = m_OperationLookups
    cboOperation.DataBindings.Add("SelectedValue", m_Options, "Operation")

    ' Opens on the first page; FillSubscreen then disables Back.
    GotoSubscreen(SUB_CHARID)
  End Sub

  ''' <summary>
  ''' Requires a header, and must run after construction and before the form is used. On any
  ''' exception the form is closed and the exception rethrown to the caller.
  ''' </summary>
  Public Sub Initialize(ByVal aMatrixHeader As CMatrixHeader, Optional ByVal aJob As CJob = Nothing)
    Try

      If aMatrixHeader Is Nothing Then
        Throw New ArgumentNullException("aMatrixHeader", "Parameter aMatrixHeader is nothing.")
      End If

      m_MatrixHeader = aMatrixHeader

      m_AspectId = aMatrixHeader.AspectId

      ' Single values is the default; LoadValues may switch it to the job's saved usage.
      optSingleValues.Checked = True

      m_CharacteristicLookups.Clear()

      For Each lCharacteristic As CCharacteristic In aMatrixHeader.Characteristics
        m_CharacteristicLookups.Add(New CLookupData(Of CCharacteristic, String)() With {.Key = lCharacteristic, .Value = lCharacteristic.CharDesc})
      Next
      ' The first characteristic is preselected. A header with no characteristics leaves none
      ' selected, and HasError then blocks the first page.
      If m_CharacteristicLookups.Count > 0 Then
        m_Options.SelectedCharacteristic = m_CharacteristicLookups.First().Key
      End If

      ' One entry per workbook sheet, keyed by the sheet object and shown by its name.
      For Each lWs As Excel.Worksheet In Globals.ThisWorkbook.Worksheets
        m_WorksheetLookups.Add(New CLookupData(Of Excel.Worksheet, String)() With {.Key = lWs, .Value = lWs.Name})
      Next

      ' The proposed name starts at the job count and counts up until no existing job has exactly
      ' that name (case-sensitive). For example, with two jobs named prefix plus 0 and prefix plus
      ' 2, it tries 2, finds it taken, and settles on 3.
      Dim lIdx As Integer = Globals.ThisWorkbook.JobCollection.Jobs.Count

      Dim lName As String = R3Text("JOB", Nothing) & lIdx.ToString(CultureInfo.InvariantCulture)

      While Globals.ThisWorkbook.JobCollection.Jobs.Any(Function(p As CJob) String.Compare(p.Name, lName, StringComparison.InvariantCulture) = 0)
        lIdx += 1
        lName = R3Text("JOB", Nothing) & lIdx.ToString(CultureInfo.InvariantCulture)
      End While

      inpName.Text = lName

      ' For an existing job, LoadValues then overwrites the proposed name with the job's own.
      If Not aJob Is Nothing Then
        m_Job = aJob
        LoadValues()
      End If

    Catch
      ' Closes the half-built form and rethrows, so the caller still sees the original exception.
      Close()
      Throw
    End Try
  End Sub

    ''' <summary>
    ''' Gives focus back to the window saved at construction. Errors are only logged, so closing is
    ''' never blocked.
    ''' </summary>
    Private Sub frmJob_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    Try

      FocusParent(Handle, m_OriginalParenthWnd)

    Catch ex As Exception
      m_Log.Error("frmJob_FormClosing", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Nothing when no job was given and the user did not save; otherwise the job as last written by
  ''' SaveValues.
  ''' </summary>
  Public ReadOnly Property Job() As CJob
    Get
      Return m_Job
    End Get
  End Property


  ''' <summary>
  ''' Builds one CCharIdValueId per current dependency, taking the char id from the slot's label Tag
  ''' and the value from the matching COptions slot. It returns False as soon as a slot is empty,
  ''' leaving the list partly filled, and GetCharValues then skips the fetch. When m_Dependencies is
  ''' Nothing the list is left untouched and True is returned. Errors are shown and yield False.
  ''' </summary>
  Private Function CreateDependencyList(ByVal aDepCharList As IList(Of CCharIdValueId)) As Boolean
    If aDepCharList Is Nothing Then
      Throw New ArgumentNullException("aDepCharList", "Parameter aDepCharList is nothing.")
    End If

    Try
      If Not m_Dependencies Is Nothing Then
        aDepCharList.Clear()

        For lIndex As Integer = 0 To m_Dependencies.Count - 1
          Dim lDependency As New CCharIdValueId()
          lDependency.CharId = CStr(m_LblDependencies(lIndex).Tag)

          lDependency.ValueId = m_Options.GetSelectedDependency(lIndex)

          If String.IsNullOrEmpty(lDependency.ValueId) Then
            Return False
          End If

          aDepCharList.Add(lDependency)
        Next
      End If
      Return True
    Catch ex As Exception
      m_Log.Error("CreateDependencyList", ex)
      MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
    Return False
  End Function

  ''' <summary>
  ''' Refreshes the page just selected; runs on every page change through GotoSubscreen.
  ''' </summary>
  Private Sub FillSubscreen()
    If CWizardPages1.SelectedTab Is TabPageCharId Then
      cmdBack.Enabled = False
    ElseIf CWizardPages1.SelectedTab Is TabPageCharVal Then
      cmdBack.Enabled = True
      ' GetCharValues itself skips the reload when nothing has changed, so going back and forth
      ' keeps the rows the user has expanded.
      GetCharValues()
    ElseIf CWizardPages1.SelectedTab Is TabPageAction Then
      ' Without a target cell, the operation combo is pointed at the macro entry;
      ' cboOperation_SelectedIndexChanged then locks it.
      If String.IsNullOrEmpty(inpTarget.Text) Then
        cboOperation.Text = R3Text("JEX", Nothing)
      End If
    ElseIf CWizardPages1.SelectedTab Is TabPageSummary Then
      ' A Static builder is kept between calls and cleared each time before the summary is
      ' rebuilt.
      Static lStringBuilder As New System.Text.StringBuilder()

      lStringBuilder.Clear()

      lStringBuilder.Append(R3Text("JR0", Nothing))
      lStringBuilder.Append(" "c)
      ' A characteristic is always selected here, because HasError on the first page blocks Next
      ' until one is chosen.
      lStringBuilder.AppendLine(R3Message("JR1", m_Options.SelectedCharacteristic.CharId, Nothing, Nothing))
      If m_IsCell Then
        lStringBuilder.Append(R3Message("JR2", inpTarget.Text, Nothing, Nothing))
        lStringBuilder.Append(" "c)
        lStringBuilder.AppendLine(R3Message("JR3", inpTarget.Text, Nothing, Nothing))
      End If
      Select Case m_Options.Operation
        Case CJob.OperationType.PrintWorkbook
          lStringBuilder.AppendLine(R3Message("JR4", Nothing, Nothing, Nothing))
        Case CJob.OperationType.PrintWorksheet
          lStringBuilder.Append(R3Message("JRB", cboSheets.Text, Nothing, Nothing))
          lStringBuilder.Append(" "c)
          lStringBuilder.AppendLine(R3Message("JRC", cboSheets.Text, Nothing, Nothing))
        ' Both bounds filled gives JRD/JRE, only From gives JRF/JRG, and an empty From gives
        ' JRH/JRI with To. HasError on the action page requires both bounds before Next moves on,
        ' so the first branch is the one normally reached.
        Case CJob.OperationType.PrintPages
          If Not String.IsNullOrEmpty(inpFrom.Text) Then
            If Not String.IsNullOrEmpty(inpTo.Text) Then
              lStringBuilder.Append(R3Message("JRD", inpFrom.Text, inpTo.Text, Nothing))
              lStringBuilder.Append(" "c)
              lStringBuilder.AppendLine(R3Message("JRE", inpFrom.Text, inpTo.Text, Nothing))
            Else
              lStringBuilder.Append(R3Message("JRF", inpFrom.Text, Nothing, Nothing))
              lStringBuilder.Append(" "c)
              lStringBuilder.AppendLine(R3Message("JRG", inpFrom.Text, Nothing, Nothing))
            End If
          Else
            lStringBuilder.Append(R3Message("JRH", inpTo.Text, Nothing, Nothing))
            lStringBuilder.Append(" "c)
            lStringBuilder.AppendLine(R3Message("JRI", inpTo.Text, Nothing, Nothing))
          End If
        Case CJob.OperationType.Save
          lStringBuilder.AppendLine(R3Message("JR5", Nothing, Nothing, Nothing))
        Case CJob.OperationType.ExecuteMacro
          If m_IsCell Then
            lStringBuilder.Append(R3Message("JR6", inpMacro.Text, Nothing, Nothing))
          Else
            lStringBuilder.Append(R3Message("JR7", inpMacro.Text, Nothing, Nothing))
          End If
          lStringBuilder.Append(" "c)
          lStringBuilder.Append(R3Message("JR8", cboChar.Text, Nothing, Nothing))
          lStringBuilder.Append(" "c)
          lStringBuilder.Append(R3Message("JR9", cboChar.Text, Nothing, Nothing))
          lStringBuilder.Append(" "c)
          lStringBuilder.Append(R3Message("JRA", cboChar.Text, Nothing, Nothing))
      End Select

      lblResume.Text = lStringBuilder.ToString

      lblResume.Visible = True

      ' Binding is suspended while the summary collection is rebuilt, and resumed in Finally even
      ' if copying fails.
      BindingSourceSummary.SuspendBinding()
      Try
        m_SummaryDataCollection.Clear()

        ' Only selected rows whose Index is empty are copied, so selected group rows never reach
        ' the job. Rows come in the order SelectedRows returns them, which need not be the order
        ' on screen.
        For Each lDataGridViewRow As DataGridViewRow In gridValues.SelectedRows
          Dim lValueData As CValueData = m_ValueDataCollection(lDataGridViewRow.Index)
          If Not lValueData.Index.HasValue Then
            m_SummaryDataCollection.Add(m_ValueDataCollection(lDataGridViewRow.Index))
          End If

        Next

      Finally
        BindingSourceSummary.ResumeBinding()
      End Try
    End If
  End Sub

  ''' <summary>
  ''' There is no range check: Back is disabled on page 0, and Next on the summary page saves
  ''' instead of stepping, so the index stays between 0 and 3.
  ''' </summary>
  Private Sub GotoSubscreen(ByVal aTabIndex As Integer)
    m_Subscreen = aTabIndex

    CWizardPages1.SelectedIndex = m_Subscreen

    cmdNext.Enabled = True
    cmdBack.Enabled = (m_Subscreen <> SUB_CHARID)
    If m_Subscreen = SUB_SUMMARY Then
      ' On the last page the Next button becomes the save button; cmdNext_Click checks the same
      ' index to decide.
      cmdNext.Text = R3Text("SAV", Nothing)
    Else
      cmdNext.Text = R3Text("NXT", Nothing)
    End If

    FillSubscreen()

  End Sub

  ''' <summary>
  ''' aDependencies is the job's saved dependency list during LoadValues, and Nothing otherwise; it
  ''' is handed on to FillDependencies to preset the combos.
  ''' </summary>
  Private Sub GetCharValues(Optional ByVal aDependencies As IEnumerable(Of CCharIdValueId) = Nothing)
    Dim lDependencyList As New List(Of CCharIdValueId)
    If Not m_Options.SelectedCharacteristic Is Nothing Then
      m_CharId = m_Options.SelectedCharacteristic.CharId
      ' Static locals in an instance method keep their values per form instance between calls, and
      ' form the cache key used by the check below.
      Static s_CharId As String
      Static s_UsageType As UsageType
      Static s_Dependencies As String
      ' The key joins the four slot values with commas, and Nothing joins as an empty part. For
      ' example, one chosen dependency value A gives "A,,,".
      Dim lDependencies As String = String.Join(",", Enumerable.Range(0, m_CboDependencies.Count).Select(Function(i) m_Options.GetSelectedDependency(i)))
      ' Values are reloaded only when the characteristic, a dependency value or the usage type
      ' changed, or when the list is empty. s_UsageType is updated only after a successful fetch.
      ' A failed or skipped fetch therefore forces a reload next time.
      If String.Compare(s_CharId, m_CharId, StringComparison.InvariantCulture) = 0 AndAlso
         String.Compare(s_Dependencies, lDependencies, StringComparison.InvariantCulture) = 0 AndAlso
         ((optSingleValues.Checked AndAlso s_UsageType = UsageType.SingleValue) OrElse
          (optSets.Checked AndAlso s_UsageType = UsageType.Set) OrElse
          (optHierarchy.Checked AndAlso s_UsageType = UsageType.Hierarchy) OrElse
          (optAttributes.Checked AndAlso s_UsageType = UsageType.Attribute)) AndAlso
         m_ValueDataCollection.Count > 0 Then
        'nothing changed
        Exit Sub
      End If

      ' Stored before the fetch, but s_UsageType only changes after a successful call, so a failed
      ' fetch does not count as cached.
      s_CharId = m_CharId
      s_Dependencies = lDependencies

      ' Cleared before the dependency check, so when a dependency is still unset the grid stays
      ' empty.
      m_ValueDataCollection.Clear()

      Dim lUsage As UsageType
      If optSingleValues.Checked Then
        lUsage = UsageType.SingleValue
      ElseIf optSets.Checked Then
        lUsage = UsageType.Set
      ElseIf optHierarchy.Checked Then
        lUsage = UsageType.Hierarchy
      Else
        lUsage = UsageType.Attribute
      End If

      ' Must run before CreateDependencyList: it decides which slots exist and may preset their
      ' values from the job, a cell or a literal.
      FillDependencies(m_CharId, lUsage, aDependencies)

      If CreateDependencyList(lDependencyList) Then
        ' The previous cursor is restored in Finally even when the SAP call throws.
        Dim lCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Try
          If optSingleValues.Checked Then
            m_OList = Globals.ThisWorkbook.SAPConnection.CharValueList(m_AspectId, m_CharId, lDependencyList, TextType.LongText)
            s_UsageType = UsageType.SingleValue
          ElseIf optSets.Checked Then
            m_OList = Globals.ThisWorkbook.SAPConnection.CharSetList(m_AspectId, m_CharId, lDependencyList)
            s_UsageType = UsageType.Set
          ElseIf optHierarchy.Checked Then
            m_OList = Globals.ThisWorkbook.SAPConnection.CharHierarchyList(m_AspectId, m_CharId, lDependencyList)
            s_UsageType = UsageType.Hierarchy
          Else
            m_OList = Globals.ThisWorkbook.SAPConnection.CharAttributeList(m_AspectId, m_CharId, lDependencyList)
            s_UsageType = UsageType.Attribute
          End If
        Finally
          Cursor = lCursor
        End Try

        BindingSourceValues.SuspendBinding()
        Try
          Dim lCount As Integer = m_OList.Count
          ' With no values, Next is disabled; GotoSubscreen enables it again the next time a page
          ' is selected.
          If lCount = 0 Then
            MessageBox.Show(R3Text("NOE", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Information)
            cmdNext.Enabled = False
            Exit Try
          End If
          Dim lMaxC As Integer = m_OptionsSection.MaxListLength.Value

          ' All values become rows when MaxListLength is 0 or the list has at most four times that
          ' many entries. Otherwise only one group row is added per MaxListLength entries. For
          ' example, with a maximum of 10, 35 values give 35 rows, while 55 values give six group
          ' rows, for positions 0, 10, 20, 30, 40 and 50.
          If lMaxC = 0 OrElse (4 * lMaxC) >= lCount Then
            ' Entries with an empty ValueId are skipped.
            For Each lValue As CValue In m_OList.Where(Function(p) Not String.IsNullOrEmpty(p.ValueId))
              Dim lValueId As String = lValue.ValueId
              ' An id that starts with "@" and contains a second "@" is shown with only the part
              ' after that second one. For example, "@K@123" becomes "123".
              If lValue.ValueId.StartsWith("@", StringComparison.InvariantCulture) Then
                Dim lPos As Integer = lValue.ValueId.IndexOf("@"c, 1)
                If lPos <> -1 Then
                  Tag = lValue.ValueId.Substring(0, lPos - 1)
                  lValueId = lValue.ValueId.Substring(lPos + 1)
                End If
              End If
              m_ValueDataCollection.Add(New CValueData() With {.ValueId = lValueId, .ValueDesc = lValue.Description})
            Next
          Else
            ' Each group row shows the first entry of its group with the id unchanged. An empty
            ' first entry drops the whole group from view.
            For lIndex As Integer = 0 To lCount - 1 Step lMaxC
              Dim lOp As CValue = m_OList.ElementAt(lIndex)
              If Not String.IsNullOrEmpty(lOp.ValueId) AndAlso
                  Not String.IsNullOrEmpty(lOp.ValueId) Then
                Dim lAtSignPos As Integer
                Dim lValueId As String
                If lOp.ValueId.StartsWith("@", StringComparison.InvariantCulture) Then
                  lAtSignPos = lOp.ValueId.IndexOf("@"c, 1)
                  If lAtSignPos <> -1 Then
                    lValueId = lOp.ValueId.Substring(lAtSignPos + 1)
                  End If
                End If
                ' Index records the group's starting position in m_OList, which
                ' gridValues_CellClick uses to insert the group's members.
                m_ValueDataCollection.Add(New CValueData() With {.ValueId = lOp.ValueId, .ValueDesc = lOp.Description, .Index = lIndex})
              End If
            Next
          End If
        Finally
          BindingSourceValues.ResumeBinding()
        End Try
      End If

        ' The target cell is worked out from the characteristic's Value. If that is a reference to
        ' a single cell, the Tag keeps the reference for SaveValues and the text shows its A1
        ' address, prefixed with the sheet name when the cell is not on the active sheet (for
        ' example "$B$3" or "Data!$B$3"). Any other Value leaves both empty.
        inpTarget.Text = String.Empty
        inpTarget.Tag = String.Empty

        Dim lRefersTo As String = m_Options.SelectedCharacteristic.Value
        If Globals.ThisWorkbook.IsRangeReferenced(lRefersTo) Then
            If Globals.ThisWorkbook.GetAppRange(lRefersTo).Cells.Count = 1 Then
                inpTarget.Tag = lRefersTo
                If Globals.ThisWorkbook.GetAppRange(lRefersTo).Worksheet Is Globals.ThisWorkbook.ActiveWorksheet Then
                    inpTarget.Text = Globals.ThisWorkbook.GetAppRange(lRefersTo).Address(, , Excel.XlReferenceStyle.xlA1, False)
                Else
                    inpTarget.Text = Globals.ThisWorkbook.GetAppRange(lRefersTo).Worksheet.Name + "!" + Globals.ThisWorkbook.GetAppRange(lRefersTo).Address(, , Excel.XlReferenceStyle.xlA1, False)
                End If
            End If
        End If
    End If
  End Sub

  ''' <summary>
  ''' Hides every action control, then shows those the chosen operation needs. With ExecuteMacro and
  ''' no target cell, the combo is disabled, which locks the operation. The lock holds only until
  ''' the next call, because the combo is enabled again first.
  ''' </summary>
  Private Sub cboOperation_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOperation.SelectedIndexChanged
    cboOperation.Enabled = True

    inpTarget.Visible = False
    lblTarget.Visible = False
    inpMacro.Visible = False
    lblMacro.Visible = False
    lblSheets.Visible = False
    cboSheets.Visible = False
    lblPages.Visible = False
    lblFrom.Visible = False
    inpFrom.Visible = False
    lblTo.Visible = False
    inpTo.Visible = False
    Select Case m_Options.Operation
      Case CJob.OperationType.PrintWorkbook
        inpTarget.Visible = True
        lblTarget.Visible = True
        m_IsCell = True
      Case CJob.OperationType.PrintWorksheet
        inpTarget.Visible = True
        lblTarget.Visible = True
        lblSheets.Visible = True
        cboSheets.Visible = True
        m_IsCell = True
      Case CJob.OperationType.PrintPages
        inpTarget.Visible = True
        lblTarget.Visible = True
        lblPages.Visible = True
        lblFrom.Visible = True
        inpFrom.Visible = True
        lblTo.Visible = True
        inpTo.Visible = True
        m_IsCell = True
      Case CJob.OperationType.Save
        inpTarget.Visible = True
        lblTarget.Visible = True
        m_IsCell = True
      Case CJob.OperationType.ExecuteMacro
        If String.IsNullOrEmpty(inpTarget.Text) Then
          m_IsCell = False
          cboOperation.Enabled = False
        Else
          inpTarget.Visible = True
          lblTarget.Visible = True
          m_IsCell = True
        End If
        inpMacro.Visible = True
        lblMacro.Visible = True
    End Select

  End Sub

    Private Sub cmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
    Try
      ' Clears the error marks of the page being left, so they do not linger when the user comes
      ' back.
      ClearError()
      GotoSubscreen(m_Subscreen - 1)
    Catch ex As Exception
      m_Log.Error("cmdBack_Click", ex)
      MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
    Try
      ' Validates only the current page; invalid input keeps the user on it.
      If HasError() Then
        Exit Sub
      End If

      If m_Subscreen = SUB_SUMMARY Then
        SaveValues()
      Else
        GotoSubscreen(m_Subscreen + 1)
      End If
    Catch ex As Exception
      m_Log.Error("cmdNext_Click", ex)
      MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
    ' Closes without touching m_Job, so Job returns whatever Initialize was given.
    Close()
  End Sub

  ''' <summary>
  ''' A new job is created directly, while an existing one is overwritten only after a Yes to the
  ''' JOW question. Any other answer leaves the form open and the job unchanged.
  ''' </summary>
  Private Sub SaveValues()
    If m_Job Is Nothing Then
      m_Job = New CJob()
    ElseIf Not MessageBox.Show(R3Text("JOW", Nothing), R3Text("SAX", Nothing), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
      Exit Sub
    End If

    m_Job.Name = inpName.Text
    m_Job.AspectId = m_AspectId
    m_Job.CharId = m_CharId

    ' Dependencies are stored as an unbroken chain from slot 0: a slot is saved only if it and
    ' every earlier slot have a non-empty label Tag. FillDependencies clears the Tags of unused
    ' slots, so the chain ends at the first unused one.
    m_Job.Dependencies.Clear()
    If Not String.IsNullOrEmpty(CStr(_lblDependency_0.Tag)) Then
      m_Job.Dependencies.Add(New CCharIdValueId() With {.CharId = CStr(_lblDependency_0.Tag), .ValueId = m_Options.SelectedDependency0})

      If Not String.IsNullOrEmpty(CStr(_lblDependency_1.Tag)) Then
        m_Job.Dependencies.Add(New CCharIdValueId() With {.CharId = CStr(_lblDependency_1.Tag), .ValueId = m_Options.SelectedDependency1})

        If Not String.IsNullOrEmpty(CStr(_lblDependency_2.Tag)) Then
          m_Job.Dependencies.Add(New CCharIdValueId() With {.CharId = CStr(_lblDependency_2.Tag), .ValueId = m_Options.SelectedDependency2})

          If Not String.IsNullOrEmpty(CStr(_lblDependency_3.Tag)) Then
            m_Job.Dependencies.Add(New CCharIdValueId() With {.CharId = CStr(_lblDependency_3.Tag), .ValueId = m_Options.SelectedDependency3})
          End If
        End If
      End If
    End If

    If optSingleValues.Checked Then
      m_Job.UsageType = UsageType.SingleValue
    ElseIf optSets.Checked Then
      m_Job.UsageType = UsageType.Set
    ElseIf optHierarchy.Checked Then
      m_Job.UsageType = UsageType.Hierarchy
    ElseIf optAttributes.Checked Then
      m_Job.UsageType = UsageType.Attribute
    End If

    m_Job.ValueIds.Clear()
    ' The saved ids are those shown in the summary grid, with any "@...@" prefix already removed.
    For Each lValueData As CValueData In m_SummaryDataCollection
      m_Job.ValueIds.Add(lValueData.ValueId)
    Next
    ' The worksheet is stored by the selected sheet's code name, and LoadValues maps it back to
    ' the display name.
    If Not String.IsNullOrEmpty(cboSheets.Text) AndAlso m_Options.SelectedWorksheet IsNot Nothing Then
      cboSheets.Text = m_Options.SelectedWorksheet.GetCodeName
    End If
    m_Job.Operation = m_Options.Operation
    m_Job.IsCell = m_IsCell
    m_Job.Macro = inpMacro.Text
    ' The target is saved from the Tag, which holds the range reference, not the address shown in
    ' the text box.
    m_Job.Target = CStr(inpTarget.Tag)
    m_Job.WorksheetName = cboSheets.Text
    m_Job.From = inpFrom.Text
    m_Job.To = inpTo.Text

    Close()
  End Sub

  ''' <summary>
  ''' Replays a saved job into the form. It is called from Initialize after the characteristic and
  ''' worksheet lookups are filled, because it looks the job up in them.
  ''' </summary>
  Private Sub LoadValues()
    inpName.Text = m_Job.Name
    m_AspectId = m_Job.AspectId
    m_CharId = m_Job.CharId

    ' Single throws if the job's char id appears in the header zero or several times; Initialize
    ' then closes the form and rethrows.
    m_Options.SelectedCharacteristic = m_CharacteristicLookups.Single(Function(p As CLookupData(Of CCharacteristic, String)) String.Compare(p.Key.CharId, m_CharId, StringComparison.InvariantCulture) = 0).Key

    ' The usage radio button is set before GetCharValues, so the values are fetched for the saved
    ' usage.
    Select Case m_Job.UsageType
      Case UsageType.SingleValue
        optSingleValues.Checked = True
      Case UsageType.Set
        optSets.Checked = True
      Case UsageType.Hierarchy
        optHierarchy.Checked = True
      Case UsageType.Attribute
        optAttributes.Checked = True
    End Select

    ' Fetches values and presets the dependency combos from the job while still on the first page.
    ' When page 1 is opened later, the cache check finds nothing changed and keeps these rows.
    GetCharValues(m_Job.Dependencies)

    For Each lValue As String In m_Job.ValueIds
    Next

    m_Options.Operation = m_Job.Operation
    m_IsCell = m_Job.IsCell
    inpMacro.Text = m_Job.Macro
    If Not String.IsNullOrEmpty(m_Job.Target) Then
      ' Shows the saved target as an A1 address, overriding the text that GetCharValues derived
      ' from the characteristic.
      inpTarget.Text = Globals.ThisWorkbook.GetAppRange(m_Job.Target).Address(, , Excel.XlReferenceStyle.xlA1)
    End If
    ' The sheet is matched by code name. With no match, the sheet text is left as it was.
    For Each lWs As Excel.Worksheet In Globals.ThisWorkbook.Worksheets
      If String.Compare(lWs.GetCodeName, m_Job.WorksheetName, StringComparison.InvariantCulture) = 0 Then
        cboSheets.Text = lWs.Name
        Exit For
      End If
    Next
    inpFrom.Text = m_Job.From
    inpTo.Text = m_Job.To
  End Sub

  ''' <summary>
  ''' Runs when a dependency combo loses focus, through cboDependency_Leave. Disabled or hidden
  ''' combos are ignored; these show fixed values set by FillDependencies or belong to unused slots.
  ''' </summary>
  Private Sub cboDependency_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    Try
      Dim lCbo As ComboBox = TryCast(eventSender, ComboBox)
      If Not lCbo.Enabled OrElse Not lCbo.Visible Then
        Exit Sub
      End If

      ' Leave comes before validation writes the pick through the binding, so it is taken here.
      m_Options.SetSelectedDependency(m_CboDependencies.IndexOf(lCbo), CStr(lCbo.SelectedValue))
      ' Reloads the values for the new dependency key; GetCharValues skips the fetch when the key
      ' is unchanged.
      GetCharValues()
    Catch ex As Exception
      m_Log.Error("cboDependency_SelectedIndexChanged", ex)
      MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Sub cboDependency_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cboDependency_3.Leave, _cboDependency_2.Leave, _cboDependency_1.Leave, _cboDependency_0.Leave
    cboDependency_SelectedIndexChanged(eventSender, eventArgs)
  End Sub

  ''' <summary>
  ''' Expands a group row. Up to MaxListLength entries of m_OList, from the group's start onward,
  ''' are inserted at the row's position, and the group row, pushed down by the inserts, is then
  ''' removed. For example, with a maximum of 10 and a group at position 20 in row 2, entries 20 to
  ''' 29 fill rows 2 to 11, and the group row now at row 12 is removed.
  ''' </summary>
  Private Sub gridValues_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridValues.CellClick
    Try

      Dim lComplexCharData As CValueData = TryCast(BindingSourceValues.Current, CValueData)

      If lComplexCharData Is Nothing Then
        Exit Sub
      End If

      If Not lComplexCharData.Index.HasValue Then
        Exit Sub
      End If

      Dim lMaxC As Integer = m_OptionsSection.MaxListLength.Value

      Dim lExpIndex As Integer = lComplexCharData.Index.Value
      Dim lPosition As Integer = BindingSourceValues.Position
      BindingSourceValues.SuspendBinding()
      Try
        For lIndex As Integer = 0 To lMaxC - 1
          ' The last group may be shorter; the loop stops at the end of the list.
          If lIndex + lExpIndex >= m_OList.Count Then
            Exit For
          End If
          Dim lItem As CValue = m_OList.ElementAt(lIndex + lExpIndex)
          ' Empty ids are skipped, and "@...@" prefixes are stripped as for lists that are not
          ' grouped.
          If Not String.IsNullOrEmpty(lItem.ValueId) Then
            Dim lValueId As String = lItem.ValueId
            If lValueId.StartsWith("@", StringComparison.InvariantCulture) Then
              Dim lPos As Integer = lValueId.IndexOf("@", 1, StringComparison.InvariantCulture)
              If lPos <> -1 Then
                Dim lCharId As String = lValueId.Substring(0, lPos)
                lValueId = lValueId.Substring(lPos + 1)
              End If
            End If

            m_ValueDataCollection.Insert(lPosition, New CValueData() With {.ValueId = lValueId, .ValueDesc = lItem.Description})
            lPosition += 1
          End If
        Next
        m_ValueDataCollection.RemoveAt(lPosition)
      Finally
        BindingSourceValues.ResumeBinding()
      End Try
    Catch ex As Exception
      m_Log.Error("gridValues_CellClick", ex)
      MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' Asks SAP which characteristics the given one depends on for this usage, shows one label and
  ''' combo per dependency, fills each combo and presets its value. Values come from the job's saved
  ''' dependencies when given; otherwise from the header characteristic's Value, which may reference
  ''' cells, hold a literal or be empty. Returns the number of dependencies found.
  ''' </summary>
  Private Function FillDependencies(ByVal aInputCharId As String, ByVal aUsage As UsageType, Optional ByVal aDependencies As IEnumerable(Of CCharIdValueId) = Nothing) As Integer
    Dim lDependencyList As New List(Of CCharIdValueId)

    Dim lCursor As Cursor = Cursor
    Cursor = Cursors.WaitCursor
    Try
      Dim lDefinitions As IEnumerable(Of String) = Globals.ThisWorkbook.SAPConnection.AspectDefinitionList(m_AspectId)
      m_Dependencies = Nothing

      m_Dependencies = Globals.ThisWorkbook.SAPConnection.DependantChar(m_AspectId, aInputCharId, aUsage)
    Finally
      Cursor = lCursor
    End Try

    ' m_Dependencies is set just above; if DependantChar throws, the exception leaves this method
    ' after the cursor is restored.
    Dim lDependencyCount As Integer = m_Dependencies.Count
    If lDependencyCount > 0 Then
      For lIndex As Integer = 0 To lDependencyCount - 1
        m_LblDependencies(lIndex).Visible = True
        m_CboDependencies(lIndex).Visible = True
      Next

      ' Unused slots are hidden and their Tags cleared, which ends the chains read by
      ' CreateDependencyList and SaveValues.
      For lIndex As Integer = lDependencyCount To m_LblDependencies.Count - 1
        m_LblDependencies(lIndex).Visible = False
        m_LblDependencies(lIndex).Tag = String.Empty
        m_CboDependencies(lIndex).Text = String.Empty
        m_CboDependencies(lIndex).Visible = False
      Next

      For lIndex As Integer = 0 To lDependencyCount - 1
        Dim lDependency As String = m_Dependencies.ElementAt(lIndex)

        m_dependencyCharacteristics(lIndex).Clear()

        ' Saved dependencies are matched to slots by position. The label Tag comes from the saved
        ' CharId, or from the current dependency when the saved value is empty. The list is
        ' fetched with description texts, without filtering out "@" ids, and the saved value is
        ' preselected through m_Options.
        If Not aDependencies Is Nothing AndAlso aDependencies.Count > 0 Then
          Dim lSelectedValue As CCharIdValueId = aDependencies.ElementAt(lIndex)
          If String.IsNullOrEmpty(lSelectedValue.ValueId) Then
            m_LblDependencies(lIndex).Tag = lDependency
          Else
            m_LblDependencies(lIndex).Tag = lSelectedValue.CharId
          End If
          m_LblDependencies(lIndex).Text = Globals.ThisWorkbook.LocalCache.GetText(String.Empty, CStr(m_LblDependencies(lIndex).Tag), TextType.Description, String.Empty)

          Dim lValueList As IEnumerable(Of CValue)
          lCursor = Cursor
          Cursor = Cursors.WaitCursor
          Try
            ' lDependencyList is never filled in this method, so dependency value lists are always
            ' fetched without restrictions.
            lValueList = Globals.ThisWorkbook.SAPConnection.CharValueList(m_AspectId, CStr(m_LblDependencies(lIndex).Tag), lDependencyList, TextType.Description)
          Finally
            Cursor = lCursor
          End Try
          For Each lValue As CValue In lValueList
            m_dependencyCharacteristics(lIndex).Add(New CLookupData(Of String, String)() With {.Key = lValue.ValueId, .Value = lValue.ValueId})
          Next
          m_Options.SetSelectedDependency(lIndex, lSelectedValue.ValueId)
        Else
          m_LblDependencies(lIndex).Tag = lDependency
          m_LblDependencies(lIndex).Text = Globals.ThisWorkbook.LocalCache.GetText(String.Empty, lDependency, TextType.Description, String.Empty)

          ' Single throws unless the header holds exactly one characteristic with this id.
          Dim lCharacteristicId As String = m_MatrixHeader.Characteristics.Single(Function(p As CCharacteristic) String.Compare(p.CharId, lDependency, StringComparison.InvariantCulture) = 0).Value
          If Not String.IsNullOrEmpty(lCharacteristicId) Then
            If Globals.ThisWorkbook.IsRangeReferenced(lCharacteristicId) Then
              ' A multi-cell range lets the user choose from the full value list, leaving out ids
              ' that start with "@". A single cell supplies the only allowed value, and the combo
              ' is locked.
              If Globals.ThisWorkbook.GetAppRange(lCharacteristicId).Cells.Count > 1 Then
                m_CboDependencies(lIndex).Enabled = True

                Dim lValueList As IEnumerable(Of CValue)

                lCursor = Cursor
                Cursor = Cursors.WaitCursor
                Try
                  lValueList = Globals.ThisWorkbook.SAPConnection.CharValueList(m_AspectId, lDependency, lDependencyList, TextType.LongText)
                Finally
                  Cursor = lCursor
                End Try
                For Each lValue As CValue In lValueList
                  If Not lValue.ValueId.StartsWith("@", StringComparison.InvariantCulture) Then
                    m_dependencyCharacteristics(lIndex).Add(New CLookupData(Of String, String)() With {.Key = lValue.ValueId, .Value = lValue.ValueId})
                  End If
                Next
                ' The refilled list shows the value chosen before.
                m_CboDependencies(lIndex).SelectedValue = If(m_Options.GetSelectedDependency(lIndex), String.Empty)
              Else
                Dim lValueId As String = Globals.ThisWorkbook.GetAppRangeValue(lCharacteristicId)
                m_dependencyCharacteristics(lIndex).Add(New CLookupData(Of String, String)() With {.Key = lValueId, .Value = lValueId})
                m_CboDependencies(lIndex).Enabled = False
                m_Options.SetSelectedDependency(lIndex, lValueId)
              End If
            Else
              m_CboDependencies(lIndex).Enabled = False
              ' A literal with a leading apostrophe is stored without it, so "'007" becomes "007".
              ' A lone "'" is kept as it is.
              If lCharacteristicId.StartsWith("'", StringComparison.InvariantCulture) AndAlso lCharacteristicId.Length > 1 Then
                m_dependencyCharacteristics(lIndex).Add(New CLookupData(Of String, String)() With {.Key = lCharacteristicId.Substring(1), .Value = lCharacteristicId.Substring(1)})
                m_Options.SetSelectedDependency(lIndex, lCharacteristicId.Substring(1))
              Else
                m_dependencyCharacteristics(lIndex).Add(New CLookupData(Of String, String)() With {.Key = lCharacteristicId, .Value = lCharacteristicId})
                m_Options.SetSelectedDependency(lIndex, lCharacteristicId)
              End If
            End If
          Else
            ' An empty Value leaves the choice open; the combo is focused so the user picks a
            ' value next.
            m_CboDependencies(lIndex).Enabled = True
            Dim lValueList As IEnumerable(Of CValue)

            lCursor = Cursor
            Cursor = Cursors.WaitCursor
            Try
              lValueList = Globals.ThisWorkbook.SAPConnection.CharValueList(m_AspectId, lDependency, lDependencyList, TextType.LongText)
            Finally
              Cursor = lCursor
            End Try
            For Each lValue As CValue In lValueList
              If Not lValue.ValueId.StartsWith("@", StringComparison.InvariantCulture) Then
                m_dependencyCharacteristics(lIndex).Add(New CLookupData(Of String, String)() With {.Key = lValue.ValueId, .Value = lValue.ValueId})
              End If
            Next
            m_CboDependencies(lIndex).SelectedValue = If(m_Options.GetSelectedDependency(lIndex), String.Empty)
            m_CboDependencies(lIndex).Focus()
          End If
        End If

      Next
    Else
      ' No dependencies: all four slots are hidden and their Tags cleared.
      For lIndex As Integer = 0 To m_LblDependencies.Count - 1
        m_LblDependencies(lIndex).Visible = False
        m_LblDependencies(lIndex).Tag = String.Empty
        m_CboDependencies(lIndex).Visible = False
      Next
    End If

    Return lDependencyCount
  End Function

  ''' <summary>
  ''' Group rows are shaded light blue to set them apart from real values. The row index is used
  ''' directly on the collection, which relies on grid rows and collection entries matching one to
  ''' one.
  ''' </summary>
  Private Sub gridValues_CellFormatting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles gridValues.CellFormatting
    If m_ValueDataCollection(e.RowIndex).Index.HasValue Then
      e.CellStyle.BackColor = Color.LightBlue
      e.CellStyle.Padding = New Padding(0)
    End If
  End Sub

  ''' <summary>
  ''' Checks only the current page, setting or clearing ErrorProvider marks as it goes. On the first
  ''' page a characteristic is required. On the action page, ExecuteMacro needs a macro name and
  ''' PrintPages needs both bounds; both bounds are marked before returning, so the user sees every
  ''' empty field. The values and summary pages never report an error.
  ''' </summary>
  Private Function HasError() As Boolean
    Dim lHasError As Boolean

    Select Case m_Subscreen
      Case SUB_CHARID
        If m_Options.SelectedCharacteristic Is Nothing Then
          ErrorProvider1.SetError(cboChar, "Select one characteristics D.")
          Return True
        Else
          ErrorProvider1.SetError(cboChar, Nothing)
        End If
      Case SUB_ACTION
        Select Case m_Options.Operation
          Case CJob.OperationType.ExecuteMacro
            If String.IsNullOrEmpty(inpMacro.Text) Then
              ErrorProvider1.SetError(inpMacro, "Set name of macro D.")
              Return True
            Else
              ErrorProvider1.SetError(inpMacro, Nothing)
            End If
          Case CJob.OperationType.PrintPages
            If String.IsNullOrEmpty(inpFrom.Text) Then
              ErrorProvider1.SetError(inpFrom, "Fill D.")
              lHasError = True
            Else
              ErrorProvider1.SetError(inpFrom, Nothing)
            End If
            If String.IsNullOrEmpty(inpTo.Text) Then
              ErrorProvider1.SetError(inpTo, "Fill D.")
              lHasError = True
            Else
              ErrorProvider1.SetError(inpTo, Nothing)
            End If
          Case Else
        End Select
      Case SUB_SUMMARY
      Case Else
    End Select

    Return lHasError
  End Function

  ''' <summary>
  ''' Removes the marks of the page being left. Only pages that HasError checks have marks to clear.
  ''' </summary>
  Private Sub ClearError()
    Select Case m_Subscreen
      Case SUB_CHARID
        ErrorProvider1.SetError(cboChar, Nothing)
      Case SUB_CHARVAL
      Case SUB_ACTION
        ErrorProvider1.SetError(inpMacro, Nothing)
        ErrorProvider1.SetError(inpFrom, Nothing)
        ErrorProvider1.SetError(inpTo, Nothing)
      Case SUB_SUMMARY
      Case Else
    End Select
  End Sub
End Class
