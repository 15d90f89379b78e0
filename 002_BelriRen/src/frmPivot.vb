' Drives a dialog that lets the user pick characteristics of an aspect and set, for each, a
' position (row, column, header or fixed), a usage type and a value selection. It then builds or
' refreshes an Excel pivot table from figures fetched over the workbook's backend connection.
' SetExcelInfo must run first: it resolves the aspect and fills m_DataCollection (the grid rows)
' and m_DataCollectionIns (the pool behind the insert drop-down), optionally from a stored
' definition. Grid clicks fill each CPivotChar's Values through GetCharValues and a value
' selector. On OK, DataSelection copies the characteristics that have values into m_PivotData,
' writes them into a temporary ADO table and hands that table to an Excel pivot cache.
' ReSyncStcPivot reads positions back from an existing pivot table.
Option Explicit On

Imports System.ComponentModel
Imports System.Globalization
Imports SAPConsBase.Logging
Imports SAPConsBase
Imports Excel = Microsoft.Office.Interop.Excel

Friend Class frmPivot

#Region "Private variables"
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmPivot))

    ''' <summary>
    ''' True only when SetExcelInfo received a stored definition; cmdOK_Click then refreshes with
    ''' DataSelection(False) instead of writing the header cells and creating a new table.
    ''' </summary>
    Private m_IsEdit As Boolean

    ''' <summary>
    ''' Set when a value selection takes a characteristic's Values from empty to filled or back.
    ''' DataSelection then clears and reloads an existing pivot table and re-adds its fields instead
    ''' of only refreshing its cache. SetExcelInfo and ReSyncStcPivot reset it.
    ''' </summary>
    Private m_IsStructChanged As Boolean = False
    ''' <summary>
    ''' Aspect used by every backend call. It comes from the stored definition, the workbook or
    ''' frmAspect, and is non-empty once SetExcelInfo has finished without throwing.
    ''' </summary>
    Private m_AspectId As String

    ''' <summary>
    ''' Anchor cell. cmdOK_Click writes the pivot name and the aspect into it and the row below, and
    ''' a new pivot table is placed a number of rows under it.
    ''' </summary>
    Private m_ActiveCell As Excel.Range

    ''' <summary>
    ''' Value Utils.FocusChild returned for this form's handle; it is passed back to
    ''' Utils.FocusParent when the form closes.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    ''' <summary>
    ''' Data from which the pivot table is generated.
    ''' </summary>
    Private ReadOnly m_PivotData As New List(Of CPivotChar)

    ''' <summary>
    ''' Characteristics shown in the grid, through a CBindingListView. Required ones and ones that
    ''' already have values start here.
    ''' </summary>
    Private ReadOnly m_DataCollection As New BindingList(Of CPivotChar)
    ''' <summary>
    ''' Characteristics not shown in the grid, offered by the insert drop-down. Each CPivotChar sits
    ''' in one of the two lists and is moved between them by ddbtInsert_DropDownItemClicked,
    ''' btRemove_Click and ReSyncStcPivot.
    ''' </summary>
    Private ReadOnly m_DataCollectionIns As New BindingList(Of CPivotChar)

    ''' <summary>
    ''' Single options object bound to the settings controls. Its PivotName also keys the Excel
    ''' pivot table and the stored definition.
    ''' </summary>
    Private ReadOnly m_OptionsData As New OptionsData

    ''' <summary>
    ''' Values of dependent characteristics. Each GetCharValues call rebuilds it, and
    ''' gridChar_CellClick reuses it right after when expanding sets and hierarchies.
    ''' </summary>
    Private ReadOnly m_DepBindings As New List(Of CCharIdValueId)

    ''' <summary>
    ''' Key/display pairs for the combo boxes. The position and usage-type lists are filled in
    ''' SetExcelInfo; the sign and chart lists are filled in the constructor.
    ''' </summary>
    Private ReadOnly m_PositionDataCollection As New BindingList(Of CLookupData(Of PositionType, String))
    Private ReadOnly m_CategoryDataCollection As New BindingList(Of CLookupData(Of UsageType, String))
    Private ReadOnly m_SignHandlingDataCollection As New BindingList(Of CLookupData(Of SignHandlingType, String))
    Private ReadOnly m_ChartTypeDataCollection As New BindingList(Of CLookupData(Of Integer, String))

    ''' <summary>
    ''' Prefix of the generated default pivot name; the end of the constructor appends a number to
    ''' it.
    ''' </summary>
    Friend Const DEFAULT_PREFIX As String = "SAPPVT"
#End Region

#Region "Private types"
    ''' <summary>
    ''' One selected value of a characteristic. The id is fixed at construction and must be
    ''' non-empty; the description may be empty but not Nothing.
    ''' </summary>
    Public Class CPivotValue

        ''' <summary>
        ''' When characteristic is HIE or SET, value id represent object id.
        ''' </summary>
        Private ReadOnly m_ValueId As String

        Public ReadOnly Property ValueId As String
            Get
                Return m_ValueId
            End Get
        End Property

        Public Property ValueDesc As String
        Public Sub New(ByVal aValueId As String, Optional ByVal aValueDesc As String = "")
            If String.IsNullOrEmpty(aValueId) Then
                Throw New ArgumentException("Parameter aValueId is empty string or nothing.", "aValueId")
            End If
            If aValueDesc Is Nothing Then
                Throw New ArgumentNullException("aValueDesc", "Parameter aValueDesc nothing.")
            End If
            m_ValueId = aValueId
            Me.ValueDesc = aValueDesc
        End Sub

    End Class

    Public Enum PositionType
        Row
        Column
        Header
        Fixed
    End Enum

    ''' <summary>
    ''' One grid row: a characteristic with its position, its usage type, a display value
    ''' (ValueId/ValueDesc) and the list of concrete Values sent to the backend. Setters raise
    ''' PropertyChanged only on a real change so the bound grid repaints the row. Changes to Values
    ''' or ObjectIDs raise nothing, so callers refresh the icon themselves.
    ''' </summary>
    Public Class CPivotChar
        Implements INotifyPropertyChanged
        Implements IDataErrorInfo

        Private ReadOnly m_CharId As String = String.Empty
        Private m_CharDesc As String = String.Empty
        Private m_ValueId As String = String.Empty
        Private m_ValueDesc As String = String.Empty
        Private m_Position As PositionType = PositionType.Row
        Private m_UsageType As UsageType = UsageType.SimpleValue
        ''' <summary>
        ''' Blank image until UpdateIcon sees a value.
        ''' </summary>
        Private m_Icon As Image = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("space")
        Private m_LastError As String

        ''' <summary>
        ''' Concrete values used as pivot members. For Set and Hierarchy usage these are the
        ''' expanded values of ObjectIDs.
        ''' </summary>
        Public ReadOnly Values As New List(Of CPivotValue)

        ''' <summary>
        ''' Selected set or hierarchy object ids when UsageType is Set or Hierarchy;
        ''' gridChar_CellClick expands them into Values.
        ''' </summary>
        Public ReadOnly ObjectIDs As New List(Of String)
        ''' <summary>
        ''' Number of consecutive recordset rows that keep one value in DataSelectionOld, derived
        ''' from the characteristics that follow this one in m_PivotData.
        ''' </summary>
        Public Repetitions As Integer
        ''' <summary>
        ''' Set for characteristics that are not summable. Such a characteristic starts in the grid,
        ''' cannot be removed, and must have values before OK is accepted.
        ''' </summary>
        Public IsRequired As Boolean
        ''' <summary>
        ''' CharId is fixed and non-empty for the object's life, which keeps Equals and GetHashCode
        ''' stable.
        ''' </summary>
        Public Sub New(ByVal aCharId As String)
            If String.IsNullOrEmpty(aCharId) Then
                Throw New ArgumentException("Parameter aCharId is empty string or nothing.", "aCharId")
            End If
            m_CharId = aCharId
        End Sub

        ''' <summary>
        ''' Identity is CharId alone, compared culture-invariant and case-sensitive. This lets
        ''' BindingList.Remove in the move handlers find a characteristic by id; GetHashCode below
        ''' matches this rule.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False

            Dim objAsChar = TryCast(obj, CPivotChar)
            If objAsChar Is Nothing Then Return False

            Return String.Compare(Me.CharId, objAsChar.CharId, StringComparison.InvariantCulture) = 0
        End Function

        Public Overrides Function GetHashCode() As Integer
            If Me.CharId Is Nothing Then Return 0
            Return Me.CharId.GetHashCode()
        End Function

        Public ReadOnly Property CharId As String
            Get
                Return m_CharId
            End Get
        End Property

        ''' <summary>
        ''' True when a display value is set or at least one concrete value exists. It decides the
        ''' icon, the icon tooltip, and whether SetExcelInfo puts the characteristic in the grid.
        ''' </summary>
        Public ReadOnly Property HasValue As Boolean
            Get
                Return Not String.IsNullOrEmpty(m_ValueId) OrElse (Values IsNot Nothing AndAlso Values.Count > 0)
            End Get
        End Property

        Public Property CharDesc As String
            Get
                Return m_CharDesc
            End Get
            Set(aValue As String)
                ' The compare is case-sensitive, so a change in letter case alone still counts and
                ' raises the notification.
                If String.Compare(aValue, m_CharDesc, False, CultureInfo.InvariantCulture) <> 0 Then
                    m_CharDesc = aValue
                    NotifyPropertyChanged("CharDesc")
                End If
            End Set
        End Property

        Public Property Icon As Image
            Get
                Return m_Icon
            End Get
            Set(aValue As Image)
                m_Icon = aValue
                NotifyPropertyChanged("Icon")
            End Set
        End Property

        ''' <summary>
        ''' When characteristic is HIE or SET, value id represent object id.
        ''' </summary>
        Public Property ValueId As String
            Get
                Return m_ValueId
            End Get
            Set(aValue As String)
                If String.Compare(aValue, m_ValueId, False, CultureInfo.InvariantCulture) <> 0 Then
                    m_ValueId = aValue
                    NotifyPropertyChanged("ValueId")
                End If
            End Set
        End Property

        Property ValueDesc As String
            Get
                Return m_ValueDesc
            End Get
            Set(aValue As String)
                If String.Compare(aValue, m_ValueDesc, False, CultureInfo.InvariantCulture) <> 0 Then
                    m_ValueDesc = aValue
                    NotifyPropertyChanged("ValueDesc")
                End If
            End Set
        End Property

        Public Property Position As PositionType
            Get
                Return m_Position
            End Get
            Set(aValue As PositionType)
                ' Only a real change refreshes the icon. Because Row is the default, assigning Row
                ' to a new characteristic does nothing, so SetExcelInfo calls UpdateIcon
                ' explicitly afterwards.
                If m_Position <> aValue Then
                    m_Position = aValue
                    UpdateIcon()
                    NotifyPropertyChanged("Position")
                End If
            End Set
        End Property

        Public Property UsageType As UsageType
            Get
                Return m_UsageType
            End Get
            Set(aValue As UsageType)
                If m_UsageType <> aValue Then
                    m_UsageType = aValue
                    NotifyPropertyChanged("UsageType")
                End If
            End Set
        End Property

        Protected Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
        End Sub

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
            Get
                Return m_LastError
            End Get
        End Property

        ''' <summary>
        ''' Per-column validation read by the grid. Only ValueId is checked, and only for Set or
        ''' Hierarchy usage or a Fixed position, where an empty ValueId yields the R3Text("PSV")
        ''' message. For example, Fixed with an empty ValueId gets the message, while Row with an
        ''' empty ValueId gets Nothing, meaning no error.
        ''' </summary>
        Public ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
            Get
                Dim message As String = Nothing

                If String.Compare(columnName, "ValueId", StringComparison.InvariantCulture) = 0 Then
                    If UsageType = UsageType.Set OrElse
                       UsageType = UsageType.Hierarchy OrElse
                       Position = PositionType.Fixed Then
                        If String.IsNullOrEmpty(ValueId) Then
                            message = Declaration.R3Text("PSV")
                        End If
                    End If
                End If

                Return message
            End Get
        End Property

        ''' <summary>
        ''' Picks an image from the ribbon image list by position when HasValue is true, otherwise
        ''' the blank one; a Column characteristic with one value gets "column".
        ''' </summary>
        Friend Sub UpdateIcon()

            If HasValue Then
                Select Case m_Position
                    Case PositionType.Header
                        Icon = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("cell")
                    Case PositionType.Column
                        Icon = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("column")
                    Case PositionType.Row
                        Icon = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("row")
                    Case PositionType.Fixed
                        Icon = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("value")
                End Select
            Else
                Icon = Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("space")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Model behind the settings page. Every setter notifies, even when the value is unchanged.
    ''' </summary>
    Public Class OptionsData
        Implements INotifyPropertyChanged

        Private m_PivotName As String = String.Empty
        Private m_Sign As SignHandlingType = SignHandlingType.Plus
        Private m_IsChart As Boolean
        Private m_ChartType As Integer
        Private m_Is3d As Boolean

        Public Property PivotName As String
            Get
                Return m_PivotName
            End Get
            Set(aValue As String)
                m_PivotName = aValue
                NotifyPropertyChanged("PivotName")
            End Set
        End Property

        Public Property SignHandling As SignHandlingType
            Get
                Return m_Sign
            End Get
            Set(aValue As SignHandlingType)
                m_Sign = aValue
                NotifyPropertyChanged("SignHandling")
            End Set
        End Property

        Public Property IsChart As Boolean
            Get
                Return m_IsChart
            End Get
            Set(aValue As Boolean)
                m_IsChart = aValue
                NotifyPropertyChanged("IsChart")
            End Set
        End Property

        Public Property ChartType As Integer
            Get
                Return m_ChartType
            End Get
            Set(aValue As Integer)
                m_ChartType = aValue
                NotifyPropertyChanged("ChartType")
            End Set
        End Property

        Public Property Is3d As Boolean
            Get
                Return m_Is3d
            End Get
            Set(aValue As Boolean)
                m_Is3d = aValue
                NotifyPropertyChanged("Is3d")
            End Set
        End Property

        Protected Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
        End Sub

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    End Class

