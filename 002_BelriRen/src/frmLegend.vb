''' <summary>
''' The grids whose icons frmLegend explains.
''' </summary>
Friend Enum LegendType
    PivotTable
End Enum

''' <summary>
''' Explains the icons of a grid: one line per icon with its meaning.
''' </summary>
Friend Class frmLegend
    Private ReadOnly m_OriginalParenthWnd As Integer

    Public Sub New()
        InitializeComponent()
        m_OriginalParenthWnd = Utils.FocusChild(Handle)
        Utils.SetFontSettings(Me)
        lvLegend.SmallImageList = Globals.Ribbons.SAPRibbon.ImgListMagenta
        cmdOK.Text = Declaration.R3Text("OKY", Nothing)
    End Sub

    ''' <summary>
    ''' Lists the icons of aType. For the pivot table these are the positions of the
    ''' characteristics (frmPivot.CPivotChar.UpdateIcon) and the icon of a characteristic without
    ''' a value.
    ''' </summary>
    Public Sub Adjust(ByVal aType As LegendType)
        lvLegend.Items.Clear()
        Select Case aType
            Case LegendType.PivotTable
                AddLine("row", "ROW")
                AddLine("column", "CLM")
                AddLine("cell", "HDR")
                AddLine("value", "FIX")
                AddLine("space", "NOE")
        End Select
    End Sub

    Private Sub AddLine(ByVal aImageKey As String, ByVal aTextId As String)
        lvLegend.Items.Add(Declaration.R3Text(aTextId, Nothing), aImageKey)
    End Sub

    Private Sub frmLegend_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Utils.FocusParent(Handle, m_OriginalParenthWnd)
    End Sub

End Class
