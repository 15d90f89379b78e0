Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    Private WithEvents tabFormat As System.Windows.Forms.TabPage
    Private WithEvents tabSettings As System.Windows.Forms.TabPage
    Private WithEvents tabFont As System.Windows.Forms.TabPage
    Private WithEvents tabGlobalParameters As System.Windows.Forms.TabPage
    Private WithEvents tlpMonospacedFont As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblFixedFont As System.Windows.Forms.GroupBox
    Private WithEvents tlpProportionalFont As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpFont As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpWindowSize As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpFormatMatrixCells As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpFontButtons As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpGlobalParameters As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tpReadData As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpSettings As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpShortcutKeyF4 As System.Windows.Forms.TableLayoutPanel

    Private WithEvents inpFixedStyle As System.Windows.Forms.TextBox
    Private WithEvents inpFixedCharset As System.Windows.Forms.TextBox
    Private WithEvents inpVariableStyle As System.Windows.Forms.TextBox
    Private WithEvents inpVariableCharset As System.Windows.Forms.TextBox
    Private WithEvents inpIndent As System.Windows.Forms.NumericUpDown
    Private WithEvents inpZoom As System.Windows.Forms.NumericUpDown
    Private WithEvents LevelDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColorDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents Color As CColorPickerColumn
    Private WithEvents tlpWriteData As System.Windows.Forms.TableLayoutPanel
    Private WithEvents ColumnCharDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ColumnValueId As System.Windows.Forms.DataGridViewComboBoxColumn
    Private WithEvents ColumnValueDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Private WithEvents chkRequestImport As System.Windows.Forms.CheckBox
    Private WithEvents chkEmptyDataArea As System.Windows.Forms.CheckBox
    Private WithEvents LevelDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents CColorPickerColumn1 As CColorPickerColumn
    Private WithEvents cboMsgTypeRI As System.Windows.Forms.ComboBox
    Private WithEvents tlpWriteDataCheckBoxes As System.Windows.Forms.TableLayoutPanel
    Private WithEvents cboMsgTypeCEDA As System.Windows.Forms.ComboBox
End Class
