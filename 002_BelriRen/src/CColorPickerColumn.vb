''' <summary>
''' Makes a grid column whose cells are CColorPickerCell; the constructor supplies one as template,
''' and CellTemplate rejects any other cell type with InvalidCastException while still accepting
''' Nothing.
''' </summary>
Class CColorPickerColumn
    Inherits DataGridViewColumn

    Public Sub New()
        MyBase.New(New CColorPickerCell())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Ensure that the cell used for the template is a CColorPickerCell. 
            If value IsNot Nothing AndAlso Not GetType(CColorPickerCell).IsAssignableFrom(value.[GetType]()) Then
                Throw New InvalidCastException("Must be a CColorPicker")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class
