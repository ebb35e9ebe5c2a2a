' Reads and writes the Transaction flag in the Option section of an INI file named after the
' executable in the application folder, and clears the nyugaikbn column of tbl_ptbyomei for one
' date. Get_Sys loads the flag into intTransaction and Put_Sys writes it back.
' PtByomei_Nyugaikbn_Clear runs its UPDATE through basNpgsql7, then commits or rolls back on
' basNpgsql7.NpgsqlTran depending on the returned row count.
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Text

Module basORCA_PTByomei_Nyugaikbn_Clear

    Public intTransaction As Integer = 0        'トランザクション実行フラグ
    Public intAutoRun As Integer = 0            '自動実行フラグ

    Public Function Get_Sys() As Integer

        Get_Sys = 0

        Dim intRet As Integer = 0

        '-----Iniファイルの内容を取得
        Dim strIniFile As String            'INIファイルのパス
        Dim strIniPath As String '実際にあるIniファイルのパス
        Dim sData As New System.Text.StringBuilder
        sData.Capacity = 256
        strIniPath = basNetKyoutu7.Get_AppPath2()
        If Not strIniPath.EndsWith("\") Then
            strIniPath = strIniPath & "\"
        End If
        ' For example, an application folder C:\App and an executable Foo give C:\App\Foo.ini; a
        ' trailing backslash is added first so the path is never joined without one.
        strIniFile = strIniPath & basNetKyoutu7.Get_AppExeName2() & ".ini" 'EXEの名前取得

        '-----------------------------
        'Iniファイルの内容を取得
        '-----------------------------
        intRet = CInt(basNetKyoutu7.GetPrivateProfileString("Option", "Transaction", "0", sData, CUInt(sData.Capacity), strIniFile))

        ' Integer.Parse throws if the stored value is not numeric; a missing key yields the
        ' default "0".
        intTransaction = Integer.Parse(sData.ToString)
        Return intRet

    End Function
    Public Function PtByomei_Nyugaikbn_Clear(ByVal strWNyugaikbn As String, _
                              ByVal strWDay As String) As Integer

        PtByomei_Nyugaikbn_Clear = 0

        Dim intRet As Integer = 0
        Dim strWDays As String = ""

        Dim strSQL_Set As String = "UPDATE tbl_ptbyomei  SET nyugaikbn=' '"
        Dim strSQL_Where As String = ""

        '項目編集
        Try
            ' A date like 2015/09/04 becomes 20150904 and is matched against both creymd and
            ' upymd; single quotes are doubled before being put into the SQL text.
            strWDays = strWDay.Replace("/", "")

            '入力データのSQL部品編集
            strSQL_Where = " WHERE (creymd='" & strWDays.Replace("'", "''") & "' OR upymd='" & strWDays.Replace("'", "''") & "')"
            ' An empty category clears every row for that date, whatever its current nyugaikbn.
            If strWNyugaikbn.Length > 0 Then
                strSQL_Where = strSQL_Where & " AND nyugaikbn='" & strWNyugaikbn.Replace("'", "''") & "'"
            End If

            '処理開始　トランザクション開始
            intRet = basNetKyoutu7.Log_Write("更新処理開始", strSQL_Set & strSQL_Where)
            intRet = basNpgsql7.Execute_QueryNpgSQL_TimeOut_Tran(strSQL_Set & strSQL_Where, 0)

            ' Only a positive count commits, so zero matched rows also roll back and return 0.
            If intRet > 0 Then

                PtByomei_Nyugaikbn_Clear = intRet

                'コミット
                basNpgsql7.NpgsqlTran.Commit()
                intRet = basNetKyoutu7.Log_Write("更新処理", "コミットしました。")

            Else
                'ロールバック
                basNpgsql7.NpgsqlTran.Rollback()
                PtByomei_Nyugaikbn_Clear = 0
                intRet = basNetKyoutu7.Log_Write("更新処理", "ロールバックしました。")
            End If

        Catch ex As Exception
            intRet = basNetKyoutu7.Log_Write("更新処理エラー", ex.Message)
            ' An exception returns -1 without calling Commit or Rollback.
            PtByomei_Nyugaikbn_Clear = -1
        End Try

        intRet = basNetKyoutu7.Log_Write("更新処理終了", "対象件数＝" & PtByomei_Nyugaikbn_Clear)

    End Function
    Public Function Put_Sys() As Integer

        Put_Sys = 0

        Dim intRet As Integer = 0


        '-----Iniファイルの内容を更新
        Dim strIniFile As String            'INIファイルのパス
        Dim strIniPath As String '実際にあるIniファイルのパス
        Dim strWork As String
        strIniPath = basNetKyoutu7.Get_AppPath2()
        If Not strIniPath.EndsWith("\") Then
            strIniPath = strIniPath & "\"
        End If
        strIniFile = strIniPath & basNetKyoutu7.Get_AppExeName2() & ".ini" 'EXEの名前取得

        '-----------------------------
        'Iniファイルの内容更新
        '-----------------------------

        '値を設定
        strWork = intTransaction.ToString
        '2015.9.4 WritePrivateProfileSectionがWindows10で不具合がある為
        '            WritePrivateProfileStringで対応
        intRet = basNetKyoutu7.WritePrivateProfileString("Option", "Transaction", strWork, strIniFile)
        Return intRet

    End Function

End Module
