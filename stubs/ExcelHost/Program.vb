' The start program that plays Excel's part: starts the workbook customization and shows Excel's window.
Friend Module Program

    ''' <summary>ExcelHost.exe [workbook file]</summary>
    <STAThread>
    Public Sub Main(aArgs As String())
        Dim lSession As HostSession
        Try
            lSession = HostLoader.Start(aArgs.FirstOrDefault())
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "ExcelHost", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.ExitCode = 1
            Return
        End Try
        Application.Run(New CMainForm(lSession))
    End Sub
End Module
