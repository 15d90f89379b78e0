Imports System.Windows.Forms
Imports Xunit

<Collection("Workbook")>
Public Class SessionTests
    <Fact>
    Public Sub LogonThroughTheDialogsConnectsAndShowsTheSapRibbon()
        Using w As New Workbench()
            Assert.True(w.Ribbon.btnLogon.Enabled)
            Assert.False(w.Ribbon.grpSAP.Visible)
            w.Answer("frmLogonR3", Sub(f)
                                       Workbench.Fill(f, "txtUser", "DEMO")
                                       Workbench.Fill(f, "txtPassword", "wrong")
                                       Workbench.Press(f, "btnOK")
                                   End Sub)
            w.Answer("frmLogonR3", Sub(f)
                                       Workbench.Fill(f, "txtPassword", "demo")
                                       Workbench.Press(f, "btnOK")
                                   End Sub)
            w.Answer("frmLogon", Sub(f)
                                     Workbench.Press(f, "btLogon")
                                 End Sub)
            w.Ribbon.btnLogon.PerformClick()
            Assert.Empty(w.Unanswered)
            Assert.True(w.Workbook.IsConnected)
            Assert.True(w.Ribbon.grpSAP.Visible)
            Assert.True(w.Ribbon.tabConsolidation.Visible)
            Assert.Equal("Logoff", w.Ribbon.btnLogoff.Label)
            Assert.Contains("DEMO", w.Session.Application.Caption)
        End Using
    End Sub
End Class
