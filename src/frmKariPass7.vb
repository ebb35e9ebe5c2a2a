Option Explicit On
Imports System.IO
Imports System.Text

''' <summary>
''' Runs the license registration and trial-period dialog. Load strips the product-ID prefix and
''' suffix from the stored user number and checks the rest against a machine key from Get_MacNumber
''' or Get_MacNumber2. If the key is valid, it sets blnUnload so that Activated closes the form
''' through Timer1_Tick. Otherwise Load shows a PID (prefix, reversed machine key, suffix) and the
''' days left, counted from the creation time of the startup folder. cmdTouroku checks an entered
''' number the same way and stores it, and cmdOnline writes the PID to userinfo.txt and opens the
''' member page with it.
''' </summary>
Public Class frmKariPass7
    ''' <summary>
    ''' Set by Load when the stored key is valid, or when the trial is over and lngNoPassEnd is 1.
    ''' Activated reads it to close the form at once.
    ''' </summary>
    Private blnUnload As Boolean
    ''' <summary>
    ''' Filled only when Load finds no valid key. cmdOnline sends it as the query string and writes
    ''' it to the file.
    ''' </summary>
    Private strPID As String                'ユーザー毎のPID

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' End stops the whole application, not just this form.
    ''' </summary>
    Private Sub cmdEnd_Click(sender As Object, e As EventArgs) Handles cmdEnd.Click
        End
    End Sub

    Private Sub cmdOnline_Click(sender As Object, e As EventArgs) Handles cmdOnline.Click
        Dim fname_Chk As String
        Dim strURL As String
        Dim strUserInfo As String
        Dim enc As System.Text.Encoding
        Dim s_OUT_Stream As System.IO.StreamWriter

        fname_Chk = Get_AppPath2() & "\userinfo.txt"
        strURL = strMemberHP & "?" & Trim(strPID)
        strUserInfo = Trim(strPID)

        enc = System.Text.Encoding.GetEncoding("Shift_JIS")      '書き込む文字コードの指定

        ' False overwrites any earlier file, and the text is written in Shift_JIS.
        s_OUT_Stream = New StreamWriter(fname_Chk, False, enc)  '書き込み用ファイルを開く
        s_OUT_Stream.WriteLine("ユーザー情報:" & strUserInfo)

        s_OUT_Stream.Close()                                    'クローズ

        ' Holding Ctrl opens the written text file with its associated program instead of the
        ' browser.
        If My.Computer.Keyboard.CtrlKeyDown Then
            System.Diagnostics.Process.Start(fname_Chk)
        Else
            System.Diagnostics.Process.Start("IExplore", strURL)
        End If

    End Sub

    Private Sub cmdTouroku_Click(sender As Object, e As EventArgs) Handles cmdTouroku.Click
        Dim strMacNumber As String = ""

        Dim strResult As String = ""
        Dim strWork As String = ""

        ' Any runtime error is skipped and execution goes on, for example Mid given a negative
        ' length when the text is shorter than ii+kk. strResult then keeps its earlier value.
        On Error Resume Next
        Dim ii As Integer
        Dim kk As Integer
        Dim hh As Integer

        Dim strUserW As String = "MASTER_KEY_1"
        Dim strUserW2 As String = "MASTER_KEY_2"

        ' Prefix and suffix lengths are used to cut the key body out of a full number. For
        ' example, with a 3-character prefix, a 2-character suffix and 15 characters of text,
        ' Mid(text, 4, 10) is taken.
        ii = Len(strProductID1)
        kk = Len(strProductID2)


        If Len(strMacNumber) = 0 Then
            strMacNumber = Get_MacNumber()
        End If
        If Len(strMacNumber) = 0 Then
            strMacNumber = Get_MacNumber2()
        End If
        strMacNumber = StrConv(strMacNumber, vbUpperCase)
        hh = strMacNumber.Length
        strResult = ""
        Dim w As String
        Dim ii2 As Integer = 1
        ' Reverses the uppercased machine key, so "AB12" becomes "21BA". Create_Pass gets the
        ' reversed form, while Check_PassWord gets the unreversed one.
        For ii2 = hh To 1 Step -1
            w = strMacNumber.Substring(ii2 - 1, 1)
            strWork = strWork & w
        Next


        If Len(txtUser.Text) = 0 Then
            Exit Sub
        Else
            ' When the entry equals one of the fixed values, the box is replaced by a generated
            ' full number and its body is checked.
            If txtUser.Text = strUserW Then
                txtUser.Text = Create_Pass(strWork, ii, kk)
                strResult = Mid(txtUser.Text, ii + 1, Len(txtUser.Text) - ii - kk)
            Else
                If txtUser.Text = strUserW2 Then
                    txtUser.Text = Create_Pass(strWork, ii, kk)
                    strResult = Mid(txtUser.Text, ii + 1, Len(txtUser.Text) - ii - kk)
                Else
                    If Get_AppExeName2() = "Drug_Zaiko" Then
                        If txtUser.Text = "MASTER_KEY_3" Then
                            txtUser.Text = Create_Pass(strWork, ii, kk)
                            strResult = Mid(txtUser.Text, ii + 1, Len(txtUser.Text) - ii - kk)
                        End If
                    End If
                    ' This recomputes strResult from the current box text in every branch,
                    ' including after the third fixed value.
                    strResult = Mid(txtUser.Text, ii + 1, Len(txtUser.Text) - ii - kk)
                End If
            End If
        End If


        'キーチェック
        kk = Check_PassWord(strMacNumber, strResult)
        ' kk is reused for the check result, and 0 means the key matches. The full text, with
        ' prefix and suffix, is stored.
        If kk = 0 Then
            'キー登録
            Put_UserNumber(txtUser.Text)
            MsgBox("ご購入ありがとうございます。ライセンス番号を登録しました。", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "ライセンス登録")
            Me.Close()
            Exit Sub
        Else
            MsgBox("ライセンス番号が違います。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ライセンス登録")
        End If

    End Sub

    ''' <summary>
    ''' Load only sets the flag; calling Timer1_Tick here is what closes the form.
    ''' </summary>
    Private Sub frmKariPass7_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        If blnUnload Then
            Call Timer1_Tick(Timer1, New System.EventArgs())
        End If
    End Sub

    Private Sub frmKariPass7_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim strCode As String
            Dim lngFreeDay As Integer
            Dim strGetPID As String
            Dim strWork As String

            Dim ii As Integer
            Dim hh As Integer
            Dim kk As Integer
            Dim strPword As String
            Dim ppp As Integer
            Dim strKey_PassWord As String

            If intFreeDay = 0 Then intFreeDay = 60
            If Len(strPassMsg) = 0 Then strPassMsg = "注意!!  本製品は、フリーウェアではありません。"
            If Len(strPassMsg2) = 0 Then strPassMsg2 = "製品登録を行い、ライセンス番号を取得する必要があります。" & vbCrLf & " オンラインでライセンスの申請を行います。"

            strCode = Get_UserNumber()
            ii = Len(strProductID1)
            kk = Len(strProductID2)


            lbZan.Text = ""

            ' An empty stored number gives an empty body, which is then checked as is.
            If Len(strCode) <> 0 Then
                strKey_PassWord = Mid(strCode, ii + 1, strCode.Length - ii - kk)
            Else
                strKey_PassWord = ""
            End If

            intUserComplet = 0

            '固有キーを取得
            strPword = ""
            If Len(strPword) = 0 Then strPword = Get_MacNumber()
            If Len(strPword) = 0 Then strPword = Get_MacNumber2()

            strWork = StrConv(strPword, vbUpperCase)
            'キーチェック
            ppp = Check_PassWord(strWork, strKey_PassWord)
            blnUnload = False
            ' With a valid key, the rest of the setup is skipped.
            If ppp = 0 Then
                blnUnload = True
                Exit Sub
            End If

            lbComment.Text = strPassMsg
            lbMSG.Text = strPassMsg2

            ii = strPword.Length

            strWork = ""
            hh = 1
            Dim w As String
            Dim ii2 As Integer
            For ii2 = ii To 1 Step -1
                w = strPword.Substring(ii2 - 1, 1)
                strWork = strWork & w
                hh += 1
            Next

            ' The PID has the same prefix-body-suffix shape that cmdTouroku and Load strip.
            strGetPID = strProductID1 & StrConv(strWork, vbUpperCase) & strProductID2

            lbUserInfo.Text = "ユーザー情報 : " & strGetPID
            strPID = strGetPID


            ' The trial start is the creation time of the startup folder, turned into a string and
            ' parsed back.
            Dim convDate As String = CStr(System.IO.Directory.GetCreationTime(System.Windows.Forms.Application.StartupPath & "\"))
            Dim dtDateTime As DateTime = Today
            Dim difTime_H As Integer

            ' For a folder created 10 days ago, Days is 10, the +1 makes 11, and 60 days leaves
            ' 49.
            difTime_H = (dtDateTime.Subtract(Convert.ToDateTime(convDate)).Days) + 1

            lngFreeDay = intFreeDay
            lngFreeDay = lngFreeDay - difTime_H
            ' Exactly 0 left shows the expiry text but leaves intUserComplet at 0; only a negative
            ' count sets it to -1.
            If lngFreeDay < 0 Then
                lngFreeDay = 0
                intUserComplet = -1
            End If

            If lngFreeDay > 0 Then
                lbZan.Text = "あと" & CStr(lngFreeDay) & "日間、使用可能です。"

            Else
                lbZan.Text = CStr(intFreeDay) & "日間の試用期間が過ぎました。"
            End If

            If lngNoPassEnd = 1 And lngFreeDay = 0 Then
                blnUnload = True
                Exit Sub
            End If

            ' Close is enabled only while days remain, and the End button appears only when none
            ' do.
            cmdClose.Enabled = CBool(lngFreeDay)
            cmdEnd.Visible = (lngFreeDay = 0)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("エラー：" & ex.Message, "エラー発生",
                System.Windows.Forms.MessageBoxButtons.OK,
                System.Windows.Forms.MessageBoxIcon.Exclamation)
        End Try


    End Sub

    ''' <summary>
    ''' Also called directly from Activated to close the form.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.Close()
    End Sub
End Class
