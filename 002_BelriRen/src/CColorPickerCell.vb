' Makes a DataGridView cell that stores a Color, paints it as a swatch followed by the color's
' name, and edits it with a CColorPickerControl. The grid creates the editor from EditType, and
' InitializeEditingControl copies the cell's Color into it. On commit, the editor's formatted
' value (the color name) comes back through ParseFormattedValue. Paint takes both the swatch and
' the text positions from GetDisplayLayout.
Imports System.ComponentModel

Class CColorPickerCell
    Inherits DataGridViewTextBoxCell

    Private m_ColorPicker As CColorPickerControl

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' Get the control 
        m_ColorPicker = DirectCast(DataGridView.EditingControl, CColorPickerControl)

        ' Only a stored Color is copied into the picker; any other value, including an empty cell,
        ' leaves the picker's current color as it was.
        If GetValue(rowIndex) IsNot Nothing AndAlso TypeOf GetValue(rowIndex) Is Color Then
            m_ColorPicker.Color = DirectCast(GetValue(rowIndex), Color)
        End If
    End Sub

    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' Return the type of the editing control that CColorPickerCell uses. 
            Return GetType(CColorPickerControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' Return the type of the value that CColorPickerCell contains. 
            Return GetType(Color)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' Use white as the default value. 
            Return Color.White
        End Get
    End Property

    ' Override the Paint method so that it paints the 
    ' color box and the color name in the cell. 
    Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        ' Paint the base content. 
        formattedValue = Nothing
        ' Clearing formattedValue just above makes the base class paint background and borders but
        ' no text, so the name drawn below is not doubled.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        Dim aColorBoxRect As Rectangle = New Rectangle()
        Dim aTextBoxRect As RectangleF = New RectangleF()
        GetDisplayLayout(cellBounds, aColorBoxRect, aTextBoxRect)
        ' Swatch and name are drawn only when the background part is requested, so a paint call
        ' without it draws neither.
        If (paintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
            ' Paint color area 
            Dim br As SolidBrush
            ' Values that are not a Color, such as Nothing or DBNull, fill the swatch with the
            ' cell's back color instead.
            If value IsNot Nothing AndAlso TypeOf value Is Color Then
                br = New SolidBrush(DirectCast(value, Color))
            Else
                br = New SolidBrush(cellStyle.BackColor)
            End If
            graphics.FillRectangle(br, aColorBoxRect)
            graphics.DrawRectangle(Pens.Black, aColorBoxRect)
            ' The name is drawn only for a real Color; Color.Name gives a known name such as
            ' White, or the hex ARGB digits for a custom color.
            If TypeOf value Is Color Then
                Dim clr As Color = DirectCast(value, Color)
                graphics.DrawString(clr.Name.ToString, cellStyle.Font, Brushes.Black, aTextBoxRect)
            End If
            br.Dispose()
        End If

    End Sub

    ' Override the ParseFormattedValueMethod to parse the formatted value from the control to a valid value. 
    ' From Sender.EditingControlFormattedValue to Sender.EditingControlValue
    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, ByVal formattedValueTypeConverter As TypeConverter, ByVal valueTypeConverter As TypeConverter) As Object
        Dim x As Integer
        ' A custom color's name such as ff102030 parses as hex, so it is passed on as 0xff102030;
        ' a known name such as White fails the hex parse and goes through unchanged.
        If Integer.TryParse(formattedValue.ToString, System.Globalization.NumberStyles.HexNumber, Nothing, x) Then
            Return MyBase.ParseFormattedValue("0x" & formattedValue.ToString, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        Else
            Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End If

    End Function


    ''' <summary>
    ''' Example: a cell at X=10, Y=20, 100 wide and 22 high gives a swatch at 12,21 sized 26 by 18,
    ''' and a text area from left 43, top 23 to right 108, bottom 39.
    ''' </summary>
    Protected Overridable Sub GetDisplayLayout(ByVal aCellRect As Rectangle, ByRef aColorBoxRect As Rectangle, ByRef aTextBoxRect As RectangleF)
        aColorBoxRect.X = aCellRect.X + 2
        aColorBoxRect.Y = aCellRect.Y + 1
        aColorBoxRect.Size = New Size(26, aCellRect.Height - 4)

        aTextBoxRect = RectangleF.FromLTRB(aColorBoxRect.X + aColorBoxRect.Width + 5, aColorBoxRect.Y + 2, aCellRect.X + aCellRect.Width - 2, aColorBoxRect.Y + aColorBoxRect.Height)
    End Sub
End Class
