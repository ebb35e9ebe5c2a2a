' Shared connection settings and converters for values read from a PostgreSQL-backed database.
' Insurance-type codes become labels or claim codes, eight-character yyyyMMdd strings become
' slash, hyphen or SQL-literal dates or era-style text, and raw time strings gain colons.
' Get_Sys_ORCA or Get_Sys_ORCA2 fills the module fields from an .ini file named after the
' executable, and the matching Put_ function writes them back. Create_OrcaKanjyaCode and
' Create_OrcaKanjyaCode2 pad to intORCAKanjyaKeta, so a Get_ call must run first for any width
' other than 6. Each function treats the sentinel "99999999" in its own way.
Option Strict Off
Option Explicit On

Imports Npgsql
Imports System.Text

Module basORCA7
    '実行時に設定
    Public strConnectionORCA As String
    ''' <summary>
    ''' Loaded from key IPAdd by Get_Sys_ORCA2 and saved by Put_Sys_ORCA2; neither connection-string
    ''' builder below includes it.
    ''' </summary>
    Public strORCAIPAddress As String
    Public strORCAIPAddress2 As String
    ''' <summary>
    ''' Filled from keys DBID and DBPass by Get_Sys_ORCA2 and concatenated as uid and pwd into both
    ''' connection strings; until loaded they are Nothing, which concatenates as empty text.
    ''' </summary>
    Public strORCA_DBID As String
    Public strORCA_DBPass As String

    '設定ファイル
    '患者コードの最大桁数
    Public intORCAKanjyaKeta As Integer = 6

    ''' <summary>
    ''' Starts at 600 seconds, but Get_Sys_ORCA2 always overwrites it with key DBTimeOut, whose
    ''' fallback is 30, so an .ini without that key leaves 30, not 600.
    ''' </summary>
    Public intORCA_DBTimeOut As Integer = 60 * 10 'ORCA-DBタイムアウト秒(10分）
    Public strNowORCAkanjyaCode As String

    'ORCADB用パラメータ
    Public strORCA_DSN As String = "PostgreSQL"

    ''' <summary>
    ''' Exact string match on a three-character code; the result starts with a group digit (1 for
    ''' 002–040, 2 for 060–075, 3 to 6 for 971–980), then the label. Unlisted codes such as "970" or
    ''' "3" return "9不明", and Nothing also falls through to it because VB compares Nothing as "".
    ''' </summary>
    Public Function Convert_ORCAData_Hokenkubun(strWKubun As String) As String
        Dim strWWKubun As String = ""

        Try
            If strWKubun = "002" Then
                strWWKubun = "1船員"
            ElseIf strWKubun = "003" Then
                strWWKubun = "1一般"
            ElseIf strWKubun = "004" Then
                strWWKubun = "1特別"
            ElseIf strWKubun = "006" Then
                strWWKubun = "1組合"
            ElseIf strWKubun = "007" Then
                strWWKubun = "1自官"
            ElseIf strWKubun = "009" Then
                strWWKubun = "1協会"
            ElseIf strWKubun = "031" Then
                strWWKubun = "1国公"
            ElseIf strWKubun = "032" Then
                strWWKubun = "1地公"
            ElseIf strWKubun = "033" Then
                strWWKubun = "1警察"
            ElseIf strWKubun = "034" Then
                strWWKubun = "1学校"
            ElseIf strWKubun = "039" Then
                strWWKubun = "1後期高齢"
            ElseIf strWKubun = "040" Then
                strWWKubun = "1後期特療費"
            ElseIf strWKubun = "060" Then
                strWWKubun = "2国保"
            ElseIf strWKubun = "063" Then
                strWWKubun = "2退組合"
            ElseIf strWKubun = "067" Then
                strWWKubun = "2退国保"
            ElseIf strWKubun = "068" Then
                strWWKubun = "2退療費"
            ElseIf strWKubun = "069" Then
                strWWKubun = "2退特療費"
            ElseIf strWKubun = "072" Then
                strWWKubun = "2退国公"
            ElseIf strWKubun = "073" Then
                strWWKubun = "2退地公"
            ElseIf strWKubun = "074" Then
                strWWKubun = "2退警察"
            ElseIf strWKubun = "075" Then
                strWWKubun = "2退学校"
            ElseIf strWKubun = "971" Then
                strWWKubun = "3労災"
            ElseIf strWKubun = "973" Then
                strWWKubun = "4自賠"
            ElseIf strWKubun = "975" Then
                strWWKubun = "5公害"
            ElseIf strWKubun = "980" Then
                strWWKubun = "6自費"
            Else
                strWWKubun = "9不明"
            End If

        Catch ex As Exception
            strWWKubun = ""
        End Try

        Return strWWKubun
    End Function

    'レセコン用
    Public Function Convert_ORCAData_Hokenkubun_Claim(strWKubun As String) As String
        Dim strWWKubun As String = ""

        Try
            If strWKubun = "980" Then
                strWWKubun = "Z0"
            ElseIf strWKubun = "975" Then
                strWWKubun = "K5"
            ElseIf strWKubun = "970" Then
                strWWKubun = "R0"
            ElseIf strWKubun = "971" Then
                strWWKubun = "R1"
            ElseIf strWKubun = "973" Then
                strWWKubun = "R3"
            ElseIf "001" <= strWKubun And strWKubun <= "099" Then
                strWWKubun = strWKubun.Substring(1, 2)
            Else
                ' Anything outside the textual range, such as "100" or "990", becomes "00".
                strWWKubun = "00"
            End If

        Catch ex As Exception
            strWWKubun = ""
        End Try

        Return strWWKubun
    End Function

    ''' <summary>
    ''' Same insurance codes as Convert_ORCAData_Hokenkubun without the group digit, plus
    ''' public-expense and locally defined codes. Here "970" has a label, while the first function
    ''' returns "9不明" for it. Unmatched input returns "不明".
    ''' </summary>
    Public Function Convert_ORCAData_Hokenkubun_Name(strWKubun As String) As String
        Dim strWWKubun As String = ""

        Try
            If strWKubun = "002" Then
                strWWKubun = "船員"
            ElseIf strWKubun = "003" Then
                strWWKubun = "一般"
            ElseIf strWKubun = "004" Then
                strWWKubun = "特別"
            ElseIf strWKubun = "006" Then
                strWWKubun = "組合"
            ElseIf strWKubun = "007" Then
                strWWKubun = "自官"
            ElseIf strWKubun = "009" Then
                strWWKubun = "協会"
            ElseIf strWKubun = "031" Then
                strWWKubun = "国公"
            ElseIf strWKubun = "032" Then
                strWWKubun = "地公"
            ElseIf strWKubun = "033" Then
                strWWKubun = "警察"
            ElseIf strWKubun = "034" Then
                strWWKubun = "学校"
            ElseIf strWKubun = "039" Then
                strWWKubun = "後期高齢"
            ElseIf strWKubun = "040" Then
                strWWKubun = "後期特療費"
            ElseIf strWKubun = "060" Then
                strWWKubun = "国保"
            ElseIf strWKubun = "063" Then
                strWWKubun = "退組合"
            ElseIf strWKubun = "067" Then
                strWWKubun = "退国保"
            ElseIf strWKubun = "068" Then
                strWWKubun = "退療費"
            ElseIf strWKubun = "069" Then
                strWWKubun = "退特療費"
            ElseIf strWKubun = "072" Then
                strWWKubun = "退国公"
            ElseIf strWKubun = "073" Then
                strWWKubun = "退地公"
            ElseIf strWKubun = "074" Then
                strWWKubun = "退警察"
            ElseIf strWKubun = "075" Then
                strWWKubun = "退学校"
            ElseIf strWKubun = "971" Then
                strWWKubun = "労災"
            ElseIf strWKubun = "973" Then
                strWWKubun = "自賠"
            ElseIf strWKubun = "975" Then
                strWWKubun = "公害"
            ElseIf strWKubun = "980" Then
                strWWKubun = "自費"

                '公費用
            ElseIf strWKubun = "010" Then
                strWWKubun = "感37の2"
            ElseIf strWKubun = "011" Then
                strWWKubun = "結核入院"
            ElseIf strWKubun = "012" Then
                strWWKubun = "生活保護"
            ElseIf strWKubun = "013" Then
                strWWKubun = "戦傷傷病"
            ElseIf strWKubun = "014" Then
                strWWKubun = "戦傷更生"
            ElseIf strWKubun = "015" Then
                strWWKubun = "更生"
            ElseIf strWKubun = "016" Then
                strWWKubun = "育生"
            ElseIf strWKubun = "017" Then
                strWWKubun = "児童療育"
            ElseIf strWKubun = "018" Then
                strWWKubun = "原爆認定"
            ElseIf strWKubun = "019" Then
                strWWKubun = "原爆一般"
            ElseIf strWKubun = "020" Then
                strWWKubun = "精神入院"
            ElseIf strWKubun = "021" Then
                strWWKubun = "精神通院"
            ElseIf strWKubun = "023" Then
                strWWKubun = "養育"
            ElseIf strWKubun = "024" Then
                strWWKubun = "養育介護"
            ElseIf strWKubun = "025" Then
                strWWKubun = "残留邦人等"
            ElseIf strWKubun = "028" Then
                strWWKubun = "感染症入院"
            ElseIf strWKubun = "029" Then
                strWWKubun = "新感染"
            ElseIf strWKubun = "030" Then
                strWWKubun = "心神喪失"
            ElseIf strWKubun = "038" Then
                strWWKubun = "肝炎治療"
            ElseIf strWKubun = "051" Then
                strWWKubun = "特定負有"
            ElseIf strWKubun = "052" Then
                strWWKubun = "小児特定"
            ElseIf strWKubun = "053" Then
                strWWKubun = "児童保護"
            ElseIf strWKubun = "054" Then
                strWWKubun = "難病"
            ElseIf strWKubun = "062" Then
                strWWKubun = "B型肝炎"
            ElseIf strWKubun = "066" Then
                strWWKubun = "石綿"
            ElseIf strWKubun = "079" Then
                strWWKubun = "障がい児施設"
            ElseIf strWKubun = "091" Then
                strWWKubun = "特定負無"
            ElseIf strWKubun = "092" Then
                strWWKubun = "肝がん治療"
            ElseIf strWKubun = "093" Then
                strWWKubun = "PCR検査"
            ElseIf strWKubun = "094" Then
                strWWKubun = "コロナ軽症"
            ElseIf strWKubun = "945" Then
                strWWKubun = "肝治4回目"

            ElseIf strWKubun = "946" Then
                strWWKubun = "高齢者現役"
            ElseIf strWKubun = "959" Then
                strWWKubun = "災害該当"
            ElseIf strWKubun = "968" Then
                strWWKubun = "後期該当"
            ElseIf strWKubun = "969" Then
                strWWKubun = "75歳特例"
            ElseIf strWKubun = "970" Then
                strWWKubun = "第三者行為"

            ElseIf strWKubun = "180" Then
                strWWKubun = "長崎乳"
            ElseIf strWKubun = "181" Then
                strWWKubun = "長崎親"
            ElseIf strWKubun = "182" Then
                strWWKubun = "長崎寡婦"
            ElseIf strWKubun = "186" Then
                strWWKubun = "被爆"
            ElseIf strWKubun = "187" Then
                strWWKubun = "長崎障害"
            ElseIf strWKubun = "188" Then
                strWWKubun = "精神障害"
            ElseIf strWKubun = "197" Then
                strWWKubun = "大村父子"
            ElseIf strWKubun = "198" Then
                strWWKubun = "大村乳"
            ElseIf strWKubun = "199" Then
                strWWKubun = "乳幼児償還"

                '単独公費
            ElseIf strWKubun = "280" Then
                strWWKubun = "乳負無"
            ElseIf strWKubun = "281" Then
                strWWKubun = "長崎親円単"
            ElseIf strWKubun = "282" Then
                strWWKubun = "長崎寡円単"
            ElseIf strWKubun = "287" Then
                strWWKubun = "長崎障円単"
            ElseIf strWKubun = "298" Then
                strWWKubun = "大村寡婦"
            ElseIf strWKubun = "299" Then
                strWWKubun = "寡婦償還"
            ElseIf strWKubun = "380" Then
                strWWKubun = "長崎乳円単"
            ElseIf strWKubun = "398" Then
                strWWKubun = "大村障害"
            ElseIf strWKubun = "399" Then
                strWWKubun = "身障償還"
            ElseIf strWKubun = "498" Then
                strWWKubun = "大村母子"
            ElseIf strWKubun = "499" Then
                strWWKubun = "母子償還"
            ElseIf strWKubun = "598" Then
                strWWKubun = "大村単婦"
            ElseIf strWKubun = "599" Then
                strWWKubun = "単婦償還"
            ElseIf strWKubun = "698" Then
                strWWKubun = "大村寡男"
            ElseIf strWKubun = "699" Then
                strWWKubun = "寡男償還"
            ElseIf strWKubun = "798" Then
                strWWKubun = "大村老保"
            ElseIf strWKubun = "799" Then
                strWWKubun = "老保償還"
            ElseIf strWKubun = "899" Then
                strWWKubun = "父子償還"

            Else
                strWWKubun = "不明"
            End If

        Catch ex As Exception
            strWWKubun = ""
        End Try

        Return strWWKubun
    End Function
    ''' <summary>
    ''' Returns yyyy/MM/dd or "". Blank input and the sentinel both give "". Otherwise characters
    ''' 0–3, 4–5 and 6–7 are joined with slashes, and IsDate rejects impossible results such as a
    ''' day 31 in a 30-day month. Input shorter than eight characters makes Substring throw, and
    ''' nothing here catches it.
    ''' </summary>
    Public Function Convert_ORCADate(strwDay As String) As String

        Convert_ORCADate = ""
        If strwDay.Trim.Length = 0 Then Exit Function
        If strwDay = "99999999" Then Exit Function

        Convert_ORCADate = strwDay.Substring(0, 4) & "/" & strwDay.Substring(4, 2) & "/" & strwDay.Substring(6, 2)
        If IsDate(Convert_ORCADate) = False Then
            Convert_ORCADate = ""
        End If

        Exit Function


    End Function

    ''' <summary>
    ''' Produces text meant to be spliced into SQL: a valid date comes back wrapped in single
    ''' quotes, while the sentinel or an invalid date gives the bare word NULL. Blank input still
    ''' returns "", so callers building SQL must handle that case themselves.
    ''' </summary>
    Public Function Convert_ORCADate2(strwDay As String) As String

        Convert_ORCADate2 = ""
        If strwDay.Trim.Length = 0 Then Exit Function
        If strwDay = "99999999" Then
            Convert_ORCADate2 = "NULL"
            Exit Function
        End If

        Convert_ORCADate2 = strwDay.Substring(0, 4) & "/" & strwDay.Substring(4, 2) & "/" & strwDay.Substring(6, 2)
        If IsDate(Convert_ORCADate2) = False Then
            Convert_ORCADate2 = "NULL"
        Else
            Convert_ORCADate2 = "'" & Convert_ORCADate2 & "'"
        End If

        Exit Function


    End Function

    ''' <summary>
    ''' Reformats to yyyy-MM-dd without any IsDate check, so an impossible month or day is passed
    ''' through. The sentinel is returned unchanged as "99999999" rather than being converted or
    ''' blanked.
    ''' </summary>
    Public Function Convert_ORCADate2Postgre(strwDay As String) As String

        Convert_ORCADate2Postgre = ""
        If strwDay.Trim.Length <= 0 Then
            Exit Function
        End If
        If strwDay <> "99999999" Then
            Convert_ORCADate2Postgre = strwDay.Substring(0, 4) & "-" & strwDay.Substring(4, 2) & "-" & strwDay.Substring(6, 2)
        Else
            Convert_ORCADate2Postgre = strwDay
        End If

        Exit Function


    End Function

    ''' <summary>
    ''' Builds and validates the slash date the same way as Convert_ORCADate. Then it parses that
    ''' same text with Convert.ToDateTime and hands it to Convert_Date_Wareki with flag 1. Blank,
    ''' sentinel or invalid input returns "" without calling it.
    ''' </summary>
    Public Function Convert_ORCADate_Wareki(strwDay As String) As String

        Convert_ORCADate_Wareki = ""
        If strwDay.Trim.Length = 0 Then Exit Function
        If strwDay = "99999999" Then Exit Function

        Convert_ORCADate_Wareki = strwDay.Substring(0, 4) & "/" & strwDay.Substring(4, 2) & "/" & strwDay.Substring(6, 2)

        If IsDate(Convert_ORCADate_Wareki) = False Then
            Convert_ORCADate_Wareki = ""
        Else
            Convert_ORCADate_Wareki = Convert_Date_Wareki(Convert.ToDateTime(Convert_ORCADate_Wareki), 1)
        End If

        Exit Function

    End Function

    'web用
    Public Function Convert_ORCADate_Wareki2(strwDay As String) As String

        Convert_ORCADate_Wareki2 = ""
        If strwDay.Trim.Length = 0 Then Exit Function
        If strwDay = "99999999" Then Exit Function

        Convert_ORCADate_Wareki2 = strwDay.Substring(0, 4) & "/" & strwDay.Substring(4, 2) & "/" & strwDay.Substring(6, 2)

        If IsDate(Convert_ORCADate_Wareki2) = False Then
            Convert_ORCADate_Wareki2 = ""
        Else
            Convert_ORCADate_Wareki2 = Convert_Date_Wareki(Convert.ToDateTime(Convert_ORCADate_Wareki2), 3)
        End If

        Exit Function

    End Function

    '(wFlag)   1:通常の和暦 2:照会ツールの和暦  0:あまる（$に変更)

    Public Function Convert_ORCADate_Wareki3(strwDay As String, intWFlag As Integer) As String

        Convert_ORCADate_Wareki3 = ""
        If strwDay.Trim.Length = 0 Then Exit Function
        If strwDay = "99999999" Then Exit Function

        Convert_ORCADate_Wareki3 = strwDay.Substring(0, 4) & "/" & strwDay.Substring(4, 2) & "/" & strwDay.Substring(6, 2)

        If IsDate(Convert_ORCADate_Wareki3) = False Then
            Convert_ORCADate_Wareki3 = ""
        Else
            Convert_ORCADate_Wareki3 = Convert_Date_Wareki(Convert.ToDateTime(Convert_ORCADate_Wareki3), intWFlag)
        End If

        Exit Function

    End Function

    ''' <summary>
    ''' Parses the code as an integer and rounds it down to its tens group, returned as text: "25"
    ''' gives "20" and "7" gives "10". Integers outside 0–99, such as "100" or "-1", match no branch
    ''' and return "".
    ''' </summary>
    Public Function Convert_ORCA_Srykbn2GroupNum(strwData As String) As String
        Dim strWork As String = ""
        Dim intSrykbn As Integer = 0

        Try
            intSrykbn = Integer.Parse(strwData)
            If intSrykbn >= 0 And intSrykbn <= 19 Then
                strWork = "10"
            ElseIf intSrykbn >= 20 And intSrykbn <= 29 Then
                strWork = "20"
            ElseIf intSrykbn >= 30 And intSrykbn <= 39 Then
                strWork = "30"
            ElseIf intSrykbn >= 40 And intSrykbn <= 49 Then
                strWork = "40"
            ElseIf intSrykbn >= 50 And intSrykbn <= 59 Then
                strWork = "50"
            ElseIf intSrykbn >= 60 And intSrykbn <= 69 Then
                strWork = "60"
            ElseIf intSrykbn >= 70 And intSrykbn <= 79 Then
                strWork = "70"
            ElseIf intSrykbn >= 80 And intSrykbn <= 89 Then
                strWork = "80"
            ElseIf intSrykbn >= 90 And intSrykbn <= 99 Then
                strWork = "90"
            End If

        Catch ex As Exception
            ' A value that cannot be parsed (non-numeric, empty, Nothing) is put in group "10"
            ' rather than "".
            strWork = "10"
        End Try

        Return strWork
    End Function

    ''' <summary>
    ''' "0" means no time and returns "". A four-character value splits 2+2, so "1345" gives
    ''' "13:45". Any other length is split 1+2, so "930" gives "9:30". A one- or two-character
    ''' value, or "", makes Substring throw uncaught.
    ''' </summary>
    Public Function Convert_Time_Kaikei(strWTime As String) As String
        Dim strWork As String = ""

        Convert_Time_Kaikei = ""
        If strWTime = "0" Then Exit Function
        If strWTime.Length = 4 Then
            strWork = strWTime.Substring(0, 2) & ":" & strWTime.Substring(2, 2)

        Else
            strWork = strWTime.Substring(0, 1) & ":" & strWTime.Substring(1, 2)
        End If

        Convert_Time_Kaikei = strWork


    End Function
    ''' <summary>
    ''' Expects at least six characters HHmmss and returns HH:mm:ss. Blank input returns "", and
    ''' anything shorter than six characters throws from Substring.
    ''' </summary>
    Public Function Convert_Time_Uketuke(strWTime As String) As String
        Dim strWork As String = ""

        Convert_Time_Uketuke = ""
        If strWTime.Trim.Length <= 0 Then Exit Function

        strWork = strWTime.Substring(0, 2) & ":" & strWTime.Substring(2, 2) & ":" & strWTime.Substring(4, 2)


        Convert_Time_Uketuke = strWork


    End Function

    ''' <summary>
    ''' Maps the outcome codes "1", "2", "3" and "8" to labels. Any other non-empty code, like empty
    ''' input, leaves the default "" in place.
    ''' </summary>
    Public Function Convert_Tenki(strWtenki As String) As String

        Convert_Tenki = ""
        If strWtenki.Length <= 0 Then Exit Function

        If strWtenki = "1" Then
            Convert_Tenki = "治癒"
        ElseIf strWtenki = "2" Then
            Convert_Tenki = "死亡"
        ElseIf strWtenki = "3" Then
            Convert_Tenki = "中止"
        ElseIf strWtenki = "8" Then
            Convert_Tenki = "移行"
        End If
    End Function


    ''' <summary>
    ''' Converts to yyyy-MM-dd with no validity check. The sentinel is first replaced by "99991231",
    ''' so an open-ended value becomes "9999-12-31" and still sorts after every real date.
    ''' </summary>
    Public Function Convert2Date(strWdata As String) As String
        'ＯＲＣＡ日付(character(8))をシステム日付に変換

        Dim strWork As String

        Convert2Date = ""
        If strWdata.Length <= 0 Then Exit Function
        If strWdata = "99999999" Then strWdata = "99991231"

        strWork = strWdata.Substring(0, 4) & "-" & strWdata.Substring(4, 2) & "-" & strWdata.Substring(6, 2)

        Convert2Date = strWork
    End Function

    ''' <summary>
    ''' Builds an OLE DB string using the MSDASQL provider, which routes through ODBC to the DSN
    ''' named in strORCA_DSN ("PostgreSQL" by default). It uses whatever DBID and password are
    ''' loaded at call time, so call it after Get_Sys_ORCA2.
    ''' </summary>
    Public Function Create_ConnectionStringORCA() As String
        'ODBCドライバー名の結合

        Dim strWConnectionStr As String

        strWConnectionStr = "Provider=MSDASQL;dsn=" & strORCA_DSN & ";uid=" & strORCA_DBID & ";pwd=" & strORCA_DBPass

        Create_ConnectionStringORCA = strWConnectionStr

    End Function

    ''' <summary>
    ''' Produces exactly the same string as Create_ConnectionStringORCA.
    ''' </summary>
    Public Function Create_ConnectionStringORCA2() As String
        'ODBCドライバー名の結合

        Dim strWConnectionStr As String

        strWConnectionStr = "Provider=MSDASQL;dsn=" & strORCA_DSN & ";uid=" & strORCA_DBID & ";pwd=" & strORCA_DBPass

        Create_ConnectionStringORCA2 = strWConnectionStr

    End Function

    ''' <summary>
    ''' Empty input returns "". Otherwise the text is converted to Int64 and left-padded with zeros
    ''' to intORCAKanjyaKeta digits: at width 6, "123" gives "000123". Longer numbers are not
    ''' truncated ("1234567" stays seven digits), and non-numeric text throws uncaught.
    ''' </summary>
    Public Function Create_OrcaKanjyaCode(strwCode2 As String) As String
        Dim strWork As String = ""
        Dim longWork As Long = 0

        If strwCode2.Length = 0 Then
            Create_OrcaKanjyaCode = ""
        Else
            longWork = Convert.ToInt64(strwCode2)
            Select Case intORCAKanjyaKeta
                Case 1
                    strWork = longWork.ToString("0")
                Case 2
                    strWork = longWork.ToString("00")
                Case 3
                    strWork = longWork.ToString("000")
                Case 4
                    strWork = longWork.ToString("0000")
                Case 5
                    strWork = longWork.ToString("00000")
                Case 6
                    strWork = longWork.ToString("000000")
                Case 7
                    strWork = longWork.ToString("0000000")
                Case 8
                    strWork = longWork.ToString("00000000")
                Case 9
                    strWork = longWork.ToString("000000000")
                Case 10
                    strWork = longWork.ToString("0000000000")
                ' Widths outside 1–10, for example from a bad ORCA_Keta value in the .ini, produce
                ' "" for every code.
                Case Else
                    strWork = ""
            End Select
            Create_OrcaKanjyaCode = strWork
        End If

    End Function
    ''' <summary>
    ''' Same zero-padding by intORCAKanjyaKeta as Create_OrcaKanjyaCode, but from a Decimal. The
    ''' integer format strings print no fractional digits, and widths outside 1–10 give "".
    ''' </summary>
    Public Function Create_OrcaKanjyaCode2(decWCode As Decimal) As String
        Dim strWork As String = ""

        Select Case intORCAKanjyaKeta
            Case 1
                strWork = decWCode.ToString("0")
            Case 2
                strWork = decWCode.ToString("00")
            Case 3
                strWork = decWCode.ToString("000")
            Case 4
                strWork = decWCode.ToString("0000")
            Case 5
                strWork = decWCode.ToString("00000")
            Case 6
                strWork = decWCode.ToString("000000")
            Case 7
                strWork = decWCode.ToString("0000000")
            Case 8
                strWork = decWCode.ToString("00000000")
            Case 9
                strWork = decWCode.ToString("000000000")
            Case 10
                strWork = decWCode.ToString("0000000000")
            Case Else
                strWork = ""
        End Select
        Create_OrcaKanjyaCode2 = strWork
    End Function
    ''' <summary>
    ''' Reverses the padding: "000123" parses to 123 and returns "123". Decimal keeps the input's
    ''' scale, so "12.0" returns "12.0". Unparseable or empty input throws.
    ''' </summary>
    Public Function Create_OrcaKanjyaCode3(strwCode2 As String) As String
        Dim strWork As String = ""
        Dim decWork As Decimal = 0

        decWork = Decimal.Parse(strwCode2)

        Create_OrcaKanjyaCode3 = decWork.ToString.Trim

    End Function
    ''' <summary>
    ''' Reads only ORCA_Keta from the .ini next to the running executable (StartupPath).
    ''' GetPrivateProfileString copies the value into szTmp, or the default "6" when the key or file
    ''' is missing. A non-numeric stored value makes Integer.Parse throw uncaught. The return value
    ''' is always 0.
    ''' </summary>
    Function Get_Sys_ORCA() As Integer
        Dim strPath As String

        Dim strSection As String
        Dim strKey As String
        Dim result As Integer = 0
        Dim szTmp As New System.Text.StringBuilder
        szTmp.Capacity = 256

        '初期値をStartupパスとする
        strPath = System.Windows.Forms.Application.StartupPath

        '最後に\を付加
        If strPath.EndsWith("\") = False Then
            strPath = strPath & "\"
        End If

        strPath = strPath & Get_AppExeName2() & ".ini"

        strSection = "ORCA"
        strKey = "ORCA_Keta"
        result = GetPrivateProfileString(strSection, strKey, "6", szTmp, szTmp.Capacity, strPath)
        intORCAKanjyaKeta = Integer.Parse(szTmp.ToString)

        Get_Sys_ORCA = 0
    End Function
    ''' <summary>
    ''' Like Get_Sys_ORCA, but locates the .ini through Get_AppPath2 and loads all five ORCA keys
    ''' into the module fields. The same StringBuilder is reused, and each read overwrites its
    ''' previous contents before the value is copied out.
    ''' </summary>
    Function Get_Sys_ORCA2() As Integer
        Dim strPath As String

        Dim strSection As String
        Dim strKey As String
        Dim result As Integer = 0
        Dim szTmp As New System.Text.StringBuilder
        szTmp.Capacity = 256

        '初期値をAppパスとする
        strPath = Get_AppPath2()

        '最後に\を付加
        If strPath.EndsWith("\") = False Then
            strPath = strPath & "\"
        End If

        strPath = strPath & Get_AppExeName2() & ".ini"

        strSection = "ORCA"
        strKey = "ORCA_Keta"
        ' Fills intORCAKanjyaKeta, which the padding functions depend on.
        result = GetPrivateProfileString(strSection, strKey, "6", szTmp, szTmp.Capacity, strPath)
        intORCAKanjyaKeta = Integer.Parse(szTmp.ToString)

        strSection = "ORCA"
        strKey = "IPAdd"
        result = GetPrivateProfileString(strSection, strKey, "", szTmp, szTmp.Capacity, strPath)
        strORCAIPAddress = szTmp.ToString

        strSection = "ORCA"
        strKey = "DBID"
        result = GetPrivateProfileString(strSection, strKey, "", szTmp, szTmp.Capacity, strPath)
        strORCA_DBID = szTmp.ToString

        strSection = "ORCA"
        strKey = "DBPass"
        result = GetPrivateProfileString(strSection, strKey, "", szTmp, szTmp.Capacity, strPath)
        strORCA_DBPass = szTmp.ToString

        strSection = "ORCA"
        strKey = "DBTimeOut"
        ' A missing key yields 30, replacing the 600-second field default. A non-numeric value
        ' throws, and the fields already assigned above keep their new values.
        result = GetPrivateProfileString(strSection, strKey, "30", szTmp, szTmp.Capacity, strPath)
        intORCA_DBTimeOut = Integer.Parse(szTmp.ToString)

        Get_Sys_ORCA2 = 0
    End Function

    ''' <summary>
    ''' Writes only ORCA_Keta, to the StartupPath .ini that Get_Sys_ORCA reads. If that folder
    ''' differs from Get_AppPath2, Get_Sys_ORCA2 will not see the change.
    ''' </summary>
    Function Put_Sys_ORCA() As Integer
        Dim strPath As String
        Dim result As Integer

        '初期値をStartupパスとする
        strPath = System.Windows.Forms.Application.StartupPath

        '最後に\を付加
        If strPath.EndsWith("\") = False Then
            strPath = strPath & "\"
        End If

        strPath = strPath & Get_AppExeName2() & ".ini"

        result = WritePrivateProfileString("ORCA", "ORCA_Keta", intORCAKanjyaKeta.ToString, strPath)

        Put_Sys_ORCA = 0
    End Function
    ''' <summary>
    ''' Writes all five ORCA keys to the Get_AppPath2 .ini, mirroring Get_Sys_ORCA2. The
    ''' WritePrivateProfileString results are stored but never checked, and the function always
    ''' returns 0.
    ''' </summary>
    Function Put_Sys_ORCA2() As Integer
        Dim strPath As String
        Dim result As Integer

        '初期値をAppパスとする
        strPath = Get_AppPath2()

        '最後に\を付加
        If strPath.EndsWith("\") = False Then
            strPath = strPath & "\"
        End If

        strPath = strPath & Get_AppExeName2() & ".ini"

        result = WritePrivateProfileString("ORCA", "ORCA_Keta", intORCAKanjyaKeta.ToString, strPath)
        ' The current field values are written whether or not they were loaded first, so calling
        ' this before Get_Sys_ORCA2 can store empty text over existing keys.
        result = WritePrivateProfileString("ORCA", "IPAdd", strORCAIPAddress, strPath)
        result = WritePrivateProfileString("ORCA", "DBID", strORCA_DBID, strPath)
        result = WritePrivateProfileString("ORCA", "DBPass", strORCA_DBPass, strPath)
        result = WritePrivateProfileString("ORCA", "DBTimeOut", intORCA_DBTimeOut.ToString, strPath)

        Put_Sys_ORCA2 = 0
    End Function

End Module
