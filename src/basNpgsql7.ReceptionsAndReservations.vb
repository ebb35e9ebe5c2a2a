' Reads patient visit history, reception and reservation rows from a PostgreSQL database through
' Npgsql and copies them into module-level strings and fixed arrays that other code reads after
' the call. Each query function first clears its outputs, builds a SQL string with the caller's
' values passed through SqlQuote, calls Execute_QueryNpgSQL and then walks the shared
' NpgsqlDataRdr row by row. The outputs are module-wide and cleared on entry, so a caller must
' read one function's results before calling another that reuses them, as the three reservation
' readers all fill the same strWYoyaku arrays. Failures are caught inside each query function and
' turned into a return value of -1, 0 or an empty string rather than thrown.
Option Strict Off
Option Explicit On

Imports Npgsql

Partial Module basNpgsql7
    '----------------------------------------------------------------------------------------------------
    '-
    '- ORCA_GetRireki_Ka2  IN TBL_SRYKARRK
    '-
    '-
    '-     strWPTID                - 患者ID DATA
    '-     strWkaCode              - 診療科１DATA
    '-
    '- RETURN VALUE
    '-             strKaLastDay        - 診療科１
    '-             strWPatientLastDay  - 
    '-             strWPatientLastKa   - 最後来院科
    '-----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Results come back through the three public fields. They are cleared first, so a patient with
    ''' no history leaves them "" rather than holding the previous patient's values.
    ''' </summary>
    Public Function ORCA_GetRireki_Ka2(ByVal strWPTID As String, ByVal strWkaCode As String) As Integer
        ORCA_GetRireki_Ka2 = 0
        strKaLastDay = "" 'バッファ初期化
        strWPatientLastDay = ""
        strWPatientLastKa = ""
        Try
            Dim strInputSQL As String
            ' Sorting by lastymd descending puts the most recent visit first, which the i = 1
            ' check below relies on to pick the patient's last department and last date.
            strInputSQL = "SELECT tbl_srykarrk.* FROM tbl_srykarrk WHERE tbl_srykarrk.ptid=" & SqlQuote(strWPTID) & " ORDER BY lastymd DESC"

            ' The function result first holds the status from Execute_QueryNpgSQL and is set to 0
            ' only after rows have been read, so a patient with no rows returns that status
            ' unchanged.
            ORCA_GetRireki_Ka2 = Execute_QueryNpgSQL(strInputSQL, 1)

            Dim intloopKa As Integer
            intloopKa = 0

            Dim i As Integer
            i = 1
            ' The reader is used only when it exists and has rows; otherwise the three fields stay
            ' empty from the clearing above.
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read()
                        ' i starts at 1 and drops to 0 after the first row, so only the newest row
                        ' fills strWPatientLastKa and strWPatientLastDay.
                        If i = 1 Then
                            If Not IsDBNull(NpgsqlDataRdr("sryka")) Then
                                strWPatientLastKa = NpgsqlDataRdr("sryka").ToString
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("lastymd")) Then
                                strWPatientLastDay = NpgsqlDataRdr("lastymd").ToString
                            End If
                            i = 0
                        End If
                        ' Every row whose sryka equals strWkaCode overwrites strKaLastDay, so with
                        ' several matches the last row read wins, which under this ordering is the
                        ' one with the oldest lastymd. A DBNull column converts to an empty string
                        ' here rather than throwing.
                        If NpgsqlDataRdr("sryka").ToString = strWkaCode Then
                            strKaLastDay = NpgsqlDataRdr("lastymd").ToString
                        End If
                    Loop
                    NpgsqlDataRdr.Close()
                    ORCA_GetRireki_Ka2 = 0
                End If
            End If
        Catch ex As Exception
            ' Any exception returns -1; fields written before the failure keep their values.
            ORCA_GetRireki_Ka2 = -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the trimmed syosinymd1 of tbl_srykarrk for one patient and department, or an empty
    ''' string when no row matches, the column is null or anything throws. If several rows match,
    ''' the last one read supplies the value.
    ''' </summary>
    Public Function ORCA_GetSyoshin_Ka(ByVal strWPtId As String, ByVal strWka As String) As String
        ORCA_GetSyoshin_Ka = ""
        Try
            Dim strFreeSQL As String
            strFreeSQL = "SELECT tbl_srykarrk.* FROM tbl_srykarrk WHERE ptid=" & SqlQuote(strWPtId) & " AND sryka=" & SqlQuote(strWka)

            Dim intReturn As Integer
            intReturn = Execute_QueryNpgSQL(strFreeSQL, 1)

            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read()
                        ' Debug.Print is compiled only into debug builds, so this trace leaves
                        ' release behavior unchanged; it runs before the null check and prints an
                        ' empty value for DBNull.
                        Debug.Print("AA=" & NpgsqlDataRdr("syosinymd1").ToString.Trim)
                        If Not IsDBNull(NpgsqlDataRdr("syosinymd1")) Then
                            ORCA_GetSyoshin_Ka = NpgsqlDataRdr("syosinymd1").ToString.Trim
                        End If

                    Loop
                End If
            End If

        Catch ex As Exception
            ORCA_GetSyoshin_Ka = ""
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------
    '-
    '- ORCA_GetUketuke IN TBL_UKETUKE
    '- 
    '-
    '-     strwPTid                - 患者ID DATA
    '- RETURN VALUE
    '-             strWUketukeDay(5)           - 受付時日
    '-             strWUketukeTime(5)          - 受付 時間
    '-             strWUketukeKa(5)            - 科
    '-             strWUketukeNaiyo(5)         - 内容
    '-             strWUketukeYoyaku(5)        - 予約有無
    '-             strWUketukeNumber(5)        - 受付番号
    '-             strWUketukeHoken(5)         - 保険
    '-----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fills the strWUketuke arrays with the patient's receptions, excluding ukeid 0, and returns
    ''' how many rows were read.
    ''' </summary>
    Public Function ORCA_GetUketuke(ByVal strwPTid As String, ByVal strWDay As String) As Integer
        ORCA_GetUketuke = 0
        Dim i As Integer
        Dim intUketukeCount As Integer
        i = 0
        ' Indices 0 to 5 are cleared so a patient with fewer receptions does not show entries left
        ' from an earlier call.
        For i = 0 To 5
            strWUketukeDay(i) = ""
            strWUketukeTime(i) = ""
            strWUketukeKa(i) = ""
            strWUketukeNaiyo(i) = ""
            strWUketukeYoyaku(i) = ""
            strWUketukeNumber(i) = ""
            strWUketukeHoken(i) = ""
        Next
        Try
            Dim strInputSQL As String
            Dim strWTreatTime As String

            ' Rows with ukeid 0 are excluded in SQL. When strWDay is given it is compared with
            ' ukeymd exactly as passed, so it must already be in the column's stored form;
            ' ORCA_GetYoyaku instead converts its date first.
            strInputSQL = "SELECT * FROM tbl_uketuke Where ptid=" & SqlQuote(strwPTid) & " AND ukeid<>0"
            If strWDay.Length <> 0 Then
                strInputSQL = strInputSQL & " AND ukeymd=" & SqlQuote(strWDay)
            End If

            intUketukeCount = 0
            ORCA_GetUketuke = Execute_QueryNpgSQL(strInputSQL, 1)
            ' With no reader or no rows the count stays 0 and the arrays stay cleared.
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read()
                        ' The count is incremented before storing, so the first row lands in index
                        ' 1, index 0 stays empty, and the count is also the highest index filled.
                        intUketukeCount = intUketukeCount + 1
                        If Not IsDBNull(NpgsqlDataRdr("ukeymd")) Then
                            strWUketukeDay(intUketukeCount) = Convert_ORCADate(NpgsqlDataRdr("ukeymd").ToString)
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("uketime")) Then
                            strWTreatTime = NpgsqlDataRdr("uketime").ToString
                            ' uketime is read as HHMM and shown as HH:MM, so 0930 becomes 09:30; a
                            ' value shorter than four characters makes Substring throw, which the
                            ' Catch turns into a count of 0.
                            strWUketukeTime(intUketukeCount) = strWTreatTime.Substring(0, 2) & ":" & strWTreatTime.Substring(2, 2)
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("sryka")) Then
                            strWUketukeKa(intUketukeCount) = NpgsqlDataRdr("sryka").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("srynaiyo")) Then
                            strWUketukeNaiyo(intUketukeCount) = NpgsqlDataRdr("srynaiyo").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("yyktime")) Then
                            strWTreatTime = NpgsqlDataRdr("yyktime").ToString
                            ' Unlike uketime, yyktime is formatted only when it has exactly four
                            ' characters; any other length leaves the slot empty instead of
                            ' throwing.
                            If strWTreatTime.Length = 4 Then
                                strWUketukeYoyaku(intUketukeCount) = strWTreatTime.Substring(0, 2) & ":" & strWTreatTime.Substring(2, 2)
                            End If
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("ukeid")) Then
                            strWUketukeNumber(intUketukeCount) = NpgsqlDataRdr("ukeid").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("hkncombi")) Then
                            strWUketukeHoken(intUketukeCount) = NpgsqlDataRdr("hkncombi").ToString
                        End If

                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
        Catch ex As Exception
            ' The count drops to 0, but slots filled before the exception keep their values until
            ' the next call clears them.
            intUketukeCount = 0
        End Try
        ' This Return replaces the status assigned to ORCA_GetUketuke earlier, so the caller gets
        ' the number of rows read, 0 for none or after an exception.
        Return intUketukeCount
    End Function
    '----------------------------------------------------------------------------------------------------
    '-
    '- ORCA_GetYoyaku IN TBL_YYK OF KANJA
    '- 
    '-     strwPTid                - 患者ID DATA
    '-     strWYday                - 診療日
    '- RETURN VALUE
    '-             strWYoyakuDay(5)            - 予約時日
    '-             strWYoyakuTime(5)           - 時間
    '-             strWYoyakuKa(5)             - 科
    '-             strWYoyakuDoctor(5)         - 予約医師コード
    '-             strWYoyakuNaiyo(5)          - 予約内容
    '-             strWYoyakuMemo(5)           - 予約メモ
    '-----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fills the strWYoyaku arrays with the patient's reservations, excluding yykid 0, from index 1
    ''' upward. Returns the row count, or 0 on an exception.
    ''' </summary>
    Public Function ORCA_GetYoyaku(ByVal strwPTid As String, ByVal strWYDay As String) As Integer
        ORCA_GetYoyaku = 0
        Dim intYoyakuCount As Integer
        Try
            Dim i As Integer
            Dim strInputSQL As String
            Dim strWTreatTime As String

            i = 0
            For i = 0 To 5
                strWYoyakuDay(i) = ""
                strWYoyakuTime(i) = ""
                strWYoyakuKa(i) = ""
                strWYoyakuDoctor(i) = ""
                strWYoyakuNaiyo(i) = ""
                strWYoyakuMemo(i) = ""
                ' strWYoyakuKakunin and strWYoyakuKubun are cleared with the six arrays in the
                ' header because the loop below fills them as well.
                strWYoyakuKakunin(i) = ""
                strWYoyakuKubun(i) = ""
            Next

            ' The LEFT JOIN keeps reservations without a tbl_yykcom row, as ORCA_GetYoyaku_Ka does;
            ' their memo stays "".
            strInputSQL = "select  tbl_yyk.*,tbl_yykcom.comment " & _
                          "from tbl_yyk LEFT JOIN tbl_yykcom ON tbl_yyk.yykymd=tbl_yykcom.yykymd AND tbl_yyk.yykid=tbl_yykcom.yykid " & _
                          "Where ptid=" & SqlQuote(strwPTid) & " AND tbl_yyk.yykid<>0"
            If strWYDay.Length <> 0 Then
                ' The date goes through CovertData_YYYYMMDD with the yyyyMMdd pattern before it is
                ' compared with yykymd; an empty strWYDay leaves the date unfiltered, so every
                ' nonzero reservation of the patient is read.
                strInputSQL = strInputSQL & " AND tbl_yyk.yykymd=" & SqlQuote(CovertData_YYYYMMDD(strWYDay, "yyyyMMdd"))
            End If

            intYoyakuCount = 0
            ORCA_GetYoyaku = Execute_QueryNpgSQL(strInputSQL, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read()
                        ' As in ORCA_GetUketuke, incrementing first makes index 1 the first filled
                        ' slot and the count the highest index used.
                        intYoyakuCount = intYoyakuCount + 1
                        If Not IsDBNull(NpgsqlDataRdr("yykymd")) Then
                            strWYoyakuDay(intYoyakuCount) = Convert_ORCADate(NpgsqlDataRdr("yykymd").ToString)
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("yyktime")) Then
                            strWTreatTime = NpgsqlDataRdr("yyktime").ToString
                            ' A blank yyktime becomes 0001 and so shows as 00:01; otherwise the
                            ' value is left-padded with zeros to four characters, so 930 becomes
                            ' 0930 and then 09:30. Longer values are not cut; only their first
                            ' four characters are shown.
                            If strWTreatTime.Trim.Length = 0 Then
                                strWTreatTime = "0001"
                            Else
                                strWTreatTime = strWTreatTime.PadLeft(4, Convert.ToChar("0"))
                            End If

                            strWYoyakuTime(intYoyakuCount) = strWTreatTime.Substring(0, 2) & ":" & strWTreatTime.Substring(2, 2)
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("sryka")) Then
                            strWYoyakuKa(intYoyakuCount) = NpgsqlDataRdr("sryka").ToString

                        End If
                        If Not IsDBNull(NpgsqlDataRdr("drcd")) Then
                            strWYoyakuDoctor(intYoyakuCount) = NpgsqlDataRdr("drcd").ToString

                        End If
                        If Not IsDBNull(NpgsqlDataRdr("srynaiyo")) Then
                            strWYoyakuNaiyo(intYoyakuCount) = NpgsqlDataRdr("srynaiyo").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("kakren")) Then
                            strWYoyakuKakunin(intYoyakuCount) = NpgsqlDataRdr("kakren").ToString
                        End If
                        ' comment comes from the joined tbl_yykcom row and is DBNull when no
                        ' comment row matched, leaving the memo empty.
                        If Not IsDBNull(NpgsqlDataRdr("comment")) Then
                            strWYoyakuMemo(intYoyakuCount) = NpgsqlDataRdr("comment").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("yykkbn")) Then
                            strWYoyakuKubun(intYoyakuCount) = NpgsqlDataRdr("yykkbn").ToString
                        End If

                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
        Catch ex As Exception
            ' On an exception the count is 0, while slots already filled keep their values until
            ' the next reservation call clears them.
            intYoyakuCount = 0
        End Try
        Return intYoyakuCount
    End Function
    '----------------------------------------------------------------------------------------------------
    '-
    '- ORCA_GetYoyaku_Ka IN TBL_YYK OF KANJA   12/02/22 科指定追加
    '- 
    '-     strwPTid                - 患者ID DATA
    '-     strWYday                - 診療日
    '-     strWKa                  - 科   
    '- RETURN VALUE
    '-             strWYoyakuDay(5)            - 予約時日
    '-             strWYoyakuTime(5)           - 時間
    '-             strWYoyakuKa(5)             - 科
    '-             strWYoyakuDoctor(5)         - 予約医師コード
    '-             strWYoyakuNaiyo(5)          - 予約内容
    '-             strWYoyakuMemo(5)           - 予約メモ
    '-----------------------------------------------------------------------------------------------------
    Public Function ORCA_GetYoyaku_Ka(ByVal strwPTid As String, ByVal strWYDay As String, ByVal strWKa As String) As Integer
        ' Works like ORCA_GetYoyaku but also filters by department and always limits the result to
        ' one day.
        ORCA_GetYoyaku_Ka = 0
        Dim intYoyakuCount As Integer
        Try
            Dim i As Integer
            Dim strInputSQL As String
            Dim strWTreatTime As String

            i = 0
            For i = 0 To 5
                strWYoyakuDay(i) = ""
                strWYoyakuTime(i) = ""
                strWYoyakuKa(i) = ""
                strWYoyakuDoctor(i) = ""
                strWYoyakuNaiyo(i) = ""
                strWYoyakuMemo(i) = ""
                strWYoyakuKakunin(i) = ""
                strWYoyakuKubun(i) = ""
            Next

            ' sryka is compared with strWKa in SQL, so only that department's reservations are
            ' read; the comment join matches on yykid and yykymd only.
            strInputSQL = "select  tbl_yyk.*,tbl_yykcom.comment " & _
                          "FROM tbl_yyk LEFT JOIN tbl_yykcom ON (tbl_yyk.yykid = tbl_yykcom.yykid) AND (tbl_yyk.yykymd = tbl_yykcom.yykymd) " & _
                          "Where ptid=" & SqlQuote(strwPTid) & " AND tbl_yyk.yykid<>0" & _
                          " and tbl_yyk.sryka=" & SqlQuote(strWKa)
            If strWYDay.Length <> 0 Then
                ' Slashes are removed, so a date given as yyyy/MM/dd is compared in yyyyMMdd form;
                ' other formats reach the query unchanged.
                strWYDay = strWYDay.Replace("/", "")
                strInputSQL = strInputSQL & " AND tbl_yyk.yykymd=" & SqlQuote(strWYDay)
            Else
                ' Without a date the query is limited to today by the local clock, whereas
                ' ORCA_GetYoyaku then reads every date. The formatted date holds only digits and
                ' is quoted here directly.
                strInputSQL = strInputSQL & " AND tbl_yyk.yykymd='" & Date.Today.ToString("yyyyMMdd") & "'"
            End If

            intYoyakuCount = 0
            ORCA_GetYoyaku_Ka = Execute_QueryNpgSQL(strInputSQL, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read()
                        intYoyakuCount = intYoyakuCount + 1
                        If Not IsDBNull(NpgsqlDataRdr("yykymd")) Then
                            strWYoyakuDay(intYoyakuCount) = Convert_ORCADate(NpgsqlDataRdr("yykymd").ToString)
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("yyktime")) Then
                            strWTreatTime = NpgsqlDataRdr("yyktime").ToString
                            If strWTreatTime.Trim.Length = 0 Then
                                strWTreatTime = "0001"
                            Else
                                ' With Option Strict Off the string "0" converts implicitly to the
                                ' Char that PadLeft expects.
                                strWTreatTime = strWTreatTime.PadLeft(4, "0")
                            End If

                            strWYoyakuTime(intYoyakuCount) = strWTreatTime.Substring(0, 2) & ":" & strWTreatTime.Substring(2, 2)
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("sryka")) Then
                            strWYoyakuKa(intYoyakuCount) = NpgsqlDataRdr("sryka").ToString

                        End If
                        If Not IsDBNull(NpgsqlDataRdr("drcd")) Then
                            strWYoyakuDoctor(intYoyakuCount) = NpgsqlDataRdr("drcd").ToString

                        End If
                        If Not IsDBNull(NpgsqlDataRdr("srynaiyo")) Then
                            strWYoyakuNaiyo(intYoyakuCount) = NpgsqlDataRdr("srynaiyo").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("kakren")) Then
                            strWYoyakuKakunin(intYoyakuCount) = NpgsqlDataRdr("kakren").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("comment")) Then
                            strWYoyakuMemo(intYoyakuCount) = NpgsqlDataRdr("comment").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("yykkbn")) Then
                            strWYoyakuKubun(intYoyakuCount) = NpgsqlDataRdr("yykkbn").ToString
                        End If

                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
        Catch ex As Exception
            intYoyakuCount = 0
        End Try
        Return intYoyakuCount
    End Function

    ''' <summary>
    ''' Reads all of a patient's reservations for one day without a department filter, places
    ''' department 08 rows in slot 1 and the rest from slot 2 upward, and marks with ○ each slot
    ''' whose department equals strWKa.
    ''' </summary>
    Public Function ORCA_GetYoyaku_Ka2(ByVal strwPTid As String, ByVal strWYDay As String, ByVal strWKa As String) As Integer
        ORCA_GetYoyaku_Ka2 = 0
        Dim intYoyakuCount As Integer
        Try
            Dim i As Integer
            Dim strInputSQL As String
            Dim strWTreatTime As String

            i = 0
            For i = 0 To 5
                strWYoyakuDay(i) = ""
                strWYoyakuTime(i) = ""
                strWYoyakuKa(i) = ""
                strWYoyakuDoctor(i) = ""
                strWYoyakuNaiyo(i) = ""
                strWYoyakuMemo(i) = ""
                strWYoyakuKakunin(i) = ""
                strWYoyakuKubun(i) = ""
                ' strWYoyakuMark is filled only by this function, so it is cleared here;
                ' ORCA_GetYoyaku and ORCA_GetYoyaku_Ka leave it untouched.
                strWYoyakuMark(i) = ""
            Next

            ' The comment join also requires yyktime to equal keyyyktime, so a comment attaches
            ' only to the reservation with the same id, date and time.
            strInputSQL = "select  tbl_yyk.*,tbl_yykcom.comment " & _
                          "FROM tbl_yyk LEFT JOIN tbl_yykcom ON (tbl_yyk.yykid = tbl_yykcom.yykid) AND (tbl_yyk.yykymd = tbl_yykcom.yykymd) AND (tbl_yyk.yyktime = tbl_yykcom.keyyyktime)  " & _
                          "Where ptid=" & SqlQuote(strwPTid) & " AND tbl_yyk.yykid<>0"
            If strWYDay.Length <> 0 Then
                strWYDay = strWYDay.Replace("/", "")
                strInputSQL = strInputSQL & " AND tbl_yyk.yykymd=" & SqlQuote(strWYDay)
            Else
                strInputSQL = strInputSQL & " AND tbl_yyk.yykymd='" & Date.Today.ToString("yyyyMMdd") & "'"
            End If
            ' Ordering by time then department fixes the order of slots 2 upward, and means a
            ' later 08 row overwrites an earlier one in slot 1.
            strInputSQL = strInputSQL & " ORDER BY yyktime,sryka"

            ' Counting starts at 1 because slot 1 is kept for the 08 row; each other row
            ' increments first and so starts at slot 2.
            intYoyakuCount = 1
            ORCA_GetYoyaku_Ka2 = Execute_QueryNpgSQL(strInputSQL, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read()
                        ' A DBNull sryka converts to an empty string and takes the else branch.
                        ' For rows at 0900 department 01, 1000 department 08 and 1100 department
                        ' 02, slot 2 gets the 01 row, slot 1 the 08 row, slot 3 the 02 row, and
                        ' the function returns 3.
                        If NpgsqlDataRdr("sryka").ToString = "08" Then
                            If Not IsDBNull(NpgsqlDataRdr("yykymd")) Then
                                strWYoyakuDay(1) = Convert_ORCADate(NpgsqlDataRdr("yykymd").ToString)
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("yyktime")) Then
                                strWTreatTime = NpgsqlDataRdr("yyktime").ToString
                                If strWTreatTime.Trim.Length = 0 Then
                                    strWTreatTime = "0001"
                                Else
                                    strWTreatTime = strWTreatTime.PadLeft(4, "0")
                                End If

                                strWYoyakuTime(1) = strWTreatTime.Substring(0, 2) & ":" & strWTreatTime.Substring(2, 2)
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("sryka")) Then
                                strWYoyakuKa(1) = NpgsqlDataRdr("sryka").ToString
                                ' A department equal to strWKa gets the ○ mark; other slots keep
                                ' the empty mark set in the clearing loop.
                                If strWKa = strWYoyakuKa(1) Then
                                    strWYoyakuMark(1) = "○"
                                End If
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("drcd")) Then
                                strWYoyakuDoctor(1) = NpgsqlDataRdr("drcd").ToString

                            End If
                            If Not IsDBNull(NpgsqlDataRdr("srynaiyo")) Then
                                strWYoyakuNaiyo(1) = NpgsqlDataRdr("srynaiyo").ToString
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("kakren")) Then
                                strWYoyakuKakunin(1) = NpgsqlDataRdr("kakren").ToString
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("comment")) Then
                                strWYoyakuMemo(1) = NpgsqlDataRdr("comment").ToString
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("yykkbn")) Then
                                strWYoyakuKubun(1) = NpgsqlDataRdr("yykkbn").ToString
                            End If
                        Else
                            intYoyakuCount = intYoyakuCount + 1
                            If Not IsDBNull(NpgsqlDataRdr("yykymd")) Then
                                strWYoyakuDay(intYoyakuCount) = Convert_ORCADate(NpgsqlDataRdr("yykymd").ToString)
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("yyktime")) Then
                                strWTreatTime = NpgsqlDataRdr("yyktime").ToString
                                If strWTreatTime.Trim.Length = 0 Then
                                    strWTreatTime = "0001"
                                Else
                                    strWTreatTime = strWTreatTime.PadLeft(4, "0")
                                End If

                                strWYoyakuTime(intYoyakuCount) = strWTreatTime.Substring(0, 2) & ":" & strWTreatTime.Substring(2, 2)
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("sryka")) Then
                                strWYoyakuKa(intYoyakuCount) = NpgsqlDataRdr("sryka").ToString
                                If strWKa = strWYoyakuKa(intYoyakuCount) Then
                                    strWYoyakuMark(intYoyakuCount) = "○"
                                End If
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("drcd")) Then
                                strWYoyakuDoctor(intYoyakuCount) = NpgsqlDataRdr("drcd").ToString

                            End If
                            If Not IsDBNull(NpgsqlDataRdr("srynaiyo")) Then
                                strWYoyakuNaiyo(intYoyakuCount) = NpgsqlDataRdr("srynaiyo").ToString
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("kakren")) Then
                                strWYoyakuKakunin(intYoyakuCount) = NpgsqlDataRdr("kakren").ToString
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("comment")) Then
                                strWYoyakuMemo(intYoyakuCount) = NpgsqlDataRdr("comment").ToString
                            End If
                            If Not IsDBNull(NpgsqlDataRdr("yykkbn")) Then
                                strWYoyakuKubun(intYoyakuCount) = NpgsqlDataRdr("yykkbn").ToString
                            End If
                        End If
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
        Catch ex As Exception
            intYoyakuCount = 0
        End Try
        ' The count is 1 even when no row was read, so it is reset to 0 when neither slot 1 nor
        ' slot 2 has a date; with only an 08 row the result stays 1.
        If strWYoyakuDay(1).Length = 0 AndAlso strWYoyakuDay(2).Length = 0 Then
            intYoyakuCount = 0
        End If
        Return intYoyakuCount
    End Function

    '----------------------------------------------------------------------------------------------------
    '-
    '- ORCA_GetID_Uketuke FROM tbl_ptinf JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid JOIN tbl_uketuke  ON tbl_ptnum.ptid = tbl_uketuke.ptid
    '- 
    '-    PARAMETER
    '-           strWPTCode           - 患者番号
    '-           strWday                - 受付日
    '-     RETURN VALUE
    '-             strWORCA_PTNumber  - 患者番号
    '-             strWORCA_PTName   - 患者氏名
    '-
    '-----------------------------------------------------------------------------------------------------
    Public Function ORCA_GetID_Uketuke(ByVal strWPTCode As String, ByVal strWDay As String) As Integer
        Dim strFreeSQL As String
        Dim strStatus As String
        Dim intReturn As Integer

        ORCA_GetID_Uketuke = 0
        strStatus = ""
        Try
            ' All outputs are cleared first so a patient with no matching reception leaves them
            ' empty.
            strWORCA_UkeNumber = ""
            strWORCA_UkeTime = ""
            strWORCA_YoyakuTime = ""
            strWORCA_PTNumber = ""
            strWORCA_PTName = ""
            strWORCA_PTSex = ""
            strWORCA_PTBirth = ""
            ' Although tbl_uketuke is LEFT JOINed, the WHERE conditions on ukeymd and ukeid drop
            ' patients without a matching reception, so a row comes back only when the patient
            ' number has a nonzero reception on strWDay.
            strFreeSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.kananame, tbl_ptinf.name, tbl_ptinf.sex, tbl_ptinf.birthday, " & _
                                "tbl_uketuke.ukeymd, tbl_uketuke.ukeid, tbl_uketuke.uketime, tbl_uketuke.yyktime " & _
                            "FROM (tbl_ptinf INNER JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid) LEFT JOIN tbl_uketuke ON tbl_ptnum.ptid = tbl_uketuke.ptid " & _
                            "WHERE tbl_ptnum.ptnum=" & SqlQuote(strWPTCode) & _
                            " AND tbl_uketuke.ukeymd=" & SqlQuote(strWDay) & _
                                " AND tbl_uketuke.ukeid<>0"
            intReturn = Execute_QueryNpgSQL(strFreeSQL, 1)

            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read()
                        If Not IsDBNull(NpgsqlDataRdr("ukeid")) Then
                            strWORCA_UkeNumber = NpgsqlDataRdr("ukeid").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("uketime")) Then
                            ' uketime is read as HHMM and shown as HH:MM; fewer than four
                            ' characters throws, and the function returns -1.
                            strWORCA_UkeTime = NpgsqlDataRdr("uketime").ToString.Substring(0, 2) & ":" & NpgsqlDataRdr("uketime").ToString.Substring(2, 2)
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("name")) Then
                            strWORCA_PTName = NpgsqlDataRdr("name").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("ptnum")) Then
                            strWORCA_PTNumber = NpgsqlDataRdr("ptnum").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("sex")) Then
                            strWORCA_PTSex = NpgsqlDataRdr("sex").ToString
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("sex")) Then
                            ' Sex code 1 is shown as 男 and any other non-null code as 女, replacing
                            ' the raw code stored just above.
                            If NpgsqlDataRdr("sex").ToString = "1" Then
                                strWORCA_PTSex = "男"
                            Else
                                strWORCA_PTSex = "女"
                            End If
                        End If
                        If Not IsDBNull(NpgsqlDataRdr("birthday")) Then
                            strWORCA_PTBirth = Convert_ORCADate_Wareki2(NpgsqlDataRdr("birthday").ToString)
                        End If
                        ' Exit Do stops after the first row; with several receptions that day only
                        ' the first one read is used, and without an ORDER BY the database decides
                        ' which that is.
                        Exit Do
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If
            ' 0 means the query ran, even when nothing matched; an empty strWORCA_PTNumber
            ' afterwards shows that no row was read.
            ORCA_GetID_Uketuke = 0
            Exit Function
        Catch ex As Exception
            ' Any exception returns -1, and outputs set before it keep their values.
            ORCA_GetID_Uketuke = -1
        End Try
    End Function

    ''' <summary>
    ''' Builds a single-quoted SQL literal used for every caller-supplied value in these queries.
    ''' Nothing becomes the empty literal '', and each backslash and each single quote is doubled,
    ''' so it's becomes 'it''s' and a\b becomes 'a\\b'.
    ''' </summary>
    Private Function SqlQuote(ByVal strValue As String) As String
        If strValue Is Nothing Then
            Return "''"
        End If
        Return "'" & strValue.Replace("\", "\\").Replace("'", "''") & "'"
    End Function
End Module
