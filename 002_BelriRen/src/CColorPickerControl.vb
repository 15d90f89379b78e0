''' <summary>
''' Adapts the CColorPicker control as the DataGridView editing control for CColorPickerCell. The
''' grid hands it its DataGridView and row index and reads the current color back as Color.Name. It
''' learns of edits through NotifyDataGridViewOfValueChange, which both the ColorChanged handler and
''' OnLeave call to set the changed flag and mark the current cell dirty.
''' </summary>
Public Class CColorPickerControl
    Inherits CColorPicker
    Implements IDataGridViewEditingControl

    Private m_DataGridView As DataGridView
    Private m_IsValueChanged As Boolean = False
    Private m_RowIndex As Integer

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' Only the font is taken from the cell style; its colors and alignment are not applied.
        Font = dataGridViewCellStyle.Font
    End Sub

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return m_DataGridView
        End Get
        Set(ByVal Value As DataGridView)
            m_DataGridView = Value
        End Set
    End Property

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' The formatted value is the color's name, which CColorPickerCell.ParseFormattedValue
            ' turns back into a Color.
            Return Color.Name
        End Get
        Set(ByVal Value As Object)
            Color = Color.Pink
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return m_RowIndex
        End Get
        Set(ByVal Value As Integer)
            m_RowIndex = Value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return m_IsValueChanged
        End Get
        Set(ByVal Value As Boolean)
            m_IsValueChanged = Value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Let the color picker handle the keys listed.
        Select Case keyData And Keys.KeyCode
            Case _
                Keys.Left, _
                Keys.Up, _
                Keys.Down, _
                Keys.Right, _
                Keys.Home, _
                Keys.End, _
                Keys.PageDown, _
                Keys.PageUp
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursor
        End Get
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Color.Name
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' Returning False tells the grid not to re-lay out the editor after each color change.
            Return False
        End Get
    End Property

    Protected Overridable Sub NotifyDataGridViewOfValueChange()
        m_IsValueChanged = True
        ' Without a grid attached, only the local changed flag is set.
        If m_DataGridView IsNot Nothing Then
            ' Marking the current cell dirty lets the grid commit the picker's value when editing
            ' ends.
            m_DataGridView.NotifyCurrentCellDirty(True)
        End If
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        MyBase.OnLeave(e)
        ' Leaving the editor marks the cell dirty whether or not the color changed.
        NotifyDataGridViewOfValueChange()
    End Sub

    Private Sub OnColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ColorChanged
        NotifyDataGridViewOfValueChange()
    End Sub

End Class
