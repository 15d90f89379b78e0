' Shows and edits the add-in's logging configuration: whether tracing is on, the trace file, the
' trace level, and which extra loggers and flags are active. The constructor reads the stored
' logger section into the controls. On OK, btnOk_Click empties that section, rebuilds it from the
' controls, saves it and applies it to the running logging. UpdateEnabledStatuses ties the editing
' controls to the main trace checkbox. The value FocusChild returns at construction is passed back
' to FocusParent when the form closes.
Imports SAPConsBase.Configuration
Imports SAPConsBase.Logging
Imports SAPConsBase.Logging.Core
Imports System.Configuration
Imports System.IO

Friend Class frmDebug

    Private Shared ReadOnly m_Log As ILog = CLogManager.GetLogger(GetType(frmDebug))

    ''' <summary>
    ''' Set once in the constructor from FocusChild and used only in frmDebug_FormClosing.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer
    ''' <summary>
    ''' The root logger refers to this appender name, and the constructor reads the trace file path
    ''' back from the appender with this name.
    ''' </summary>
    Const RegularAppenderName As String = "RegularAppender"
    ''' <summary>
    ''' Only the SAPR3_LOGGER entry refers to this appender, so R3 output goes to its own file.
    ''' </summary>
    Const R3AppenderName As String = "R3Appender"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        m_Log.Info("Debug options: start")

        SetFontSettings(Me)

        m_OriginalParenthWnd = FocusChild(Handle)

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = ToIcon(Globals.Ribbons.SAPRibbon.ImgListMagenta.Images("XLS"))

        ' Binding a dictionary through a BindingSource makes each combo item a KeyValuePair(Of
        ' CLevel, String). That is why DisplayMember is "Value", ValueMember is "Key", and
        ' btnOk_Click casts SelectedItem to KeyValuePair.
        Dim logLevels As New Dictionary(Of CLevel, String)
        logLevels.Add(CLevel.All, CLevel.All.DisplayName)
        logLevels.Add(CLevel.Performance, CLevel.Performance.DisplayName)
        logLevels.Add(CLevel.Debug, CLevel.Debug.DisplayName)
        logLevels.Add(CLevel.Info, CLevel.Info.DisplayName)
        logLevels.Add(CLevel.Warn, CLevel.Warn.DisplayName)
        logLevels.Add(CLevel.Error, CLevel.Error.DisplayName)

        cboxTraceLevel.DataSource = New BindingSource(logLevels, Nothing)
        cboxTraceLevel.DisplayMember = "Value"
        cboxTraceLevel.ValueMember = "Key"

        ' Load initial data
        Dim excelLoggerSection As CLoggerConfigSection = CSettings.LoadLoggerConfig()
        ' A root level of Off means tracing is off as a whole, so every control is cleared and the
        ' per-logger entries are ignored.
        If excelLoggerSection.RootLogger.Level.Value = CLevel.Off Then
            chboxTrace.Checked = False
            edTraceFile.Text = String.Empty
            chboxTraceAccess.Checked = False
            chboxTraceR3.Checked = False
            chboxTraceNCO.Checked = False
            chboxDebugABAP.Checked = False
        Else
            Dim traceFileAppender As CLoggerConfigAppenderElement = excelLoggerSection.Appenders.GetAppender(RegularAppenderName)
            If traceFileAppender IsNot Nothing Then
                edTraceFile.Text = traceFileAppender.File.Value
            Else
                edTraceFile.Text = String.Empty
            End If

            ' The entry named after the add-in assembly drives the main checkbox and the level. If
            ' that entry is missing, the checkbox is unchecked and the combo falls back to All.
            Dim loggerConfigElement As CLoggerConfigLoggerElement = excelLoggerSection.Loggers.GetLoggerConfigElement(GetType(ThisWorkbook).Assembly.GetName().Name)
            Dim logLevel As CLevel = If(loggerConfigElement Is Nothing, Nothing, loggerConfigElement.Level.Value)
            chboxTrace.Checked = If(logLevel Is Nothing, False, logLevel <> CLevel.Off)
            cboxTraceLevel.SelectedValue = If(logLevel Is Nothing, CLevel.All, logLevel)

            loggerConfigElement = excelLoggerSection.Loggers.GetLoggerConfigElement("ACCESS_LOGGER")
            logLevel = If(loggerConfigElement Is Nothing, Nothing, loggerConfigElement.Level.Value)
            chboxTraceAccess.Checked = If(logLevel Is Nothing, False, logLevel <> CLevel.Off)

            loggerConfigElement = excelLoggerSection.Loggers.GetLoggerConfigElement("SAPR3_LOGGER")
            logLevel = If(loggerConfigElement Is Nothing, Nothing, loggerConfigElement.Level.Value)
            chboxTraceR3.Checked = If(logLevel Is Nothing, False, logLevel <> CLevel.Off)

            ' The NCO and ABAP flags are only read back while the root logger is not Off.
            ' Otherwise they show unchecked.
            chboxTraceNCO.Checked = excelLoggerSection.CanLogNCO.Value
            chboxDebugABAP.Checked = excelLoggerSection.CanDebugABAP.Value

        End If

        ' Called explicitly because setting Checked to a value it already has raises no
        ' CheckedChanged event.
        UpdateEnabledStatuses()

    End Sub

    Private Sub btnSelectFile_Click(sender As Object, e As EventArgs) Handles btnSelectFile.Click

        Try
            ' Pre-fills the dialog with the current path. Cancelling leaves the text box
            ' unchanged.
            SaveFileDialog1.FileName = edTraceFile.Text
            If SaveFileDialog1.ShowDialog = DialogResult.OK Then
                Me.edTraceFile.Text = SaveFileDialog1.FileName
            End If
        Catch ex As Exception
            m_Log.Error("btnOk_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click

        Try
            Dim excelLoggerSection As CLoggerConfigSection = CSettings.LoadLoggerConfig()
            Dim appender As CLoggerConfigAppenderElement
            Dim loggerCfgItem As CLoggerConfigLoggerElement

            ' Validation runs before the section is changed. The exception reaches the Catch
            ' block, which shows the message and keeps the dialog open.
            If Me.chboxTrace.Checked AndAlso String.IsNullOrEmpty(edTraceFile.Text) Then
                Throw New ApplicationException("Select the log file.")
            Else
                ' Resets the section to a fully disabled baseline: root Off, no appenders, no
                ' loggers, both flags false. With tracing unchecked, this baseline is exactly what
                ' gets saved.
                excelLoggerSection.RootLogger.Level.Value = CLevel.Off
                excelLoggerSection.RootLogger.AppenderRef.Value = String.Empty
                While excelLoggerSection.Appenders.Count > 0
                    excelLoggerSection.Appenders.RemoveAt(0)
                End While
                While excelLoggerSection.Loggers.Count > 0
                    excelLoggerSection.Loggers.RemoveAt(0)
                End While
                excelLoggerSection.CanLogNCO.Value = False
                excelLoggerSection.CanDebugABAP.Value = False

                If Me.chboxTrace.Checked Then

                    ' If nothing is selected, SelectedItem is Nothing and CType yields a default
                    ' KeyValuePair whose Key is Nothing, which the next check catches.
                    Dim traceLevel As CLevel = CType(cboxTraceLevel.SelectedItem, KeyValuePair(Of CLevel, String)).Key

                    If traceLevel Is Nothing Then
                        Throw New ApplicationException("Select the tracing level.")
                    End If

                    excelLoggerSection.RootLogger.Level.Value = traceLevel
                    excelLoggerSection.RootLogger.AppenderRef.Value = RegularAppenderName

                    appender = New CLoggerConfigAppenderElement
                    appender.Name = RegularAppenderName
                    appender.Type = GetType(CTxtFileRollingAppender).FullName
                    appender.File.Value = edTraceFile.Text
                    excelLoggerSection.Appenders.Add(appender)

                    appender = New CLoggerConfigAppenderElement
                    appender.Name = R3AppenderName
                    appender.Type = GetType(CTxtFileRollingAppender).FullName
                    ' For example, C:\logs\trace.log gives C:\logs\trace.trc, so the R3 file sits
                    ' beside the main trace file.
                    appender.File.Value = Path.ChangeExtension(edTraceFile.Text, "trc")
                    excelLoggerSection.Appenders.Add(appender)

                    loggerCfgItem = New CLoggerConfigLoggerElement
                    loggerCfgItem.Name = GetType(ThisWorkbook).Assembly.GetName().Name
                    loggerCfgItem.Level.Value = traceLevel
                    excelLoggerSection.Loggers.Add(loggerCfgItem)

                    loggerCfgItem = New CLoggerConfigLoggerElement
                    loggerCfgItem.Name = "ACCESS_LOGGER"
                    ' The entry is written even when unchecked, with level Off, so the constructor
                    ' finds it and reads the checkbox state back.
                    loggerCfgItem.Level.Value = If(chboxTraceAccess.Checked, traceLevel, CLevel.Off)
                    excelLoggerSection.Loggers.Add(loggerCfgItem)

                    loggerCfgItem = New CLoggerConfigLoggerElement
                    loggerCfgItem.Name = "SAPR3_LOGGER"
                    loggerCfgItem.Level.Value = If(chboxTraceR3.Checked, traceLevel, CLevel.Off)
                    ' Only this logger gets its own AppenderRef. The other loggers are written
                    ' without one.
                    loggerCfgItem.AppenderRef.Value = R3AppenderName
                    excelLoggerSection.Loggers.Add(loggerCfgItem)

                    excelLoggerSection.CanLogNCO.Value = chboxTraceNCO.Checked
                    excelLoggerSection.CanDebugABAP.Value = chboxDebugABAP.Checked
                End If
            End If

            ' Writes the changed section to the configuration file first; the next call then
            ' applies the same in-memory section to the current session.
            excelLoggerSection.CurrentConfiguration.Save(ConfigurationSaveMode.Minimal)

            CLogManager.ConfigureInteractiveExcel(excelLoggerSection)

            m_Log.Info("Debug options: DONE")
            Me.Close()

        Catch ex As Exception
            m_Log.Error("btnOk_Click", ex)
            MessageBox.Show(ex.Message, R3Text("SAX", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Clearing DialogResult stops the form from closing through the button's dialog
            ' result, so the user can correct the input.
            DialogResult = DialogResult.None
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        m_Log.Info("Debug options: CANCEL")
        Me.Close()
    End Sub

    Private Sub frmDebug_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' A failure here is only logged, so it never blocks the form from closing.
            FocusParent(Handle, m_OriginalParenthWnd)
        Catch ex As Exception
            m_Log.Error("frmDebug_FormClosing", ex)
        End Try
    End Sub

    Private Sub chboxDebugging_CheckedChanged(sender As Object, e As EventArgs) Handles chboxTrace.CheckedChanged
        UpdateEnabledStatuses()
    End Sub

    ''' <summary>
    ''' Only chboxTrace decides the state. The trace file, level, labels and both group boxes follow
    ''' it, and the checkbox itself is never disabled.
    ''' </summary>
    Private Sub UpdateEnabledStatuses()
        Dim enabled As Boolean = Me.chboxTrace.Checked

        Me.edTraceFile.Enabled = enabled
        cboxTraceLevel.Enabled = enabled
        Me.Label1.Enabled = enabled
        Me.Label2.Enabled = enabled
        Me.GroupBoxAccess.Enabled = enabled
        Me.GroupBoxR3.Enabled = enabled
    End Sub
End Class
