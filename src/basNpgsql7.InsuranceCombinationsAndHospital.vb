' Looks up patient insurance combinations, claim UIDs and facility master values in a PostgreSQL
' database through Npgsql, and either stores the results in module-level variables or returns them
' as strings. Each query is built as SQL text with single quotes doubled and run through
' Execute_QueryNpgSQL or Execute_QueryNpgSQL2. The results are then read from the shared reader
' NpgsqlDataRdr or NpgsqlDataRdr2. The two insurance lookups clear the shared strHoken and strKohi
' arrays at indexes 0 to 5, then fill only index 1 from the first row returned, so callers read
' slot 1 afterwards. The facility functions cut fixed-width fields out of the kanritbl text of one
' tbl_syskanri row into strORCAHospital variables, and each call overwrites what the previous call
' of the same function left there.
Imports Npgsql

Partial Module basNpgsql7


    '***　医療機関マスター

    '***　保険受取データ記憶

    Public Function ORCA_Get_HokenFromHknnum(ByVal strWPTID As String, strWHokensyu As String, strWDay As String) As Integer
        '  保険のデータ検索　ＰＴＩＤ、　保険種類、　有効であること
        ORCA_Get_HokenFromHknnum = 0

        Dim strSql1 As String
        Dim strSql2 As String
        Dim strSql3 As String
        Dim intRtn As Integer

        ' Returns 0 whether or not a row is found, so a caller can tell the cases apart only by
        ' strHokenNumber(1) and the other slot-1 values, which stay empty when nothing matches.
        ' Any exception is logged and gives -1, leaving the arrays partly cleared or partly
        ' filled.
        Try
            ' Slots 0 to 5 are cleared, so every array touched here needs at least six elements; a
            ' shorter one throws and the Catch returns -1.
            For i As Integer = 0 To 5
                strHokenNumber(i) = ""
                strHokenkubun(i) = ""
                strHokenKigo(i) = ""
                strHokenBango(i) = ""
                strHokenHonka(i) = ""
                strHokenKohi(i) = ""
                strKohi1kubun(i) = ""
                strKohi1FNumber(i) = ""
                strKohi1JNumber(i) = ""
                strKohi2FNumber(i) = ""
                strKohi2JNumber(i) = ""
                strHokenHojo(i) = ""
                strHokenYukoStart(i) = ""
                strHokenYukoEnd(i) = ""
                strHokenKakunin(i) = ""
                strHokenCombi(i) = ""
                strHokenID(i) = ""
                strKohiID(i) = ""
                strKohi2ID(i) = ""
                strHokenSyuSeido(i) = ""
                strKohiSeido(i) = ""
                strKohi2Seido(i) = ""
                strKohiYukoStart(i) = ""
                strKohiYukoEnd(i) = ""
                strKohi2Yuko(i) = ""
                strKohiKakunin(i) = ""
                strKohi2Kakunin(i) = ""
                strHokenFutan(i) = ""
                strHohiFutan(i) = ""
            Next
            ' Slashes are removed so that a day such as YYYY/MM/DD becomes YYYYMMDD before it goes
            ' into the range test against tekstymd and tekedymd.
            strWDay = strWDay.Replace("/", "")
            ' This default of "1" survives when no row matches, or when the requested kind equals
            ' neither value compared below.
            strHokenKohi(1) = "1"

            strSql1 = "SELECT tbl_ptnum.ptnum, tbl_ptinf.ptid, tbl_ptinf.kananame, tbl_ptinf.name, " & _
                                 "tbl_hkncombi.hkncombinum, tbl_hkncombi.hknid, tbl_pthkninf.hknnum, tbl_pthkninf.hknjanum, " & _
                                   "tbl_pthkninf.kigo, tbl_pthkninf.num, tbl_pthkninf.honkzkkbn, tbl_pthkninf.tekstymd, tbl_pthkninf.tekedymd, tbl_ptkohinf.kohid, tbl_ptkohinf.kohnum, tbl_ptkohinf.ftnjanum, tbl_ptkohinf.jkysnum, tbl_ptkohinf.tekstymd AS tekstymd1 , tbl_ptkohinf.tekedymd AS tekedymd1"
            ' The insurance and public-expense tables are LEFT JOINed, so a combination without
            ' them still returns a row; their columns then come back as DBNull, and ToString turns
            ' those into empty strings.
            strSql2 = " FROM (((tbl_ptnum INNER JOIN tbl_ptinf ON (tbl_ptnum.hospnum = tbl_ptinf.hospnum) AND (tbl_ptnum.ptid = tbl_ptinf.ptid)) INNER JOIN tbl_hkncombi ON (tbl_ptinf.hospnum = tbl_hkncombi.hospnum) AND (tbl_ptinf.ptid = tbl_hkncombi.ptid)) LEFT JOIN tbl_pthkninf ON (tbl_hkncombi.hospnum = tbl_pthkninf.hospnum) AND (tbl_hkncombi.hknid = tbl_pthkninf.hknid) AND (tbl_hkncombi.ptid = tbl_pthkninf.ptid)) LEFT JOIN tbl_ptkohinf ON (tbl_hkncombi.hospnum = tbl_ptkohinf.hospnum) AND (tbl_hkncombi.koh1id = tbl_ptkohinf.kohid) AND (tbl_hkncombi.ptid = tbl_ptkohinf.ptid)"

            ' A combination qualifies when strWHokensyu equals either its main hknnum or its first
            ' public-expense koh1hknnum and the day lies inside tekstymd to tekedymd inclusive.
            ' Because the order is ascending hkncombinum, the lowest matching combination is the
            ' one read below.
            strSql3 = " where (tbl_hkncombi.ptid='" & Replace(strWPTID, "'", "''") & "' AND tbl_hkncombi.hknnum=" & "'" & Replace(strWHokensyu, "'", "''") & "' AND (tbl_hkncombi.tekstymd<=" & "'" & Replace(strWDay, "'", "''") & "' AND tbl_hkncombi.tekedymd>=" & "'" & Replace(strWDay, "'", "''") & "')) or (tbl_hkncombi.ptid='" & Replace(strWPTID, "'", "''") & "' AND tbl_hkncombi.koh1hknnum=" & "'" & Replace(strWHokensyu, "'", "''") & "' AND (tbl_hkncombi.tekstymd<=" & "'" & Replace(strWDay, "'", "''") & "' AND tbl_hkncombi.tekedymd>=" & "'" & Replace(strWDay, "'", "''") & "')) ORDER BY hkncombinum"

            ' The SQL is logged before it runs, so the text of a failing query is still recorded.
            intRtn = Log_Write("ORCA_Get_HokenFromHknnu：", "SQL=" & strSql1 & strSql2 & strSql3)
            ' Success is judged afterwards only by NpgsqlDataRdr being non-null and having rows.
            intRtn = Execute_QueryNpgSQL(strSql1 & strSql2 & strSql3, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    ' Only one row is read, because Exit Do ends the loop after the first pass.
                    Do While NpgsqlDataRdr.Read = True
                        strHokenNumber(1) = NpgsqlDataRdr("hknjanum").ToString.Trim   '保険者番号
                        strHokenkubun(1) = NpgsqlDataRdr("hknnum").ToString.Trim   '保険者区分
                        strHokenKigo(1) = NpgsqlDataRdr("kigo").ToString.Trim   '記号
                        strHokenBango(1) = NpgsqlDataRdr("num").ToString.Trim   '番号
                        strHokenHonka(1) = NpgsqlDataRdr("honkzkkbn").ToString.Trim   '本人家族区分
                        strKohi1kubun(1) = NpgsqlDataRdr("kohnum").ToString.Trim   '公費番号
                        strKohi1FNumber(1) = NpgsqlDataRdr("ftnjanum").ToString.Trim   '負担者番号
                        strKohi1JNumber(1) = NpgsqlDataRdr("jkysnum").ToString.Trim   '受給者番号
                        strKohi2FNumber(1) = ""
                        strKohi2JNumber(1) = ""
                        strHokenHojo(1) = ""
                        strHokenYukoStart(1) = NpgsqlDataRdr("tekstymd").ToString.Trim   '有効期間開始年月日
                        strHokenYukoEnd(1) = NpgsqlDataRdr("tekedymd").ToString.Trim   '有効期間終了年月日
                        strHokenKakunin(1) = ""

                        ' The comparison uses the values read from tbl_pthkninf and tbl_ptkohinf,
                        ' and the hknnum test runs first. With strWHokensyu "A": if hknnum is "A"
                        ' the flag is "1", even when kohnum is also "A"; if only kohnum is "A" the
                        ' flag becomes "2".
                        If strWHokensyu = strHokenkubun(1) Then
                            strHokenKohi(1) = "1"
                        ElseIf strWHokensyu = strKohi1kubun(1) Then
                            strHokenKohi(1) = "2"
                        End If

                        '公費１に入力されている場合※優先２の公費対応
                        If strKohi1FNumber(1).Length > 0 Then
                            If Not IsDBNull(NpgsqlDataRdr("tekstymd1")) Then
                                strKohiYukoStart(1) = NpgsqlDataRdr("tekstymd1").ToString.Trim   '有効開始日
                                If Not IsDBNull(NpgsqlDataRdr("tekedymd1")) Then
                                    strKohiYukoEnd(1) = NpgsqlDataRdr("tekedymd1").ToString.Trim   '有効終了日
                                End If
                            End If
                        End If
                        Exit Do
                    Loop
                End If
            End If

            ORCA_Get_HokenFromHknnum = 0

        Catch ex As Exception
            intRtn = Log_Write("Error ORCA_Get_HokenFromHknnu", ex.Message)
            ORCA_Get_HokenFromHknnum = -1
        End Try

    End Function


    ''' <summary>
    ''' This works like ORCA_Get_HokenFromHknnum, but the highest hkncombinum is used. Both
    ''' conditions compare tbl_ptnum.ptnum with strWPTNum, and strHokenKohi and strKohi1kubun are
    ''' not touched.
    ''' </summary>
    Public Function ORCA_Get_HokenFromHknnum2(ByVal strWPTNum As String, strWHokensyu As String, strWDay As String) As Integer
        '  保険のデータ検索　ＰＴＩＤ、　保険種類、　有効であること
        ORCA_Get_HokenFromHknnum2 = 0

        Dim strSql1 As String
        Dim strSql2 As String
        Dim strSql3 As String
        Dim intRtn As Integer

        ' Returns 0 with empty slot-1 values when nothing matches, and returns -1 after logging
        ' any exception.
        Try
            For i As Integer = 0 To 5
                strHokenNumber(i) = ""
                strHokenkubun(i) = ""
                strHokenKigo(i) = ""
                strHokenBango(i) = ""
                strHokenHonka(i) = ""
                strKohi1FNumber(i) = ""
                strKohi1JNumber(i) = ""
                strKohi2FNumber(i) = ""
                strKohi2JNumber(i) = ""
                strHokenHojo(i) = ""
                strHokenYukoStart(i) = ""
                strHokenYukoEnd(i) = ""
                strHokenKakunin(i) = ""
                strHokenCombi(i) = ""
                strHokenID(i) = ""
                strKohiID(i) = ""
                strKohi2ID(i) = ""
                strHokenSyuSeido(i) = ""
                strKohiSeido(i) = ""
                strKohi2Seido(i) = ""
                strKohiYukoStart(i) = ""
                strKohiYukoEnd(i) = ""
                strKohi2Yuko(i) = ""
                strKohiKakunin(i) = ""
                strKohi2Kakunin(i) = ""
                strHokenFutan(i) = ""
                strHohiFutan(i) = ""

            Next
            strWDay = strWDay.Replace("/", "")

            strSql1 = "Select tbl_ptnum.ptnum, tbl_ptinf.ptid, tbl_ptinf.kananame, tbl_ptinf.name, " & _
                                 "tbl_hkncombi.hkncombinum, tbl_hkncombi.hknid, tbl_pthkninf.hknnum, tbl_pthkninf.hknjanum, " & _
                                 "tbl_pthkninf.kigo, tbl_pthkninf.num, tbl_pthkninf.honkzkkbn, tbl_pthkninf.tekstymd, tbl_pthkninf.tekedymd, " & _
                                 "tbl_ptkohinf.kohid, tbl_ptkohinf.kohnum, tbl_ptkohinf.ftnjanum, tbl_ptkohinf.jkysnum, tbl_ptkohinf.tekstymd As tekstymd1 , tbl_ptkohinf.tekedymd As tekedymd1"
            strSql2 = " FROM (((tbl_ptnum INNER JOIN tbl_ptinf " & _
                      "On (tbl_ptnum.hospnum = tbl_ptinf.hospnum) And (tbl_ptnum.ptid = tbl_ptinf.ptid)) INNER JOIN tbl_hkncombi " & _
                      "On (tbl_ptinf.hospnum = tbl_hkncombi.hospnum) And (tbl_ptinf.ptid = tbl_hkncombi.ptid)) LEFT JOIN tbl_pthkninf " & _
                      "On (tbl_hkncombi.hospnum = tbl_pthkninf.hospnum) And (tbl_hkncombi.hknid = tbl_pthkninf.hknid) And (tbl_hkncombi.ptid = tbl_pthkninf.ptid)) LEFT JOIN tbl_ptkohinf " & _
                      "On (tbl_hkncombi.hospnum = tbl_ptkohinf.hospnum) And (tbl_hkncombi.koh1id = tbl_ptkohinf.kohid) And (tbl_hkncombi.ptid = tbl_ptkohinf.ptid)"

            ' The ptnum key reaches tbl_hkncombi through the tbl_ptnum-to-tbl_ptinf join on
            ' hospnum and ptid. With descending order, the first row read is the highest matching
            ' combination.
            strSql3 = " where (tbl_ptnum.ptnum='" & Replace(strWPTNum, "'", "''") & "' AND tbl_hkncombi.hknnum='" & Replace(strWHokensyu, "'", "''") & "' AND (tbl_hkncombi.tekstymd<='" & Replace(strWDay, "'", "''") & "' AND tbl_hkncombi.tekedymd>='" & Replace(strWDay, "'", "''") & "')) or (tbl_ptnum.ptnum='" & Replace(strWPTNum, "'", "''") & "' AND tbl_hkncombi.koh1hknnum='" & Replace(strWHokensyu, "'", "''") & "' AND (tbl_hkncombi.tekstymd<='" & Replace(strWDay, "'", "''") & "' AND tbl_hkncombi.tekedymd>='" & Replace(strWDay, "'", "''") & "')) ORDER BY hkncombinum DESC"

            intRtn = Log_Write("ORCA_Get_HokenFromHknnu2：", "SQL=" & strSql1 & strSql2 & strSql3)
            intRtn = Execute_QueryNpgSQL(strSql1 & strSql2 & strSql3, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read = True
                        strHokenNumber(1) = NpgsqlDataRdr("hknjanum").ToString.Trim   '保険者番号
                        strHokenkubun(1) = NpgsqlDataRdr("hknnum").ToString.Trim   '保険者区分
                        strHokenKigo(1) = NpgsqlDataRdr("kigo").ToString.Trim   '記号
                        strHokenBango(1) = NpgsqlDataRdr("num").ToString.Trim   '番号
                        strHokenHonka(1) = NpgsqlDataRdr("honkzkkbn").ToString.Trim   '本人家族区分
                        strKohi1FNumber(1) = NpgsqlDataRdr("ftnjanum").ToString.Trim   '負担者番号
                        strKohi1JNumber(1) = NpgsqlDataRdr("jkysnum").ToString.Trim   '受給者番号
                        strKohi2FNumber(1) = ""
                        strKohi2JNumber(1) = ""
                        strHokenHojo(1) = ""
                        strHokenYukoStart(1) = NpgsqlDataRdr("tekstymd").ToString.Trim   '有効期間開始年月日
                        strHokenYukoEnd(1) = NpgsqlDataRdr("tekedymd").ToString.Trim   '有効期間終了年月日
                        strHokenKakunin(1) = ""

                        ' These public-expense dates are copied without the payer-number and
                        ' DBNull checks of the first lookup; a missing public-expense row simply
                        ' yields empty strings.
                        strKohiYukoStart(1) = NpgsqlDataRdr("tekstymd1").ToString.Trim   '有効開始日
                        strKohiYukoEnd(1) = NpgsqlDataRdr("tekedymd1").ToString.Trim   '有効終了日

                        Exit Do
                    Loop
                End If
            End If

            ORCA_Get_HokenFromHknnum2 = 0

        Catch ex As Exception
            intRtn = Log_Write("ERROR ORCA_Get_HokenFromHknnu", ex.Message)
            ORCA_Get_HokenFromHknnum2 = -1
        End Try

    End Function

    ''' <summary>
    ''' Returns "code,name" for one combination of a patient. The code is two characters derived
    ''' from the public-expense or main insurance number, and the name is the matching tanseidoname
    ''' column. An empty strWPTID returns "" with no comma, while a missing row returns ",".
    ''' </summary>
    Public Function ORCA_Get_HokenCombi_Data(ByVal strWPTID As String, strWCombi As String) As String
        '保険組合せをキーに住所地特例、　単価701の取得
        Dim rtn As Integer
        Dim strWRtn As String = ""
        Dim strWTokurei As String = ""

        If strWPTID.Length = 0 Then Return ""
        Dim strSql As String = "select * from tbl_hkncombi where ptid='" & Replace(strWPTID, "'", "''") & "' AND hkncombinum='" & Replace(strWCombi, "'", "''") & "'"
        rtn = Execute_QueryNpgSQL(strSql, 1)

        If Not NpgsqlDataRdr Is Nothing Then
            If NpgsqlDataRdr.HasRows Then
                ' There is no Exit Do, so if several rows match, the last one read decides the
                ' result.
                Do While NpgsqlDataRdr.Read = True
                    ' The public-expense branch takes precedence whenever koh1id is not "0", and
                    ' the main insurance is used only otherwise. A row where both ids are "0"
                    ' leaves the values from any earlier row.
                    If NpgsqlDataRdr("koh1id").ToString.Trim <> "0" Then
                        ' Characters two and three of the number are kept; for example "012" gives
                        ' "12", which is then replaced by "XX". A value shorter than three
                        ' characters makes Substring throw, and with no Try here the exception
                        ' reaches the caller.
                        strWRtn = NpgsqlDataRdr("koh1hknnum").ToString.Trim.Substring(1, 2)
                        If strWRtn = "12" Then strWRtn = "XX"
                        If NpgsqlDataRdr("koh1_tanseidoname").ToString.Trim.Length > 0 Then
                            strWTokurei = NpgsqlDataRdr("koh1_tanseidoname").ToString.Trim
                        Else
                            strWTokurei = ""
                        End If

                    ElseIf NpgsqlDataRdr("hknid").ToString.Trim <> "0" Then
                        ' Four main-insurance numbers map to fixed codes, and any other is cut
                        ' like the public-expense number, so "039" gives "39".
                        If NpgsqlDataRdr("hknnum").ToString.Trim = "060" Then
                            strWRtn = "00"
                        ElseIf NpgsqlDataRdr("hknnum").ToString.Trim = "971" Then
                            strWRtn = "R1"
                        ElseIf NpgsqlDataRdr("hknnum").ToString.Trim = "973" Then
                            strWRtn = "R3"
                        ElseIf NpgsqlDataRdr("hknnum").ToString.Trim = "975" Then
                            strWRtn = "K5"
                        Else
                            strWRtn = NpgsqlDataRdr("hknnum").ToString.Trim.Substring(1, 2)
                        End If
                        If NpgsqlDataRdr("syu_tanseidoname").ToString.Trim.Length > 0 Then
                            strWTokurei = NpgsqlDataRdr("syu_tanseidoname").ToString.Trim
                        Else
                            strWTokurei = ""
                        End If

                    Else
                    End If
                Loop
            End If
        End If

        ' For example, a row with koh1id "0", a nonzero hknid, hknnum "060" and an empty
        ' syu_tanseidoname returns "00,".
        Return strWRtn & "," & strWTokurei

    End Function

    ''' <summary>
    ''' Applies the same mapping as ORCA_Get_HokenCombi_Data, but it reads NpgsqlDataRdr2 through
    ''' Execute_QueryNpgSQL2 and wraps the work in Try.
    ''' </summary>
    Public Function ORCA_Get_HokenCombi_Data2(ByVal strWPTID As String, strWCombi As String) As String
        '保険組合せをキーに住所地特例、　単価701の取得
        Dim rtn As Integer
        Dim strWRtn As String = ""
        Dim strWTokurei As String = ""

        Try
            If strWPTID.Length = 0 Then Return ""
            Dim strSql As String = "select * from tbl_hkncombi where ptid='" & Replace(strWPTID, "'", "''") & "' AND hkncombinum='" & Replace(strWCombi, "'", "''") & "'"
            rtn = Execute_QueryNpgSQL2(strSql, 1)


            If Not NpgsqlDataRdr2 Is Nothing Then
                If NpgsqlDataRdr2.HasRows Then
                    Do While NpgsqlDataRdr2.Read = True
                        If NpgsqlDataRdr2("koh1id").ToString.Trim <> "0" Then
                            strWRtn = NpgsqlDataRdr2("koh1hknnum").ToString.Trim.Substring(1, 2)
                            If strWRtn = "12" Then strWRtn = "XX"

                            If NpgsqlDataRdr2("koh1_tanseidoname").ToString.Trim.Length > 0 Then
                                strWTokurei = NpgsqlDataRdr2("koh1_tanseidoname").ToString.Trim
                            Else
                                strWTokurei = ""
                            End If

                        ElseIf NpgsqlDataRdr2("hknid").ToString.Trim <> "0" Then
                            If NpgsqlDataRdr2("hknnum").ToString.Trim = "060" Then
                                strWRtn = "00"
                            ElseIf NpgsqlDataRdr2("hknnum").ToString.Trim = "971" Then
                                strWRtn = "R1"
                            ElseIf NpgsqlDataRdr2("hknnum").ToString.Trim = "973" Then
                                strWRtn = "R3"
                            ElseIf NpgsqlDataRdr2("hknnum").ToString.Trim = "975" Then
                                strWRtn = "K5"
                            Else
                                strWRtn = NpgsqlDataRdr2("hknnum").ToString.Trim.Substring(1, 2)
                            End If

                            If NpgsqlDataRdr2("syu_tanseidoname").ToString.Trim.Length > 0 Then
                                strWTokurei = NpgsqlDataRdr2("syu_tanseidoname").ToString.Trim
                            Else
                                strWTokurei = ""
                            End If

                        Else
                        End If
                    Loop
                End If
            End If

        Catch ex As Exception
            ' On any exception, including a number too short for Substring, a message box is shown
            ' and the function returns "," instead of throwing.
            MessageBox.Show(ex.Message, "エラー")
            strWRtn = ""
            strWTokurei = ""
        End Try

        Return strWRtn & "," & strWTokurei

    End Function


    ''' <summary>
    ''' Returns the uid stored beside the slot that holds intWCombi in the tbl_clm_uid row for this
    ''' patient and sryka. It returns "" when strWPTID is empty, no row exists or no slot matches.
    ''' </summary>
    Public Function ORCA_Get_HokenUID(ByVal strWPTID As String, strWKa As String, intWCombi As Integer) As String
        '保険組合せをキーにUIDを取得
        Dim rtn As Integer
        Dim strWRtn As String = ""

        If strWPTID.Length = 0 Then Return ""
        Dim strSql As String = "select * from tbl_clm_uid where ptid='" & Replace(strWPTID, "'", "''") & "' AND sryka='" & Replace(strWKa, "'", "''") & "'"
        rtn = Execute_QueryNpgSQL(strSql, 1)

        If Not NpgsqlDataRdr Is Nothing Then
            If NpgsqlDataRdr.HasRows Then
                Do While NpgsqlDataRdr.Read = True
                    ' The columns hkncombi1..hkncombi20 pair with uid1..uid20 by suffix, and the
                    ' first slot equal to intWCombi wins. An empty or non-numeric hkncombiN is
                    ' skipped.
                    For i As Integer = 1 To 20
                        Dim strKey As String = "hkncombi" & i.ToString
                        Dim intSlot As Integer
                        ' For example, hkncombi3 = "2" with intWCombi 2 returns uid3, unless
                        ' hkncombi1 or hkncombi2 also holds 2.
                        If Integer.TryParse(NpgsqlDataRdr(strKey).ToString.Trim, intSlot) AndAlso intSlot = intWCombi Then
                            Dim strKey1 As String = "uid" & i.ToString
                            strWRtn = NpgsqlDataRdr(strKey1).ToString.Trim
                            Exit For
                        End If
                    Next
                    ' Only the first row is examined, even if several rows share ptid and sryka.
                    Exit Do
                Loop
            End If
        End If

        Return strWRtn

    End Function

    ''' <summary>
    ''' Fills the six strORCAHospital fields below from the kanricd 1001 row whose edyukymd is
    ''' "99999999". Returns 0 also when no usable row exists, in which case all six stay empty, and
    ''' returns 1 on exception.
    ''' </summary>
    Public Function ORCA_GET_HospitalData1() As Integer
        'ORCA−医療機関マスターからデータ取得
        ORCA_GET_HospitalData1 = 0

        Dim strSql As String
        Dim intRtn As Integer
        Dim strWdata As String = ""

        Try
            ' All six fields are reset first, so values from an earlier call do not survive a
            ' missing row.
            strORCAHospitalKenCode = ""
            strORCAHospitalTensu = ""
            strORCAHospitalCode = ""
            strORCAHospitalKubun = ""
            strORCAHospitalID = ""
            strORCAHospitalName = ""

            strSql = "select * from tbl_syskanri where kanricd='1001' AND edyukymd='99999999'"
            intRtn = Execute_QueryNpgSQL(strSql, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read = True
                        ' A NULL or whitespace-only kanritbl is skipped, leaving the fields empty,
                        ' and only the first row is read.
                        If Not IsDBNull(NpgsqlDataRdr("kanritbl")) Then
                            strWdata = NpgsqlDataRdr("kanritbl").ToString
                            If strWdata.Trim.Length > 0 Then
                                ' These are fixed-width fields: 2, 1, 7, 1, 24 and 60 characters
                                ' at offsets 0, 2, 3, 10, 11 and 35, read from the text with its
                                ' padding kept. The text needs at least 95 characters. Shorter text
                                ' throws, the function returns 1, and fields assigned before the
                                ' failure keep their values.
                                strORCAHospitalKenCode = strWdata.Substring(0, 2)
                                strORCAHospitalTensu = strWdata.Substring(2, 1)
                                strORCAHospitalCode = strWdata.Substring(3, 7)
                                strORCAHospitalKubun = strWdata.Substring(10, 1)
                                ' The ID and name are trimmed after slicing, while the first four
                                ' fields are stored exactly as sliced.
                                strORCAHospitalID = strWdata.Substring(11, 24).Trim
                                strORCAHospitalName = strWdata.Substring(35, 60).Trim
                            End If
                        End If

                        Exit Do
                    Loop
                End If
            End If

            ORCA_GET_HospitalData1 = 0
        Catch ex As Exception
            ORCA_GET_HospitalData1 = 1
        End Try
    End Function

    ''' <summary>
    ''' Fills the zip, address, phone and fax strings from the kanricd 1002 row whose edyukymd is
    ''' "99999999". Returns 0 also when there is no row or kanritbl is empty, leaving all four
    ''' empty, and returns 1 on exception.
    ''' </summary>
    Public Function ORCA_GET_HospitalData2() As Integer
        'ORCA−医療機関マスターからデータ取得
        ORCA_GET_HospitalData2 = 0

        Dim strSql As String
        Dim intRtn As Integer
        Dim strWdata As String = ""
        Dim strWTelFax As String = ""
        Dim intLen As Integer

        Try
            strORCAHospitalZip = ""
            strORCAHospitalAddress = ""
            strORCAHospitalTel = ""
            strORCAHospitalFax = ""

            strSql = "select * from tbl_syskanri where kanricd='1002' AND edyukymd='99999999'"
            intRtn = Execute_QueryNpgSQL(strSql, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read = True
                        If Not IsDBNull(NpgsqlDataRdr("kanritbl")) Then
                            strWdata = NpgsqlDataRdr("kanritbl").ToString
                            If strWdata.Trim.Length > 0 Then
                                strORCAHospitalZip = strWdata.Substring(0, 7)
                                ' The address is the 100 characters after the 7-character zip,
                                ' stored untrimmed, so the text needs at least 107 characters.
                                ' Shorter text throws, the function returns 1, and
                                ' strORCAHospitalZip may already be set.
                                strORCAHospitalAddress = strWdata.Substring(7, 100)
                                intLen = strWdata.Length
                                ' Phone and fax come from the last 30 characters of the padded
                                ' text. With intLen = 30, Substring(15, 15) takes the last 15 as
                                ' fax, and the first 15 are the phone.
                                strWTelFax = strWdata.Substring(intLen - 30, 30)
                                intLen = strWTelFax.Length
                                strORCAHospitalFax = strWTelFax.Substring(intLen - 15, intLen - 15).Trim
                                strORCAHospitalTel = strWTelFax.Substring(0, intLen - 15).Trim
                            End If
                        End If
                        Exit Do
                    Loop
                End If
            End If

            ORCA_GET_HospitalData2 = 0
        Catch ex As Exception
            ORCA_GET_HospitalData2 = 1
        End Try
    End Function

End Module
