Imports VisCarrSE_NET.VCTVisCarr

''' <summary>
''' Shows the program's name, version and copyright from the version library.
''' </summary>
Friend Class frmAbout
    ''' <summary>
    ''' Handle of the window that was active when this dialog was built, or 0 when there was none;
    ''' FocusParent hands the focus back to it on closing.
    ''' </summary>
    Private ReadOnly m_OriginalParenthWnd As Integer

    Public Sub New()
        InitializeComponent()
        ' Taken during construction, before the dialog is shown, while Form.ActiveForm is still
        ' the calling window.
        m_OriginalParenthWnd = Utils.FocusChild(Handle)
        Utils.SetFontSettings(Me)

        lblProduct.Text = Declaration.R3Text("SAX", Nothing)
        Text = lblProduct.Text
        AccessibleName = Text
        lblVersion.Text = "Version " & VersionInfo.product.ProductVersion & " (" & VersionInfo.product.FileVersion & ", Build " & VersionInfo.Build_No & ")"
        lblCopyright.Text = VersionInfo.LegalCopyright
        lblCompany.Text = VersionInfo.CompanyName
        cmdOK.Text = Declaration.R3Text("OKY", Nothing)
    End Sub

    Private Sub frmAbout_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Utils.FocusParent(Handle, m_OriginalParenthWnd)
    End Sub

End Class
