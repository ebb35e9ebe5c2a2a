' Runs patient-level lookups against PostgreSQL tables through module-level helpers and turns the
' results into short strings, numbers or module arrays. Each function builds SQL text, with caller
' values passed through QuoteSqlValue and wrapped in single quotes, and runs it with
' Execute_QueryNpgSQL or Execute_QueryNpgSQL2. It then reads the shared NpgsqlDataRdr or
' NpgsqlDataRdr2 that the call leaves behind, so the execute-then-read order inside each function
' matters. Most lookups stop after the first row and encode it as a "OK-"/"NG-" prefix or as
' fields joined with "-". Patient codes go through Create_OrcaKanjyaCode first, except where a
' ptid or ptnum is passed straight into the SQL. ORCA_GetRireki_Ka and ORCA_GetNyuin_Rireki reset
' module-level arrays and counters that other code reads afterwards.
Imports Npgsql

Partial Module basNpgsql7

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal; for example
    ''' O'Neil becomes O''Neil. A Nothing value becomes an empty string, so callers never get a
    ''' NullReferenceException from this step.
    ''' </summary>
    Private Function QuoteSqlValue(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Return value.Replace("'", "''")
    End Function

    Public Function ORCA_Check_FukusuPrint2() As Integer
        Dim rtn As Integer
        rtn = 0

        Try
            ' Only counts above 1 are checked; with one insurance or none, the function falls
            ' through and returns 0.
            If intHokenCount > 1 Then
                '後期高齢群
                If strHokenkubun(3) = "975" Or strHokenkubun(3) = "973" Or strHokenkubun(3) = "971" _
                    Or strHokenkubun(2) = "975" Or strHokenkubun(2) = "973" Or strHokenkubun(2) = "971" _
                    Or strHokenkubun(1) = "975" Or strHokenkubun(1) = "973" Or strHokenkubun(1) = "971" Then
                    'OKパターン
                    rtn = 1
                    Return rtn
                Else
                    ' Each Length >= 2 guard sits outside the Substring calls, so a one-character
                    ' or empty number is skipped instead of throwing. A Nothing element throws at
                    ' .Length and ends in the Catch, giving 0.
                    If strKohi1FNumber(2).Length >= 2 Then
                        ' Every prefix group below returns the same value, 1, so the order in
                        ' which the groups are tested does not change the result. For example, a
                        ' strKohi1FNumber(2) of "5123" matches "51" here.
                        If strKohi1FNumber(2).Substring(0, 2) = "51" Or strKohi1FNumber(2).Substring(0, 2) = "10" Or strKohi1FNumber(2).Substring(0, 2) = "38" _
                            Or strKohi1FNumber(2).Substring(0, 2) = "52" Then
                            'OKパターン
                            rtn = 1
                            Return rtn
                        End If
                    End If
                    ' Tests the same prefixes on slot 1 after slot 2. Together the eight blocks
                    ' try four prefix groups on both slots.
                    If strKohi1FNumber(1).Length >= 2 Then
                        If strKohi1FNumber(1).Substring(0, 2) = "51" Or strKohi1FNumber(1).Substring(0, 2) = "10" Or strKohi1FNumber(1).Substring(0, 2) = "38" _
                            Or strKohi1FNumber(1).Substring(0, 2) = "52" Then
                            'OKパターン
                            rtn = 1
                            Return rtn
                        End If
                    End If
                    '精神通院
                    If strKohi1FNumber(1).Length >= 2 Then
                        If strKohi1FNumber(1).Substring(0, 2) = "23" Or strKohi1FNumber(1).Substring(0, 2) = "24" Or strKohi1FNumber(1).Substring(0, 2) = "15" _
                            Or strKohi1FNumber(1).Substring(0, 2) = "16" Then
                            'OKパターン
                            rtn = 1
                            Return rtn
                        End If
                    End If
                    If strKohi1FNumber(2).Length >= 2 Then
                        If strKohi1FNumber(2).Substring(0, 2) = "23" Or strKohi1FNumber(2).Substring(0, 2) = "24" Or strKohi1FNumber(2).Substring(0, 2) = "15" _
                            Or strKohi1FNumber(2).Substring(0, 2) = "16" Then
                            'OKパターン
                            rtn = 1
                            Return rtn
                        End If
                    End If
                    If strKohi1FNumber(1).Length >= 2 Then
                        'マル長
                        If strKohi1FNumber(1).Substring(0, 2) = "18" Or strKohi1FNumber(1).Substring(0, 2) = "19" Or strKohi1FNumber(1).Substring(0, 2) = "20" _
                            Or strKohi1FNumber(1).Substring(0, 2) = "21" Then
                            'OKパターン
                            rtn = 1
                            Return rtn
                        End If
                    End If
                    If strKohi1FNumber(2).Length >= 2 Then
                        If strKohi1FNumber(2).Substring(0, 2) = "18" Or strKohi1FNumber(2).Substring(0, 2) = "19" Or strKohi1FNumber(2).Substring(0, 2) = "20" _
                            Or strKohi1FNumber(2).Substring(0, 2) = "21" Then
                            'OKパターン
                            rtn = 1
                            Return rtn
                        End If
                    End If
                    If strKohi1FNumber(1).Length >= 2 Then
                        'マル通
                        If strKohi1FNumber(1).Substring(0, 2) = "29" Or strKohi1FNumber(1).Substring(0, 2) = "28" Then
                            'OKパターン
                            rtn = 1
                            Return rtn
                        End If
                    End If
                    If strKohi1FNumber(2).Length >= 2 Then
                        If strKohi1FNumber(2).Substring(0, 2) = "29" Or strKohi1FNumber(2).Substring(0, 2) = "28" Then
                            'OKパターン
                            rtn = 1
                            Return rtn
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception, such as an index outside the arrays' bounds, is swallowed and
            ' reported as 0, the same as no match.
            rtn = 0
        End Try

        Return rtn
    End Function

    ''' <summary>
    ''' Returns "OK-" or "NG-" followed by kakuninymd when it is present, for the patient's insurance
    ''' strWHokenid. It returns "" when no row is found or the row has no tekedymd.
    ''' </summary>
    Public Function ORCA_Cheack_Hoken(ByVal strwPTCode As String, ByVal strWHokenid As String, ByVal strWKohiid As String, ByVal strWDay As String, ByVal intWNisu As Integer) As String
        Dim strTekey As String
        Dim rtn As String
        rtn = ""

        Dim strKanjyaCode As String
        ' Only the patient code is inlined into the SQL. The insurance id goes in as the @hknid
        ' parameter on the shared NpgsqlCmd.
        strKanjyaCode = Create_OrcaKanjyaCode(strwPTCode)
        Dim strSql As String = "SELECT tbl_pthkninf.* from tbl_pthkninf INNER JOIN tbl_ptnum on tbl_pthkninf.ptid=tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strKanjyaCode) & "' AND tbl_pthkninf.hknid=@hknid"
        Dim intRecCount As Integer
        ' The parameter must be added before Execute_QueryNpgSQL runs, because that call uses
        ' NpgsqlCmd.
        NpgsqlCmd.Parameters.Add(New NpgsqlParameter("hknid", NpgsqlTypes.NpgsqlDbType.Unknown) With {.Value = strWHokenid})
        intRecCount = Execute_QueryNpgSQL(strSql, 1)
        ' Clearing straight after the query stops a later query on the same NpgsqlCmd from
        ' carrying a leftover hknid parameter.
        NpgsqlCmd.Parameters.Clear()
        If (NpgsqlDataRdr IsNot Nothing) Then
            If NpgsqlDataRdr.HasRows Then
                ' Exit Do at the bottom means only the first row is used, even if several rows
                ' share this hknid.
                Do While NpgsqlDataRdr.Read() = True
                    If Not IsDBNull(NpgsqlDataRdr("tekedymd")) Then
                        strTekey = NpgsqlDataRdr("tekedymd").ToString
                        ' "99999999" gives "OK-" without any date comparison.
                        If strTekey = "99999999" Then
                            'OK
                            rtn = "OK-"
                        Else
                            ' The comparison is between strings, not dates. The slashes are
                            ' stripped, and the day is then compared character by character with
                            ' tekedymd. For example, "12345679" > "12345678" gives "NG-". Equal
                            ' days give "OK-". If the lengths differ, the result follows character
                            ' order rather than numeric value. A Nothing strWDay throws here, and
                            ' there is no Try to catch it.
                            If strWDay.Replace("/", "") > strTekey Then
                                'NG
                                rtn = "NG-"
                            Else
                                'OK
                                rtn = "OK-"
                            End If
                        End If
                        ' kakuninymd is appended only inside the tekedymd branch. A row with a
                        ' null tekedymd leaves the result as "".
                        If Not IsDBNull(NpgsqlDataRdr("kakuninymd")) Then
                            rtn = rtn & NpgsqlDataRdr("kakuninymd").ToString
                        End If
                    End If
                    Exit Do
                Loop
                NpgsqlDataRdr.Close()
            End If
        End If

        Return rtn
    End Function

    Public Function ORCA_Cheack_Hoken2(ByVal strwPTCode As String, ByVal strWDay As String, ByVal intWNisu As Integer) As String

        Dim rtn As String
        rtn = ""
        Dim strKanjyaCode As String
        strKanjyaCode = Create_OrcaKanjyaCode(strwPTCode)
        ' The day is reduced to its digits so that the >= filters below compare it with tekedymd
        ' as text of the same shape.
        Dim strwDay2 As String = strWDay.Replace("/", "")
        Dim strSql As String
        Dim strSql2 As String
        Dim strSql3 As String

        ' The first branch joins insurance rows and takes kakuninymd from tbl_pthkninf.
        strSql = "SELECT tbl_hkncombi.*, tbl_pthkninf.kakuninymd " _
        & "FROM (tbl_ptnum INNER JOIN tbl_hkncombi ON tbl_ptnum.ptid = tbl_hkncombi.ptid) " _
        & "INNER JOIN tbl_pthkninf ON (tbl_hkncombi.hknid = tbl_pthkninf.hknid) AND (tbl_hkncombi.ptid = tbl_pthkninf.ptid) " _
        & "WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strKanjyaCode) & "' AND tbl_hkncombi.tekedymd>='" & QuoteSqlValue(strwDay2) & "'"

        ' The second branch joins the row matching koh1id and takes kakuninymd from tbl_ptkohinf.
        ' Both branches select the same column list, which lets UNION ALL stack them.
        strSql2 = "SELECT tbl_hkncombi.*, tbl_ptkohinf.kakuninymd " _
        & "FROM (tbl_ptnum INNER JOIN tbl_hkncombi ON tbl_ptnum.ptid = tbl_hkncombi.ptid) " _
        & "INNER JOIN tbl_ptkohinf ON (tbl_hkncombi.koh1id = tbl_ptkohinf.kohid) AND (tbl_hkncombi.ptid = tbl_ptkohinf.ptid) " _
        & "WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strKanjyaCode) & "' AND tbl_hkncombi.tekedymd>='" & QuoteSqlValue(strwDay2) & "'"
        ' ORDER BY applies to the whole union, so the first row read is the combination with the
        ' highest hkncombinum from either branch.
        strSql3 = strSql & " UNION ALL " & strSql2 & " ORDER BY hkncombinum DESC"

        Dim intRecCount As Integer
        intRecCount = Execute_QueryNpgSQL(strSql3, 1)
        ' "NG-" is the default, so a missing reader or an empty result also reports "NG-".
        rtn = "NG-"
        If (NpgsqlDataRdr IsNot Nothing) Then
            If NpgsqlDataRdr.HasRows Then
                Do While NpgsqlDataRdr.Read() = True
                    If Not IsDBNull(NpgsqlDataRdr("tekedymd")) Then
                        rtn = "OK-"
                    End If

                    ' kakuninymd is appended whether the prefix is "OK-" or "NG-". For example, a
                    ' null tekedymd with kakuninymd "123" gives "NG-123".
                    If Not IsDBNull(NpgsqlDataRdr("kakuninymd")) Then
                        rtn = rtn & NpgsqlDataRdr("kakuninymd").ToString
                    End If

                    Exit Do
                Loop
                NpgsqlDataRdr.Close()
            End If
        End If
        Return rtn
    End Function

    Public Function ORCA_Check_Misyuu(ByVal strWPTCode As String) As Decimal
        Dim rtn As Decimal = 0
        Dim skynyukinsum As Decimal = 0
        Dim nyukinsum As Decimal = 0
        Dim strKanjyaCode As String
        strKanjyaCode = Create_OrcaKanjyaCode(strWPTCode)
        ' Only rows with skynyukinkbn '1' are summed. All matching rows are read, not just the
        ' first.
        Dim strSql As String = "SELECT tbl_syunou_main.* from tbl_syunou_main INNER JOIN tbl_ptnum on tbl_syunou_main.ptid=tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strKanjyaCode) & "' AND tbl_syunou_main.skynyukinkbn='1'"
        Dim intRecCount As Integer
        intRecCount = Execute_QueryNpgSQL(strSql, 1)
        If (NpgsqlDataRdr IsNot Nothing) Then
            If NpgsqlDataRdr.HasRows Then
                Do While NpgsqlDataRdr.Read() = True
                    If Not IsDBNull(NpgsqlDataRdr("skymoney")) Then
                        ' Each value goes through ToString and Decimal.Parse. A parse failure is
                        ' not caught and reaches the caller.
                        skynyukinsum = skynyukinsum + Decimal.Parse(NpgsqlDataRdr("skymoney").ToString)
                    End If
                    If Not IsDBNull(NpgsqlDataRdr("nyukin_total")) Then
                        nyukinsum = nyukinsum + Decimal.Parse(NpgsqlDataRdr("nyukin_total").ToString)
                    End If
                Loop
                NpgsqlDataRdr.Close()
            End If
        End If
        ' The result is the billed total minus the paid total. For example, rows (1000, 600) and
        ' (500, 500) give 1500 - 1100 = 400. No rows gives 0.
        rtn = skynyukinsum - nyukinsum
        Return rtn
    End Function

    Public Function ORCA_Check_Nyuin(ByVal strWPTCode As String) As String
        Dim rtn As String = ""
        Dim strKanjyaCode As String
        strKanjyaCode = Create_OrcaKanjyaCode(strWPTCode)
        ' The filter keeps only rows whose taiinymd is exactly '99999999', so any result ends in
        ' "-99999999".
        Dim strSql As String = "SELECT tbl_ptnyuinrrk.* from tbl_ptnyuinrrk INNER JOIN tbl_ptnum on tbl_ptnyuinrrk.ptid=tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strKanjyaCode) & "' AND tbl_ptnyuinrrk.taiinymd='99999999'"
        Dim intRecCount As Integer
        intRecCount = Execute_QueryNpgSQL(strSql, 1)
        If (NpgsqlDataRdr IsNot Nothing) Then
            If NpgsqlDataRdr.HasRows Then
                Do While NpgsqlDataRdr.Read() = True
                    ' The first row gives "nyuinymd-taiinymd". If nyuinymd is null, the result
                    ' begins with "-".
                    If Not IsDBNull(NpgsqlDataRdr("nyuinymd")) Then
                        rtn = NpgsqlDataRdr("nyuinymd").ToString
                    End If
                    If Not IsDBNull(NpgsqlDataRdr("taiinymd")) Then
                        rtn = rtn & "-" & NpgsqlDataRdr("taiinymd").ToString
                    End If
                    Exit Do
                Loop
                NpgsqlDataRdr.Close()
            End If
        End If
        Return rtn
    End Function

    Public Function ORCA_Check_Nyuin2(ByVal strWPTCode As String, ByVal strWDay As String) As String
        Dim rtn As String = ""
        Dim strKanjyaCode As String
        strKanjyaCode = Create_OrcaKanjyaCode(strWPTCode)
        strWDay = strWDay.Replace("/", "")
        ' The query has no ORDER BY. When several stays have taiinymd on or after the day, the
        ' database decides which one is read first.
        Dim strSql As String = "SELECT tbl_ptnyuinrrk.* from tbl_ptnyuinrrk INNER JOIN tbl_ptnum on tbl_ptnyuinrrk.ptid=tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strKanjyaCode) & "' AND tbl_ptnyuinrrk.taiinymd>='" & QuoteSqlValue(strWDay) & "'"
        Dim intRecCount As Integer
        intRecCount = Execute_QueryNpgSQL(strSql, 1)
        If (NpgsqlDataRdr IsNot Nothing) Then
            If NpgsqlDataRdr.HasRows Then
                Do While NpgsqlDataRdr.Read() = True
                    ' Builds "nyuinymd-taiinymd" from the first row, for example
                    ' "12345678-12345699". No matching row leaves "".
                    If Not IsDBNull(NpgsqlDataRdr("nyuinymd")) Then
                        rtn = NpgsqlDataRdr("nyuinymd").ToString
                    End If
                    If Not IsDBNull(NpgsqlDataRdr("taiinymd")) Then
                        rtn = rtn & "-" & NpgsqlDataRdr("taiinymd").ToString
                    Else
                        rtn = rtn & "-" ''入院中
                    End If
                    Exit Do
                Loop
                NpgsqlDataRdr.Close()
            End If
        End If
        Return rtn
    End Function

    ''' <summary>
    ''' Returns "OK" when the patient number exists and "NG" when it does not. If the query fails
    ''' or Create_OrcaKanjyaCode throws, the result is "".
    ''' </summary>
    Public Function ORCA_Check_Patient(ByVal strWPTCode As String) As String
        Dim rtn As String = ""
        Try
            Dim strKanjyaCode As String
            strKanjyaCode = Create_OrcaKanjyaCode(strWPTCode)
            Dim strSql As String = "SELECT tbl_ptinf.* from tbl_ptinf INNER JOIN tbl_ptnum on tbl_ptinf.ptid=tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strKanjyaCode) & "'"
            Dim intRecCount As Integer
            intRecCount = Execute_QueryNpgSQL(strSql, 1)
            ' "NG" depends only on the count returned by Execute_QueryNpgSQL. Any readable row
            ' then overwrites it with "OK". A nonzero count with no rows to read leaves "".
            If intRecCount = 0 Then rtn = "NG"
            If (NpgsqlDataRdr IsNot Nothing) Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read() = True
                        rtn = "OK"
                        Exit Do
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
        Catch ex As Exception
            rtn = ""
        End Try
        Return rtn
    End Function

    Public Function ORCA_Check_SyoshiKanjya(ByVal strWPTCode As String, ByVal strWDay As String) As String
        Dim rtn As String = ""
        Dim strTouroku As String

        Try
            Dim strKanjyaCode As String
            strKanjyaCode = Create_OrcaKanjyaCode(strWPTCode)
            ' Reads the same patient row as ORCA_Check_Patient, but uses its creymd column.
            Dim strSql As String = "SELECT tbl_ptinf.* from tbl_ptinf INNER JOIN tbl_ptnum on tbl_ptinf.ptid=tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strKanjyaCode) & "'"
            ' "NO" is set before the query, so a later exception leaves "NO", while a failure in
            ' Create_OrcaKanjyaCode leaves "".
            rtn = "NO"
            Dim intRecCount As Integer
            intRecCount = Execute_QueryNpgSQL(strSql, 1)
            If (NpgsqlDataRdr IsNot Nothing) Then
                If NpgsqlDataRdr.HasRows Then
                    ' Rows with a null creymd are skipped. The loop stops at the first row that
                    ' has one.
                    Do While NpgsqlDataRdr.Read() = True
                        If Not IsDBNull(NpgsqlDataRdr("creymd")) Then
                            strTouroku = NpgsqlDataRdr("creymd").ToString
                            ' Compared as text, and strWDay is not stripped of slashes here. With
                            ' "1234/56/78", the fifth character '/' sorts below any digit, so a
                            ' creymd of "12345678" counts as later and gives "YES". Callers must
                            ' pass strWDay in the same shape as creymd.
                            If strTouroku >= strWDay Then
                                rtn = "YES"
                            End If
                            Exit Do
                        End If
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
        Catch ex As Exception

        End Try

        Return rtn
    End Function

    Public Function ORCA_GetLastDay(ByVal strwPTID As String, ByVal strWKa As String) As String
        Dim rtn As String
        rtn = ""

        Try
            Dim strSql As String = "SELECT tbl_srykarrk.*,to_date(lastymd,'yyyyMMdd') as LastDay FROM tbl_srykarrk"

            ' strwPTID is used directly as tbl_srykarrk.ptid, with no Create_OrcaKanjyaCode
            ' conversion.
            Dim strSql2 As String = " WHERE ptid='" & QuoteSqlValue(strwPTID) & "'"
            ' An empty strWKa drops the department filter. A Nothing strWKa throws at .Length, and
            ' the Catch turns that into "".
            If strWKa.Length > 0 Then
                strSql2 = strSql2 & " AND sryka='" & QuoteSqlValue(strWKa) & "'"
            End If
            ' Descending lastymd puts the most recent visit first. LIMIT 3 caps the rows, and only
            ' the first one is used.
            strSql2 = strSql2 & " ORDER BY lastymd DESC LIMIT 3 OFFSET 0"
            Dim intRecCount As Integer
            intRecCount = Execute_QueryNpgSQL(strSql & strSql2, 1)
            If (NpgsqlDataRdr IsNot Nothing) Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read() = True
                        ' Debug.Print calls are compiled only into DEBUG builds and do not affect
                        ' the result.
                        Debug.Print(NpgsqlDataRdr("ptid").ToString)
                        Debug.Print(NpgsqlDataRdr("lastymd").ToString)
                        If Not IsDBNull(NpgsqlDataRdr("lastymd")) Then
                            ' Returns the raw lastymd text, not a formatted date.
                            rtn = NpgsqlDataRdr("lastymd").ToString
                        End If

                        Exit Do
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
        Catch ex As Exception
            rtn = ""
        End Try

        Return rtn
    End Function

    Public Function ORCA_GetLastDay_Ptnum(ByVal strwPTNum As String, ByVal strWKa As String) As String
        Dim rtn As String
        rtn = ""

        Try
            Dim strSql As String = "SELECT tbl_srykarrk.*,to_date(lastymd,'yyyyMMdd') as LastDay FROM tbl_srykarrk INNER JOIN tbl_ptnum ON tbl_srykarrk.ptid=tbl_ptnum.ptid"

            ' Matches on ptnum through the tbl_ptnum join, with no Create_OrcaKanjyaCode
            ' conversion, so callers pass the stored number itself.
            Dim strSql2 As String = " WHERE ptnum='" & QuoteSqlValue(strwPTNum) & "'"
            If strWKa.Length > 0 Then
                strSql2 = strSql2 & " AND sryka='" & QuoteSqlValue(strWKa) & "'"
            End If
            strSql2 = strSql2 & " ORDER BY lastymd DESC LIMIT 3 OFFSET 0"
            Dim intRecCount As Integer
            intRecCount = Execute_QueryNpgSQL(strSql & strSql2, 1)
            If (NpgsqlDataRdr IsNot Nothing) Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read() = True
                        If Not IsDBNull(NpgsqlDataRdr("lastymd")) Then
                            rtn = NpgsqlDataRdr("lastymd").ToString
                        End If

                        Exit Do
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
        Catch ex As Exception
            rtn = ""
        End Try

        Return rtn
    End Function

    Public Function ORCA_GetLastDay_Ptnum2(ByVal strwPTNum As String, ByVal strWKa As String) As String
        Dim rtn As String
        rtn = ""

        Try
            Dim strSql As String = "SELECT tbl_srykarrk.* FROM tbl_srykarrk INNER JOIN tbl_ptnum ON tbl_srykarrk.ptid=tbl_ptnum.ptid"

            Dim strSql2 As String = " WHERE ptnum='" & QuoteSqlValue(strwPTNum) & "'"
            If strWKa.Length > 0 Then
                strSql2 = strSql2 & " AND sryka='" & QuoteSqlValue(strWKa) & "'"
            End If
            strSql2 = strSql2 & " ORDER BY lastymd DESC LIMIT 3 OFFSET 0"
            Dim intRecCount As Integer
            intRecCount = Execute_QueryNpgSQL(strSql & strSql2, 1)
            If (NpgsqlDataRdr IsNot Nothing) Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read() = True
                        If Not IsDBNull(NpgsqlDataRdr("lastymd")) Then
                            ' Slices the text into year, month and day, so "12345678" becomes
                            ' "1234/56/78". A lastymd shorter than 8 characters throws
                            ' ArgumentOutOfRangeException, and the Catch turns that into "".
                            rtn = NpgsqlDataRdr("lastymd").ToString.Substring(0, 4) & "/" & NpgsqlDataRdr("lastymd").ToString.Substring(4, 2) & "/" & _
                                NpgsqlDataRdr("lastymd").ToString.Substring(6, 2)
                        End If

                        Exit Do
                    Loop
                End If
            End If
        Catch ex As Exception
            rtn = ""
        End Try

        Return rtn
    End Function

    Public Function ORCA_GetLastDayKa(ByVal strwPTID As String) As String
        Dim rtn As String
        rtn = ""

        Try
            Dim strSql As String = "SELECT tbl_srykarrk.*,to_date(lastymd,'yyyyMMdd') as LastDay FROM tbl_srykarrk"

            Dim strSql2 As String = " WHERE ptid='" & QuoteSqlValue(strwPTID) & "'"

            strSql2 = strSql2 & " ORDER BY lastymd DESC LIMIT 3 OFFSET 0"
            Dim intRecCount As Integer
            ' Uses the second helper and reader pair, so NpgsqlDataRdr is left untouched.
            intRecCount = Execute_QueryNpgSQL2(strSql & strSql2, 1)
            If (NpgsqlDataRdr2 IsNot Nothing) Then
                If NpgsqlDataRdr2.HasRows Then
                    Do While NpgsqlDataRdr2.Read() = True
                        ' The result is "sryka-LastDay". If sryka is null, there is no dash, and
                        ' the result is the date alone.
                        If Not IsDBNull(NpgsqlDataRdr2("sryka")) Then
                            rtn = NpgsqlDataRdr2("sryka").ToString & "-"
                        End If
                        If Not IsDBNull(NpgsqlDataRdr2("LastDay")) Then
                            ' LastDay comes from to_date, so it is turned to text by ToString on
                            ' the date value, not copied from the yyyyMMdd text.
                            rtn = rtn & NpgsqlDataRdr2("LastDay").ToString
                        End If

                        Exit Do
                    Loop
                    NpgsqlDataRdr2.Close()
                End If
            End If
        Catch ex As Exception
            rtn = ""
        End Try

        Return rtn
    End Function

    Public Function ORCA_GetNyuin_Rireki(ByVal strwPTID As String) As Integer
        Dim rtn As Integer

        ' Zeroes the count and clears slots 0 to 10 of the four stay arrays, so callers see an
        ' empty history. rtn is never assigned, so the function returns 0.
        intNyuinCount = 0
        Dim i As Integer

        For i = 0 To 10
            strNyuinDay(i) = ""
            strTaiinDay(i) = ""
            strNyuinKa(i) = ""
            strNyuinByotoCode(i) = ""
        Next
        Dim strSql As String = "SELECT * FROM tbl_ptnyuinrrk where ptid=" & strwPTID
        Return rtn

    End Function

    Public Function ORCA_GetRireki_DoctorCode(ByVal strWHospNum As String, _
                                              ByVal strWPTID As String, _
                                              ByVal strWYmd As String, _
                                              ByVal strWKa As String, _
                                              ByVal strWNyugai As String) As String
        Dim strSql As String
        Dim intRecordcount As Integer
        Dim strWork As String
        strWork = ""
        Try
            ' Filters tbl_jyurrk on all five arguments. Each one is matched as a quoted text
            ' value.
            strSql = "SELECT drcd FROM tbl_jyurrk where hospnum='" & QuoteSqlValue(strWHospNum) & "'" _
            & " AND ptid='" & QuoteSqlValue(strWPTID) & "'" _
            & " AND sryka='" & QuoteSqlValue(strWKa) & "'" _
            & " AND sryymd='" & QuoteSqlValue(strWYmd) & "'" _
            & " AND nyugaikbn='" & QuoteSqlValue(strWNyugai) & "'"


            intRecordcount = Execute_QueryNpgSQL(strSql, 1)
            If (NpgsqlDataRdr IsNot Nothing) Then
                If NpgsqlDataRdr.HasRows Then
                    ' Only the first row's drcd is returned. A null drcd or no rows gives "".
                    Do While NpgsqlDataRdr.Read() = True

                        If Not IsDBNull(NpgsqlDataRdr("drcd")) Then
                            strWork = NpgsqlDataRdr("drcd").ToString
                        End If

                        Exit Do
                    Loop
                End If
            End If
        Catch ex As Exception
            strWork = ""
        End Try

        Return strWork
    End Function

    Public Function ORCA_GetRireki_DoctorCode2(ByVal strWHospNum As String, _
                                                 ByVal strWPTID As String, _
                                                 ByVal strWYmd As String, _
                                                 ByVal strWKa As String, _
                                                 ByVal strWNyugai As String) As String
        Dim strSql As String
        Dim intRecordcount As Integer
        Dim strWork As String
        strWork = ""
        Try
            ' The query goes through the second helper, Execute_QueryNpgSQL2 and NpgsqlDataRdr2,
            ' between Open_ORCA_DB2 and Close_ORCA_DB2. The shared first reader is not touched.
            intRecordcount = Open_ORCA_DB2()

            strSql = "SELECT drcd FROM tbl_jyurrk where hospnum='" & QuoteSqlValue(strWHospNum) & "'" _
            & " AND ptid='" & QuoteSqlValue(strWPTID) & "'" _
            & " AND sryka='" & QuoteSqlValue(strWKa) & "'" _
            & " AND sryymd='" & QuoteSqlValue(strWYmd) & "'" _
            & " AND nyugaikbn='" & QuoteSqlValue(strWNyugai) & "'"


            intRecordcount = Execute_QueryNpgSQL2(strSql, 1)
            If (NpgsqlDataRdr2 IsNot Nothing) Then
                If NpgsqlDataRdr2.HasRows Then
                    Do While NpgsqlDataRdr2.Read() = True

                        If Not IsDBNull(NpgsqlDataRdr2("drcd")) Then
                            strWork = NpgsqlDataRdr2("drcd").ToString
                        End If

                        Exit Do
                    Loop
                End If
            End If
        Catch ex As Exception
            strWork = ""
        End Try
        ' Placed after the Try block, so Close_ORCA_DB2 runs whether the query worked or threw.
        intRecordcount = Close_ORCA_DB2()

        Return strWork
    End Function

    Public Function ORCA_GetRireki_Ka(ByVal strWPTNUM As String) As Integer
        Dim rtn As Integer

        intRirekiKaCount = 0
        Dim i As Integer

        ' Clears indices 0 to 30 of each array before filling them. Rows are then written starting
        ' at index 1.
        For i = 0 To 30
            strRirekiKaCode(i) = ""
            strRirekiKaName(i) = ""
            strRirekiKaFirstDay(i) = ""
            strRirekiKaLastDay(i) = ""
        Next

        Try
            Dim strSql As String = "SELECT tbl_ptnum.ptnum, tbl_srykarrk.*, tbl_syskanri.kanritbl " _
                & "FROM (tbl_srykarrk INNER JOIN tbl_ptnum ON tbl_srykarrk.ptid = tbl_ptnum.ptid) " _
                & "INNER JOIN tbl_syskanri ON tbl_srykarrk.sryka = tbl_syskanri.kbncd " _
                & "WHERE tbl_ptnum.ptnum='" & QuoteSqlValue(strWPTNUM) & "' AND tbl_syskanri.kanricd='1005'"

            ' The function returns this value from Execute_QueryNpgSQL, not the number of rows
            ' stored. If an exception occurs before it is assigned, the return value is 0.
            rtn = Execute_QueryNpgSQL(strSql, 1)
            Dim intCount As Integer
            intCount = 0
            If (NpgsqlDataRdr IsNot Nothing) Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read() = True
                        ' Incremented before use, so the first row goes to index 1 and slot 0
                        ' stays empty. A 31st row would index past 30 and throw.
                        intCount = intCount + 1

                        If Not IsDBNull(NpgsqlDataRdr("sryka")) Then
                            strRirekiKaCode(intCount) = NpgsqlDataRdr("sryka").ToString
                        End If

                        If Not IsDBNull(NpgsqlDataRdr("kanritbl")) Then
                            strRirekiKaName(intCount) = NpgsqlDataRdr("kanritbl").ToString
                        End If

                        If Not IsDBNull(NpgsqlDataRdr("syosinymd1")) Then
                            ' syosinymd1 is stored after Convert_ORCADate, while lastymd below is
                            ' stored as raw text.
                            strRirekiKaFirstDay(intCount) = Convert_ORCADate(NpgsqlDataRdr("syosinymd1").ToString)
                        End If

                        If Not IsDBNull(NpgsqlDataRdr("lastymd")) Then
                            strRirekiKaLastDay(intCount) = NpgsqlDataRdr("lastymd").ToString
                        End If


                    Loop

                    NpgsqlDataRdr.Close()
                    ' Set only after all rows are read, so it equals the number of filled slots, 1
                    ' through intCount. No rows leaves it at 0.
                    intRirekiKaCount = intCount
                End If
            End If
        Catch ex As Exception
            ' If an exception occurs, the count drops to 0 even though some array slots may
            ' already be filled.
            intRirekiKaCount = 0
        End Try

        Return rtn
    End Function

End Module
