<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLegend
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvLegend = New System.Windows.Forms.ListView()
        Me.ColumnIcon = New System.Windows.Forms.ColumnHeader()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvLegend
        '
        Me.lvLegend.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnIcon})
        Me.lvLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvLegend.FullRowSelect = True
        Me.lvLegend.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvLegend.Location = New System.Drawing.Point(0, 0)
        Me.lvLegend.MultiSelect = False
        Me.lvLegend.Name = "lvLegend"
        Me.lvLegend.Size = New System.Drawing.Size(244, 138)
        Me.lvLegend.TabIndex = 0
        Me.lvLegend.UseCompatibleStateImageBehavior = False
        Me.lvLegend.View = System.Windows.Forms.View.Details
        '
        'ColumnIcon
        '
        Me.ColumnIcon.Width = 220
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdOK.Location = New System.Drawing.Point(0, 138)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(244, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK D"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmLegend
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(244, 161)
        Me.Controls.Add(Me.lvLegend)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmLegend"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Legend"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lvLegend As System.Windows.Forms.ListView
    Private WithEvents ColumnIcon As System.Windows.Forms.ColumnHeader
    Private WithEvents cmdOK As System.Windows.Forms.Button
End Class
