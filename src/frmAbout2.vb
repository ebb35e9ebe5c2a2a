Public Class frmAbout2

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub frmAbout2_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Me.Icon = frmMain.Icon

        lbTitle.Text = My.Application.Info.Title
        lbVersion.Text = "バージョン " & My.Application.Info.Version.ToString
        lbCopyright.Text = My.Application.Info.Copyright

    End Sub
End Class
