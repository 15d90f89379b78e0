' Declares the controls and private state of a Windows Forms dialog class. The dialog works
' against Excel through interop and against data types from the SAPConsBase and SAPConsAccess
' libraries. Dispose releases the designer's component container before handing off to the base
' form. The control fields are declared WithEvents, so methods of the class can attach to their
' events with Handles clauses. The private fields hold the dialog's working state: bound value and
' text lists, the chosen characteristic and matrix header, presets and filter text, and the Excel
' sheet, cell and range it reads or writes.
#Region "Imports"
Imports System.Windows.Forms
Imports SAPConsBase
Imports SAPConsBase.Language
Imports System.ComponentModel
Imports System.ComponentModel.Design.ObjectSelectorEditor
Imports SAPConsBase.CSingleton
Imports SAPConsBase.Logging
Imports SAPConsAccess
Imports BelriRen.CTools
Imports Excel = Microsoft.Office.Interop.Excel
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmValue
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only on an explicit Dispose call, not on finalization. The Nothing
        ' check keeps a form with no designer components from throwing a NullReferenceException
        ' here.
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs whether or not Disposing is True, so the base form still releases its window handle
        ' and other resources on the finalizer path.
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Unlike the controls below it, ToolTip1 is declared without WithEvents, so no Handles clause
    ''' can bind to its events.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdSubTree As System.Windows.Forms.Button
    Public WithEvents tbButtonSelectAll As System.Windows.Forms.ToolStripButton
    Public WithEvents tbButtonUnselectAll As System.Windows.Forms.ToolStripButton
    Public WithEvents TbSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tbButtonClearFilter As System.Windows.Forms.ToolStripButton
    Public WithEvents tbButtonPosition As System.Windows.Forms.ToolStripButton
    Public WithEvents TbSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tbButtonExpand As System.Windows.Forms.ToolStripButton
    Public WithEvents ButtonToolbar As System.Windows.Forms.ToolStrip
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents chkInvert As System.Windows.Forms.CheckBox
    Public WithEvents cboText As System.Windows.Forms.ComboBox
    Public WithEvents optHorizontal As System.Windows.Forms.RadioButton
    Public WithEvents optVertical As System.Windows.Forms.RadioButton
    Public WithEvents chkAgg As System.Windows.Forms.CheckBox
    Public WithEvents chkColor As System.Windows.Forms.CheckBox
    Public WithEvents chkFormat As System.Windows.Forms.CheckBox
    Public WithEvents chkShowID As System.Windows.Forms.CheckBox
    Public WithEvents lblShowLevel As System.Windows.Forms.Label
    Public WithEvents ToolbarImageList As System.Windows.Forms.ImageList
    ''' <summary>
    ''' From here on the controls are Friend rather than Public, so they can be reached only from
    ''' within this assembly.
    ''' </summary>
    Friend WithEvents Tab1_Values As System.Windows.Forms.TabPage
    Friend WithEvents Tab2_Compound As System.Windows.Forms.TabPage
    Friend WithEvents Panel1_Values As System.Windows.Forms.Panel
    Friend WithEvents groupControl As System.Windows.Forms.GroupBox
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents gridData As System.Windows.Forms.DataGridView
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel2_Dependencies As System.Windows.Forms.Panel
    Friend WithEvents gridCompound As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TextsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents numLevel As System.Windows.Forms.NumericUpDown
    Friend WithEvents gridcolCharDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A combo box column, so each row's value cell offers a drop-down list instead of free text.
    ''' </summary>
    Friend WithEvents gridcolValue As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents gridcolCharId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents flpOrientation As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FlowLayoutPanelHryLevel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tbtxtFilter As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbButtonApplyFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbDdBtFilter As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsMenuID As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsMenuDescription As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ValueDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DescriptionDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueIdDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TextDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn

#Region "Fields"
    ''' <summary>
    ''' Shared, so every instance of the form writes through one logger that is created once for the
    ''' type.
    ''' </summary>
    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmValue))

    ''' <summary>
    ''' ReadOnly fixes only the reference after construction; items can still be added or removed.
    ''' BindingList raises ListChanged on such edits, which lets controls bound to it refresh.
    ''' </summary>
    Private ReadOnly m_ValueDataCollection As BindingList(Of CValue)
    Private ReadOnly m_TextTypesCollection As BindingList(Of CTextLookupData)
    Private ReadOnly m_CompoundList As List(Of CCompound)

    Private m_MatrixHeader As CMatrixHeader
    Private m_CharId As String
    Private m_Characteristic As CCharacteristic

    Private m_LastSelectedValue As String

    ''' <summary>
    ''' Nothing here means no usage type has been set, so readers must test HasValue before taking
    ''' Value.
    ''' </summary>
    Private m_Environment As System.Nullable(Of UsageType)
    Private m_IsSelectOnly As Boolean
    Private m_IsF4Help As Boolean

    ''' <summary>
    ''' These are Excel COM objects obtained through interop. They stay valid only while the
    ''' workbook and sheet they point into remain open.
    ''' </summary>
    Private m_ActiveSheet As Excel.Worksheet
    Private m_ActiveCell As Excel.Range
    Private m_Range As Excel.Range
    Private m_IsHorizontal As Boolean

    ''' <summary>
    ''' Held as IEnumerable, so it may be a lazily evaluated query that runs again on each
    ''' enumeration rather than a stored list.
    ''' </summary>
    Private m_CharValues As IEnumerable(Of CValue)
    Private m_TextType As TextType
    ''' <summary>
    ''' Kept apart from m_TextType, so the text type in force when the F4 case began can still be
    ''' read after the user changes the current one.
    ''' </summary>
    Private m_OriginalF4TextType As TextType
    Private ReadOnly m_CompoundPreset As List(Of CCharIdValueId)
    Private m_Preset As String
    Private m_PresetSub As String
    Private m_Filter As String
    Private m_IsShortcut As Boolean

    ''' <summary>
    ''' ReadOnly Boolean fields can be set only in a constructor or initializer. Without one they
    ''' remain False for the form's whole life.
    ''' </summary>
    Private ReadOnly m_isInitializing As Boolean
    Private ReadOnly m_OriginalParenthWnd As Integer
    Private m_ColorSection As Configuration.CHierNodeConfigSection

#End Region

End Class
