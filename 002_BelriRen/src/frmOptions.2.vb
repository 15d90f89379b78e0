' Options dialog for the workbook. The constructor loads the options settings section, builds the
' designer controls and sets texts, icon and fonts. Initialize must then be called before the form
' is shown: it fills lookup lists for the combo boxes and binds each combo's SelectedValue to a
' property of m_Options. It also builds the global parameter grid for the current aspect, or
' removes that tab when no aspect is available, and builds one hierarchy colour row per level. Any
' exception raised there closes the form and is passed on to the caller.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports SAPConsBase.Configuration
Imports SAPConsBase.PresentationBase
Imports SAPConsBase

Partial Friend Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Attributes"
    ''' <summary>
    ''' One entry per hierarchy level 1 to 12, filled in Initialize and shown in gridColor through
    ''' HierarchyColorDataBindingSource.
    ''' </summary>
    Private m_HierarchyColorDataCollection As New List(Of HierarchyColorData)
    ''' <summary>
    ''' Rows of the global parameter grid, one per visible characteristic of the current aspect;
    ''' cleared before each refill.
    ''' </summary>
    Private m_GlobalParameterDataCollection As New List(Of frmNewMatrix.CCharUI)
    ''' <summary>
    ''' Keys are compared with the invariant culture comparer, which is case-sensitive.
    ''' </summary>
    Private m_ValueIdDescDictionary As New Dictionary(Of String, String)(StringComparer.InvariantCulture)
    ''' <summary>
    ''' Each combo box gets its own list instance even where the entries are identical. Combos bound
    ''' to the same list would share one CurrencyManager, so choosing in one would change the other.
    ''' </summary>
    Private m_MessageModeGetCollection As New List(Of CLookupData(Of MessageModeType, String))
    Private m_MessageModeSetCollection As New List(Of CLookupData(Of MessageModeType, String))
    Private m_MessageModeDisplayCollection As New List(Of CLookupData(Of MessageType, String))
    Private m_MsgTypeRequestImportCollection As New List(Of CLookupData(Of MessageType, String))
    Private m_MsgTypeCheckDataAreaCollection As New List(Of CLookupData(Of MessageType, String))

    ''' <summary>
    ''' Binding target for the message combo boxes; each combo's SelectedValue is bound to one of
    ''' its properties.
    ''' </summary>
    Private m_Options As New COption
    ''' <summary>
    ''' VB array bound is the upper index, so this holds 256 slots, 0 to 255.
    ''' </summary>
    Private m_CharsetDescr(255) As String
#End Region

