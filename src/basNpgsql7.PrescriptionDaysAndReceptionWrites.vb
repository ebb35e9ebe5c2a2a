' Looks up visit dates and writes reception records in a PostgreSQL database of patient visits.
' Three lookups find a patient's latest qualifying visit date before or on a given day. Two
' functions issue per-day reception numbers, and small helpers map payment codes to names, flag
' reservations and set the connection's client encoding. Every query is built as SQL text and run
' through shared helpers whose rows arrive in the module-level readers NpgsqlDataRdr or
' NpgsqlDataRdr2, so each function reads and closes its reader before the next query reuses it.
' Lookup errors are caught and become an empty string.
Option Strict Off
Option Explicit On

Imports Npgsql

Partial Module basNpgsql7

    '入金用データ

    ''' <summary>
    ''' 初診日の取得を行う（その患者のすべての科で探す）
    ''' </summary>
    ''' <param name="strWPTID">ＩＤ</param>
    ''' <param name="strWKa">科</param>
    ''' <param name="strWDay">処方日付</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ORCA_GetZenkaiSyohoDay(ByVal strWPTID As String, ByVal strWka As String, ByVal strWDay As String) As String
        ' The result stays empty when no row matches or the query throws, so callers must treat ""
        ' as "no earlier visit".
        ORCA_GetZenkaiSyohoDay = ""

        Try
            Dim intCount As Integer
            Dim strSQL, strSQL1 As String


            strSQL = "SELECT tbl_jyurrk.*,to_date(sryymd,'yyyyMMdd') as SyohoDay FROM tbl_jyurrk"
            ' sryymd is compared as text, so strWDay must be an 8-digit yyyyMMdd value without
            ' separators. The comparison is strictly less than, so a visit on strWDay itself is
            ' not found.
            strSQL1 = " WHERE ptid='" & QuoteSqlValue(strWPTID) & "' AND nyugaikbn='2' AND sryymd<'" & QuoteSqlValue(strWDay) & "'"
            strSQL1 = strSQL1 & " AND (srykbn2='01' or srykbn3='01' or srykbn4='01')"
            If strWka.Length > 0 Then strSQL1 = strSQL1 & " AND sryka='" & QuoteSqlValue(strWka) & "'"
            ' Up to three rows come back newest first, but the loop below keeps only the first, so
            ' the result is the most recent qualifying date.
            strSQL1 = strSQL1 & " ORDER BY sryymd DESC LIMIT 3 OFFSET 0"

            intCount = Execute_QueryNpgSQL2(strSQL & strSQL1, 1)

            If NpgsqlDataRdr2 IsNot Nothing AndAlso NpgsqlDataRdr2.HasRows = True Then
                Do While NpgsqlDataRdr2.Read
                    ' PostgreSQL folds the unquoted alias SyohoDay to lowercase, and this lookup
                    ' uses yet another casing. The value returned is the ToString of the date
                    ' column, not the yyyyMMdd text.
                    If IsDBNull(NpgsqlDataRdr2("Syohoday")) = False Then ORCA_GetZenkaiSyohoDay = NpgsqlDataRdr2("Syohoday").ToString
                    Exit Do
                Loop
                NpgsqlDataRdr2.Close()
            End If

        Catch ex As Exception
            '処理なし
            ORCA_GetZenkaiSyohoDay = ""
        End Try
    End Function

    ''' <summary>
    ''' 初診日(前回診療)の取得を行う（その患者のすべての科で探す）
    ''' </summary>
    ''' <param name="strWPTID">ＩＤ</param>
    ''' <param name="strWKa">科</param>
    ''' <param name="strWDay">処方日付</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ORCA_GetZenkaiSyohoDay2(ByVal strWPTID As String, ByVal strWka As String, ByVal strWDay As String, ByVal strWWSkipCode As String) As String
        ORCA_GetZenkaiSyohoDay2 = ""

        Try
            Dim intCount As Integer
            Dim strSQL As String
            Dim strWymd As String
            Dim intWLoop, intWLoop2 As Integer
            Dim strWday1, strWZenKaiDay As String
            strWZenKaiDay = ""
            Dim stringZainum As String = ""

            ' strWDay must be at least 8 characters (yyyyMMdd). The first six give the month key
            ' compared against sryym, and characters 7 and 8 give the start day below.
            strWymd = strWDay.Substring(0, 6)

            ' When a skip code is given, the zainum values of acts that carry the fixed code in
            ' any of srycd1 to srycd5 are gathered and later excluded from the day totals.
            If strWWSkipCode.Length <> 0 Then
                '除外区分が「外来汎用コンピュータ項目」が外来汎用入力に「初診日」と入力
                strSQL = "SELECT zainum from tbl_sryact where ptid='" & QuoteSqlValue(strWPTID) & "' AND nyugaikbn='2' AND sryka='" & QuoteSqlValue(strWka) & "' AND sryym<='" & QuoteSqlValue(strWymd) & "' AND (srycd1='008500036' or srycd2='008500036' or srycd3='008500036' or srycd4='008500036' or srycd5='008500036') "
                intCount = Execute_QueryNpgSQL(strSQL, 1)
                If NpgsqlDataRdr IsNot Nothing AndAlso NpgsqlDataRdr.HasRows = True Then

                    Do While NpgsqlDataRdr.Read
                        If stringZainum.Length = 0 Then
                            stringZainum = NpgsqlDataRdr("zainum").ToString
                        Else
                            stringZainum = stringZainum & "," & NpgsqlDataRdr("zainum").ToString
                        End If
                    Loop
                    ' The numbers are joined without quotes, so they enter the NOT IN list as bare
                    ' literals such as "12,15". When no row matched, stringZainum stays empty and
                    ' nothing is excluded.
                    stringZainum = " AND tbl_sryacct_main.zainum Not In (" & stringZainum & ")"

                    NpgsqlDataRdr.Close()
                End If
            End If
            ' Per month, this sums the daily count columns day_1 to day_31 over the joined act
            ' rows that pass the srysyukbn and srykbn filters, for every month up to the requested
            ' one, newest month first.
            strSQL = "SELECT tbl_sryacct_main.sryym,sum(day_1) AS day1,sum(day_2) AS day2,sum(day_3) AS day3,sum(day_4) AS day4,sum(day_5) AS day5," & _
                  "sum(day_6) AS day6,sum(day_7) AS day7,sum(day_8) AS day8,sum(day_9) AS day9,sum(day_10) AS day10,sum(day_11) AS day11," & _
                  "sum(day_12) AS day12,sum(day_13) AS day13,sum(day_14) AS day14,sum(day_15) AS day15,sum(day_16) AS day16,sum(day_17) AS day17," & _
                  "sum(day_18) AS day18,sum(day_19) AS day19,sum(day_20) AS day20,sum(day_21) AS day21,sum(day_22) AS day22,sum(day_23) AS day23," & _
                  "sum(day_24) AS day24,sum(day_25) AS day25,sum(day_26) AS day26,sum(day_27) AS day27,sum(day_28) AS day28,sum(day_29) AS day29," & _
                  "sum(day_30) AS day30,sum(day_31) AS day31 FROM tbl_sryacct_main INNER JOIN tbl_sryact ON " & _
                  "(tbl_sryacct_main.zainum = tbl_sryact.zainum) AND (tbl_sryacct_main.ptid = tbl_sryact.ptid) AND " & _
                  "(tbl_sryacct_main.sryka = tbl_sryact.sryka) AND " & _
                  "(tbl_sryacct_main.sryym = tbl_sryact.sryym) AND (tbl_sryacct_main.srykbn = tbl_sryact.srykbn) " & _
                  "WHERE (tbl_sryact.srysyukbn<>'290' AND (tbl_sryact.srysyukbn>'147' AND tbl_sryact.srysyukbn<'235') ) " & _
                  " AND (tbl_sryacct_main.srykbn='21' or tbl_sryacct_main.srykbn='22' or tbl_sryacct_main.srykbn='23' or tbl_sryacct_main.srykbn='14') AND tbl_sryacct_main.ptid='" & QuoteSqlValue(strWPTID) & "' AND tbl_sryacct_main.nyugaikbn='2' AND tbl_sryacct_main.sryka='" & QuoteSqlValue(strWka) & "' AND tbl_sryacct_main.sryym<='" & QuoteSqlValue(strWymd) & "'" & stringZainum & " GROUP BY tbl_sryacct_main.sryym ORDER BY tbl_sryacct_main.sryym DESC"

            intCount = Execute_QueryNpgSQL(strSQL, 1)
            If NpgsqlDataRdr IsNot Nothing AndAlso NpgsqlDataRdr.HasRows = True Then

                Do While NpgsqlDataRdr.Read
                    ' In the requested month the scan starts at the requested day itself; in
                    ' earlier months it starts at day 31. Example: strWDay "20240315" starts at
                    ' day 15 in row "202403".
                    If strWymd = NpgsqlDataRdr("sryym").ToString Then
                        intWLoop2 = Integer.Parse(strWDay.Substring(6, 2))
                    Else
                        intWLoop2 = 31
                    End If
                    For intWLoop = intWLoop2 To 1 Step -1
                        strWday1 = "day" & intWLoop.ToString
                        If IsDBNull(NpgsqlDataRdr(strWday1)) = False Then
                            ' The first day with a non-null, non-zero total wins. Example: day15
                            ' is 0 and day12 is 1, giving "20240312". Exit Do leaves both loops,
                            ' so older months are not read.
                            If NpgsqlDataRdr(strWday1).ToString <> "0" Then
                                strWZenKaiDay = NpgsqlDataRdr("sryym").ToString & intWLoop.ToString("00")
                                Exit Do
                            End If
                        End If
                    Next
                Loop
                NpgsqlDataRdr.Close()
                ' When no day in any month has a count, this returns "".
                ORCA_GetZenkaiSyohoDay2 = strWZenKaiDay
            End If

        Catch ex As Exception
            '処理なし
            ORCA_GetZenkaiSyohoDay2 = ""
        End Try
    End Function

    ''' <summary>
    ''' 初診日の取得を行う（その患者のすべての科で探す)
    ''' </summary>
    ''' <param name="strWPTNum">患者番号</param>
    ''' <param name="strWKa">科</param>
    ''' <param name="strWDay">処方日付</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ORCA_GetZenkaiSyohoDay3(ByVal strWPTNum As String, ByVal strWka As String, ByVal strWDay As String) As String
        ORCA_GetZenkaiSyohoDay3 = ""

        Try
            Dim intCount As Integer
            Dim strSQL, strSQL1 As String
            Dim strWPTDay As String

            ' Slashes are removed, so "2024/03/15" and "20240315" both work. Unlike
            ' ORCA_GetZenkaiSyohoDay, the comparison below is less than or equal, so a visit on
            ' the day itself counts.
            strWPTDay = strWDay.Replace("/", "")

            strSQL = "SELECT tbl_jyurrk.ptid,to_date(sryymd,'yyyyMMdd') as SyohoDay FROM tbl_jyurrk INNER JOIN tbl_ptnum ON tbl_jyurrk.ptid=tbl_ptnum.ptid"
            strSQL1 = " WHERE ptnum='" & QuoteSqlValue(strWPTNum) & "' AND nyugaikbn='2' AND sryymd<='" & QuoteSqlValue(strWPTDay) & "'"
            strSQL1 = strSQL1 & " AND (srykbn2='01' or srykbn3='01' or srykbn4='01')"
            If strWka.Length > 0 Then strSQL1 = strSQL1 & " AND sryka='" & QuoteSqlValue(strWka) & "'"
            strSQL1 = strSQL1 & " ORDER BY sryymd DESC LIMIT 3 OFFSET 0"

            ' strNowPatientID is cleared before the query and set only from the newest matching
            ' row, so it stays "" when no row matches or the query throws.
            strNowPatientID = ""
            intCount = Execute_QueryNpgSQL(strSQL & strSQL1, 1)

            If NpgsqlDataRdr IsNot Nothing AndAlso NpgsqlDataRdr.HasRows = True Then
                Do While NpgsqlDataRdr.Read
                    If IsDBNull(NpgsqlDataRdr("Syohoday")) = False Then ORCA_GetZenkaiSyohoDay3 = NpgsqlDataRdr("Syohoday").ToString
                    strNowPatientID = NpgsqlDataRdr("ptid").ToString.Trim
                    Exit Do
                Loop
                NpgsqlDataRdr.Close()
            End If

        Catch ex As Exception
            '処理なし
            ORCA_GetZenkaiSyohoDay3 = ""
        End Try
    End Function

    ''' <summary>
    ''' 受付データ（tbl_uketuke）へのInsert処理
    ''' </summary>
    ''' <param name="strWUNum"></param>
    ''' <param name="strWPTID"></param>
    ''' <param name="strWPTName"></param>
    ''' <param name="strWKa"></param>
    ''' <param name="strWDrCode"></param>
    ''' <param name="strWNaiyo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ORCA_Insert_UketukeData(ByVal strWUNum As String, ByVal strWPTID As String, ByVal strWPTName As String, ByVal strWKa As String, ByVal strWDrCode As String, ByVal strWNaiyo As String) As Integer

        ' strWUNum is ByVal and is overwritten below, so the value passed by the caller is never
        ' used and the number chosen here never reaches the caller.
        Dim strSQL, strSQL1 As String
        Dim intRet As Integer
        Dim dtNow As DateTime = DateTime.Now
        Dim strymd, strhms As String
        Dim strUketukeNum As String = ""

        Try
            strymd = dtNow.ToString("yyyyMMdd")
            strhms = dtNow.ToString("HHmmss")

            '排他チェック
            strSQL = "SELECT * FROM tbl_uketuke  where ukeymd='" & strymd & "' AND ukeid=0"
            ' The day's header row (ukeid 0) keeps the last reception number issued in its ptid
            ' column. If several rows match, the loop keeps the last one read.
            intRet = Execute_QueryNpgSQL(strSQL, 1)
            If NpgsqlDataRdr IsNot Nothing AndAlso NpgsqlDataRdr.HasRows = True Then
                Do While NpgsqlDataRdr.Read
                    strUketukeNum = NpgsqlDataRdr("ptid").ToString
                Loop
                NpgsqlDataRdr.Close()
            End If

            If strUketukeNum.Length > 0 Then
                ' Example: the header holds "7", so this visit gets 8. A non-numeric ptid makes
                ' Integer.Parse throw, and the function returns -1.
                strWUNum = (Integer.Parse(strUketukeNum) + 1).ToString
            Else
                ' The header created by ORCA_Insert_UketukeData_First stores 1, so the first visit
                ' after it receives 2.
                strWUNum = "1" '通常０が入っているので１をデフォルトとする（ここ変更すると上部使用箇所にも要変更）
            End If

            '排他になっていないので登録処理
            strSQL = "INSERT INTO tbl_uketuke(ukeymd,ukeid,uketime,ptid,name,sryka,srynaiyo,opid,creymd,upymd,uphms,hospnum"
            strSQL1 = " Values ('" & strymd & "'," & strWUNum & ",'" & strhms & "','" & QuoteSqlValue(strWPTID) & "','" & QuoteSqlValue(strWPTName) & "','" & QuoteSqlValue(strWKa) & "','" & QuoteSqlValue(strWNaiyo) & "','ormaster','" & strymd & "','" & strymd & "','" & strhms & "',1"
            ' drcd is added to both the column list and the values only when a doctor code is
            ' given, so the two lists stay the same length.
            If strWDrCode.Length > 0 Then
                strSQL = strSQL & ",drcd)"
                strSQL1 = strSQL1 & " ,'" & QuoteSqlValue(strWDrCode) & "')"
            Else
                strSQL = strSQL & ")"
                strSQL1 = strSQL1 & ")"
            End If
            intRet = Execute_QueryNpgSQL(strSQL & strSQL1, 0)
            If intRet <> -1 Then
                'ちゃんと登録できた場合、見出しデータの更新を行う
                strSQL = "UPDATE tbl_uketuke SET ptid=" & strWUNum & " where ukeymd='" & strymd & "' AND ukeid=0"
                intRet = Execute_QueryNpgSQL(strSQL, 0)
            End If
        Catch ex As Exception
            Return -1
        End Try
        ' Returns 0 when the insert and the header update succeeded, and -1 when either failed.
        Return If(intRet = -1, -1, 0)
    End Function

    ''' <summary>
    ''' 受付見出しデータ（tbl_uketuke）へのInsert処理(本日の見出しが未登録ならば)2018.01.30
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ORCA_Insert_UketukeData_First() As Integer

        Dim strSQL As String
        Dim intRet As Integer
        Dim dtNow As DateTime = DateTime.Now
        Dim strymd, strhms As String

        strymd = dtNow.ToString("yyyyMMdd")
        strhms = dtNow.ToString("HHmmss")

        '排他チェック
        strSQL = "SELECT * FROM tbl_uketuke where ukeymd='" & strymd & "' AND ukeid=0"
        ' If today's header row already exists, nothing is written, and the select's result is
        ' returned.
        intRet = Execute_QueryNpgSQL(strSQL, 1)
        If NpgsqlDataRdr IsNot Nothing AndAlso NpgsqlDataRdr.HasRows = True Then
            NpgsqlDataRdr.Close()
        Else
            '見出しデータをまだ作っていない場合は作る
            strSQL = "INSERT INTO tbl_uketuke(ukeymd,ukeid,ptid,hospnum,opid,creymd,upymd,uphms) Values ('" & strymd & "',0,1,1,'ormaster','" & strymd & "','" & strymd & "','" & strhms & "')"
            intRet = Execute_QueryNpgSQL(strSQL, 0)
        End If
        Return intRet
    End Function

    ''' <summary>
    ''' ＯＲＣＡの入金コードに応じた支払方法の取得処理
    ''' </summary>
    ''' <param name="strWCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ORCA_Set_NyukinHoho(ByVal strWCode As String) As String

        ORCA_Set_NyukinHoho = ""

        Try
            Dim intWLoop As Integer

            ' Linear search over the module arrays from index 1 through intORCANyukinCount. Index
            ' 0 is never checked, and the first matching code wins.
            For intWLoop = 1 To intORCANyukinCount
                If strWCode = strORCANyukinCode(intWLoop) Then
                    ' When no code matches, the result stays "".
                    ORCA_Set_NyukinHoho = strORCANyukinName(intWLoop)
                    Exit For
                End If
            Next


        Catch ex As Exception
            '処理なし
            ORCA_Set_NyukinHoho = ""
        End Try
    End Function

    ''' <summary>
    ''' ＯＲＣＡの予約データの印刷済みフラグを更新する処理
    ''' </summary>
    ''' <param name="strwID"></param>
    ''' <param name="strWDay"></param>
    ''' <param name="strWKa"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ORCA_Update_Yoyaku_Print_Flag(ByVal strwID As String, ByVal strWDay As String, ByVal strWKa As String) As Integer

        Dim intRet As Integer = 0

        Dim strSQL As String

        ' Slashes are stripped so that a date such as "2024/03/15" matches the 8-digit yykymd
        ' text.
        strWDay = strWDay.Replace("/", "")

        ' Every reservation row for that patient, day and department gets kakren set to '6'. The
        ' helper's result is returned unchanged, and this function has no Try.
        strSQL = "UPDATE tbl_yyk SET kakren='6'  where ptid='" & QuoteSqlValue(strwID) & "' AND yykymd='" & QuoteSqlValue(strWDay) & "' AND sryka='" & QuoteSqlValue(strWKa) & "'"
        intRet = Execute_QueryNpgSQL(strSQL, 0)

        Return intRet
    End Function

    ''' <summary>
    ''' UTF-8からSJISに変換するSET文を実行する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Set_SJIS() As Integer

        Try
            ' Runs on the module's NpgsqlConn, which must already be open. The setting applies to
            ' that connection's session only.
            Dim command As New NpgsqlCommand("set client_encoding = sjis ;", NpgsqlConn)
            command.ExecuteNonQuery()

            ' 0 means the statement ran, and -1 means it threw.
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

End Module
