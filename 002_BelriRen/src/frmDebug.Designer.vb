<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebug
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.chboxTrace = New System.Windows.Forms.CheckBox()
        Me.edTraceFile = New System.Windows.Forms.TextBox()
        Me.btnSelectFile = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboxTraceLevel = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBoxAccess = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.chboxTraceAccess = New System.Windows.Forms.CheckBox()
        Me.GroupBoxR3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.chboxTraceR3 = New System.Windows.Forms.CheckBox()
        Me.chboxTraceNCO = New System.Windows.Forms.CheckBox()
        Me.chboxDebugABAP = New System.Windows.Forms.CheckBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.GroupBoxAccess.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.GroupBoxR3.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnOk, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 2, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 276)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(318, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'btnOk
        '
        Me.btnOk.AutoSize = True
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(169, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(70, 23)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(245, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBoxAccess, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBoxR3, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(318, 276)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel3)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(312, 98)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "General Settings"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.chboxTrace, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.edTraceFile, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.btnSelectFile, 2, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label2, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.cboxTraceLevel, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(306, 79)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'chboxTrace
        '
        Me.chboxTrace.AutoSize = True
        Me.TableLayoutPanel3.SetColumnSpan(Me.chboxTrace, 3)
        Me.chboxTrace.Location = New System.Drawing.Point(3, 3)
        Me.chboxTrace.Name = "chboxTrace"
        Me.chboxTrace.Size = New System.Drawing.Size(89, 17)
        Me.chboxTrace.TabIndex = 0
        Me.chboxTrace.Text = "Log Activities"
        Me.chboxTrace.UseVisualStyleBackColor = True
        '
        'edTraceFile
        '
        Me.edTraceFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.edTraceFile.Location = New System.Drawing.Point(73, 26)
        Me.edTraceFile.Name = "edTraceFile"
        Me.edTraceFile.Size = New System.Drawing.Size(198, 20)
        Me.edTraceFile.TabIndex = 2
        '
        'btnSelectFile
        '
        Me.btnSelectFile.AutoSize = True
        Me.btnSelectFile.Location = New System.Drawing.Point(277, 26)
        Me.btnSelectFile.Name = "btnSelectFile"
        Me.btnSelectFile.Size = New System.Drawing.Size(26, 23)
        Me.btnSelectFile.TabIndex = 3
        Me.btnSelectFile.Text = "..."
        Me.btnSelectFile.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(3, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 27)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Trace Level"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboxTraceLevel
        '
        Me.cboxTraceLevel.FormattingEnabled = True
        Me.cboxTraceLevel.Location = New System.Drawing.Point(73, 55)
        Me.cboxTraceLevel.Name = "cboxTraceLevel"
        Me.cboxTraceLevel.Size = New System.Drawing.Size(101, 21)
        Me.cboxTraceLevel.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 29)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Trace File"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBoxAccess
        '
        Me.GroupBoxAccess.AutoSize = True
        Me.GroupBoxAccess.Controls.Add(Me.TableLayoutPanel4)
        Me.GroupBoxAccess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxAccess.Location = New System.Drawing.Point(3, 107)
        Me.GroupBoxAccess.Name = "GroupBoxAccess"
        Me.GroupBoxAccess.Size = New System.Drawing.Size(312, 42)
        Me.GroupBoxAccess.TabIndex = 1
        Me.GroupBoxAccess.TabStop = False
        Me.GroupBoxAccess.Text = "MS Access"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.Controls.Add(Me.chboxTraceAccess, 0, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(306, 23)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'chboxTraceAccess
        '
        Me.chboxTraceAccess.AutoSize = True
        Me.chboxTraceAccess.Location = New System.Drawing.Point(3, 3)
        Me.chboxTraceAccess.Name = "chboxTraceAccess"
        Me.chboxTraceAccess.Size = New System.Drawing.Size(113, 17)
        Me.chboxTraceAccess.TabIndex = 0
        Me.chboxTraceAccess.Text = "Log Function Calls"
        Me.chboxTraceAccess.UseVisualStyleBackColor = True
        '
        'GroupBoxR3
        '
        Me.GroupBoxR3.AutoSize = True
        Me.GroupBoxR3.Controls.Add(Me.TableLayoutPanel5)
        Me.GroupBoxR3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxR3.Location = New System.Drawing.Point(3, 155)
        Me.GroupBoxR3.Name = "GroupBoxR3"
        Me.GroupBoxR3.Size = New System.Drawing.Size(312, 88)
        Me.GroupBoxR3.TabIndex = 2
        Me.GroupBoxR3.TabStop = False
        Me.GroupBoxR3.Text = "SAP System"
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.AutoSize = True
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.Controls.Add(Me.chboxTraceR3, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.chboxTraceNCO, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.chboxDebugABAP, 0, 2)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 3
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(306, 69)
        Me.TableLayoutPanel5.TabIndex = 0
        '
        'chboxTraceR3
        '
        Me.chboxTraceR3.AutoSize = True
        Me.chboxTraceR3.Location = New System.Drawing.Point(3, 3)
        Me.chboxTraceR3.Name = "chboxTraceR3"
        Me.chboxTraceR3.Size = New System.Drawing.Size(113, 17)
        Me.chboxTraceR3.TabIndex = 0
        Me.chboxTraceR3.Text = "Log Function Calls"
        Me.chboxTraceR3.UseVisualStyleBackColor = True
        '
        'chboxTraceNCO
        '
        Me.chboxTraceNCO.AutoSize = True
        Me.chboxTraceNCO.Location = New System.Drawing.Point(3, 26)
        Me.chboxTraceNCO.Name = "chboxTraceNCO"
        Me.chboxTraceNCO.Size = New System.Drawing.Size(148, 17)
        Me.chboxTraceNCO.TabIndex = 1
        Me.chboxTraceNCO.Text = "Log SAP .NET Connector"
        Me.chboxTraceNCO.UseVisualStyleBackColor = True
        '
        'chboxDebugABAP
        '
        Me.chboxDebugABAP.AutoSize = True
        Me.chboxDebugABAP.Location = New System.Drawing.Point(3, 49)
        Me.chboxDebugABAP.Name = "chboxDebugABAP"
        Me.chboxDebugABAP.Size = New System.Drawing.Size(145, 17)
        Me.chboxDebugABAP.TabIndex = 2
        Me.chboxDebugABAP.Text = "Enable ABAP Debugging"
        Me.chboxDebugABAP.UseVisualStyleBackColor = True
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "txt"
        Me.SaveFileDialog1.Filter = "Text files|*.txt"
        Me.SaveFileDialog1.OverwritePrompt = False
        Me.SaveFileDialog1.Title = "Select tracefile"
        '
        'frmDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(318, 305)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "frmDebug"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Debug options"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.GroupBoxAccess.ResumeLayout(False)
        Me.GroupBoxAccess.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.GroupBoxR3.ResumeLayout(False)
        Me.GroupBoxR3.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxAccess As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxR3 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chboxTrace As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents edTraceFile As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chboxTraceAccess As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chboxTraceR3 As System.Windows.Forms.CheckBox
    Friend WithEvents chboxTraceNCO As System.Windows.Forms.CheckBox
    Friend WithEvents chboxDebugABAP As System.Windows.Forms.CheckBox
    Friend WithEvents btnSelectFile As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboxTraceLevel As System.Windows.Forms.ComboBox
End Class
