' This is the main window of a tool that resets the inpatient/outpatient classification of patient
' disease records in the ORCA database for a chosen date. On load, it shows a modal dialog, reads
' command-line flags into shared module variables (intUserComplet, intAutoRun), loads settings and
' opens the ORCA database transaction. Start passes the selected category code and the date to
' PtByomei_Nyugaikbn_Clear, then reports the returned count. In auto-run mode, activation enables
' Timer1. Its first tick clicks Start once, and the form closes after processing without any
' prompts.
Option Explicit On

Imports Npgsql
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms

Imports ORCA_PTByomei_Nyugaikbn_Clear.basNetKyoutu7
Imports ORCA_PTByomei_Nyugaikbn_Clear.basLogWrite7
Imports ORCA_PTByomei_Nyugaikbn_Clear.basNpgsql7
Imports ORCA_PTByomei_Nyugaikbn_Clear.basKariPass7
Imports ORCA_PTByomei_Nyugaikbn_Clear.basORCA_PTByomei_Nyugaikbn_Clear
Imports ORCA_PTByomei_Nyugaikbn_Clear.basORCA7
Imports ORCA_PTByomei_Nyugaikbn_Clear.basAutoUpdate7

Public Class frmMain
    ''' <summary>
    ''' Lets the timer click Start only once in auto-run mode, even though every Activated event
    ''' turns Timer1 back on.
    ''' </summary>
    Dim blnFirst As Boolean = True

    Private Sub cmdEnd_Click(sender As System.Object, e As System.EventArgs) Handles cmdEnd.Click
        Me.Close()

    End Sub

    Private Sub cmdStart_Click(sender As System.Object, e As System.EventArgs) Handles cmdStart.Click
        Dim intRedCnt As Integer = 0
        Dim intRedCnt2 As Integer = 0
        Dim intRet As Integer = 0
        Dim strNyugai As String = ""

        ' In auto-run mode there is no confirmation prompt, and problems are logged instead of
        ' shown.
        If intAutoRun <> 1 Then
            If (MessageBox.Show("患者病名の入外区分を初期化しますか？", "一括初期化確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No) Then Exit Sub
        End If

        cmdStart.Enabled = False

        ' When intUserComplet is 0, the trial limit applies. A value of 1 comes from the Debug55
        ' flag, and -1 ends the program at load.
        If intUserComplet = 0 Then
            ' Reads characters 8–9 of the date's string form, which assumes the culture puts the
            ' day there. "14" gives 14 Mod 2 = 0, so the run is refused. "15" goes ahead.
            intRedCnt2 = Integer.Parse(txtSDay.Value.ToString.Substring(8, 2))
            If intRedCnt2 Mod 2 = 0 Then
                If intAutoRun <> 1 Then
                    MessageBox.Show("試用中は、偶数日の処理は、できません。", "試用中制限", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    intRet = Write_LogData("試用中制限", txtSDay.Value.ToString & " 偶数日の処理は、できません")
                End If
                cmdStart.Enabled = True
                Exit Sub
            End If
        End If

        ' 区分
        If Me.cmbNyugai.Text.Length > 0 Then
            ' Only the first character of the combo text is passed on as the category code. If the
            ' text is empty, an empty string is passed.
            strNyugai = Me.cmbNyugai.Text.Substring(0, 1)
        End If

        intRet = Log_Write("情報", "処理開始")

        ' Substring(0, 10) keeps only the date part of the value. The result is read below as
        ' follows: above 0 means rows updated, 0 means nothing matched, and below 0 means failure.
        intRedCnt = PtByomei_Nyugaikbn_Clear(strNyugai, txtSDay.Value.ToString.Substring(0, 10))

        If intAutoRun <> 1 Then
            ' After an interactive run, the transaction is closed and then reopened, so a second
            ' click starts on a reopened transaction.
            intRet = Close_ORCA_DB_Tran()
            intRet = Open_ORCA_DB_Tran()

            If intRedCnt > 0 Then
                MessageBox.Show(intRedCnt.ToString & "件のデータを更新しました。", "処理完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf intRedCnt = 0 Then
                MessageBox.Show("処理対象のデータは0件でした。", "処理完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("処理更新が出来ませんでした。", "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            ' In auto-run mode the form closes straight after processing, so the count is never
            ' displayed.
            Me.Close()
        End If

        cmdStart.Enabled = True

    End Sub

    Private Sub frmMain_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' Tick switches the timer off again, so each activation gives at most one tick.
        Timer1.Enabled = True

    End Sub

    Private Sub frmMain_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim intRet As Integer = 0

        intRet = Log_Write("情報", "システム終了します。")

    End Sub

    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Dim intRet As Integer = 0
        Dim strAuto As String = ""

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            intFreeDay = 25
            strProductID1 = "L"
            strProductID2 = "D"
            intPassHoushiki = 1
            strMemberHP = "https://www.vendor.example/pass/2017/member_orca_ptbyomei_nyugaikbn_clear.htm"
            ' The dialog is shown modally and disposed before any command-line flag is examined.
            Dim frmCAP As New frmKariPass7
            With frmCAP
                .ShowInTaskbar = False
                .ShowDialog(Me)
                .Dispose()
            End With

            strAuto = Get_CommandLine()
            If strAuto.Length > 0 Then
                ' "Debug55" is removed before the AutoRun check, so one argument string can carry
                ' both flags.
                If strAuto.IndexOf("Debug55") >= 0 Then
                    intUserComplet = 1
                    strAuto = strAuto.Replace("Debug55", "")
                End If
            End If

            ' If there is no argument, IndexOf returns -1 and auto-run stays off.
            If strAuto.IndexOf("AutoRun") >= 0 Then
                intAutoRun = 1
            Else
                intAutoRun = 0
            End If

            ' End stops the process at once, so the Closing log entry is not written.
            If intUserComplet = -1 Then End

            If intUserComplet = 0 Then
                Me.Text = Me.Text & " - 試用中"
            End If

            txtSDay.Value = DateTime.Today

            intRet = Get_Sys()
            intRet = Get_Sys_ORCA2()

            Me.mnuHelpManual.Enabled = File.Exists(Get_AppPath2() & "\manual.pdf")

            intRet = Log_Write("情報", "システム起動しました。" & "(引数=" & strStartUpCommand & ")")

            ' On first launch with no ORCA address, the settings dialog opens before the
            ' connection attempt.
            If strORCAIPAddress.Length = 0 Then
                MessageBox.Show("ORCAの接続設定を行って下さい。", "初回起動", MessageBoxButtons.OK, MessageBoxIcon.Information)
                frmORCADB7Time.ShowDialog(Me)
            End If

            Call Open_ORCA_DB_Tran()

            blnFirst = True

        Catch ex As Exception
            ' A connection failure is recognised by matching the exception message text. Any other
            ' exception has its raw message shown.
            If ex.Message.IndexOf("接続の確立に失敗") >= 0 Then
                MessageBox.Show("ORCAに接続できません。", "ORCA接続エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                NpgsqlConnOpen = False
            Else
                MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try

    End Sub

    Private Sub mnuFileEnd_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileEnd.Click
        Me.Close()

    End Sub

    Private Sub mnuHelpAbout_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim frmVer As New frmAbout2

        With frmVer
            .ShowInTaskbar = False
            .ShowDialog(Me)
            .Dispose()
        End With

    End Sub

    Private Sub mnuHelpManual_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpManual.Click
        System.Diagnostics.Process.Start(Get_AppPath2() & "\manual.pdf")

    End Sub

    Private Sub mnuHelpVerup_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpVerup.Click
        Dim intRet As Integer = 0

        ' Update_Mode_Web chooses between the web updater and the local updater, and both are
        ' called with 1.
        If Update_Mode_Web() Then
            strUpdateURL = "http://www.vendor.example/update/2017/ORCA_PTByomei_Nyugaikbn_Clear.html"
            intRet = Auto_Update7(1)
        Else
            intRet = Auto_Update7_Local(1)
        End If

    End Sub

    Private Sub mnuToolOption_Click(sender As System.Object, e As System.EventArgs) Handles mnuToolOption.Click
        MessageBox.Show("現バージョンでは、設定項目は、ありません。", "情報", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Sub mnuToolORCA_Click(sender As System.Object, e As System.EventArgs) Handles mnuToolORCA.Click
        Dim frmTime As New frmORCADB7Time

        With frmTime
            .ShowInTaskbar = False
            .ShowDialog(Me)
            .Dispose()
        End With

        ' A restart is offered because the ORCA settings are read only during Load.
        If (MessageBox.Show("ORCA設定を変更した場合は、再起動が必要です。" & vbNewLine & "再起動しますか？", "再起動確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
            Application.Restart()
        End If

    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False

        ' Both operands are plain variables, so the non-short-circuit And is harmless here.
        If intAutoRun = 1 And blnFirst = True Then
            blnFirst = False
            cmdStart.PerformClick()
        End If

    End Sub
End Class
