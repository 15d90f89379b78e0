' Builds the value dialog's state and routes its actions. The constructor creates empty
' collections and binds them. The Environment setter folds each menu or F4 usage into one of four
' list kinds and shows only the options for that kind. SetExcelInfo records the matrix,
' characteristic and cell, then loads the values. cmdOK_Click writes the selection with the
' routine of that list kind. The m_isInitializing and m_IsLoading flags stop the change handlers
' from reloading while the code itself is setting controls.
Imports System.ComponentModel
Imports SAPConsBase
Imports SAPConsBase.Configuration

Partial Friend Class frmValue
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set while SetExcelInfo fills the controls, so that their change events load nothing.
    ''' </summary>
    Private m_IsLoading As Boolean

    ''' <summary>
    ''' Public and parameterless, as GetInstanceOfNonModalForm creates the form through reflection.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Set before InitializeComponent and the data bindings, so check-state and selection
        ' events raised while the controls are built and bound are ignored by both handlers below.
        m_isInitializing = True
        m_ValueDataCollection = New BindingList(Of CValue)
        m_TextTypesCollection = New BindingList(Of CTextLookupData)
        m_CompoundList = New List(Of CCompound)
        m_CompoundPreset = New List(Of CCharIdValueId)
        m_Filter = String.Empty

        InitializeComponent()

        Utils.SetFontSettings(Me)
        m_OriginalParenthWnd = Utils.FocusChild(Me.Handle)

        m_ColorSection = CSettings.LoadHierNodeColorsSettings()
        ValueDataBindingSource.DataSource = m_ValueDataCollection
        ' The combo starts with these four types in this order; SetExcelInfo appends any other
        ' requested type the first time it is asked for.
        For Each aTextType As TextType In {TextType.None, TextType.Short, TextType.Medium, TextType.Long}
            AddTextType(aTextType)
        Next
        TextsBindingSource.DataSource = m_TextTypesCollection

        cmdOK.Text = Declaration.R3Text("OKY", Nothing)
        cmdCancel.Text = Declaration.R3Text("CNL", Nothing)

        UpdateStatusForFilterItems()
        m_isInitializing = False
    End Sub

    ''' <summary>
    ''' The menu or F4 usage. It is mapped onto the four lists the form reads (values, sets,
    ''' hierarchies, attributes) and shows only the options that apply to that list.
    ''' </summary>
    Friend Property Environment() As UsageType
        Get
            ' m_Environment holds no value until the setter runs. The getter then gives
            ' UsageType.None, which no case in cmdOK_Click matches, so OK only closes the dialog
            ' after the compound check.
            Return m_Environment.GetValueOrDefault(UsageType.None)
        End Get
        Set(ByVal value As UsageType)
            ' For example, SingleValue becomes CharacteristicValues and RngRF becomes
            ' ContextDependentAttributes; any value not listed, such as FICO, is stored as given.
            Select Case value
                Case UsageType.Values, UsageType.ValueSet, UsageType.SingleValue, UsageType.SimpleValue, UsageType.CHAR_VALUE
                    value = UsageType.CharacteristicValues
                Case UsageType.Set, UsageType.SET_values
                    value = UsageType.HierarchySets
                Case UsageType.Hierarchy
                    value = UsageType.HierarchyNodes
                Case UsageType.Attribute, UsageType.RngRF
                    value = UsageType.ContextDependentAttributes
            End Select
            m_Environment = value

            Dim isHierarchy As Boolean = (value = UsageType.HierarchyNodes)
            Dim isAttribute As Boolean = (value = UsageType.ContextDependentAttributes)
            chkAgg.Visible = (value = UsageType.HierarchySets)
            chkFormat.Visible = isHierarchy
            chkColor.Visible = isHierarchy
            chkInvert.Visible = isHierarchy
            FlowLayoutPanelHryLevel.Visible = isHierarchy
            ' The sub-tree button depends on FICO, which the mapping above passes through
            ' unchanged.
            cmdSubTree.Visible = (value = UsageType.FICO)
            chkShowID.Visible = Not isAttribute
            cboText.Visible = Not isAttribute
            flpOrientation.Visible = Not isAttribute
        End Set
    End Property

    ''' <summary>
    ''' The key range of an attribute list; a range of one row and several columns writes the
    ''' attributes across.
    ''' </summary>
    Friend Property ExcelRange() As Excel.Range
        Get
            Return m_Range
        End Get
        Set(ByVal value As Excel.Range)
            m_Range = value
            ' A1:D1 (one row, four columns) is horizontal; A1:A4, a single cell A1 or Nothing all
            ' give False.
            m_IsHorizontal = value IsNot Nothing AndAlso value.Rows.Count = 1 AndAlso value.Columns.Count > 1
        End Set
    End Property

    ''' <summary>
    ''' The cell the values are written from.
    ''' </summary>
    Friend ReadOnly Property ActiveCell() As Excel.Range
        Get
            Return m_ActiveCell
        End Get
    End Property

    ''' <summary>
    ''' Takes the matrix, characteristic and cell to work on, and loads the dependencies and the
    ''' value list. Environment must be set before.
    ''' </summary>
    Friend Sub SetExcelInfo(ByVal aMatrixHeader As CMatrixHeader, ByVal aCharId As String, ByVal aCell As Excel.Range,
                            ByVal aCompound As IEnumerable(Of CCharIdValueId), ByVal aIsF4Help As Boolean,
                            ByVal aPreset As String, ByVal aTextType As TextType)
        ' The Finally clears the flag even when a step throws, so a failed load does not leave the
        ' handlers ignoring the user's later changes.
        m_IsLoading = True
        Try
            m_MatrixHeader = aMatrixHeader
            m_CharId = aCharId
            m_ActiveCell = aCell
            ' aCell must not be Nothing; its worksheet is read at once.
            m_ActiveSheet = aCell.Worksheet
            m_IsF4Help = aIsF4Help
            m_Preset = aPreset
            m_PresetSub = String.Empty
            m_Filter = String.Empty
            tbtxtFilter.Text = String.Empty
            m_CharValues = Nothing
            ' Matched ignoring case (the True argument); with no match m_Characteristic stays
            ' Nothing and the description below falls back to the raw id.
            m_Characteristic = aMatrixHeader.Characteristics.FirstOrDefault(Function(x) String.Compare(x.CharId, aCharId, True) = 0)

            m_CompoundPreset.Clear()
            If aCompound IsNot Nothing Then
                m_CompoundPreset.AddRange(aCompound)
            End If

            ' All three names stand for "no text" in the callers.
            If aTextType = TextType.Notext OrElse aTextType = TextType.ttNone Then
                aTextType = TextType.None
            End If
            ' Moving the binding position changes the combo selection;
            ' cboText_SelectedIndexChanged returns early because m_IsLoading is still set, so no
            ' second load starts here.
            Dim aItem As CTextLookupData = m_TextTypesCollection.FirstOrDefault(Function(x) x.Key = aTextType)
            If aItem Is Nothing Then
                aItem = AddTextType(aTextType)
            End If
            TextsBindingSource.Position = m_TextTypesCollection.IndexOf(aItem)
            m_TextType = aTextType
            m_OriginalF4TextType = aTextType

            If m_Characteristic IsNot Nothing Then
                lblDescription.Text = m_Characteristic.CharDesc
            Else
                lblDescription.Text = aCharId
            End If
            Me.Text = lblDescription.Text
            ' F4 help returns one value, so only then is the grid limited to a single selected
            ' row.
            gridData.MultiSelect = Not aIsF4Help

            ' Added only when the tab control does not already hold it, so repeated calls never
            ' duplicate the tab.
            If Not tabMain.TabPages.Contains(Tab2_Compound) Then
                tabMain.TabPages.Add(Tab2_Compound)
            End If
            UpdateStatusForFilterItems()
        Finally
            m_IsLoading = False
        End Try

        ' Runs after m_IsLoading is cleared, outside the Try, so load errors reach the caller;
        ' values are read only when FillCompound returns True.
        If FillCompound() Then
            GetCharacteristicValues()
        End If
    End Sub

    Private Function AddTextType(ByVal aTextType As TextType) As CTextLookupData
        Dim aItem As New CTextLookupData With {.Key = aTextType, .Value = aTextType.ToString()}
        m_TextTypesCollection.Add(aItem)
        Return aItem
    End Function

    ''' <summary>
    ''' Writes the selected entries with the routine of the current list and closes the dialog.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim aCompoundList As New List(Of CCharIdValueId)

        ' When the compound entries cannot be turned into a list, the dialog stays open on the
        ' compound tab for correction.
        If Not CreateCompoundList(aCompoundList) Then
            tabMain.SelectedTab = Tab2_Compound
            Exit Sub
        End If

        Try
            Select Case Environment
                Case UsageType.CharacteristicValues
                    SingleValues()
                Case UsageType.HierarchySets
                    SetValues(aCompoundList)
                Case UsageType.HierarchyNodes
                    HierarchyValues(aCompoundList)
                Case UsageType.ContextDependentAttributes
                    AttributeValues(aCompoundList)
            End Select
        Catch ex As Exception
            ' On a failed write the message is shown and the method returns before Close, keeping
            ' the user's selection in the dialog.
            m_Log.Error("cmdOK_Click", ex)
            MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub chkOption_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAgg.CheckStateChanged, chkShowID.CheckStateChanged
        ' Redraws the already loaded list without asking the server; before the first load
        ' (m_CharValues Nothing) nothing happens.
        If Not m_isInitializing AndAlso Not m_IsLoading AndAlso m_CharValues IsNot Nothing Then
            ShowValueList()
        End If
    End Sub

    ''' <summary>
    ''' A new text type reloads the list, as the texts come from the server in that type.
    ''' </summary>
    Private Sub cboText_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboText.SelectedIndexChanged
        ' SelectedValue may not be a TextType while the combo is being bound, so such calls are
        ' skipped along with those during construction and loading.
        If m_isInitializing OrElse m_IsLoading OrElse cboText.SelectedValue Is Nothing OrElse Not TypeOf cboText.SelectedValue Is TextType Then
            Exit Sub
        End If
        Dim aTextType As TextType = CType(cboText.SelectedValue, TextType)
        ' Reselecting the current type sends no request.
        If aTextType = m_TextType Then
            Exit Sub
        End If
        ' Stored before the request; if it fails, the error is shown and m_TextType keeps the new
        ' type, so selecting it again makes no new attempt.
        m_TextType = aTextType
        If m_MatrixHeader IsNot Nothing Then
            Try
                GetCharacteristicValues()
            Catch ex As Exception
                m_Log.Error("cboText_SelectedIndexChanged", ex)
                MessageBox.Show(ex.Message, Declaration.R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

End Class