#End Region

#Region "Creator"

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Comes after InitializeComponent because it uses the form's Handle; the result is given
        ' back in frmPivot_FormClosing.
        m_OriginalParenthWnd = Utils.FocusChild(Handle)

        Utils.SetFontSettings(Me)

        ' Every visible text is looked up through R3Text by key, and the caption is also copied to
        ' AccessibleName.
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))
        MyBase.Text = R3Text("PVT")
        Me.AccessibleName = MyBase.Text 'scripting
        'texts
        TabPage1_Chars.Text = R3Text("CHR")
        TabPage2_Settings.Text = R3Text("STG")

        cmdOK.Text = R3Text("OKY")
        ToolTip1.SetToolTip(cmdOK, R3Text("900"))
        cmdCancel.Text = R3Text("CNL")
        ToolTip1.SetToolTip(cmdCancel, R3Text("901"))
        ddbtInsert.Text = R3Text("PRN")
        ddbtInsert.ToolTipText = R3Text("PRN")
        btRemove.Text = R3Text("REM")
        btRemove.ToolTipText = R3Text("REM")
        ColumnIcon.HeaderText = R3Text("TDC")
        ColumnIcon.ToolTipText = R3Text("TDC")
        ColumnCharDesc.HeaderText = R3Text("CHR")
        ColumnCharDesc.ToolTipText = R3Text("CHR")
        ColumnDisplayedValueId.HeaderText = R3Text("VID")
        ColumnDisplayedValueId.ToolTipText = R3Text("VID")
        ColumnDisplayedValueDesc.HeaderText = R3Text("VDE")
        ColumnDisplayedValueDesc.ToolTipText = R3Text("VDE")
        ColumnButton.HeaderText = R3Text("407")
        ColumnButton.ToolTipText = R3Text("407")
        ColumnPosition.HeaderText = R3Text("PLM")
        ColumnPosition.ToolTipText = R3Text("PLM")
        ColumnUsageType.HeaderText = R3Text("TYP")
        ColumnUsageType.ToolTipText = R3Text("TYP")
        lblPVTName.Text = R3Text("DMN")
        Me.ToolTip1.SetToolTip(Me.lblPVTName, R3Text("906"))
        Me.ToolTip1.SetToolTip(Me.inpPVTName, R3Text("906"))
        lblSign.Text = R3Text("DCS")    ' Used to define directly in Combobox Items, but that broke local language dependency
        ' Each sign entry pairs the enum key with display text made of a sign character and a
        ' localized label.
        m_SignHandlingDataCollection.Add(New CLookupData(Of SignHandlingType, String) With {
                                             .Key = SignHandlingType.AsIs,
                                             .Value = "0 : " & R3Text("SN0")})
        m_SignHandlingDataCollection.Add(New CLookupData(Of SignHandlingType, String) With {
                                             .Key = SignHandlingType.Plus,
                                             .Value = "+ : " & R3Text("SN+")})
        m_SignHandlingDataCollection.Add(New CLookupData(Of SignHandlingType, String) With {
                                             .Key = SignHandlingType.Minus,
                                             .Value = "- : " & R3Text("SN-")})
        ToolTip1.SetToolTip(Me.cboSign, R3Text("909"))
        'fill up sign hadnling with values
        Me.cboSign.ValueMember = "Key"
        Me.cboSign.DisplayMember = "Value"
        Me.cboSign.DataSource = m_SignHandlingDataCollection
        Me.cboSign.DataBindings.Add("SelectedValue", m_OptionsData, "SignHandling")
        ' Assigned after the binding exists so the combo shows AsIs; this replaces the field's
        ' initial Plus. SetExcelInfo overwrites it for a stored definition.
        m_OptionsData.SignHandling = SignHandlingType.AsIs

        ' Keys 0 to 9 get the texts "CT" followed by the digit, and keys 10 to 13 get CTA to CTD.
        ' DataSelection maps only keys 0 to 9 to an Excel chart type.
        For i As Integer = 0 To 9
            m_ChartTypeDataCollection.Add(New CLookupData(Of Integer, String) With {.Key = i, .Value = R3Text("CT" & i.ToString(CultureInfo.InvariantCulture))})
        Next i
        m_ChartTypeDataCollection.Add(New CLookupData(Of Integer, String) With {.Key = 10, .Value = R3Text("CTA")})
        m_ChartTypeDataCollection.Add(New CLookupData(Of Integer, String) With {.Key = 11, .Value = R3Text("CTB")})
        m_ChartTypeDataCollection.Add(New CLookupData(Of Integer, String) With {.Key = 12, .Value = R3Text("CTC")})
        m_ChartTypeDataCollection.Add(New CLookupData(Of Integer, String) With {.Key = 13, .Value = R3Text("CTD")})

        Me.cboChartType.ValueMember = "Key"
        Me.cboChartType.DisplayMember = "Value"
        Me.cboChartType.DataSource = m_ChartTypeDataCollection
        Me.cboChartType.DataBindings.Add("SelectedValue", m_OptionsData, "ChartType")
        ' Starts at key 0, which DataSelection maps to a clustered column chart.
        m_OptionsData.ChartType = 0
        lblChartType.Text = R3Text("CTY")
        ToolTip1.SetToolTip(lblChartType, R3Text("985"))
        ToolTip1.SetToolTip(cboChartType, R3Text("985"))
        chkPivotChart.Text = R3Text("PTC")
        ToolTip1.SetToolTip(chkPivotChart, R3Text("984"))
        chk3D.Text = R3Text("C3D")
        ToolTip1.SetToolTip(chk3D, R3Text("986"))

        ' The binding source takes a one-item list, so controls bound through
        ' OptionsDataBindingSource edit m_OptionsData itself.
        Dim lOptionsDataCollection As New List(Of OptionsData)
        lOptionsDataCollection.Add(m_OptionsData)
        Me.OptionsDataBindingSource.DataSource = lOptionsDataCollection


        ' A default name is built from the prefix plus the seconds since midnight, rounded by
        ' CInt. At 01:00:05 that is 3605, giving SAPPVT3605.
        If String.IsNullOrEmpty(m_OptionsData.PivotName) Then
            m_OptionsData.PivotName = DEFAULT_PREFIX & CInt(DateTime.Now.TimeOfDay.TotalSeconds).ToString(CultureInfo.InvariantCulture)
        End If

    End Sub

#End Region

