' Reads patient insurance and public-subsidy details, department, payment-type and other master
' lists, outstanding balances and patient profiles from PostgreSQL tables, and copies them into
' module-level fields and arrays for other code to read. Each method builds SQL text with single
' quotes doubled, runs it through Execute_QueryNpgSQL (or Execute_QueryNpgSQL2), then reads the
' shared NpgsqlDataRdr (or NpgsqlDataRdr2). Results land in shared fields rather than return
' values, so callers read them after each call and before the next call overwrites them. The
' master loaders fill their arrays from index 1 and return a row count, and the lookups
' ORCA_Get_KaName and ORCA_Get_NyukinName search only up to intORCAKaCount and intORCANyukinCount.
Partial Module basNpgsql7

    ''' <summary>
    ''' Finds the newest tbl_ptnyuinrrk row for patient number strwPTCode and loads its main
    ''' insurance and up to two subsidy entries into the strPatientHoken* and strPatientKohi*
    ''' fields, also setting strPatientID. It returns that row's hkncombinum, or "" when nothing
    ''' matches. Only the newest row counts because the query orders by rrknum and then rrkedanum,
    ''' both descending, and the loop exits after the first Read.
    ''' </summary>
    Public Function ORCA_GET_Hoken_NyuinRireki(ByVal strwPTCode As String) As String

        Dim strHokenCombinum As String = ""
        Dim intJyotai As Integer = 0
        Dim strWSQL As String

        ' The join renders the numeric tbl_hkncombi.hkncombinum with to_char 'FM0000', so
        ' combination 7 matches the stored text '0007'. tbl_ptkohinf is joined twice, once through
        ' koh1id and once through koh2id. The LEFT JOINs keep the row when insurance or subsidy
        ' records are missing, and those columns then read as empty.
        strWSQL = "SELECT tbl_ptnum.ptnum, tbl_ptnyuinrrk.ptid, tbl_ptnyuinrrk.hkncombinum, tbl_pthkninf.hknnum," & _
                "tbl_hkncombi.syu_tanseidoname, tbl_pthkninf.hknjanum, tbl_pthkninf.hihknjaname, tbl_pthkninf.honkzkkbn, tbl_pthkninf.kigo, tbl_pthkninf.num, " & _
                "tbl_pthkninf.tekstymd, tbl_pthkninf.tekedymd, tbl_ptkohinf.kohnum," & _
                "tbl_hkncombi.koh1_tanseidoname, tbl_ptkohinf.ftnjanum, tbl_ptkohinf.jkysnum, tbl_ptkohinf.tekstymd AS tekstymd1, tbl_ptkohinf.tekedymd AS tekedymd1, tbl_ptkohinf_1.kohnum AS kohnum2," & _
                "tbl_hkncombi.koh2_tanseidoname, tbl_ptkohinf_1.ftnjanum AS ftnjanum2, tbl_ptkohinf_1.jkysnum AS jkysnum2, tbl_ptkohinf_1.tekstymd AS tekstymd2, tbl_ptkohinf_1.tekedymd AS tekedymd2 " & _
                "FROM ((((tbl_ptnyuinrrk INNER JOIN tbl_hkncombi ON (tbl_ptnyuinrrk.hkncombinum = to_char(tbl_hkncombi.hkncombinum,'FM0000')) AND (tbl_ptnyuinrrk.ptid = tbl_hkncombi.ptid)) " & _
                "INNER JOIN tbl_ptnum ON tbl_ptnyuinrrk.ptid = tbl_ptnum.ptid) " & _
                "LEFT JOIN tbl_pthkninf ON (tbl_hkncombi.hknid = tbl_pthkninf.hknid) AND (tbl_hkncombi.ptid = tbl_pthkninf.ptid)) " & _
                "LEFT JOIN tbl_ptkohinf ON (tbl_hkncombi.koh1id = tbl_ptkohinf.kohid) AND (tbl_hkncombi.ptid = tbl_ptkohinf.ptid)) " & _
                "LEFT JOIN tbl_ptkohinf AS tbl_ptkohinf_1 ON (tbl_hkncombi.koh2id = tbl_ptkohinf_1.kohid) AND (tbl_hkncombi.ptid = tbl_ptkohinf_1.ptid) where ptnum='" & Replace(strwPTCode, "'", "''") & "' ORDER BY tbl_ptnyuinrrk.rrknum DESC,tbl_ptnyuinrrk.rrkedanum DESC"


        ' Every output is reset before the query, so a patient with no row or missing columns
        ' never shows values from the previous call. Only subsidy indices 0 through 5 are cleared,
        ' and this method writes only to 1 and 2.
        strPatientHokenNumber = ""
        strPatientHokenKigo = ""
        strPatientHokenBango = ""
        strPatientHokenHonka = ""
        strPatientHokenStart = ""
        strPatientHokenEnd = ""
        strPatientHokenCode = ""
        strPatientHokenName = ""
        intPatientKohiCount = 0
        For i As Integer = 0 To 5
            strPatientKohiName(i) = ""
            strPatientKohiNumberF(i) = ""
            strPatientKohiNumberJ(i) = ""
            strPatientKohiStart(i) = ""
            strPatientKohiEnd(i) = ""
        Next

        intJyotai = Execute_QueryNpgSQL(strWSQL, 1)
        If Not NpgsqlDataRdr Is Nothing Then
            If (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    strHokenCombinum = NpgsqlDataRdr("hkncombinum").ToString().Trim()
                    strPatientID = NpgsqlDataRdr("ptid").ToString.Trim

                    ' Used as a condition, an Integer length is True when nonzero, so this block
                    ' runs only when hknnum has text. A NULL column gives "" through ToString.
                    If NpgsqlDataRdr("hknnum").ToString.Trim.Length Then
                        If NpgsqlDataRdr("syu_tanseidoname").ToString.Trim.Length > 0 Then
                            strPatientHokenName = NpgsqlDataRdr("syu_tanseidoname").ToString.Trim
                        End If
                        ' The code is the second and third characters of hknnum, so "039" gives
                        ' "39". An hknnum shorter than three characters makes Substring throw, and
                        ' nothing in this method catches it. The four listed values then override
                        ' the result, so "060" becomes "00" rather than "60".
                        strPatientHokenCode = NpgsqlDataRdr("hknnum").ToString.Trim.Substring(1, 2)
                        If NpgsqlDataRdr("hknnum").ToString.Trim = "060" Then
                            strPatientHokenCode = "00"
                        ElseIf NpgsqlDataRdr("hknnum").ToString.Trim = "971" Then
                            strPatientHokenCode = "R1"
                        ElseIf NpgsqlDataRdr("hknnum").ToString.Trim = "973" Then
                            strPatientHokenCode = "R3"
                        ElseIf NpgsqlDataRdr("hknnum").ToString.Trim = "975" Then
                            strPatientHokenCode = "K5"
                        End If

                        If NpgsqlDataRdr("hknjanum").ToString.Trim.Length > 0 Then
                            strPatientHokenNumber = NpgsqlDataRdr("hknjanum").ToString.Trim
                        End If
                        If NpgsqlDataRdr("kigo").ToString.Trim.Length > 0 Then
                            strPatientHokenKigo = NpgsqlDataRdr("kigo").ToString.Trim
                        End If
                        If NpgsqlDataRdr("num").ToString.Trim.Length > 0 Then
                            strPatientHokenBango = NpgsqlDataRdr("num").ToString.Trim
                        End If
                        ' honkzkkbn "1" gives "true", any other non-empty value gives "false", and
                        ' an empty value leaves "".
                        If NpgsqlDataRdr("honkzkkbn").ToString.Trim.Length > 0 Then
                            If NpgsqlDataRdr("honkzkkbn").ToString.Trim = "1" Then
                                strPatientHokenHonka = "true"
                            Else
                                strPatientHokenHonka = "false"
                            End If

                        End If
                        If NpgsqlDataRdr("tekstymd").ToString.Trim.Length > 0 Then
                            strPatientHokenStart = Convert2Date(NpgsqlDataRdr("tekstymd").ToString.Trim)
                        End If
                        If NpgsqlDataRdr("tekedymd").ToString.Trim.Length > 0 Then
                            strPatientHokenEnd = Convert2Date(NpgsqlDataRdr("tekedymd").ToString.Trim)
                        End If

                    End If

                    ' The first subsidy always takes slot 1. A kohnum of "012" replaces the
                    ' insurance code with "xx", which works only because this block runs after the
                    ' insurance block.
                    If NpgsqlDataRdr("kohnum").ToString.Trim.Length Then
                        If NpgsqlDataRdr("kohnum").ToString.Trim = "012" Then
                            strPatientHokenCode = "xx"
                        End If
                        intPatientKohiCount = 1
                        If NpgsqlDataRdr("koh1_tanseidoname").ToString.Trim.Length > 0 Then

                            ' The first subsidy's name is appended to the insurance name with no
                            ' separator. The second subsidy's name is never appended.
                            strPatientHokenName = strPatientHokenName & NpgsqlDataRdr("koh1_tanseidoname").ToString.Trim
                            strPatientKohiName(intPatientKohiCount) = NpgsqlDataRdr("koh1_tanseidoname").ToString.Trim
                        End If

                        If NpgsqlDataRdr("ftnjanum").ToString.Trim.Length > 0 Then
                            strPatientKohiNumberF(intPatientKohiCount) = NpgsqlDataRdr("ftnjanum").ToString.Trim
                        End If
                        If NpgsqlDataRdr("jkysnum").ToString.Trim.Length > 0 Then
                            strPatientKohiNumberJ(intPatientKohiCount) = NpgsqlDataRdr("jkysnum").ToString.Trim
                        End If
                        If NpgsqlDataRdr("tekstymd1").ToString.Trim.Length > 0 Then
                            strPatientKohiStart(intPatientKohiCount) = Convert2Date(NpgsqlDataRdr("tekstymd1").ToString.Trim)
                        End If
                        If NpgsqlDataRdr("tekedymd1").ToString.Trim.Length > 0 Then
                            strPatientKohiEnd(intPatientKohiCount) = Convert2Date(NpgsqlDataRdr("tekedymd1").ToString.Trim)
                        End If

                    End If

                    ' The second subsidy goes to the slot after the current count. With a first
                    ' subsidy present it lands in slot 2. Without one, intPatientKohiCount is
                    ' still 0, so it lands in slot 1.
                    If NpgsqlDataRdr("kohnum2").ToString.Trim.Length Then

                        intPatientKohiCount = intPatientKohiCount + 1
                        If NpgsqlDataRdr("koh2_tanseidoname").ToString.Trim.Length > 0 Then
                            strPatientKohiName(intPatientKohiCount) = NpgsqlDataRdr("koh2_tanseidoname").ToString.Trim
                        End If
                        If NpgsqlDataRdr("ftnjanum2").ToString.Trim.Length > 0 Then
                            strPatientKohiNumberF(intPatientKohiCount) = NpgsqlDataRdr("ftnjanum2").ToString.Trim
                        End If
                        If NpgsqlDataRdr("jkysnum2").ToString.Trim.Length > 0 Then
                            strPatientKohiNumberJ(intPatientKohiCount) = NpgsqlDataRdr("jkysnum2").ToString.Trim
                        End If
                        If NpgsqlDataRdr("tekstymd2").ToString.Trim.Length > 0 Then
                            strPatientKohiStart(intPatientKohiCount) = Convert2Date(NpgsqlDataRdr("tekstymd2").ToString.Trim)
                        End If
                        If NpgsqlDataRdr("tekedymd2").ToString.Trim.Length > 0 Then
                            strPatientKohiEnd(intPatientKohiCount) = Convert2Date(NpgsqlDataRdr("tekedymd2").ToString.Trim)
                        End If

                    End If
                    Exit While
                End While

            End If

        End If


        Return strHokenCombinum

    End Function

    '保険証取得
    Public Function ORCA_GET_Hoken_Syuho(ByVal strwPTID As String, ByVal strWID As String, ByVal intWWCount As Integer) As Integer

        Dim intJyotai As Integer = 0
        Dim strWSQL As String

        ' Copies one tbl_pthkninf record, matched by ptid and hknid, into slot intWWCount of the
        ' strHoken* arrays. The return value is whatever Execute_QueryNpgSQL returned, not a row
        ' count.
        strWSQL = "SELECT * FROM tbl_pthkninf where ptid='" & Replace(strwPTID, "'", "''") & "' AND hknid='" & Replace(strWID, "'", "''") & "'"
        intJyotai = Execute_QueryNpgSQL(strWSQL, 1)

        If Not NpgsqlDataRdr Is Nothing Then
            If (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    ' Each row read overwrites the same slot, so the last matching row wins. With
                    ' no match the slot keeps its earlier content, because nothing clears it here.
                    strHokenNumber(intWWCount) = NpgsqlDataRdr("hknjanum").ToString().Trim()
                    strHokenKigo(intWWCount) = NpgsqlDataRdr("kigo").ToString().Trim()
                    strHokenBango(intWWCount) = NpgsqlDataRdr("num").ToString().Trim()
                    strHokenYuko(intWWCount) = NpgsqlDataRdr("tekedymd").ToString().Trim()
                    strHokenKakunin(intWWCount) = NpgsqlDataRdr("kakuninymd").ToString().Trim()
                    ' Any other honkzkkbn, including empty or NULL, is shown as 家族.
                    If NpgsqlDataRdr("honkzkkbn").ToString().Trim() = "1" Then
                        strHokenHonka(intWWCount) = "本人"
                    Else
                        strHokenHonka(intWWCount) = "家族"
                    End If
                End While

            End If

        End If

        Return intJyotai

    End Function

    '保険証取得
    Public Function ORCA_GET_Hoken_kohi1(ByVal strwPTID As String, ByVal strWID As String, ByVal intWWCount As Integer) As Integer

        Dim intJyotai As Integer = 0
        Dim strWSQL As String

        ' Follows the same pattern as ORCA_GET_Hoken_Syuho for a tbl_ptkohinf record keyed by
        ' kohid. It writes slot intWWCount of strKohi1FNumber, strKohi1JNumber, strKohiYuko and
        ' strKohiKakunin without clearing them first, and the last matching row wins.
        strWSQL = "SELECT * FROM tbl_ptkohinf where ptid='" & Replace(strwPTID, "'", "''") & "' AND kohid='" & Replace(strWID, "'", "''") & "'"
        intJyotai = Execute_QueryNpgSQL(strWSQL, 1)

        If Not NpgsqlDataRdr Is Nothing Then
            If (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    strKohi1FNumber(intWWCount) = NpgsqlDataRdr("ftnjanum").ToString().Trim()
                    strKohi1JNumber(intWWCount) = NpgsqlDataRdr("jkysnum").ToString().Trim()
                    strKohiYuko(intWWCount) = NpgsqlDataRdr("tekedymd").ToString().Trim()
                    strKohiKakunin(intWWCount) = NpgsqlDataRdr("kakuninymd").ToString().Trim()
                End While

            End If

        End If

        Return intJyotai

    End Function

    '保険証取得

    Public Function ORCA_GET_Hoken_kohi2(ByVal strwPTID As String, ByVal strWID As String, ByVal intWWCount As Integer) As Integer

        Dim intJyotai As Integer = 0
        Dim strWSQL As String

        ' Runs the same query as ORCA_GET_Hoken_kohi1 and differs only in writing the strKohi2*
        ' arrays. The caller chooses the target arrays by choosing which method to call.
        strWSQL = "SELECT * FROM tbl_ptkohinf where ptid='" & Replace(strwPTID, "'", "''") & "' AND kohid='" & Replace(strWID, "'", "''") & "'"
        intJyotai = Execute_QueryNpgSQL(strWSQL, 1)

        If Not NpgsqlDataRdr Is Nothing Then
            If (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    strKohi2FNumber(intWWCount) = NpgsqlDataRdr("ftnjanum").ToString().Trim()
                    strKohi2JNumber(intWWCount) = NpgsqlDataRdr("jkysnum").ToString().Trim()
                    strKohi2Yuko(intWWCount) = NpgsqlDataRdr("tekedymd").ToString().Trim()
                    strKohi2Kakunin(intWWCount) = NpgsqlDataRdr("kakuninymd").ToString().Trim()
                End While

            End If

        End If

        Return intJyotai

    End Function

    ''' <summary>
    ''' Returns condition_1, condition_2 or condition_3 from the patient's tbl_ptinf row, chosen by
    ''' intWFlag 1, 2 or 3. Any other flag, an empty strWPTNum, no matching row or a NULL column
    ''' gives "". strWPTNum must not be Nothing, because its Length is read first.
    ''' </summary>
    Public Function ORCA_Get_Jyotai1(ByVal strWPTNum As String, ByVal intWFlag As Integer) As String

        Dim strWCode As String = ""
        Dim strWPTCode As String

        If strWPTNum.Length > 0 Then
            ' Only the value returned by Create_OrcaKanjyaCode is compared with tbl_ptnum.ptnum;
            ' strWPTNum itself never reaches the SQL.
            strWPTCode = Create_OrcaKanjyaCode(strWPTNum)

            Dim strWSQL = "SELECT tbl_ptinf.* FROM tbl_ptinf INNER JOIN tbl_ptnum ON tbl_ptinf.ptid=tbl_ptnum.ptid where tbl_ptnum.ptnum='" & Replace(strWPTCode, "'", "''") & "'"

            Dim intKekka As Integer = Execute_QueryNpgSQL(strWSQL, 1)

            If Not NpgsqlDataRdr Is Nothing Then
                If (NpgsqlDataRdr.HasRows = True) Then
                    ' データリーダーから一行ずつ読み込む
                    While NpgsqlDataRdr.Read()
                        If intWFlag = 1 Then
                            If IsDBNull(NpgsqlDataRdr("condition_1")) = False Then
                                strWCode = NpgsqlDataRdr("condition_1").ToString()
                            End If
                        ElseIf intWFlag = 2 Then
                            If IsDBNull(NpgsqlDataRdr("condition_2")) = False Then
                                strWCode = NpgsqlDataRdr("condition_2").ToString()
                            End If
                        ElseIf intWFlag = 3 Then
                            If IsDBNull(NpgsqlDataRdr("condition_3")) = False Then
                                strWCode = NpgsqlDataRdr("condition_3").ToString()
                            End If
                        End If
                        Exit While
                    End While

                End If
            End If

        End If

        Return strWCode

    End Function

    '科マスタデータの取得処理
    Public Function ORCA_Get_Ka_Data() As Integer

        Dim strWSQL As String
        Dim intWRecCount As Integer
        Dim i As Integer = 0

        ' Only indices 0 through 50 are reset. Rows fill from index 1, so index 0 stays "".
        For i = 0 To 50
            strORCAKaCode(i) = ""
            strORCAKaName(i) = ""
        Next

        i = 0
        Try

            ' Loads the kanricd '1005' rows with edyukymd '99999999' in kbncd order, one row per
            ' slot. The returned i is the number of rows read, or 0 after any exception, even if
            ' some slots were already filled.
            strWSQL = "SELECT * FROM tbl_syskanri Where kanricd='1005' AND edyukymd='99999999' ORDER BY kbncd"
            intWRecCount = Execute_QueryNpgSQL(strWSQL, 1)

            If Not NpgsqlDataRdr Is Nothing AndAlso (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    ' i advances before the NULL checks, so a row with a NULL kbncd still takes a
                    ' slot and is counted, while its code stays "".
                    i = i + 1
                    If IsDBNull(NpgsqlDataRdr("kbncd")) = False Then
                        strORCAKaCode(i) = NpgsqlDataRdr("kbncd").ToString().Trim
                    End If

                    If IsDBNull(NpgsqlDataRdr("kanritbl")) = False Then
                        ' The name is the first 20 characters of kanritbl, trimmed; shorter text is
                        ' padded first.
                        strORCAKaName(i) = NpgsqlDataRdr("kanritbl").ToString().PadRight(20).Substring(0, 20).Trim
                    End If
                End While
                NpgsqlDataRdr.Close()
            End If


        Catch ex As Exception
            i = 0
        End Try

        Return i

    End Function

    ''' <summary>
    ''' Loads the same rows into the same arrays as ORCA_Get_Ka_Data. Code and name are written
    ''' together, and only when the trimmed kbncd has text, so an empty kbncd leaves a blank slot
    ''' that is still counted. A NULL kanritbl becomes "" instead of being skipped.
    ''' </summary>
    Public Function ORCA_Get_Ka_Data2() As Integer

        Dim strWSQL As String
        Dim intWRecCount As Integer
        Dim i As Integer = 0

        For i = 0 To 50
            strORCAKaCode(i) = ""
            strORCAKaName(i) = ""
        Next

        i = 0
        Try

            strWSQL = "SELECT * FROM tbl_syskanri Where kanricd='1005' AND edyukymd='99999999' ORDER BY kbncd"
            intWRecCount = Execute_QueryNpgSQL(strWSQL, 1)

            If Not NpgsqlDataRdr Is Nothing AndAlso (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    i = i + 1

                    If NpgsqlDataRdr("kbncd").ToString().Trim.Length > 0 Then
                        strORCAKaCode(i) = NpgsqlDataRdr("kbncd").ToString().Trim
                        ' A 25-character kanritbl keeps its first 20 characters. A 3-character one
                        ' is padded so that Substring(0, 20) succeeds, and Trim then removes the
                        ' padding.
                        strORCAKaName(i) = NpgsqlDataRdr("kanritbl").ToString().PadRight(20).Substring(0, 20).Trim
                    End If

                End While
                NpgsqlDataRdr.Close()
            End If


        Catch ex As Exception
            i = 0
        End Try

        Return i

    End Function
    ''' <summary>
    ''' Searches slots 1 through intORCAKaCount for an exact match and returns the first matching
    ''' name, or "" when nothing matches or the count is 0. intORCAKaCount must therefore hold the
    ''' count returned by a loader above.
    ''' </summary>
    Public Function ORCA_Get_KaName(ByVal strwCode As String) As String

        Dim strWName As String = ""
        Dim i As Integer

        For i = 1 To intORCAKaCount
            If strORCAKaCode(i) = strwCode Then

                strWName = strORCAKaName(i)
                Exit For

            End If
        Next

        Return strWName

    End Function

    ''' <summary>
    ''' Collects each distinct keikasochiymd in tbl_tensu from today onward into strORCAKeikaDay,
    ''' ascending from index 1, and returns how many were read. On an exception it shows the message
    ''' and returns 0. Only indices 0 through 10 are reset first.
    ''' </summary>
    Public Function ORCA_Get_KeikaDay() As Integer

        Dim intKekka As Integer
        Dim i As Integer
        Dim strWSQL As String
        Dim intWRecCount As Integer

        Try
            intORCAKeikaCount = 0

            For i = 0 To 10
                strORCAKeikaDay(i) = ""
            Next

            ' The comparison is against quoted text. Because both sides are fixed-width yyyyMMdd
            ' digits, text order matches date order.
            Dim strSysDate As String = Date.Today.ToString("yyyyMMdd")

            strWSQL = "SELECT keikasochiymd FROM tbl_tensu Where keikasochiymd>='" & strSysDate & "' group By keikasochiymd order by keikasochiymd"
            intWRecCount = Execute_QueryNpgSQL(strWSQL, 1)

            If Not NpgsqlDataRdr Is Nothing AndAlso (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    ' intKekka starts at 0, the Integer default, so the first date goes to index
                    ' 1. A NULL date still advances it and leaves that slot "".
                    intKekka = intKekka + 1

                    If IsDBNull(NpgsqlDataRdr("keikasochiymd")) = False Then
                        strORCAKeikaDay(intKekka) = Convert_ORCADate(NpgsqlDataRdr("keikasochiymd").ToString().Trim)
                    End If

                End While

                NpgsqlDataRdr.Close()

            End If

        Catch ex As Exception
            intKekka = 0
            MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        Return intKekka

    End Function

    '予約詳細マスタデータの取得処理
    Public Function ORCA_Get_Master_YoyakuDatail() As Integer

        Dim strWSQL As String
        Dim intWRecCount As Integer = 0
        Dim i As Integer = 0

        ' Slots 1 through 100 are reset and index 0 is left alone. The kanricd '1012' rows then
        ' fill from slot 1 with kbncd and the trimmed kanritbl, and the row count is returned, or
        ' 0 after an exception.
        For i = 1 To 100
            strORCAYoyakuDetailCode(i) = ""
            strORCAYoyakuDetailName(i) = ""
        Next

        i = 0
        Try

            strWSQL = "SELECT * FROM tbl_syskanri Where kanricd='1012' AND edyukymd='99999999' ORDER BY kbncd"
            intWRecCount = Execute_QueryNpgSQL(strWSQL, 1)

            If Not NpgsqlDataRdr Is Nothing AndAlso (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    i = i + 1
                    If IsDBNull(NpgsqlDataRdr("kbncd")) = False Then
                        strORCAYoyakuDetailCode(i) = NpgsqlDataRdr("kbncd").ToString().Trim
                    End If

                    If IsDBNull(NpgsqlDataRdr("kanritbl")) = False Then
                        strORCAYoyakuDetailName(i) = NpgsqlDataRdr("kanritbl").ToString().Trim
                    End If
                End While
                NpgsqlDataRdr.Close()
            End If


        Catch ex As Exception
            i = 0
        End Try

        Return i

    End Function

    '受付内容マスタデータの取得処理
    Public Function ORCA_Get_Master_UketukeDatail() As Integer

        Dim strWSQL As String
        Dim intWRecCount As Integer = 0
        Dim i As Integer = 0

        ' Runs the same kanricd '1012' query as ORCA_Get_Master_YoyakuDatail but writes the
        ' strORCAUketukeNaiyo arrays. Only slots 1 through 10 are reset first.
        For i = 1 To 10
            strORCAUketukeNaiyoCode(i) = ""
            strORCAUketukeNaiyo(i) = ""
        Next

        i = 0
        Try

            strWSQL = "SELECT * FROM tbl_syskanri Where kanricd='1012' AND edyukymd='99999999' ORDER BY kbncd"
            intWRecCount = Execute_QueryNpgSQL(strWSQL, 1)

            If Not NpgsqlDataRdr Is Nothing AndAlso (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    i = i + 1
                    If IsDBNull(NpgsqlDataRdr("kbncd")) = False Then
                        strORCAUketukeNaiyoCode(i) = NpgsqlDataRdr("kbncd").ToString().Trim
                    End If

                    If IsDBNull(NpgsqlDataRdr("kanritbl")) = False Then
                        strORCAUketukeNaiyo(i) = NpgsqlDataRdr("kanritbl").ToString().Trim
                    End If
                End While
                NpgsqlDataRdr.Close()
            End If


        Catch ex As Exception
            i = 0
        End Try

        Return i

    End Function

    '未収金額を求める
    Public Function ORCA_Get_Misyukin(ByVal strWCode As String) As Integer

        Dim strWSQL As String
        Dim intWRecCount As Integer

        Dim intWTotal As Integer = 0
        Dim intWSky As Integer = 0
        Dim intWNyukin As Integer = 0

        Try
            ' Sums the amount still owed over the patient's tbl_syunou_main rows where skymoney
            ' minus nyukin_total is nonzero and denpjtikbn is not '3'.
            strWSQL = "SELECT tbl_syunou_main.* FROM tbl_syunou_main INNER JOIN tbl_ptnum ON tbl_syunou_main.ptid=tbl_ptnum.ptid Where ptnum='" & Replace(strWCode, "'", "''") & "' AND skymoney-nyukin_total<>0 AND denpjtikbn<>'3'"
            intWRecCount = Execute_QueryNpgSQL(strWSQL, 1)

            If Not NpgsqlDataRdr Is Nothing AndAlso (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    ' Integer.Parse throws on text that is not a whole number, such as "" or a
                    ' value with a decimal point. The Catch then returns 0 for the whole total,
                    ' not just for that row.
                    intWSky = Integer.Parse(NpgsqlDataRdr("skymoney").ToString().Trim())
                    intWNyukin = Integer.Parse(NpgsqlDataRdr("nyukin_total").ToString.Trim)

                    ' Negative differences are summed as they are. Rows of 3000 and 1000, then 500
                    ' and 800, give 2000 + (-300) = 1700.
                    intWTotal = intWTotal + (intWSky - intWNyukin)

                End While

            End If

        Catch ex As Exception
            intWTotal = 0
        End Try

        Return intWTotal

    End Function

    ''' <summary>
    ''' Loads the kanricd '1041' rows into the strORCANyukin* arrays from slot 1 and returns the row
    ''' count, or 0 after an exception. Only indices 0 through 10 are reset first.
    ''' </summary>
    Public Function ORCA_Get_NyukinCD() As Integer

        Dim strWSQL As String
        Dim intWRecCount As Integer
        Dim i As Integer = 0

        Dim strWWK As String = ""

        For i = 0 To 10
            strORCANyukinCode(i) = ""
            strORCANyukinName(i) = ""
            strORCANyukinName2(i) = ""
            strORCANyukinGroup(i) = ""
            strORCANyukinBunrui1(i) = ""
            strORCANyukinBunrui2(i) = ""
            strORCANyukinBunrui3(i) = ""
        Next

        i = 0
        Try
            strWSQL = "SELECT * FROM tbl_syskanri Where kanricd='1041' AND edyukymd='99999999' ORDER BY kbncd"
            intWRecCount = Execute_QueryNpgSQL(strWSQL, 1)

            If Not NpgsqlDataRdr Is Nothing AndAlso (NpgsqlDataRdr.HasRows = True) Then
                ' データリーダーから一行ずつ読み込む
                While NpgsqlDataRdr.Read()
                    i = i + 1
                    If IsDBNull(NpgsqlDataRdr("kbncd")) = False Then
                        strORCANyukinCode(i) = NpgsqlDataRdr("kbncd").ToString().Trim
                    End If

                    If IsDBNull(NpgsqlDataRdr("kanritbl")) = False Then
                        strWWK = NpgsqlDataRdr("kanritbl").ToString()
                        ' The start and length pairs 1/30, 31/10, 41/2, 43/1, 44/1 and 45/1 follow
                        ' each other without gaps. kanritbl is therefore read as six consecutive
                        ' fixed-width fields covering positions 1 through 45, and each field is
                        ' trimmed.
                        strORCANyukinName(i) = GARROLIO_MidB(strWWK, 1, 30).Trim
                        strORCANyukinName2(i) = GARROLIO_MidB(strWWK, 31, 10).Trim
                        strORCANyukinGroup(i) = GARROLIO_MidB(strWWK, 41, 2).Trim
                        strORCANyukinBunrui1(i) = GARROLIO_MidB(strWWK, 43, 1).Trim
                        strORCANyukinBunrui2(i) = GARROLIO_MidB(strWWK, 44, 1).Trim
                        strORCANyukinBunrui3(i) = GARROLIO_MidB(strWWK, 45, 1).Trim
                    End If
                End While

                NpgsqlDataRdr.Close()
            End If

        Catch ex As Exception
            i = 0
        End Try

        Return i

    End Function

    ''' <summary>
    ''' Performs the same search as ORCA_Get_KaName over slots 1 through intORCANyukinCount and
    ''' returns the first matching strORCANyukinName, or "".
    ''' </summary>
    Public Function ORCA_Get_NyukinName(ByVal strwCode As String) As String

        Dim strWName As String = ""
        Dim i As Integer

        For i = 1 To intORCANyukinCount
            If strORCANyukinCode(i) = strwCode Then

                strWName = strORCANyukinName(i)
                Exit For

            End If
        Next

        Return strWName

    End Function

    ''' <summary>
    ''' Loads one patient's profile, found by ptid, into the strORCAPatient* fields. It uses
    ''' Execute_QueryNpgSQL2 and NpgsqlDataRdr2 rather than the helper and reader the other methods
    ''' here use.
    ''' </summary>
    Public Function ORCA_Get_PatientData2(ByVal strWPTid As String) As Integer

        Try
            Dim strSQL As String
            Dim intCount As Integer

            ' The fields are cleared first, so columns that are empty in the row stay "" instead
            ' of keeping another patient's data.
            strORCAPatientCode = ""
            strORCAPatientID = ""
            strORCAPatientKana = ""
            strORCAPatientName = ""
            strORCAPatientBirth = ""
            strORCAPatientSex = ""
            strORCAPatientHomeZip = ""
            strORCAPatientHomeAdd = ""
            strORCAPatientHomeTel = ""
            strORCAPatientHomeTel2 = ""
            strORCAPatientEmail = ""

            strSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.* FROM tbl_ptinf INNER JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid WHERE tbl_ptinf.ptid='" & Replace(strWPTid, "'", "''") & "'"

            intCount = Execute_QueryNpgSQL2(strSQL, 1)

            If Not NpgsqlDataRdr2 Is Nothing Then
                If (NpgsqlDataRdr2.HasRows = True) Then
                    ' データリーダーから一行ずつ読み込む
                    While NpgsqlDataRdr2.Read()
                        strORCAPatientCode = NpgsqlDataRdr2("ptnum").ToString().Trim()
                        strORCAPatientID = strWPTid
                        strORCAPatientKana = NpgsqlDataRdr2("kananame").ToString().Trim()
                        ' The name's length is checked without Trim, so a value made only of
                        ' spaces passes and is stored as "".
                        If NpgsqlDataRdr2("name").ToString.Length > 0 Then
                            strORCAPatientName = NpgsqlDataRdr2("name").ToString().Trim()
                        End If
                        strORCAPatientBirth = Convert_ORCADate(NpgsqlDataRdr2("birthday").ToString().Trim())
                        ' Only sex "1" gives 男; every other value, including empty, gives 女.
                        If NpgsqlDataRdr2("sex").ToString() = "1" Then
                            strORCAPatientSex = "男"
                        Else
                            strORCAPatientSex = "女"
                        End If
                        If NpgsqlDataRdr2("home_post").ToString().Trim().Length > 0 Then
                            strORCAPatientHomeZip = NpgsqlDataRdr2("home_post").ToString().Trim()

                        End If
                        If NpgsqlDataRdr2("home_adrs").ToString().Trim().Length > 0 Then
                            ' home_adrs and home_banti are stored untrimmed and joined with no
                            ' separator. home_banti is added only when home_adrs has text.
                            strORCAPatientHomeAdd = NpgsqlDataRdr2("home_adrs").ToString()
                            If NpgsqlDataRdr2("home_banti").ToString().Trim().Length > 0 Then
                                strORCAPatientHomeAdd = strORCAPatientHomeAdd & NpgsqlDataRdr2("home_banti").ToString()
                            End If
                        End If
                        If NpgsqlDataRdr2("home_tel1").ToString().Trim().Length > 0 Then

                            strORCAPatientHomeTel = NpgsqlDataRdr2("home_tel1").ToString()
                        End If
                        If NpgsqlDataRdr2("home_tel2").ToString().Trim().Length > 0 Then

                            strORCAPatientHomeTel2 = NpgsqlDataRdr2("home_tel2").ToString()
                        End If

                        If NpgsqlDataRdr2("email").ToString().Trim().Length > 0 Then

                            strORCAPatientEmail = NpgsqlDataRdr2("email").ToString()
                        End If

                        Exit While
                    End While
                    ' 0 is returned only after a row is read. When the reader is Nothing or has no
                    ' rows, execution reaches End Function and the Integer result is its default
                    ' of 0. An empty strORCAPatientCode is what marks that case. -1 comes only
                    ' from an exception, after a message box.
                    Return 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "" & "エラー" & "")
            Return -1
        End Try

    End Function

End Module
