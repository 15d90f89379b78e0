''' <summary>
''' Check box cell painted flat: a plain square with a tick, without the themed 3D look.
''' </summary>
Public Class CDataGridViewCheckBoxCellFlat
    Inherits DataGridViewCheckBoxCell

    Public Sub New()
        ' Flat style is set for the base painting as well.
        FlatStyle = FlatStyle.Flat
    End Sub

    Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal elementState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        ' The base paints background, border, selection and focus but no check box.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts And Not DataGridViewPaintParts.ContentForeground)
        ' When the caller did not ask for the content foreground, the base painting is all that is
        ' needed.
        If (paintParts And DataGridViewPaintParts.ContentForeground) = 0 Then
            Exit Sub
        End If
        ' The box is 13 pixels at most and 4 pixels smaller than the cell's shorter side. A 40x10
        ' cell gives min(13, 6) = 6, while a 40x4 cell gives 0, so nothing is drawn.
        Dim lSize As Integer = Math.Min(13, Math.Min(cellBounds.Width, cellBounds.Height) - 4)
        If lSize <= 0 Then
            Exit Sub
        End If
        ' The box is centred in the cell; a 100-pixel-wide cell with a 13-pixel box starts 43
        ' pixels in.
        Dim lBox As New Rectangle(cellBounds.X + (cellBounds.Width - lSize) \ 2, cellBounds.Y + (cellBounds.Height - lSize) \ 2, lSize, lSize)
        Dim lSelected As Boolean = (elementState And DataGridViewElementStates.Selected) <> 0
        ' The selection fore colour keeps the box visible on the selection background.
        Dim lColor As Color = If(lSelected, cellStyle.SelectionForeColor, cellStyle.ForeColor)
        Using lPen As New Pen(lColor)
            graphics.DrawRectangle(lPen, lBox)
            ' And binds tighter than OrElse, so a tick is drawn for CheckState.Checked or Boolean
            ' True. Indeterminate, False and Nothing leave the box empty.
            If TypeOf formattedValue Is CheckState AndAlso CType(formattedValue, CheckState) = CheckState.Checked OrElse TypeOf formattedValue Is Boolean AndAlso CBool(formattedValue) Then
                lPen.Width = 2
                ' For a 13-pixel box at (0,0), the tick runs through (2,6), (5,10) and (11,2).
                graphics.DrawLines(lPen, New Point() {New Point(lBox.X + 2, lBox.Y + lSize \ 2), New Point(lBox.X + lSize \ 2 - 1, lBox.Bottom - 3), New Point(lBox.Right - 2, lBox.Y + 2)})
            End If
        End Using
    End Sub

End Class