#Region "Methods"


    ''' <summary>
    ''' Loads the dialog either for a new pivot (aPivotTableXml is Nothing) or for a stored one, and
    ''' must run before the form is shown or OK is pressed. The order is: resolve the aspect, check
    ''' that it allows pivots, read its characteristic definitions, offer presets for a new pivot,
    ''' then build one CPivotChar per visible characteristic and bind the grid. Any failure closes
    ''' the form and rethrows to the caller.
    ''' </summary>
    Public Sub SetExcelInfo(ByVal aCell As Excel.Range, Optional aPivotTableXml As CPivotTableXml = Nothing)
        m_ActiveCell = aCell
        ' Each load starts with no structural change.
        m_IsStructChanged = False

        If aPivotTableXml Is Nothing Then
            ' A new pivot uses the workbook's current aspect, which may be empty and is then asked
            ' for below.
            m_AspectId = Globals.ThisWorkbook.AspectId
        Else
            ' A stored definition must name its aspect. Its sign handling and name replace the
            ' constructor defaults, and the form switches to edit mode.
            If String.IsNullOrEmpty(aPivotTableXml.AspectId) Then
                Throw New CSapWorkbookException("The stored pivot table has initial Aspect. Cannot continue.", MessageBoxIcon.Hand)
            End If
            m_AspectId = aPivotTableXml.AspectId

            m_OptionsData.SignHandling = aPivotTableXml.SignHandling

            m_OptionsData.PivotName = aPivotTableXml.Name

            m_IsEdit = True
        End If

        Try
            If String.IsNullOrEmpty(m_AspectId) Then

                ' With no aspect known, frmAspect lets the user pick one. On OK the workbook's
                ' aspect is read again; otherwise m_AspectId stays empty and the next check aborts
                ' with the NAS text.
                Using frm As New frmAspect
                    frm.Initialize()
                    If frm.ShowDialog = DialogResult.OK Then
                        m_AspectId = Globals.ThisWorkbook.AspectId
                    End If
                End Using

                If String.IsNullOrEmpty(m_AspectId) Then
                    Throw New CSapWorkbookException(R3Text("NAS"), MessageBoxIcon.Hand)
                End If

            End If

            ' Aspects flagged NoPivot are refused before any definitions are read.
            If Globals.ThisWorkbook.SAPConnection.Aspect(m_AspectId).NoPivot = True Then
                Throw New CSapWorkbookException("Current Aspect does not support pivot tables.", MessageBoxIcon.Hand)
            End If

            'Init controls
            Dim aCharDefinitions As IEnumerable(Of CCharDefinition) = Globals.ThisWorkbook.SAPConnection.AspectDefinitionList(m_AspectId)

            If aCharDefinitions Is Nothing Then
                Throw New CSapWorkbookException(R3Text("600") & " " & m_AspectId, MessageBoxIcon.Hand)
            End If

            Dim lPreSelectedChars As List(Of frmNewMatrix.CCharUI) = Nothing

            ' Presets apply only to a new pivot: the global parameter settings of the
            ' documentation database may list values for some characteristics of this aspect.
            If aPivotTableXml Is Nothing Then
                Dim lDocuInstance As CDocuInstance = Globals.ThisWorkbook.SAPConnection.Documentation

                Dim lGlobalParameterConfigAspectElement As SAPConsBase.Configuration.CGlobalParameterConfigAspectElement = SAPConsBase.Configuration.CSettings.LoadGlobalParametersSettings(lDocuInstance.Database).GetAspect(m_AspectId, lDocuInstance.Database)
                If lGlobalParameterConfigAspectElement IsNot Nothing Then
                    ' The capacity is only a size hint taken from the configured count. The list
                    ' holds just those visible characteristics of the aspect that have a
                    ' configured entry.
                    lPreSelectedChars = New List(Of frmNewMatrix.CCharUI)(lGlobalParameterConfigAspectElement.CharacteristicCollection.Count)

                    For Each lCharacteristic As CCharDefinition In aCharDefinitions
                        If lCharacteristic.IsVisible Then
                            Dim lGlobalParameterConfigCharacteristicElement As SAPConsBase.Configuration.CGlobalParameterConfigCharacteristicElement = lGlobalParameterConfigAspectElement.GetCharacteristic(lCharacteristic.CharId)
                            If lGlobalParameterConfigCharacteristicElement IsNot Nothing Then
                                lPreSelectedChars.Add(New frmNewMatrix.CCharUI(lCharacteristic.CharId) With {.CharDesc = lCharacteristic.Description, .ValueId = lGlobalParameterConfigCharacteristicElement.ValueId, .ValueDesc = lGlobalParameterConfigCharacteristicElement.ValueDesc})
                            End If
                        End If
                    Next

                    ' When any preset exists the user reviews it in frmPreset. Cancelling throws a
                    ' CSapWorkbookException with empty text and no icon, and the Catch below
                    ' closes the form. OK passes the list to frmPreset.Evaluate before its entries
                    ' are read below.
                    If lPreSelectedChars.Count > 0 Then
                        Using frm As New frmPreset
                            frm.FillData(lPreSelectedChars.GetEnumerator(), True)
                            If frm.ShowDialog <> DialogResult.OK Then
                                Throw New CSapWorkbookException(String.Empty, MessageBoxIcon.None)
                            Else
                                frm.Evaluate(lPreSelectedChars.GetEnumerator(), True)
                            End If
                        End Using
                    End If
                End If
            End If

            ' Stays disabled until some characteristic lands in the insert pool below.
            ddbtInsert.Enabled = False

            For Each lCharacteristic As CCharDefinition In aCharDefinitions
                If lCharacteristic.IsVisible Then
                    'Load description
                    Globals.ThisWorkbook.LocalCache.AddText(String.Empty, lCharacteristic.CharId, String.Empty, lCharacteristic.Description, TextType.CharacteristicLong)

                    ' Every visible characteristic becomes a CPivotChar with simple-value usage;
                    ' its description was also put in the local text cache just above.
                    Dim lChar As New frmPivot.CPivotChar(lCharacteristic.CharId)
                    lChar.CharDesc = lCharacteristic.Description
                    lChar.UsageType = UsageType.SimpleValue
                    'default row or pre-selected
                    lChar.IsRequired = Not lCharacteristic.IsSummable

                    ' There are three sources for the initial value. A preset with a value makes
                    ' the characteristic a Header with that single value. A stored definition
                    ' restores usage, object ids and values. Otherwise the characteristic starts
                    ' as an empty Row.
                    If lPreSelectedChars IsNot Nothing AndAlso lPreSelectedChars.Count > 0 Then
                        ' SingleOrDefault throws if the presets list the same CharId twice.
                        Dim aCharUI = lPreSelectedChars.SingleOrDefault(Function(p) String.Compare(p.CharId, lCharacteristic.CharId, StringComparison.InvariantCulture) = 0)
                        If aCharUI IsNot Nothing AndAlso Not String.IsNullOrEmpty(aCharUI.ValueId) Then
                            'header
                            lChar.ValueId = aCharUI.ValueId
                            lChar.ValueDesc = aCharUI.ValueDesc
                            lChar.Values.Add(New CPivotValue(aCharUI.ValueId, aCharUI.ValueDesc))
                            lChar.Position = PositionType.Header
                        Else
                            lChar.Position = PositionType.Row
                        End If
                    ElseIf aPivotTableXml IsNot Nothing Then

                        ' The caption gets the stored name; it is set again for each visible
                        ' characteristic, with the same result.
                        Text = R3Text("PVT") & aPivotTableXml.Name

                        ' Stored characteristics are matched by CharId. A characteristic absent
                        ' from the definition keeps the defaults and stays an empty Row.
                        Dim aPivotTableChar = aPivotTableXml.PivotChars.SingleOrDefault(Function(o) String.Compare(o.CharId, lCharacteristic.CharId, StringComparison.InvariantCulture) = 0)

                        If aPivotTableChar IsNot Nothing Then
                            lChar.UsageType = aPivotTableChar.UsageType
                            lChar.ObjectIDs.AddRange(aPivotTableChar.ObjectIDs)

                            lChar.ValueDesc = aPivotTableChar.ValueDesc
                            ' With exactly one stored value, that value also becomes the display
                            ' value. With several, only Values is filled and ValueId stays empty
                            ' until ReSyncStcPivot builds a quoted list from them. For example,
                            ' stored values A and B leave ValueId empty and two entries in Values.
                            If aPivotTableChar.PivotTableValues.Count = 1 Then
                                lChar.ValueId = aPivotTableChar.PivotTableValues(0).ValueID
                                lChar.ValueDesc = aPivotTableChar.PivotTableValues(0).ValueDesc
                                lChar.Values.Add(New CPivotValue(aPivotTableChar.PivotTableValues(0).ValueID, aPivotTableChar.PivotTableValues(0).ValueDesc))
                            Else
                                For Each aPivotValue As CPivotTableValueXml In aPivotTableChar.PivotTableValues
                                    lChar.Values.Add(New CPivotValue(aPivotValue.ValueID, aPivotValue.ValueDesc))
                                Next aPivotValue
                            End If

                            ' Positions are not stored, so edit mode starts every restored
                            ' characteristic as Row; ReSyncStcPivot then reads the real
                            ' orientation from the Excel table.
                            lChar.Position = PositionType.Row
                        End If

                    Else
                        lChar.Position = PositionType.Row
                    End If

                    ' Needed because Values.Add raises no event and setting Position to the
                    ' default Row changes nothing, so the icon would otherwise stay blank.
                    lChar.UpdateIcon()

                    'Add characteristic to combobox
                    Dim item As ToolStripItem = Me.ddbtInsert.DropDownItems.Add(If(String.IsNullOrEmpty(lChar.CharDesc), lChar.CharId, lChar.CharDesc))

                    item.Tag = lChar.CharId

                    ' Required characteristics and those with a value go straight into the grid.
                    ' The rest wait in m_DataCollectionIns and enable the insert button.
                    If lChar.IsRequired OrElse lChar.HasValue Then
                        m_DataCollection.Add(lChar)
                        'Remove pre-inserted from toolbox
                        item.Available = False
                    Else
                        m_DataCollectionIns.Add(lChar)
                        item.Available = True
                        'Something left to insert
                        ddbtInsert.Enabled = True
                    End If
                End If
            Next lCharacteristic

            'fill up points collection
            Me.m_PositionDataCollection.Add(New CLookupData(Of PositionType, String) With {.Key = PositionType.Row, .Value = R3Text("ROW")})
            ' The order of these entries is the order shown in the grid's position drop-down.
            Me.m_PositionDataCollection.Add(New CLookupData(Of PositionType, String) With {.Key = PositionType.Column, .Value = R3Text("CLM")})
            Me.m_PositionDataCollection.Add(New CLookupData(Of PositionType, String) With {.Key = PositionType.Header, .Value = R3Text("HDR")})
            Me.m_PositionDataCollection.Add(New CLookupData(Of PositionType, String) With {.Key = PositionType.Fixed, .Value = R3Text("FIX")})

            'Set the points types
            Me.ColumnPosition.ValueMember = "Key"
            Me.ColumnPosition.DisplayMember = "Value"
            Me.ColumnPosition.DataSource = m_PositionDataCollection
            'Set the categories
            m_CategoryDataCollection.Add(New CLookupData(Of UsageType, String) With {.Key = UsageType.SimpleValue, .Value = R3Text("SNL")})
            m_CategoryDataCollection.Add(New CLookupData(Of UsageType, String) With {.Key = UsageType.Set, .Value = R3Text("SET")})
            m_CategoryDataCollection.Add(New CLookupData(Of UsageType, String) With {.Key = UsageType.Hierarchy, .Value = R3Text("HIE")})

            'Set the categories
            Me.ColumnUsageType.ValueMember = "Key"
            Me.ColumnUsageType.DisplayMember = "Value"
            Me.ColumnUsageType.DataSource = m_CategoryDataCollection

            ' The grid shows a CBindingListView over m_DataCollection, so grid rows hold
            ' CObjectView wrappers whose Object is the CPivotChar; the handlers below unwrap it.
            Dim aBindingListView As New CBindingListView(Of CPivotChar)(m_DataCollection)
            Me.CharDataBindingSource.DataSource = aBindingListView
        Catch
            ' Closing before rethrowing keeps a half-loaded dialog from staying open, while the
            ' caller still receives the exception.
            Me.Close()
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Keeps the current size as the minimum, then widens the form in 50-pixel steps while the grid
    ''' shows a horizontal scroll bar and the next step still fits the screen's working area. It
    ''' then does the same for the height with the vertical bar. Example: width 800 in a 1000-wide
    ''' area can grow to 850, 900, 950 and 1000, and stops there even if the bar is still visible.
    ''' </summary>
    Friend Sub UpdateSize()
        'UpdateSize
        Me.MinimumSize = Me.Size

        Dim aScreen As Screen = Screen.FromControl(Me)

        ' SingleOrDefault gives Nothing when the grid has no such child bar, which ends the loop
        ' at once; otherwise the loop rechecks Visible after each step.
        Dim aHScrollBar As HScrollBar = gridChar.Controls.OfType(Of HScrollBar).SingleOrDefault
        While aHScrollBar IsNot Nothing AndAlso aHScrollBar.Visible AndAlso Me.Size.Width + 50 <= aScreen.WorkingArea.Width
            Me.Size = New Size(Me.Size.Width + 50, Me.Size.Height)
        End While

        Dim aVScrollBar As VScrollBar = gridChar.Controls.OfType(Of VScrollBar).SingleOrDefault
        While aVScrollBar IsNot Nothing AndAlso aVScrollBar.Visible AndAlso Me.Size.Height + 50 <= aScreen.WorkingArea.Height
            Me.Size = New Size(Me.Size.Width, Me.Size.Height + 50)
        End While
    End Sub

#End Region

    ''' <summary>
    ''' Returns focus to the window recorded in the constructor. Errors are only logged, so a focus
    ''' problem does not stop the form from closing.
    ''' </summary>
    Private Sub frmPivot_FormClosing(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            'Regain focus
            Utils.FocusParent(Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmPivot_FormClosing", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Row-by-row path for aspects without a mass interface. It fills the temporary recordset with
    ''' one row per combination of the multi-value characteristics in m_PivotData and builds a
    ''' request vector describing the same rows. It then fetches the figures, writes each one into
    ''' the row its column index names, and finally saves the definition. Every entry of m_PivotData
    ''' has at least one value, because of DataSelection's filter.
    ''' </summary>
    Private Sub DataSelectionOld(aRecordset As ADODB.Recordset)
        If aRecordset Is Nothing Then
            Throw New ArgumentNullException("aTmpRecordset", "Parameter aTmpRecordset is Nothing.")
        End If

        'get cartesian product of multi-value characteristic
        Dim lLines As Integer = 1
        ' lLines becomes the product of the value counts of characteristics with two or more
        ' values, which is the number of combinations. lNoLeafsChars counts single-value
        ' characteristics, minus one after the loop. Example: A with 2 values, B with 3 and C with
        ' 1 gives lLines 6 and lNoLeafsChars 0.
        Dim lNoLeafsChars As Integer = 0

        For Each lChar As CPivotChar In m_PivotData
            If lChar.Values IsNot Nothing AndAlso lChar.Values.Count > 1 Then
                lLines *= lChar.Values.Count
            End If
            If lChar.Values IsNot Nothing AndAlso lChar.Values.Count < 2 Then
                lNoLeafsChars += 1
            End If
        Next
        lNoLeafsChars -= 1

        'Create dummy records in recordset > lNoLeafLines
        m_Log.Debug("PVT: About to create " & lLines.ToString(CultureInfo.InvariantCulture) & " lines")
        ' One placeholder row is added per combination with PivotData 0; the characteristic
        ' columns are filled below by walking these rows in order.
        For cnt As Integer = 0 To lLines - 1
            aRecordset.AddNew()
            aRecordset.Fields("PivotData").Value = 0R
            aRecordset.Update()
        Next cnt

        m_Log.Debug("PVT: Created dummy lines")

        ' Above 10000 combinations the user is asked to confirm. The placeholder rows already
        ' exist at that point, and declining throws.
        If lLines > 10000 AndAlso MessageBox.Show(R3Text("RTL") & Environment.NewLine & R3Text("RTM"), R3Text("SAX"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.OK Then
            Throw New CSapWorkbookException("Operation cancelled by user.", MessageBoxIcon.Hand)
        End If

        ' Repetitions gives how many consecutive rows keep one value. The last characteristic
        ' repeats once, and each earlier one repeats for the next one's value count times its
        ' repetitions. For A(2), B(3), C(1) this gives C=1, B=1*1=1 and A=3*1=3.
        m_PivotData.Last.Repetitions = 1

        For i As Integer = m_PivotData.Count - 1 To 1 Step -1
            If m_PivotData(i).Values IsNot Nothing Then
                m_PivotData(i - 1).Repetitions = m_PivotData(i).Values.Count * m_PivotData(i).Repetitions
            End If
        Next i

        m_Log.Debug("PVT: About to create data request vector")
        ' This is only the initial capacity, and the list grows as vectors are added. Multi-value
        ' characteristics add one Display vector per row and single-value ones add one Hidden
        ' vector each, so A(2), B(3), C(1) yields 6+6+1 = 13 vectors.
        Dim lDataVector As New List(Of CVector)(lLines * (m_PivotData.Count - lNoLeafsChars) + lNoLeafsChars) 'size = Chars with values * all lines + Chars without values

        For Each lChar As CPivotChar In m_PivotData
            ' Each characteristic starts again from the first placeholder row.
            aRecordset.MoveFirst()
            If lChar.Values IsNot Nothing AndAlso lChar.Values.Count > 1 Then

                Dim lValueIndex As Integer = 0

                ' Blocks of Repetitions rows share one value, and the value index wraps to 0 after
                ' the last value. For A (2 values, Repetitions 3) rows 1-3 get value 0 and rows
                ' 4-6 get value 1. For B (Repetitions 1) the rows cycle 0,1,2,0,1,2, so every
                ' combination appears exactly once.
                For cnt As Integer = 1 To lLines Step lChar.Repetitions
                    For i As Integer = 1 To lChar.Repetitions
                        ' The cell text is the id, " - ", then the description. The Display vector
                        ' added for each row lists the value in the same row order the recordset
                        ' uses.
                        aRecordset.Fields(lChar.CharId).Value = lChar.Values(lValueIndex).ValueId & " - " & lChar.Values(lValueIndex).ValueDesc

                        aRecordset.Update()
                        aRecordset.MoveNext()

                        Dim lVector As New CVector
                        lVector.CharId = lChar.CharId
                        lVector.ValueId = lChar.Values(lValueIndex).ValueId
                        lVector.Direction = DirectionType.Display
                        lDataVector.Add(lVector)
                    Next i

                    lValueIndex += 1
                    If lValueIndex = lChar.Values.Count Then lValueIndex = 0
                Next cnt
            Else
                ' A single value is written into every row and requested once, as a Hidden vector.
                For cnt As Integer = 1 To lLines
                    aRecordset.Fields(lChar.CharId).Value = lChar.Values(0).ValueId & " - " & lChar.Values(0).ValueDesc

                    aRecordset.Update()
                    aRecordset.MoveNext()
                Next cnt

                Dim lVector As New CVector
                lVector.CharId = lChar.CharId
                lVector.ValueId = lChar.Values(0).ValueId
                lVector.Direction = DirectionType.Hidden
                lDataVector.Add(lVector)
            End If
        Next lChar

        ' The fetch uses the chosen sign handling and the vector list. Each item of the result's
        ' Data carries a Column index that addresses a row, counted from the first one.
        m_Log.Debug("PVT: Calling R/3 - have a coffee break")

        'Read data
        Dim lAspect As CGetDataResult = Globals.ThisWorkbook.SAPConnection.GetData(m_AspectId, m_OptionsData.SignHandling, True, lDataVector)

        m_Log.Debug("PVT: Called R/3")

        m_Log.Debug("PVT: Copying data to database")

        ' Each figure goes to the row at offset Column from the first row. The stored integer is
        ' scaled by its decimal places, so Value 12345 with DecimalPlaces 2 becomes 123.45.
        For Each lData As CDataInstance In lAspect.Data
            aRecordset.MoveFirst()
            aRecordset.Move(lData.Column)

            aRecordset.Fields("PivotData").Value = lData.Value / 10 ^ lData.DecimalPlaces
            aRecordset.Update()
        Next lData

        m_Log.Debug("PVT: Done with database")

        ' The definition is saved only after the data is in the table.
        SaveDefinition()
    End Sub

    ''' <summary>
    ''' Builds or updates the Excel pivot table from the grid. With aCreatePVT True, a table is
    ''' created if none named PivotName exists on the anchor's sheet. With False, an existing table
    ''' is only refreshed, and its layout is rebuilt when m_IsStructChanged is set. Nothing happens
    ''' without an aspect or without a characteristic that has values. Excel stays frozen with a
    ''' wait cursor for the whole run, and both are restored in the outer Finally; errors are logged
    ''' and shown, not rethrown.
    ''' </summary>
    Friend Sub DataSelection(aCreatePVT As Boolean)
        m_Log.Debug("PVT: Starting creation of pivot table")

        If Not String.IsNullOrEmpty(m_AspectId) Then
            Dim aTmpRows As String()
            Dim aTmpCols As String()
            Dim aTmpHead As String()

            m_PivotData.Clear()
            ' Only grid rows with concrete Values take part. Characteristics with just a display
            ' text, or with nothing, are left out of both the data and the layout.
            m_PivotData.AddRange((From p In m_DataCollection Where p.Values IsNot Nothing AndAlso p.Values.Count > 0))

            If m_PivotData.Count = 0 Then
                Exit Sub
            End If

            Dim aOldCur As Excel.XlMousePointer
            aOldCur = Globals.ThisWorkbook.AppCursor
            Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait

            Globals.ThisWorkbook.FreezeExcel(True)

            Try
                '2. Create a database on the fly with the three needed fields from the SD cube:
                '**   - Value, Date and the characteristics incuded in the PVT
                Dim C(m_PivotData.Count - 1) As String
                ' C gets one column name per characteristic in m_PivotData, in the same order.
                Dim lCntc As Integer = 0
                ' Use true OS language independent (without substitution characters) column names in the High level pivot database
                For Each ch In m_PivotData
                    ' Slashes become "ii" in every column name, so /A/B becomes iiAiiB. The same
                    ' substitution is used in the row, column and header lists, in the field
                    ' renaming and in ReSyncStcPivot, so all of them must keep matching.
                    C(lCntc) = ch.CharId.Replace("/", "ii")
                    lCntc += 1
                Next

                ' Field lists per orientation. Fixed characteristics appear in none of them, so
                ' they shape the data but get no placement as pivot fields.
                aTmpRows = (From p In m_PivotData Where p.Position = PositionType.Row Select p.CharId.Replace("/", "ii")).ToArray
                aTmpCols = (From p In m_PivotData Where p.Position = PositionType.Column Select p.CharId.Replace("/", "ii")).ToArray
                aTmpHead = (From p In m_PivotData Where p.Position = PositionType.Header Select p.CharId.Replace("/", "ii")).ToArray

                m_Log.Debug("PVT: collected information, creating database")

                ' Creates or opens the temporary database with these columns; its table SAPPivot
                ' is opened for writing below.
                Dim tmpConnection As ADODB.Connection = CDatabaseUtils.CreateOrOpenDatabaseADO(C)

                'Now create the database table old style or new style
                Dim tmpRecordSet As New ADODB.Recordset

                Try
                    Try
                        ' These settings are for filling the table row by row; a failure to open
                        ' becomes a CSapWorkbookException.
                        tmpRecordSet.CursorLocation = 2
                        tmpRecordSet.CursorType = 2
                        tmpRecordSet.LockType = 3

                        tmpRecordSet.ActiveConnection = tmpConnection
                        tmpRecordSet.Open("SAPPivot", tmpConnection)
                    Catch ex As System.Exception
                        Throw New CSapWorkbookException("Cannot open recordset.", ex, MessageBoxIcon.Information)
                    End Try

                    m_Log.Debug("PVT: Opened Dynaset")

                    ' Aspects with a mass interface go through DataSelectionNew and the others
                    ' through DataSelectionOld; both receive the open recordset.
                    If Globals.ThisWorkbook.SAPConnection.Aspect(m_AspectId).HasMassInterface Then
                        DataSelectionNew(tmpRecordSet)
                    Else
                        DataSelectionOld(tmpRecordSet)
                    End If
                Finally
                    ' Recordset and connection are closed whatever happens, and errors on closing
                    ' are ignored, so the same objects can be reopened for reading below.
                    Try
                        tmpRecordSet.Close()
                    Catch ex As System.Exception

                    End Try

                    Try
                        tmpConnection.Close()
                    Catch ex As System.Exception

                    End Try
                End Try

                'NOW we have to create the data part of the pivot and, if required
                '*** code is the same for both:
                m_Log.Debug("PVT: Creating pivot table - now its up to excel")
                Dim lPivotTable As Excel.PivotTable
                lPivotTable = Nothing
                Try
                    ' The same connection and recordset objects are reopened, now reading the
                    ' whole table with other cursor settings. Setting ActiveConnection to Nothing
                    ' detaches the recordset from the connection, which is closed in the Finally
                    ' below.
                    tmpConnection.Open("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & CDatabaseUtils.PivotFilePath)
                    tmpRecordSet.CursorLocation = 3
                    tmpRecordSet.CursorType = 3
                    tmpRecordSet.LockType = 3
                    tmpRecordSet.Open("SELECT * FROM SAPPivot", tmpConnection)
                    tmpRecordSet.ActiveConnection = Nothing

                    Try
                        ' Looks up an existing pivot table by name on the anchor's sheet. Excel
                        ' raises a COMException for an unknown name, which is treated as no table.
                        lPivotTable = m_ActiveCell.Worksheet.PivotTables(m_OptionsData.PivotName)
                    Catch ex As System.Runtime.InteropServices.COMException
                        lPivotTable = Nothing
                    End Try

                    ' There are three cases. When asked to create and no table exists, a new one
                    ' is placed 5 rows plus one per header characteristic below the anchor, so 2
                    ' headers put it 7 rows down. When the structure changed, the table is cleared
                    ' and reloaded. Otherwise only the cache is refreshed. With aCreatePVT False
                    ' and no table found, nothing is built.
                    If aCreatePVT AndAlso lPivotTable Is Nothing Then
                        m_Log.Debug("PVT: Creating pivot table")
                        Dim lPivotCache As Excel.PivotCache = Globals.ThisWorkbook.PivotCaches.Create(SourceType:=Excel.XlPivotTableSourceType.xlExternal)
                        lPivotCache.Recordset = tmpRecordSet

                        lPivotTable = lPivotCache.CreatePivotTable(m_ActiveCell.Offset(5 + aTmpHead.Count, 0), m_OptionsData.PivotName)
                    ElseIf m_IsStructChanged AndAlso lPivotTable IsNot Nothing Then
                        m_Log.Debug("PVT: Updating pivot table")
                        lPivotTable.ClearTable()
                        lPivotTable.PivotCache().Recordset = tmpRecordSet
                        lPivotTable.PivotCache().Refresh()
                    ElseIf lPivotTable IsNot Nothing Then
                        m_Log.Debug("PVT: Refreshing pivot table")
                        lPivotTable.PivotCache().Recordset = tmpRecordSet
                        lPivotTable.PivotCache().Refresh()
                    End If

                    Try
                        ' The temporary rows are deleted after the pivot cache received the
                        ' recordset, so the next run starts with an empty table. A failure here is
                        ' reported but does not stop the run.
                        tmpConnection.Execute("Delete * from SAPPivot")
                    Catch ex As Exception
                        m_Log.Error("Cannot delete temporary pivot data due to this exception: ", ex)
                        MessageBox.Show("Cannot delete temporary pivot data.", R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Catch ex As Exception

                    ' Exit Sub still runs this Finally and the outer one, so the cursor and the
                    ' screen freeze are restored.
                    m_Log.Error("Exception in method DataSelection", ex)
                    MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub

                Finally
                    Try
                        tmpRecordSet.Close()
                    Catch ex As System.Exception

                    End Try

                    Try
                        tmpConnection.Close()
                    Catch ex As System.Exception

                    End Try
                End Try
                ' Layout and chart are set up only for a new table or a changed structure; a plain
                ' refresh keeps the user's layout.
                If aCreatePVT OrElse m_IsStructChanged Then
                    m_Log.Debug("PVT: Some formatting and we are done")
                    ' AddFields takes rows, columns and pages in that order. Each non-empty
                    ' combination of the three lists gets its own call with the blank arguments
                    ' left out, and when all three are empty no call is made.
                    If Not IsBlank(aTmpRows) AndAlso Not IsBlank(aTmpCols) AndAlso Not IsBlank(aTmpHead) Then
                        lPivotTable.AddFields(aTmpRows, aTmpCols, aTmpHead)
                    ElseIf Not IsBlank(aTmpRows) AndAlso Not IsBlank(aTmpCols) AndAlso IsBlank(aTmpHead) Then
                        lPivotTable.AddFields(aTmpRows, aTmpCols)
                    ElseIf Not IsBlank(aTmpRows) AndAlso IsBlank(aTmpCols) AndAlso IsBlank(aTmpHead) Then
                        lPivotTable.AddFields(aTmpRows)
                    ElseIf IsBlank(aTmpRows) AndAlso Not IsBlank(aTmpCols) AndAlso IsBlank(aTmpHead) Then
                        lPivotTable.AddFields(, aTmpCols)
                    ElseIf IsBlank(aTmpRows) AndAlso IsBlank(aTmpCols) AndAlso Not IsBlank(aTmpHead) Then
                        lPivotTable.AddFields(, , aTmpHead)
                    ElseIf IsBlank(aTmpRows) AndAlso Not IsBlank(aTmpCols) AndAlso Not IsBlank(aTmpHead) Then
                        lPivotTable.AddFields(, aTmpCols, aTmpHead)
                    ElseIf Not IsBlank(aTmpRows) AndAlso IsBlank(aTmpCols) AndAlso Not IsBlank(aTmpHead) Then
                        lPivotTable.AddFields(aTmpRows, , aTmpHead)
                    End If
                    ' The figure column PivotData becomes the data field, formatted with thousands
                    ' separators and two decimals.
                    CType(lPivotTable.PivotFields("PivotData"), Excel.PivotField).Orientation = Excel.XlPivotFieldOrientation.xlDataField

                    CType(lPivotTable(1), Excel.PivotField).NumberFormat = "#,##0.00"

                    If m_OptionsData.IsChart Then
                        Dim lPivotChart As Excel.Chart = Globals.ThisWorkbook.Charts.Add()
                        ' Keys 0 to 9 pick a chart type, using the 3-D variant when Is3d is set
                        ' and the case has one. Keys 4, 6, 7 and 8 ignore Is3d. Keys 10 to 13
                        ' match no case and keep the type the new chart started with.
                        Select Case CInt(m_OptionsData.ChartType)
                            Case 0
                                If m_OptionsData.Is3d Then
                                    lPivotChart.ChartType = Excel.XlChartType.xl3DColumnClustered
                                Else
                                    lPivotChart.ChartType = Excel.XlChartType.xlColumnClustered
                                End If
                            Case 1
                                If m_OptionsData.Is3d Then
                                    lPivotChart.ChartType = Excel.XlChartType.xl3DBarClustered
                                Else
                                    lPivotChart.ChartType = Excel.XlChartType.xlBarClustered
                                End If
                            Case 2
                                If m_OptionsData.Is3d Then
                                    lPivotChart.ChartType = Excel.XlChartType.xl3DLine
                                Else
                                    lPivotChart.ChartType = Excel.XlChartType.xlLineMarkers
                                End If
                            Case 3
                                If m_OptionsData.Is3d Then
                                    lPivotChart.ChartType = Excel.XlChartType.xl3DPie
                                Else
                                    lPivotChart.ChartType = Excel.XlChartType.xlPie
                                End If
                            Case 4
                                lPivotChart.ChartType = Excel.XlChartType.xlXYScatter
                            Case 5
                                If m_OptionsData.Is3d Then
                                    lPivotChart.ChartType = Excel.XlChartType.xl3DAreaStacked
                                Else
                                    lPivotChart.ChartType = Excel.XlChartType.xlAreaStacked
                                End If
                            Case 6
                                lPivotChart.ChartType = Excel.XlChartType.xlDoughnut
                            Case 7
                                lPivotChart.ChartType = Excel.XlChartType.xlRadarMarkers
                            Case 8
                                lPivotChart.ChartType = Excel.XlChartType.xlSurface
                            Case 9
                                If m_OptionsData.Is3d Then
                                    lPivotChart.ChartType = Excel.XlChartType.xlBubble3DEffect
                                Else
                                    lPivotChart.ChartType = Excel.XlChartType.xlBubble
                                End If
                        End Select
                        ' The chart moves to its own sheet and takes the whole pivot range as its
                        ' source. The sheet holding the pivot table is then made very hidden,
                        ' leaving only the chart visible.
                        lPivotChart.Location(Excel.XlChartLocation.xlLocationAsNewSheet)
                        lPivotChart.SetSourceData(lPivotTable.TableRange2)
                        CType(m_ActiveCell.Worksheet, Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetVeryHidden
                    End If
                    Globals.ThisWorkbook.UpdateRibbon()
                End If

                ' Fields still named after their source column are renamed to the characteristic
                ' description. A field matches on the substituted CharId alone, or on that id
                ' followed by " - " and the description.
                Dim aPivotFields As Excel.PivotFields = lPivotTable.PivotFields

                For Each lPivotField As Excel.PivotField In aPivotFields
                    ' A Nothing field ends the rename loop.
                    If lPivotField Is Nothing Then
                        Exit For
                    End If

                    If String.Compare(lPivotField.Name, lPivotField.SourceName, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                        For Each lPivotChar As CPivotChar In m_PivotData
                            If String.Compare(lPivotField.Name, lPivotChar.CharId.Replace("/", "ii"), StringComparison.InvariantCultureIgnoreCase) = 0 OrElse String.Compare(lPivotField.Name, lPivotChar.CharId.Replace("/", "ii") & " - " & lPivotChar.CharDesc, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                                lPivotField.Name = lPivotChar.CharDesc
                                Exit For
                            End If
                        Next
                    End If
                Next

                ' Lets pending window messages run before the cursor and screen updates are
                ' restored.
                Application.DoEvents()
            Catch ex As System.Exception
                m_Log.Error("Exception in method DataSelection", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Globals.ThisWorkbook.AppCursor = aOldCur
                Globals.ThisWorkbook.UnFreezeExcel()
            End Try
        End If


    End Sub

#Region "Control events"

    ''' <summary>
    ''' Refuses to continue while any required grid characteristic has no concrete values, naming
    ''' the first one found. Edit mode refreshes the existing table; new mode writes the header
    ''' block into the anchor cells and then creates the table. On failure the dialog is shown again
    ''' so the input can be corrected, and m_PivotData is cleared in every case.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            Dim aUnitChar As CPivotChar = (From p In m_DataCollection Where p.IsRequired AndAlso (p.Values Is Nothing OrElse p.Values.Count = 0)).FirstOrDefault()

            If aUnitChar IsNot Nothing Then
                Throw New CSapWorkbookException(R3Text("VNS") & ": " & aUnitChar.CharDesc, MessageBoxIcon.Error)
            End If

            Utils.FocusExcelWindow()

            If m_IsEdit Then
                'Update execution
                Try
                    DataSelection(False)
                    Me.Close()
                Catch ex As Exception
                    If TypeOf ex Is CSapWorkbookException Then
                        MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        m_Log.Error("Exception during dataselection:", ex)
                    End If
                    Me.Show()
                End Try
                m_Log.Debug("PVT: Bye")
            Else
                'New form
                'Perform the data selection
                m_Log.Debug("PVT: Starting creation of pivot table")
                ' A new pivot needs an aspect; without one the handler returns while the form is
                ' still visible.
                If String.IsNullOrEmpty(m_AspectId) Then Exit Sub

                Me.Hide()

                Globals.ThisWorkbook.FreezeExcel(True)
                Try
                    ' Header block: the anchor holds the pivot name, and the row below holds a
                    ' label, the aspect id and the aspect description. DataSelection places a new
                    ' table at least 5 rows under the anchor, below this block.
                    m_ActiveCell.Offset(0, 0).Value = m_OptionsData.PivotName
                    m_ActiveCell.Offset(1, 0).Value = R3Text("ASP") & ":"
                    m_ActiveCell.Offset(1, 1).Value = m_AspectId
                    m_ActiveCell.Offset(1, 2).Value = Globals.ThisWorkbook.AspectDescription
                    m_Log.Debug("PVT: inserted header")
                Finally
                    Globals.ThisWorkbook.UnFreezeExcel()
                End Try

                Try
                    DataSelection(True)
                    Me.Close()
                Catch ex As CSapWorkbookException
                    ' Exceptions with icon 0 are not shown; the others are shown with their own
                    ' icon.
                    If ex.MessageIcon <> 0 Then
                        MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, ex.MessageIcon)
                    End If
                    Me.Show()
                Catch ex As Exception
                    m_Log.Error("Exception during dataselection:", ex)
                    Me.Show()
                End Try
                m_Log.Debug("PVT: Bye")
            End If
        Catch ex As Exception
            m_Log.Error("cmdOK_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Show()
        Finally
            Utils.FocusExcelWindow()

            ' m_PivotData lives for one run only, while the grid collections keep the user's
            ' choices for another try.
            m_PivotData.Clear()
        End Try
    End Sub

#End Region

    Private Sub gridChar_ColumnHeaderMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gridChar.ColumnHeaderMouseClick
        ' A click on the icon column header opens the legend for the pivot icons.
        If e.ColumnIndex = ColumnIcon.Index Then
            Using aForm As New frmLegend
                aForm.Adjust(LegendType.PivotTable)
                aForm.ShowDialog()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' True for Nothing or for a zero-length array, which is what DataSelection checks for each
    ''' field list.
    ''' </summary>
    Private Function IsBlank(ByVal aArray() As String) As Boolean
        If aArray Is Nothing OrElse aArray.Length = 0 Then
            IsBlank = True
        Else
            IsBlank = False
        End If
    End Function

    ''' <summary>
    ''' Saves definition of the pivot table.
    ''' </summary>
    Private Sub SaveDefinition()
        ' The workbook's storage is created on first use, so the overload below always receives a
        ' collection.
        If Globals.ThisWorkbook.PivotTableStorage Is Nothing Then
            Globals.ThisWorkbook.PivotTableStorage = New CPivotTableCollectionXml
        End If

        SaveDefinition(Globals.ThisWorkbook.PivotTableStorage)
    End Sub

    ''' <summary>
    ''' Saves definition of the pivot table.
    ''' </summary>
    Private Sub SaveDefinition(aPivotTableCollectionXml As CPivotTableCollectionXml)
        If aPivotTableCollectionXml Is Nothing Then
            Throw New ArgumentNullException("aPivotTableCollectionXml", "Parameter aPivotTableCollectionXml is nothing.")
        End If

        '1. Delete previous pivot table
        m_Log.Debug("PVT: Looking for empty slot")

        ' An entry with the same PivotName is reused and its characteristics replaced; otherwise a
        ' new entry is appended. SingleOrDefault throws if the storage already holds two entries
        ' with that name.
        Dim aPivotTableXml As CPivotTableXml = aPivotTableCollectionXml.PivotTables.SingleOrDefault(Function(p) String.Compare(p.Name, m_OptionsData.PivotName, StringComparison.InvariantCulture) = 0)
        If aPivotTableXml Is Nothing Then
            aPivotTableXml = New CPivotTableXml()
            aPivotTableCollectionXml.PivotTables.Add(aPivotTableXml)
        End If

        aPivotTableXml.PivotChars.Clear()

        '2. Save pivot table definition
        m_Log.Debug("PVT: Save request")

        m_Log.Debug("PVT: Save meta request information")
        ' Name, aspect and sign handling are stored, but positions and chart options are not,
        ' which is why a reload starts every characteristic as Row.
        aPivotTableXml.Name = m_OptionsData.PivotName
        aPivotTableXml.AspectId = m_AspectId
        aPivotTableXml.SignHandling = m_OptionsData.SignHandling

        ' One entry is written per characteristic in m_PivotData, keeping all Values, the usage
        ' type, the object ids and the display description. Characteristics without values are not
        ' saved, so a reload treats them as empty.
        For Each lC As CPivotChar In m_PivotData
            Dim aPivotTableCharXml As New CPivotTableCharXml
            aPivotTableCharXml.CharId = lC.CharId

            If lC.Values IsNot Nothing AndAlso lC.Values.Count > 0 Then
                For Each x As CPivotValue In lC.Values
                    Dim aPivotTableValueXml As New CPivotTableValueXml With {.ValueID = x.ValueId, .ValueDesc = x.ValueDesc}
                    aPivotTableCharXml.PivotTableValues.Add(aPivotTableValueXml)
                Next x
            End If

            aPivotTableCharXml.UsageType = lC.UsageType
            aPivotTableCharXml.ObjectIDs.AddRange(lC.ObjectIDs)

            aPivotTableCharXml.ValueDesc = lC.ValueDesc

            aPivotTableXml.PivotChars.Add(aPivotTableCharXml)
        Next lC
    End Sub


    ''' <summary>
    ''' Brings the dialog in line with an existing Excel pivot table. Every field except PivotData
    ''' is mapped back to its characteristic by the substituted CharId and moved into the grid if it
    ''' sat in the insert pool. Each one gets a display text if it has none, and a position taken
    ''' from the field's orientation. Afterwards the name cannot be edited and the chart options are
    ''' hidden.
    ''' </summary>
    Friend Sub ReSyncStcPivot(ByVal aPivotTable As Excel.PivotTable)
        If aPivotTable Is Nothing Then
            Throw New ArgumentNullException("aPivotTable", "Parameter aPivotTable is nothing.")
        End If

        ' Static, so one builder is shared by all calls; it is cleared before each characteristic.
        Static id As New System.Text.StringBuilder
        m_IsStructChanged = False

        Dim aPivotFields As Excel.PivotFields = aPivotTable.PivotFields

        For Each lPivotField As Excel.PivotField In aPivotFields
            Dim fieldname As String = lPivotField.SourceName

            If fieldname <> "PivotData" Then
                Dim charid As String = fieldname
                Dim ch As CPivotChar = Nothing

                ch = (From p In m_DataCollection Where String.Compare(p.CharId.Replace("/", "ii"), charid, StringComparison.InvariantCulture) = 0).SingleOrDefault
                ' A field not found in the grid is looked up in the insert pool. For an unknown
                ' field the user is asked: Cancel stops the whole loop, while OK skips just that
                ' field.
                If ch Is Nothing Then
                    ch = (From p In m_DataCollectionIns Where String.Compare(p.CharId.Replace("/", "ii"), charid, StringComparison.InvariantCulture) = 0).SingleOrDefault
                    If ch Is Nothing Then
                        If MessageBox.Show("Characteristic '" & charid & "' is not available in the currectly selected aspect '" & m_AspectId & "'." & Environment.NewLine _
                                        & "Please make sure you are logged in to the correct backend system.", R3Text("SAX"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.Cancel Then
                            Exit For
                        End If
                    Else
                        ' Fields present in the table end up in the grid, and their drop-down item
                        ' is hidden.
                        m_DataCollectionIns.Remove(ch)
                        m_DataCollection.Add(ch)
                        SetItemVisibility(ch.CharId, aVisible:=False)
                    End If
                End If

                If ch IsNot Nothing Then
                    ' Only characteristics without a display value get one, built from their
                    ' values with leading @ removed. A single value stays bare, such as 001. From
                    ' the second value on, the text is quoted and comma separated, so @001, @002,
                    ' 3 gives "001", "002", "3".
                    If String.IsNullOrEmpty(ch.ValueId) Then
                        id.Clear()
                        For Each v As String In From p In ch.Values Let charvalue = p.ValueId.TrimStart("@"c) Select charvalue
                            If id.Length > 0 Then
                                'This case applies just for the join fields (value "SNL" with some leading zeroes
                                If id(0) <> ControlChars.Quote Then
                                    id.Insert(0, """")
                                    id.AppendFormat(CultureInfo.InvariantCulture, """, ""{0}""", v)
                                Else
                                    id.AppendFormat(CultureInfo.InvariantCulture, ", ""{0}""", v)
                                End If
                            Else
                                id.Append(v)
                            End If
                        Next
                        ch.ValueId = id.ToString()
                        ch.ValueDesc = String.Empty
                    End If

                    ' Orientation maps back to position: column and row map directly, hidden
                    ' becomes Fixed, and data, page and any other orientation become Header.
                    Select Case lPivotField.Orientation
                        Case Excel.XlPivotFieldOrientation.xlColumnField
                            ch.Position = PositionType.Column
                        Case Excel.XlPivotFieldOrientation.xlRowField
                            ch.Position = PositionType.Row
                        Case Excel.XlPivotFieldOrientation.xlDataField
                            ch.Position = PositionType.Header
                        Case Excel.XlPivotFieldOrientation.xlHidden
                            ch.Position = PositionType.Fixed
                        Case Excel.XlPivotFieldOrientation.xlPageField
                            ch.Position = PositionType.Header
                        Case Else
                            ch.Position = PositionType.Header
                    End Select
                End If
            End If
        Next

        inpPVTName.Enabled = False
        chkPivotChart.Visible = False
        lblChartType.Visible = False
        cboChartType.Visible = False
        chk3D.Visible = False
    End Sub

    ''' <summary>
    ''' Shows or hides the drop-down item whose Tag equals aCharId, and notes during the loop
    ''' whether any item is still available. The insert button itself is hidden when none is left.
    ''' </summary>
    Private Sub SetItemVisibility(aCharId As String, aVisible As Boolean)
        Dim lAvailable As Boolean = False
        For Each lToolStripMenuItem As ToolStripMenuItem In ddbtInsert.DropDownItems
            If String.Compare(CType(lToolStripMenuItem.Tag, String), aCharId, StringComparison.InvariantCulture) = 0 Then
                lToolStripMenuItem.Available = aVisible
            End If

            If lToolStripMenuItem.Available Then
                lAvailable = True
            End If
        Next lToolStripMenuItem

        If lAvailable Then
            ddbtInsert.Available = True
        Else
            ddbtInsert.Available = False
        End If
    End Sub

    ''' <summary>
    ''' Runs each time a grid cell starts editing. Combo cells get the cell's current value
    ''' preselected and one SelectionChangeCommitted handler; removing before adding avoids a second
    ''' subscription on a reused control.
    ''' </summary>
    Private Sub gridGlobalParameters_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles gridChar.EditingControlShowing

        Dim cotnrol As DataGridViewComboBoxEditingControl = TryCast(e.Control, DataGridViewComboBoxEditingControl)

        If cotnrol IsNot Nothing Then
            ' Mono selects no value of the cell in the editing control.
            cotnrol.SelectedValue = gridChar.CurrentCell.Value
            RemoveHandler cotnrol.SelectionChangeCommitted, AddressOf comboBox_SelectionChangeCommitted
            AddHandler cotnrol.SelectionChangeCommitted, AddressOf comboBox_SelectionChangeCommitted
        End If

    End Sub

    Private Sub gridChar_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles gridChar.DataError
        ' Mono parses the text that a combo box cell shows instead of the value behind it. The value
        ' chosen in the editing control is stored instead, and the edit ends.
        Dim lCombo As ComboBox = TryCast(gridChar.EditingControl, ComboBox)
        If lCombo Is Nothing Then Exit Sub
        gridChar.CurrentCell.Value = lCombo.SelectedValue
        gridChar.CancelEdit()
    End Sub

    ''' <summary>
    ''' Returns the list shown by the value selector: index 0 is an empty entry, index 1 is "*", and
    ''' from index 2 on come the values the backend offers for the characteristic's usage type.
    ''' Before the fetch it rebuilds m_DepBindings from the grid characteristics the backend names
    ''' as dependent. Each one uses its first value or, when it has no values, its display id.
    ''' </summary>
    Private Function GetCharValues(aCharacteristic As CPivotChar) As IList(Of CValue)
        If aCharacteristic Is Nothing Then
            Throw New ArgumentNullException("aCharacteristic", "Parameter aCharacteristic is nothing.")
        End If

        Dim lCharValues As New List(Of CValue)

        ' gridChar_CellClick relies on these two fixed positions: index 0 means clear and index 1
        ' means all values.
        lCharValues.Add(New CValue(String.Empty, String.Empty))
        lCharValues.Add(New CValue("*", "*"))

        'Get all the pre-selected values
        Dim lDepChar As IEnumerable(Of String) = Globals.ThisWorkbook.SAPConnection.DependantChar(m_AspectId, aCharacteristic.CharId,
                                                                                       aCharacteristic.UsageType)

        m_DepBindings.Clear()

        ' Dependent characteristics that are not in the grid are skipped.
        For Each lChar As String In lDepChar
            Dim aDepChar = lChar
            Dim lPivotChar As CPivotChar = m_DataCollection.SingleOrDefault(Function(p) String.Compare(p.CharId, aDepChar, StringComparison.InvariantCulture) = 0)
            If lPivotChar IsNot Nothing Then
                Dim lChars As New CCharIdValueId
                lChars.CharId = lPivotChar.CharId
                If lPivotChar.Values Is Nothing OrElse lPivotChar.Values.Count = 0 Then
                    lChars.ValueId = lPivotChar.ValueId
                Else
                    lChars.ValueId = lPivotChar.Values(0).ValueId
                End If
                ' For aspect CS, POPER and RYEAR bind to their last value instead of the first,
                ' and a numeric POPER above 12 is capped at 12. For example, POPER values 1 to 16
                ' bind as 12.
                If String.Compare(m_AspectId, "CS", StringComparison.InvariantCulture) = 0 Then
                    If (String.Compare(lChars.CharId, "POPER", StringComparison.InvariantCulture) = 0 OrElse String.Compare(lChars.CharId, "RYEAR", StringComparison.InvariantCulture) = 0) AndAlso lPivotChar.Values.Count > 0 Then
                        lChars.ValueId = lPivotChar.Values.Last.ValueId

                        Dim lIsNumeric As Integer

                        If String.Compare(lChars.CharId, "POPER", StringComparison.InvariantCulture) = 0 AndAlso Integer.TryParse(lChars.ValueId, lIsNumeric) AndAlso lIsNumeric > 12 Then
                            lChars.ValueId = "12"
                        End If
                    End If
                End If

                m_DepBindings.Add(lChars)
            End If
        Next lChar

        Dim lList As IEnumerable(Of CValue) = Nothing

        ' The usage type picks the list: hierarchies and sets list object ids, and simple values
        ' list plain values. Any other usage type leaves only the two fixed entries.
        If aCharacteristic.UsageType = UsageType.Hierarchy Then
            lList = Globals.ThisWorkbook.SAPConnection.CharHierarchyList(m_AspectId, aCharacteristic.CharId, m_DepBindings)
        ElseIf aCharacteristic.UsageType = UsageType.Set Then
            lList = Globals.ThisWorkbook.SAPConnection.CharSetList(m_AspectId, aCharacteristic.CharId, m_DepBindings)
        ElseIf aCharacteristic.UsageType = UsageType.SimpleValue Then
            lList = Globals.ThisWorkbook.SAPConnection.CharValueList(m_AspectId, aCharacteristic.CharId, m_DepBindings, TextType.CharacteristicLong)
        End If

        If lList IsNot Nothing Then
            For Each lValue As CValue In lList
                lCharValues.Add(lValue)
            Next
        End If

        Return lCharValues

    End Function

    ''' <summary>
    ''' Runs when the user commits a choice in a grid combo. A changed usage type clears ValueId and
    ''' ValueDesc, so a Set or Hierarchy characteristic then shows the missing-value message from
    ''' IDataErrorInfo until values are picked. Values and ObjectIDs are left as they are.
    ''' </summary>
    Private Sub comboBox_SelectionChangeCommitted(sender As Object, e As EventArgs)
        Dim cont As DataGridViewComboBoxEditingControl = TryCast(sender, DataGridViewComboBoxEditingControl)

        ' Mono hands the editing control its grid only after EditingControlShowing, so the grid itself is asked.
        If cont IsNot Nothing AndAlso gridChar.CurrentCell.ColumnIndex = ColumnUsageType.Index Then
            Try

                Dim lNewValue As UsageType = CType(cont.SelectedValue, UsageType)

                ' The binding source's Current is the CObjectView wrapper of the edited row.
                Dim aSelectedObject As CPivotChar = CType(Me.CharDataBindingSource.Current, CObjectView(Of CPivotChar)).Object

                If Not lNewValue = aSelectedObject.UsageType Then
                    aSelectedObject.UsageType = lNewValue
                    aSelectedObject.ValueId = String.Empty
                    aSelectedObject.ValueDesc = String.Empty
                End If

            Catch ex As Exception
                m_Log.Error("comboBox_SelectionChangeCommitted", ex)
                MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                gridChar.CancelEdit()
            End Try
        End If
        ' The choice ends the edit; under Mono through gridChar_DataError.
        gridChar.EndEdit()
    End Sub

    ''' <summary>
    ''' Handles the value button column. It fetches the selectable values, preselects the
    ''' characteristic's current values by their index in the full list, shows frmValueSelector with
    ''' multiple selection and applies the chosen indexes. Index 0 alone clears the selection, index
    ''' 1 takes every offered value and shows "*", and any other choice takes those entries and
    ''' shows them as a quoted list. For Set and Hierarchy usage, the chosen ids go to ObjectIDs and
    ''' are then expanded into values. Nothing changes when the dialog is cancelled or nothing is
    ''' chosen.
    ''' </summary>
    Private Sub gridChar_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridChar.CellClick
        Try
            If e.ColumnIndex = ColumnButton.Index AndAlso e.RowIndex >= 0 Then
                Dim aSelColumns As List(Of Integer) = New List(Of Integer)
                Dim aOldCur As Excel.XlMousePointer
                aOldCur = Globals.ThisWorkbook.AppCursor
                Globals.ThisWorkbook.AppCursor = Excel.XlMousePointer.xlWait

                Dim aSelectedObject As CPivotChar

                Dim lAllCharValues As IList(Of CValue)
                Dim lExistingCharValues As CValue()
                Try
                    aSelectedObject = CType(gridChar.Rows(e.RowIndex).DataBoundItem, CObjectView(Of CPivotChar)).Object

                    'Get already preset values
                    lAllCharValues = GetCharValues(aSelectedObject)

                    ' Skips the empty and "*" entries so only real values are matched; a match
                    ' adds its index in the full list, which is 2 or more.
                    lExistingCharValues = lAllCharValues.Skip(2).ToArray

                    If aSelectedObject.Values IsNot Nothing Then
                        For Each lCharValue As CPivotValue In aSelectedObject.Values
                            Dim aCharValueId As String = lCharValue.ValueId
                            Dim value As CValue = lExistingCharValues.FirstOrDefault(Function(x) String.Compare(x.ValueId, aCharValueId, StringComparison.InvariantCulture) = 0)
                            If value IsNot Nothing Then
                                'I do have a value
                                aSelColumns.Add(lAllCharValues.IndexOf(value))
                            End If
                        Next
                    End If


                Finally
                    Globals.ThisWorkbook.AppCursor = aOldCur
                End Try


                Using aValueSelector = New frmValueSelector
                    aValueSelector.CanSelectMultipleRows = True
                    aValueSelector.SetData(aSelectedObject.CharId, lAllCharValues, aSelColumns)

                    ' The same list is reused for the result and stays empty unless the dialog
                    ' returns OK.
                    aSelColumns.Clear()
                    If aValueSelector.ShowDialog = DialogResult.OK Then
                        aSelColumns.AddRange(aValueSelector.SelectedRowIndexes)
                    End If

                    aValueSelector.Close()
                End Using

                If aSelColumns.Count > 0 Then
                    ' Every applied selection starts from no object ids.
                    aSelectedObject.ObjectIDs.Clear()

                    ' When only index 0 is chosen the characteristic is emptied, and the structure
                    ' counts as changed only if it had values.
                    If aSelColumns.Contains(0) AndAlso aSelColumns.Count = 1 Then
                        aSelectedObject.ValueId = String.Empty
                        aSelectedObject.ValueDesc = String.Empty

                        If aSelectedObject.Values.Count > 0 Then
                            m_IsStructChanged = True
                            aSelectedObject.Values.Clear()
                        End If
                    ElseIf aSelColumns.Contains(1) Then
                        ' The structure changes when values appear where there were none; values
                        ' that were already there are simply replaced.
                        If aSelectedObject.Values.Count = 0 Then
                            m_IsStructChanged = True
                        Else
                            aSelectedObject.Values.Clear()
                        End If

                        'lAllCharValues contains all available values, lExistingCharValues only
                        'the ones i have already added to the table
                        For Each lValue As CValue In lExistingCharValues
                            If aSelectedObject.UsageType = UsageType.Set OrElse aSelectedObject.UsageType = UsageType.Hierarchy Then
                                aSelectedObject.ObjectIDs.Add(lValue.ValueId)
                            Else
                                aSelectedObject.Values.Add(New CPivotValue(lValue.ValueId, lValue.Description))
                            End If
                        Next

                        aSelectedObject.ValueId = "*"
                        aSelectedObject.ValueDesc = "*"
                    Else
                        If aSelectedObject.Values.Count = 0 Then
                            m_IsStructChanged = True
                        Else
                            aSelectedObject.Values.Clear()
                        End If

                        ' Static builder shared between calls, cleared before use.
                        Static aValueList As New System.Text.StringBuilder()
                        Dim aTmpValue As CValue

                        aValueList.Clear()

                        For Each lIndex As Integer In aSelColumns
                            ' Index 0 mixed with other choices is ignored.
                            If lIndex <> 0 Then
                                aTmpValue = lAllCharValues(lIndex)

                                If aSelectedObject.UsageType = UsageType.Set OrElse aSelectedObject.UsageType = UsageType.Hierarchy Then
                                    aSelectedObject.ObjectIDs.Add(aTmpValue.ValueId)
                                Else
                                    aSelectedObject.Values.Add(New CPivotValue(aTmpValue.ValueId, aTmpValue.Description))
                                End If

                                If aValueList.Length > 0 Then
                                    aValueList.Append(", ")
                                End If
                                ' The display text quotes each entry using Value or, when that is
                                ' empty, Description; entries with values X and Y give 'X', 'Y'.
                                aValueList.Append("'" & If(String.IsNullOrEmpty(aTmpValue.Value), aTmpValue.Description, aTmpValue.Value) & "'")
                            End If
                        Next

                        aSelectedObject.ValueId = aValueList.ToString()
                        aSelectedObject.ValueDesc = String.Empty
                    End If

                    ' Set and Hierarchy selections have ids here but no Values yet. Each id is
                    ' expanded through the backend, using m_DepBindings from the GetCharValues
                    ' call above, and each value is added once; hierarchies contribute only
                    ' leaves.
                    If aSelectedObject.UsageType = UsageType.Set OrElse aSelectedObject.UsageType = UsageType.Hierarchy Then
                        'Need to add values
                        If aSelectedObject.ObjectIDs.Count > 0 Then
                            aSelectedObject.Values.Clear()

                            For Each lObjId As String In aSelectedObject.ObjectIDs
                                If aSelectedObject.UsageType = UsageType.Set Then
                                    Dim lValueList As IEnumerable(Of CValue) = Globals.ThisWorkbook.SAPConnection.SetValues(m_AspectId, aSelectedObject.CharId, lObjId, m_DepBindings, TextType.CharacteristicLong)
                                    For Each lValue As CValue In lValueList
                                        Dim aValueId As String = lValue.ValueId
                                        If Not aSelectedObject.Values.Any(Function(p) p.ValueId = aValueId) Then
                                            aSelectedObject.Values.Add(New CPivotValue(lValue.ValueId, lValue.Description))
                                        End If
                                    Next
                                Else
                                    Dim lValueList As IEnumerable(Of CHryValue) = Globals.ThisWorkbook.SAPConnection.HierarchyValues(m_AspectId, aSelectedObject.CharId, lObjId, m_DepBindings, TextType.CharacteristicLong, False)
                                    For Each lValue As CHryValue In lValueList
                                        Dim aValueId = lValue.Value
                                        If lValue.IsLeaf Then
                                            If Not aSelectedObject.Values.Any(Function(p) p.ValueId = aValueId) Then
                                                aSelectedObject.Values.Add(New CPivotValue(lValue.Value, lValue.ValueDesc))
                                            End If
                                        End If
                                    Next
                                End If
                            Next lObjId
                        End If
                    End If
                    ' Values changed without raising events, so the icon is refreshed here.
                    aSelectedObject.UpdateIcon()
                End If


            End If
        Catch ex As Exception
            m_Log.Error("gridChar_CellClick", ex)
            MessageBox.Show(ex.Message, R3Text("SAX"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub gridChar_CellToolTipTextNeeded(sender As Object, e As DataGridViewCellToolTipTextNeededEventArgs) Handles gridChar.CellToolTipTextNeeded
        ' The value button column always shows one tooltip. The icon column shows the text for the
        ' characteristic's position, or nothing when it has no value.
        If e.RowIndex >= 0 Then

            If e.ColumnIndex = ColumnButton.Index Then
                e.ToolTipText = R3Text("PSV")
            ElseIf e.ColumnIndex = ColumnIcon.Index Then
                Dim aSelectedObject As CPivotChar = CType(CharDataBindingSource(e.RowIndex), CObjectView(Of CPivotChar)).Object
                If Not aSelectedObject.HasValue Then
                    e.ToolTipText = String.Empty
                Else
                    Select Case aSelectedObject.Position
                        Case PositionType.Header
                            e.ToolTipText = R3Text("IC7")
                        Case PositionType.Fixed
                            e.ToolTipText = R3Text("IC4")
                        Case PositionType.Row
                            e.ToolTipText = R3Text("IC6")
                        Case PositionType.Column
                            e.ToolTipText = R3Text("IC2")
                    End Select
                End If
            End If
        End If
    End Sub

    Private Sub CharDataBindingSource_CurrentChanged(sender As Object, e As EventArgs) Handles CharDataBindingSource.CurrentChanged
        'Disable button if the element is required
        Dim aSelectedObject As CPivotChar = Nothing
        ' The button is also disabled when the binding source has no current row.
        If Me.CharDataBindingSource.Current IsNot Nothing Then
            aSelectedObject = CType(Me.CharDataBindingSource.Current, CObjectView(Of CPivotChar)).Object
        End If

        If aSelectedObject Is Nothing OrElse aSelectedObject.IsRequired Then
            btRemove.Enabled = False
        Else
            btRemove.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Moves the current characteristic from the grid back to the insert pool and makes its
    ''' drop-down item available again. A required characteristic is not moved, and its values stay
    ''' on the object.
    ''' </summary>
    Private Sub btRemove_Click(sender As Object, e As EventArgs) Handles btRemove.Click
        Dim aSelectedObject As CPivotChar = CType(Me.CharDataBindingSource.Current, CObjectView(Of CPivotChar)).Object

        If aSelectedObject IsNot Nothing Then
            If aSelectedObject.IsRequired Then
                btRemove.Enabled = False
            Else
                m_DataCollection.Remove(aSelectedObject)
                m_DataCollectionIns.Add(aSelectedObject)

                SetItemVisibility(aSelectedObject.CharId, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the clicked characteristic from the pool into the grid, found by the CharId in the
    ''' item's Tag, and hides the item. Its earlier values and position are kept.
    ''' </summary>
    Private Sub ddbtInsert_DropDownItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ddbtInsert.DropDownItemClicked
        'select object from standard characteristics
        Dim aSourceObj As CPivotChar = (From p In m_DataCollectionIns Where p.CharId = CStr(e.ClickedItem.Tag)).SingleOrDefault
        If aSourceObj IsNot Nothing Then
            m_DataCollection.Add(aSourceObj)
            m_DataCollectionIns.Remove(aSourceObj)
            SetItemVisibility(aSourceObj.CharId, False)
        End If
    End Sub

    Private Sub chkPivotChart_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPivotChart.CheckedChanged
        ' The chart options are usable only while the chart box is checked.
        lblChartType.Enabled = chkPivotChart.Checked
        cboChartType.Enabled = chkPivotChart.Checked
        chk3D.Enabled = chkPivotChart.Checked
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closing here discards the choices; nothing is saved or built.
        Me.Close()
    End Sub

End Class
