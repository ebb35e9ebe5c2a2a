Public Class frmORCADB7Time

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only the digit count is checked for empty. A non-numeric digit count or timeout throws before
    ''' any setting changes, the error is shown as a message, and the form still closes.
    ''' </summary>
    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        Try

            If txtKeta.TextLength = 0 Then
                MessageBox.Show("桁数を指定して下さい。", "指定エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim intKeta As Integer = Integer.Parse(txtKeta.Text)
            Dim intTimeOut As Integer = Integer.Parse(txtTimeOut.Text)

            basORCA7.strORCAIPAddress = txtIPAdd.Text
            basORCA7.intORCAKanjyaKeta = intKeta
            basORCA7.strORCA_DBID = txtUser.Text
            basORCA7.strORCA_DBPass = txtPass.Text
            basORCA7.intORCA_DBTimeOut = intTimeOut

            Dim intRet As Integer = basORCA7.Put_Sys_ORCA2()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Me.Close()
    End Sub

    Private Sub frmORCADB7Time_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        txtKeta.Text = basORCA7.intORCAKanjyaKeta.ToString
        txtIPAdd.Text = basORCA7.strORCAIPAddress
        txtUser.Text = basORCA7.strORCA_DBID
        txtPass.Text = basORCA7.strORCA_DBPass
        txtTimeOut.Text = basORCA7.intORCA_DBTimeOut.ToString

    End Sub

End Class
