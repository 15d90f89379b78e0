' Dialog that shows a list of CValue items in a grid and lets the user pick one or, with
' CanSelectMultipleRows, several rows. The caller must call SetData before showing the form: it
' sets the caption, sizes the Value column, binds the data and stores the row indexes to
' preselect, which the Shown handler then applies. After the dialog closes, the caller reads
' SelectedRowIndexes. The value Utils.FocusChild returns during construction is kept and passed
' back to Utils.FocusParent when the form closes. OK is enabled only while a row is selected, and
' double-clicking the grid acts as OK.
#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports SAPConsBase
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging

''' <summary>
''' Represents a form that can be used to select one of the given values. 
''' </summary>
''' <remarks></remarks>
Partial Friend Class frmValueSelector

    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmValueSelector))

    ''' <summary>
    ''' Returned by Utils.FocusChild in the constructor and handed back to Utils.FocusParent in
    ''' FormClosing.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer
    ''' <summary>
    ''' Written by SetData and read by the Shown handler, so SetData has to run before the form is
    ''' shown.
    ''' </summary>
    Private m_SelectedRowIndexes As IEnumerable(Of Integer)

#Region "Construction and Destruction"


    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs after InitializeComponent so the form's Handle and controls exist when they are
        ' used.
        m_OriginalParenthWnd = Utils.FocusChild(Handle)

        Initialize()

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads the icon and the localized button texts, column headers and tooltips; if any step
    ''' fails, it closes the form and rethrows, so construction fails.
    ''' </summary>
    Private Sub Initialize()

        Try

            Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

            'Localization
            btnOk.Text = R3Text("OKY", Nothing)
            btnCancel.Text = R3Text("CNL", Nothing)

            ValueDataGridViewTextBoxColumn.HeaderText = R3Text("ID_", Nothing)
            DescriptionDataGridViewTextBoxColumn.HeaderText = R3Text("DES", Nothing)

            'ToolTips
            ToolTip1.SetToolTip(btnOk, R3Text("900", Nothing))
            ToolTip1.SetToolTip(btnCancel, R3Text("901", Nothing))
            ToolTip1.SetToolTip(gridData, R3Text("915", Nothing))

        Catch
            Me.Close()
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Negative indexes are skipped. The first valid index becomes the binding position, which
    ''' makes it the current row, and every valid index is selected. Example: {-1, 3, 5} puts the
    ''' position on row 3 and selects rows 3 and 5.
    ''' </summary>
    Private Sub frmValueSelector_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown

        Dim lv_FirstSelectedRowIndex As Boolean = True

        'Make sure nothing is selected now (in case this form is shown again).
        gridData.Rows(0).Selected = False

        For Each lv_RowIndex As Integer In m_SelectedRowIndexes

            If lv_RowIndex >= 0 Then

                If lv_FirstSelectedRowIndex Then
                    lv_FirstSelectedRowIndex = False
                    BindingSourceData.Position = lv_RowIndex
                End If

                gridData.Rows(lv_RowIndex).Selected = True
            End If

        Next

    End Sub

    ''' <summary>
    ''' Errors from restoring focus are logged and swallowed, so they do not interrupt closing.
    ''' </summary>
    Private Sub frmValueSelector_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Try
            Utils.FocusParent(Me.Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmSelectValueIds_FormClosing", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Throws for an empty charId or a Nothing data or index sequence; otherwise it prepares the
    ''' grid without selecting anything yet.
    ''' </summary>
    Public Sub SetData(ByVal aCharId As String, ByVal aData As IEnumerable(Of CValue), ByVal aSelectedRowIndexes As IEnumerable(Of Integer))
        If String.IsNullOrEmpty(aCharId) Then
            Throw New ArgumentException("Parameter aCharId is empty string or nothing.")
        End If

        If aData Is Nothing Then
            Throw New ArgumentNullException("aData", "Parameter aData is nothing.")
        End If

        If aSelectedRowIndexes Is Nothing Then
            Throw New ArgumentNullException("aSelectedRowIndexes", "Parameter aSelectedRowIndexes is nothing.")
        End If

        Dim lv_Graphics As Graphics
        Dim lv_Size As Integer
        Dim lv_MaxSize As Integer

        lv_Graphics = CreateGraphics()

        Text = R3Message("VTV", Globals.ThisWorkbook.LocalCache.GetText(String.Empty, aCharId, TextType.ValueId, String.Empty), Nothing, Nothing)

        'Calculate width needed for Value column.
        For Each lv_Value As CValue In aData
            ' Each value is measured in the grid's font, and the widest result plus 5 pixels
            ' becomes the column width. Example: a longest value of 87 pixels gives a width of 92.
            lv_Size = lv_Graphics.MeasureString(lv_Value.Value, gridData.Font).ToSize.Width

            If lv_Size > lv_MaxSize Then lv_MaxSize = lv_Size
        Next
        lv_Graphics.Dispose()

        ' Switching off auto-size keeps the computed width from being overridden by the column's
        ' sizing mode.
        ValueDataGridViewTextBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
        ValueDataGridViewTextBoxColumn.Width = lv_MaxSize + 5

        BindingSourceData.DataSource = aData

        'The selected rows must be found after the data is set in the bindingsource.
        m_SelectedRowIndexes = aSelectedRowIndexes.ToArray()

    End Sub

#End Region

#Region "Properties"

    Public Property CanSelectMultipleRows() As Boolean
        Get
            Return gridData.MultiSelect
        End Get
        Set(ByVal value As Boolean)
            gridData.MultiSelect = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the list from the grid's currently selected rows and sorts it ascending, so the order
    ''' does not depend on the order of clicking. Example: selecting row 4 and then row 1 returns
    ''' {1, 4}.
    ''' </summary>
    Public ReadOnly Property SelectedRowIndexes As IEnumerable(Of Integer)
        Get
            Dim lv_SelectedRowIndexes As New List(Of Integer)(gridData.SelectedRows.Count)

            For Each lv_DataGridViewRow As DataGridViewRow In gridData.SelectedRows
                lv_SelectedRowIndexes.Add(lv_DataGridViewRow.Index)
            Next

            lv_SelectedRowIndexes.Sort()

            Return lv_SelectedRowIndexes

        End Get
    End Property

#End Region


    Private Sub gridData_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridData.SelectionChanged
        btnOk.Enabled = gridData.SelectedRows.Count > 0
    End Sub

    ''' <summary>
    ''' Goes through the OK button, so a double-click does nothing while no row is selected.
    ''' </summary>
    Private Sub gridData_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridData.DoubleClick
        If btnOk.Enabled Then
            btnOk.PerformClick()
        End If
    End Sub

End Class
