''' <summary>
''' Tab control that answers TCM_ADJUSTRECT itself with 1 at run time, skipping default handling,
''' while the designer keeps normal behaviour.
''' </summary>
Public Class CWizardPages
    Inherits TabControl

    Const TCM_ADJUSTRECT As Integer = &H1328

    Public Sub New()

    End Sub

    Protected Overrides Sub WndProc(ByRef aMessage As System.Windows.Forms.Message)
        If (aMessage.Msg = TCM_ADJUSTRECT) AndAlso Not DesignMode Then
            aMessage.Result = New IntPtr(1)
        Else
            MyBase.WndProc(aMessage)
        End If
    End Sub

End Class
