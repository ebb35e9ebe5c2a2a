''' <summary>
''' Edits the shared intTransaction flag through a checkbox: Load shows its current value, Save
''' writes 1 or 0 and calls Put_Sys before closing.
''' </summary>
Public Class frmOption

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closing here leaves intTransaction unchanged.
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        Dim intRet As Integer = 0

        If chkTran.Checked = True Then
            intTransaction = 1
        Else
            intTransaction = 0
        End If

        intRet = Put_Sys()

        Me.Close()

    End Sub

    Private Sub frmOption_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Me.Icon = frmMain.Icon

        ' Only a value of exactly 1 shows as checked.
        chkTran.Checked = (intTransaction = 1)

    End Sub
End Class