#Region "New"
    Public Sub New()

        MyBase.New()

        ' Must run before Initialize, which reads FontZoom, IsRequestImportOfData,
        ' RequestImportMessageType and the other values from this section.
        m_OptionsSection = CSettings.LoadOptionsSettings()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' The window icon is the image stored under the key "XLS" in the ribbon's image list.
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images.Item("XLS"))

        'Beschriftungen extern bereitstellen
        Declaration.SetToolTip = ToolTip1
        ' Runs after InitializeComponent because it writes to controls that only exist once the
        ' designer code has created them.
        RuntimeTexts()


        ' Applied after the captions are set, so the font settings also cover the runtime texts.
        Utils.SetFontSettings(Me)

        'hWnd des Anwendungsfenster sichern
        m_OriginalParenthWnd = Utils.FocusChild(Me.Handle)
    End Sub

    ''' <summary>
    ''' Sets the captions that come from the program texts.
    ''' </summary>
    Private Sub RuntimeTexts()
        ' The window title and the settings tab use the same text key.
        Me.Text = Declaration.R3Text("SST")
        tabSettings.Text = Declaration.R3Text("SST")
        ' Default caption only; Initialize appends the aspect ID and description when an aspect is
        ' found.
        lblAspect.Text = Declaration.R3Text("ASP")
        tabHryFormat.Text = Declaration.R3Text("HIE")
        cmdOK.Text = Declaration.R3Text("OKY")
        cmdCancel.Text = Declaration.R3Text("CNL")
        cmdApply.Text = Declaration.R3Text("APL")
    End Sub

#End Region

#Region "public Methods"
    ''' <summary>
    ''' Fills and binds all option controls from the workbook and the settings sections. On any
    ''' exception the form is closed and the exception is rethrown unchanged, so the caller must not
    ''' show the form afterwards.
    ''' </summary>
    Friend Sub Initialize()
        Dim MsgMode As MessageModeType
        Dim MsgTypes As MessageType
        Try
            ' A workbook with a protected structure keeps its character styles, so both style
            ' buttons are disabled.
            If Globals.ThisWorkbook.ProtectStructure = True Then
                'Zeichensätze dürfen nicht verändert werden
                cmdStyle0.Enabled = False
                cmdStyle1.Enabled = False
            End If

            'MessageModeSet
            Dim itmMessageModeSet0 As New CLookupData(Of MessageModeType, String)
            ' The set and get lists carry the same four modes with the same captions, ID0 to ID3.
            itmMessageModeSet0.Key = MessageModeType.ID0
            itmMessageModeSet0.Value = Declaration.R3Text("MM0")
            m_MessageModeSetCollection.Add(itmMessageModeSet0)
            Dim itmMessageModeSet1 As New CLookupData(Of MessageModeType, String)
            itmMessageModeSet1.Key = MessageModeType.ID1
            itmMessageModeSet1.Value = Declaration.R3Text("MM1")
            m_MessageModeSetCollection.Add(itmMessageModeSet1)
            Dim itmMessageModeSet2 As New CLookupData(Of MessageModeType, String)
            itmMessageModeSet2.Key = MessageModeType.ID2
            itmMessageModeSet2.Value = Declaration.R3Text("MM2")
            m_MessageModeSetCollection.Add(itmMessageModeSet2)
            Dim itmMessageModeSet3 As New CLookupData(Of MessageModeType, String)
            itmMessageModeSet3.Key = MessageModeType.ID3
            itmMessageModeSet3.Value = Declaration.R3Text("MM3")
            m_MessageModeSetCollection.Add(itmMessageModeSet3)

            'MessageModeGet
            Dim itmMessageModeGet0 As New CLookupData(Of MessageModeType, String)
            itmMessageModeGet0.Key = MessageModeType.ID0
            itmMessageModeGet0.Value = Declaration.R3Text("MM0")
            m_MessageModeGetCollection.Add(itmMessageModeGet0)
            Dim itmMessageModeGet1 As New CLookupData(Of MessageModeType, String)
            itmMessageModeGet1.Key = MessageModeType.ID1
            itmMessageModeGet1.Value = Declaration.R3Text("MM1")
            m_MessageModeGetCollection.Add(itmMessageModeGet1)
            Dim itmMessageModeGet2 As New CLookupData(Of MessageModeType, String)
            itmMessageModeGet2.Key = MessageModeType.ID2
            itmMessageModeGet2.Value = Declaration.R3Text("MM2")
            m_MessageModeGetCollection.Add(itmMessageModeGet2)
            Dim itmMessageModeGet3 As New CLookupData(Of MessageModeType, String)
            itmMessageModeGet3.Key = MessageModeType.ID3
            itmMessageModeGet3.Value = Declaration.R3Text("MM3")
            m_MessageModeGetCollection.Add(itmMessageModeGet3)

            'MessageModeDisplay
            Dim itmMessageModeDisplay0 As New CLookupData(Of MessageType, String)
            ' The display list offers three choices: quiet, displayed and any message.
            itmMessageModeDisplay0.Key = MessageType.Quiet
            itmMessageModeDisplay0.Value = Declaration.R3Text("MS0")
            m_MessageModeDisplayCollection.Add(itmMessageModeDisplay0)
            Dim itmMessageModeDisplay1 As New CLookupData(Of MessageType, String)
            itmMessageModeDisplay1.Key = MessageType.Displayed
            itmMessageModeDisplay1.Value = Declaration.R3Text("MS1")
            m_MessageModeDisplayCollection.Add(itmMessageModeDisplay1)
            Dim itmMessageModeDisplay2 As New CLookupData(Of MessageType, String)
            itmMessageModeDisplay2.Key = MessageType.Any
            itmMessageModeDisplay2.Value = Declaration.R3Text("MS2")
            m_MessageModeDisplayCollection.Add(itmMessageModeDisplay2)

            'MsgtypeRequestImport
            Dim itmMsgTypeRequestImportInf As New CLookupData(Of MessageType, String)
            ' Request import and the empty data area check both offer only Inform and Warn, with
            ' shared captions.
            itmMsgTypeRequestImportInf.Key = MessageType.Inform
            itmMsgTypeRequestImportInf.Value = Declaration.R3Text("M21")
            m_MsgTypeRequestImportCollection.Add(itmMsgTypeRequestImportInf)
            Dim itmMsgTypeRequestImportWarn As New CLookupData(Of MessageType, String)
            itmMsgTypeRequestImportWarn.Key = MessageType.Warn
            itmMsgTypeRequestImportWarn.Value = Declaration.R3Text("M22")
            m_MsgTypeRequestImportCollection.Add(itmMsgTypeRequestImportWarn)

            'MsgtypeCheckDataArea
            Dim itmMsgTypeCheckDataAreaInf As New CLookupData(Of MessageType, String)
            itmMsgTypeCheckDataAreaInf.Key = MessageType.Inform
            itmMsgTypeCheckDataAreaInf.Value = Declaration.R3Text("M21")
            m_MsgTypeCheckDataAreaCollection.Add(itmMsgTypeCheckDataAreaInf)
            Dim itmMsgTypeCheckDataAreaWarn As New CLookupData(Of MessageType, String)
            itmMsgTypeCheckDataAreaWarn.Key = MessageType.Warn
            itmMsgTypeCheckDataAreaWarn.Value = Declaration.R3Text("M22")
            m_MsgTypeCheckDataAreaCollection.Add(itmMsgTypeCheckDataAreaWarn)


            '==================================================================
            MsgMode = Globals.ThisWorkbook.MessageModeSaveSet

            ' DisplayMember and ValueMember are set before DataSource, so the combo shows the text
            ' and SelectedValue yields the enum key.
            cboMsgModeSet.DisplayMember = "Value"
            cboMsgModeSet.ValueMember = "Key"
            cboMsgModeSet.DataSource = m_MessageModeSetCollection
            cboMsgModeSet.DataBindings.Add("SelectedValue", m_Options, "MsgModeSet")

            ' The workbook value is read into MsgMode first and written into m_Options only after
            ' the binding exists.
            m_Options.MsgModeSet = MsgMode

            MsgMode = Globals.ThisWorkbook.MessageModeSaveGet

            cboMsgModeGet.DisplayMember = "Value"
            cboMsgModeGet.ValueMember = "Key"
            cboMsgModeGet.DataSource = m_MessageModeGetCollection
            cboMsgModeGet.DataBindings.Add("SelectedValue", m_Options, "MsgModeGet")

            m_Options.MsgModeGet = MsgMode

            MsgTypes = Globals.ThisWorkbook.MessageTypesToSave

            cboMsgShowSet.DisplayMember = "Value"
            cboMsgShowSet.ValueMember = "Key"
            cboMsgShowSet.DataSource = m_MessageModeDisplayCollection
            cboMsgShowSet.DataBindings.Add("SelectedValue", m_Options, "MsgShow")

            m_Options.MsgShow = MsgTypes


            '==================================================================
            inpF4.Text = Globals.ThisWorkbook.F4Key

            '==================================================================
            inpZoom.Value = CDec(m_OptionsSection.FontZoom.Value)

            '==================================================================
            chkDisableAutomaticRefresh.Checked = Not Globals.ThisWorkbook.IsAutomaticalRefreshAvailable

            '==================================================================
            chkRequestImport.Checked = m_OptionsSection.IsRequestImportOfData.Value

            ' Only the initial state is set here: an unchecked option starts with its message type
            ' combo disabled.
            If chkRequestImport.Checked = False Then
                cboMsgTypeRI.Enabled = False
            End If

            cboMsgTypeRI.DisplayMember = "Value"
            cboMsgTypeRI.ValueMember = "Key"
            cboMsgTypeRI.DataSource = m_MsgTypeRequestImportCollection
            cboMsgTypeRI.DataBindings.Add("SelectedValue", m_Options, "MsgTypeRI")

            ' The stored message type for request import goes into m_Options after the combo is
            ' bound, as with the message modes.
            m_Options.MsgTypeRI = m_OptionsSection.RequestImportMessageType.Value

            '==================================================================
            chkEmptyDataArea.Checked = m_OptionsSection.IsCheckEmptyDataArea.Value

            If chkEmptyDataArea.Checked = False Then
                cboMsgTypeCEDA.Enabled = False
            End If

            cboMsgTypeCEDA.DisplayMember = "Value"
            cboMsgTypeCEDA.ValueMember = "Key"
            cboMsgTypeCEDA.DataSource = m_MsgTypeCheckDataAreaCollection
            cboMsgTypeCEDA.DataBindings.Add("SelectedValue", m_Options, "MsgTypeCEDA")

            m_Options.MsgTypeCEDA = m_OptionsSection.CheckEmptyDataAreaMessageType.Value

            '==================================================================
            m_AspectID = Globals.ThisWorkbook.AspectId
            ' When the workbook has no aspect yet, the aspect dialog is offered. The ID is read
            ' again only on OK. After Cancel it stays empty, and the global parameter tab is
            ' removed further down.
            If String.IsNullOrEmpty(m_AspectID) Then
                Using frm As New frmAspect()
                    frm.Initialize()
                    If frm.ShowDialog() = DialogResult.OK Then
                        m_AspectID = Globals.ThisWorkbook.AspectId
                    End If
                End Using
            End If

            '==================================================================
            Dim objAspect As CAspectInstance = Nothing
            If String.IsNullOrEmpty(m_AspectID) = False Then
                ' The lookup happens only for a non-empty ID. A lookup that returns Nothing also
                ' leads to removal of the tab.
                objAspect = Globals.ThisWorkbook.SAPConnection.Aspect(m_AspectID)
            End If

            '==================================================================
            If objAspect Is Nothing Then
                ' Removing the tab page hides global parameters completely when no aspect instance
                ' is available.
                TabOptions.Controls.Remove(tabGlobalParameters)
            Else
                '------------------------------------------------------------------
                'Aspect-Id
                Dim strTmp As String = Globals.ThisWorkbook.AspectId
                ' The first three characters are cut off for display. For example "ABC123" becomes
                ' "123"; an ID of three characters or fewer is shown unchanged.
                If strTmp.Length > 3 Then
                    strTmp = strTmp.Substring(3)
                End If

                'Aspect-Beschreibung
                If String.IsNullOrEmpty(Globals.ThisWorkbook.AspectDescription) = False Then
                    ' Caption format is the aspect text, a space, the shortened ID and the
                    ' description in parentheses, e.g. "<ASP> 123 (Sales)".
                    lblAspect.Text = Declaration.R3Text("ASP") & " " & strTmp & " (" & Globals.ThisWorkbook.AspectDescription & ")"
                Else
                    lblAspect.Text = Declaration.R3Text("ASP") & " " & strTmp
                End If

                '------------------------------------------------------------------
                'die globalen Parameter
                Dim objCDocuInstance As CDocuInstance = Globals.ThisWorkbook.SAPConnection.Documentation
                ' Stored value selections for this aspect come from the global parameter settings
                ' of the documentation database. If none exist the element is Nothing and every
                ' row starts with empty values.
                Dim objGlobalParameterConfigAspectElement As CGlobalParameterConfigAspectElement = CSettings.LoadGlobalParametersSettings(objCDocuInstance.Database).GetAspect(m_AspectID, objCDocuInstance.Database)

                m_GlobalParameterDataCollection.Clear()

                ' Hidden characteristics get no row. Each visible one gets its stored value ID and
                ' description, or empty strings when none is configured.
                For Each charUIData As CCharDefinition In Globals.ThisWorkbook.SAPConnection.AspectDefinitionList(m_AspectID)
                    If charUIData.IsVisible Then
                        Dim strValueId As String = String.Empty
                        Dim strValueDesc As String = String.Empty
                        If objGlobalParameterConfigAspectElement Is Nothing = False Then
                            Dim objGlobalParameterConfigCharacteristicElement As CGlobalParameterConfigCharacteristicElement = objGlobalParameterConfigAspectElement.GetCharacteristic(charUIData.CharId)
                            If objGlobalParameterConfigCharacteristicElement Is Nothing = False Then
                                strValueId = objGlobalParameterConfigCharacteristicElement.ValueId
                                strValueDesc = objGlobalParameterConfigCharacteristicElement.ValueDesc
                            End If
                        End If

                        'Neue Zeile mit der gelesenen VALUE-ID

                        Dim globalParameter As New frmNewMatrix.CCharUI(charUIData)

                        globalParameter.CharDesc = charUIData.Description
                        globalParameter.ValueId = strValueId
                        globalParameter.ValueDesc = strValueDesc

                        'mögliche globale Parameter
                        Dim dependantCharIds As IEnumerable(Of String) = Globals.ThisWorkbook.SAPConnection.DependantChar(m_AspectID, globalParameter.CharId, UsageType.Read)

                        ' Dependent characteristic IDs are joined with "@" as separator. For
                        ' example A, B and C give "A@B@C", and no dependants give an empty string.
                        globalParameter.CompoundChar = String.Empty
                        For Each compChar As String In dependantCharIds
                            globalParameter.CompoundChar = String.Concat(globalParameter.CompoundChar, If(String.IsNullOrEmpty(globalParameter.CompoundChar), "", "@"), compChar)
                        Next

                        m_GlobalParameterDataCollection.Add(globalParameter)
                    End If
                Next

                ' The value ID column shows Value texts and stores Key values, like the combo
                ' boxes above.
                ColumnValueId.DisplayMember = "Value"
                ColumnValueId.ValueMember = "Key"

                'Alle Charefinitionen mit ihren globalen Parametern
                Dim globalParameterDataSource As CBindingListView(Of frmNewMatrix.CCharUI) = New CBindingListView(Of frmNewMatrix.CCharUI)(m_GlobalParameterDataCollection)

                ' The grid sees the collection through the binding list view, not as the raw list.
                GlobalParameterDataBindingSource.DataSource = globalParameterDataSource

                'Anzeigetexte für Spaltenüberschriften
                ColumnCharDesc.HeaderText = Declaration.R3Text("CHR")
                ColumnValueId.HeaderText = Declaration.R3Text("VID")
                ColumnValueDesc.HeaderText = Declaration.R3Text("VDE")

            End If


            '==================================================================
            gridColor.Columns(0).HeaderText = Declaration.R3Text("HNL")
            ' Column 0 holds the hierarchy level and column 1 its colour.
            gridColor.Columns(1).HeaderText = Declaration.R3Text("COL")

            Dim hierNodeColorSection As CHierNodeConfigSection = CSettings.LoadHierNodeColorsSettings
            ' Always exactly twelve rows. For each level the first configured element with that
            ' level wins, so duplicates are ignored. A level with no element gets Transparent;
            ' settings with only levels 2 and 5 yield ten transparent rows.
            For intLevel As Integer = 1 To 12
                Dim colorItem As CHierNodeConfigColorElement = Nothing
                For Each objColorItem As CHierNodeConfigColorElement In hierNodeColorSection.HierNodeColors
                    If intLevel = objColorItem.Level Then
                        colorItem = objColorItem
                        Exit For
                    End If
                Next
                If colorItem Is Nothing Then
                    m_HierarchyColorDataCollection.Add(New HierarchyColorData With {.Level = intLevel, .Color = System.Drawing.Color.Transparent})
                Else
                    m_HierarchyColorDataCollection.Add(New HierarchyColorData With {.Level = colorItem.Level, .Color = colorItem.Color})
                End If
            Next

            ' The binding source is assigned after all twelve rows are added, so the grid is
            ' populated from the complete list.
            HierarchyColorDataBindingSource.DataSource = m_HierarchyColorDataCollection

            Dim Indent As Decimal

            ' The indent value from the hierarchy colour settings is converted to Decimal for the
            ' input control.
            Indent = CDec(hierNodeColorSection.IndentBy.Value)

            inpIndent.Value = Indent

            '------------------------------------------------------------------
            'Zeichendaten
            LoadCharsets()

            '------------------------------------------------------------------
            'Einrückung Tabellen
            SetFixedFont()

            '------------------------------------------------------------------
            'Einrückung Dokumentgeschichte
            SetVariableFont()


        Catch ex As Exception
            ' Plain Throw keeps the original stack trace, after the form is closed.
            Close()
            Throw
        End Try

    End Sub
#End Region

#Region "Events"
    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Takes the screen the form is currently on, so the maximum size matches that monitor.
        Dim sc As Screen = Screen.FromControl(Me)  'Where do I screen?
        ' Runs at load, when Width and Height hold the designed opening size, so the form can
        ' never be made smaller than it opened.
        MinimumSize = New Size(Width, Height) 'Dont allow me to shrink below my opening size
        ' The upper limit is the working area of that screen, which excludes the taskbar.
        MaximumSize = New Size(sc.WorkingArea.Width, sc.WorkingArea.Height) 'Or expand larger than these
    End Sub

#End Region

End Class
