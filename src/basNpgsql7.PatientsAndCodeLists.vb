' Reads patient records and code lists from a PostgreSQL database through Npgsql and hands results
' back mainly through module-level variables and arrays rather than return values. Every query
' goes through Execute_QueryNpgSQL, after which each function reads the shared NpgsqlDataRdr: it
' checks the reader for rows, copies columns into globals, and usually stops after the first row.
' Patient lookups join tbl_ptinf to tbl_ptnum on ptid and filter on the patient number, doubling
' single quotes in the input. The code-list loaders fill parallel code and name arrays from
' tbl_syskanri by a fixed kanricd and return how many rows they stored. The matching _Name
' functions search those arrays up to separate count variables that the loaders here do not set
' themselves.
Imports Npgsql
Partial Module basNpgsql7

    ''' <summary>
    ''' Looks up one patient by patient number and fills the strORCAPatient* globals. Returns 0 when
    ''' a row was read. Returns -1 when the reader is missing or empty, or when an exception occurs;
    ''' in that case the message is also shown to the user.
    ''' </summary>
    Function ORCA_Get_PatientData(ByVal strWPTCode As String) As Integer

        ORCA_Get_PatientData = 0

        Try
            ' Clearing comes first because most fields below are assigned only when their column
            ' is non-blank, so a miss or a blank column leaves "" instead of the previous
            ' patient's value.
            strORCAPatientCode = ""
            strORCAPatientID = ""
            strORCAPatientKana = ""
            strORCAPatientName = ""
            strORCAPatientBirth = ""
            strORCAPatientSex = ""

            strORCAPatientHomeZip = ""
            strORCAPatientHomeAdd = ""
            strORCAPatientHomeAdd2 = ""
            strORCAPatientHomeTel = ""
            strORCAPatientHomeTel2 = ""
            strORCAPatientEmail = ""

            Dim strSQL As New String("")
            ' Doubling quotes keeps the input inside the SQL literal, so O'B is sent as 'O''B'.
            ' The join maps the patient number (ptnum) to the internal ptid row.
            strSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.* FROM tbl_ptinf INNER JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & Replace(strWPTCode, "'", "''") & "'"

            Dim intRtn As Integer
            ' intRtn is never inspected; success is judged only from the state of the shared
            ' reader afterwards.
            intRtn = Execute_QueryNpgSQL(strSQL, 1)

            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                ' Exit Do at the bottom makes this read only the first matching row.
                Do Until NpgsqlDataRdr.Read() = False

                    strORCAPatientCode = NpgsqlDataRdr.Item("ptnum").ToString.Trim
                    strORCAPatientID = NpgsqlDataRdr.Item("ptid").ToString.Trim
                    strORCAPatientKana = NpgsqlDataRdr.Item("kananame").ToString.Trim
                    ' When name is empty the field keeps the "" set above.
                    If NpgsqlDataRdr.Item("name").ToString.Length > 0 Then
                        strORCAPatientName = NpgsqlDataRdr.Item("name").ToString.Trim
                    End If
                    strORCAPatientBirth = Convert_ORCADate(NpgsqlDataRdr.Item("birthday").ToString.Trim)
                    ' Only the value "1" maps to 男; every other value, including empty or null,
                    ' becomes 女.
                    If NpgsqlDataRdr.Item("sex").ToString() = "1" Then
                        strORCAPatientSex = "男"
                    Else
                        strORCAPatientSex = "女"
                    End If

                    ' The zip is trimmed, but the address, phone and email values below are stored
                    ' untrimmed once they pass the non-blank check.
                    If NpgsqlDataRdr.Item("home_post").ToString.Trim.Length > 0 Then
                        strORCAPatientHomeZip = NpgsqlDataRdr.Item("home_post").ToString.Trim
                    End If
                    If NpgsqlDataRdr.Item("home_adrs").ToString.Trim.Length > 0 Then
                        strORCAPatientHomeAdd = NpgsqlDataRdr.Item("home_adrs").ToString
                        ' home_banti is read only inside the home_adrs branch, so a street number
                        ' without a main address is dropped.
                        If NpgsqlDataRdr.Item("home_banti").ToString.Trim.Length > 0 Then
                            strORCAPatientHomeAdd2 = NpgsqlDataRdr.Item("home_banti").ToString
                        End If
                    End If
                    If NpgsqlDataRdr.Item("home_tel1").ToString.Trim.Length > 0 Then
                        strORCAPatientHomeTel = NpgsqlDataRdr.Item("home_tel1").ToString
                    End If
                    If NpgsqlDataRdr.Item("home_tel2").ToString.Trim.Length > 0 Then
                        strORCAPatientHomeTel2 = NpgsqlDataRdr.Item("home_tel2").ToString
                    End If
                    If NpgsqlDataRdr.Item("email").ToString.Trim.Length > 0 Then
                        strORCAPatientEmail = NpgsqlDataRdr.Item("email").ToString
                    End If

                    Exit Do
                Loop
                ORCA_Get_PatientData = 0
            Else
                ORCA_Get_PatientData = -1
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー")
            ORCA_Get_PatientData = -1
        End Try

    End Function
    '----------------------------------------------------------------------------------
    'ORCAデータベースのPatientテーブルのデータを取得する(患者IDコピー用）
    '----------------------------------------------------------------------------------
    Function ORCA_Get_PatientData_Copy(ByVal strWPTCode As String) As Integer

        ' Same patient fields as ORCA_Get_PatientData, plus household, job, phone and fax data,
        ' and insurance and public-funding data at index 1 of the shared arrays. The return
        ' convention is the same: 0 on a read row, -1 on no rows or an exception.
        ORCA_Get_PatientData_Copy = 0

        Try
            strORCAPatientCode = ""
            strORCAPatientID = ""
            strORCAPatientKana = ""
            strORCAPatientName = ""
            strORCAPatientBirth = ""
            strORCAPatientSex = ""

            strORCAPatientHomeZip = ""
            strORCAPatientHomeAdd = ""
            strORCAPatientHomeAdd2 = ""
            strORCAPatientHomeTel = ""
            strORCAPatientHomeTel2 = ""
            strORCAPatientEmail = ""

            strORCAPatientSetainushi = ""
            strORCAPatientZokugara = ""
            strORCAPatientJob = ""
            strORCAPatientMobile = ""
            strORCAPatientFax = ""

            ' Only index 1 is reset. strHokenkubun, strHokenHojo, strHokenKakunin, strKohiKakunin
            ' and the strKohi2 pair are cleared here and not filled below, so they come back as
            ' "".
            strHokenNumber(1) = ""
            strHokenkubun(1) = ""
            strHokenKigo(1) = ""
            strHokenBango(1) = ""

            strKohi2FNumber(1) = ""
            strKohi2JNumber(1) = ""


            strHokenHojo(1) = ""
            strHokenYuko(1) = ""
            strHokenYukoStart(1) = ""
            strHokenKakunin(1) = ""

            strHokenHihoName(1) = ""
            strHokenGetDay(1) = ""

            strKohi1FNumber(1) = ""
            strKohi1JNumber(1) = ""
            strKohiYuko(1) = ""
            strKohiYukoStart(1) = ""
            strKohiKakunin(1) = ""

            Dim strSQL As New String("")
            ' The INNER JOINs to tbl_hkncombi and tbl_pthkninf mean a patient with no insurance
            ' combination yields no rows, and the result is -1. The LEFT JOIN keeps rows without a
            ' public-funding record; its columns then read as DBNull and become "" via ToString.
            ' The k_ aliases keep the funding dates apart from the same-named insurance columns.
            ' DESC ordering puts the highest hkncombinum first, which is the only row read.
            strSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.*,tbl_hkncombi.hkncombinum, tbl_pthkninf.hknnum, tbl_pthkninf.hknjanum, tbl_pthkninf.hihknjaname, tbl_pthkninf.honkzkkbn, tbl_pthkninf.hojokbn, tbl_pthkninf.contkbn, tbl_pthkninf.kigo, tbl_pthkninf.num, tbl_pthkninf.skkgetymd, tbl_pthkninf.tekstymd, tbl_pthkninf.tekedymd, tbl_ptkohinf.kohnum, tbl_ptkohinf.paykbn, tbl_ptkohinf.ftnjanum, tbl_ptkohinf.jkysnum, tbl_ptkohinf.tekstymd AS k_tekstymd , tbl_ptkohinf.tekedymd AS k_tekedymd FROM (((tbl_ptnum INNER JOIN tbl_ptinf ON tbl_ptnum.ptid = tbl_ptinf.ptid) INNER JOIN tbl_hkncombi ON tbl_ptinf.ptid = tbl_hkncombi.ptid) INNER JOIN tbl_pthkninf ON (tbl_hkncombi.hknid = tbl_pthkninf.hknid) AND (tbl_hkncombi.ptid = tbl_pthkninf.ptid)) LEFT JOIN tbl_ptkohinf ON (tbl_hkncombi.koh1id = tbl_ptkohinf.kohid) AND (tbl_hkncombi.ptid = tbl_ptkohinf.ptid) WHERE tbl_ptnum.ptnum='" & Replace(strWPTCode, "'", "''") & "' ORDER BY tbl_hkncombi.hkncombinum DESC"

            Dim intRtn As Integer
            intRtn = Execute_QueryNpgSQL(strSQL, 1)

            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False

                    strORCAPatientCode = NpgsqlDataRdr.Item("ptnum").ToString.Trim
                    strORCAPatientID = NpgsqlDataRdr.Item("ptid").ToString.Trim
                    strORCAPatientKana = NpgsqlDataRdr.Item("kananame").ToString.Trim
                    If NpgsqlDataRdr.Item("name").ToString.Length > 0 Then
                        strORCAPatientName = NpgsqlDataRdr.Item("name").ToString.Trim
                    End If
                    strORCAPatientBirth = Convert_ORCADate(NpgsqlDataRdr.Item("birthday").ToString.Trim)
                    If NpgsqlDataRdr.Item("sex").ToString() = "1" Then
                        strORCAPatientSex = "男"
                    Else
                        strORCAPatientSex = "女"
                    End If

                    If NpgsqlDataRdr.Item("home_post").ToString.Trim.Length > 0 Then
                        strORCAPatientHomeZip = NpgsqlDataRdr.Item("home_post").ToString.Trim
                    End If
                    If NpgsqlDataRdr.Item("home_adrs").ToString.Trim.Length > 0 Then
                        strORCAPatientHomeAdd = NpgsqlDataRdr.Item("home_adrs").ToString
                        If NpgsqlDataRdr.Item("home_banti").ToString.Trim.Length > 0 Then
                            strORCAPatientHomeAdd2 = NpgsqlDataRdr.Item("home_banti").ToString
                        End If
                    End If
                    If NpgsqlDataRdr.Item("home_tel1").ToString.Trim.Length > 0 Then
                        strORCAPatientHomeTel = NpgsqlDataRdr.Item("home_tel1").ToString
                    End If
                    If NpgsqlDataRdr.Item("home_tel2").ToString.Trim.Length > 0 Then
                        strORCAPatientHomeTel2 = NpgsqlDataRdr.Item("home_tel2").ToString
                    End If
                    If NpgsqlDataRdr.Item("email").ToString.Trim.Length > 0 Then
                        strORCAPatientEmail = NpgsqlDataRdr.Item("email").ToString
                    End If

                    If NpgsqlDataRdr.Item("setainusi").ToString.Trim.Length > 0 Then
                        strORCAPatientSetainushi = NpgsqlDataRdr.Item("setainusi").ToString
                    End If

                    If NpgsqlDataRdr.Item("zokugara").ToString.Trim.Length > 0 Then
                        strORCAPatientZokugara = NpgsqlDataRdr.Item("zokugara").ToString
                    End If

                    If NpgsqlDataRdr.Item("job").ToString.Trim.Length > 0 Then
                        strORCAPatientJob = NpgsqlDataRdr.Item("job").ToString
                    End If
                    If NpgsqlDataRdr.Item("keitai_tel").ToString.Trim.Length > 0 Then
                        strORCAPatientMobile = NpgsqlDataRdr.Item("keitai_tel").ToString
                    End If
                    If NpgsqlDataRdr.Item("fax").ToString.Trim.Length > 0 Then
                        strORCAPatientFax = NpgsqlDataRdr.Item("fax").ToString
                    End If

                    ' The insurance and funding dates below are copied as raw strings, unlike the
                    ' birthday, which goes through Convert_ORCADate.
                    strHokenNumber(1) = NpgsqlDataRdr.Item("hknjanum").ToString.Trim
                    strHokenKigo(1) = NpgsqlDataRdr.Item("kigo").ToString.Trim
                    strHokenBango(1) = NpgsqlDataRdr.Item("num").ToString.Trim
                    strHokenYuko(1) = NpgsqlDataRdr.Item("tekedymd").ToString.Trim
                    strHokenYukoStart(1) = NpgsqlDataRdr.Item("tekstymd").ToString.Trim
                    ' honkzkkbn "1" gives 本人; any other value gives 家族. strHokenHonka(1) is not
                    ' reset above, so it always holds the last row read.
                    If NpgsqlDataRdr.Item("honkzkkbn").ToString.Trim = "1" Then
                        strHokenHonka(1) = "本人"
                    Else
                        strHokenHonka(1) = "家族"
                    End If
                    strHokenHihoName(1) = NpgsqlDataRdr.Item("hihknjaname").ToString.Trim
                    strHokenGetDay(1) = NpgsqlDataRdr.Item("skkgetymd").ToString.Trim


                    ' Only the first public-funding entry (koh1id in the join) is available here.
                    strKohi1FNumber(1) = NpgsqlDataRdr.Item("ftnjanum").ToString.Trim
                    strKohi1JNumber(1) = NpgsqlDataRdr.Item("jkysnum").ToString.Trim
                    strKohiYuko(1) = NpgsqlDataRdr.Item("k_tekedymd").ToString.Trim
                    strKohiYukoStart(1) = NpgsqlDataRdr.Item("k_tekstymd").ToString.Trim


                    Exit Do
                Loop
                ORCA_Get_PatientData_Copy = 0
            Else
                ORCA_Get_PatientData_Copy = -1
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー")
            ORCA_Get_PatientData_Copy = -1
        End Try

    End Function
    ''' <summary>
    ''' Fetches two patients in one query and fills the plain strORCAPatient* set for the first code
    ''' and the *2 set for the second. Every row is read and routed by comparing its trimmed ptnum
    ''' with each input. Returns 0 if at least one row came back, so a caller can detect a missing
    ''' patient only from its empty fields. If both codes are equal, both sets are filled from the
    ''' same row.
    ''' </summary>
    Function ORCA_Get_PatientData_Family(ByVal strWPTCode As String, ByVal strWPTCode2 As String) As Integer

        ORCA_Get_PatientData_Family = 0

        Try
            strORCAPatientCode = ""
            strORCAPatientID = ""
            strORCAPatientKana = ""
            strORCAPatientName = ""
            strORCAPatientBirth = ""
            strORCAPatientSex = ""
            strORCAPatientCode2 = ""
            strORCAPatientID2 = ""
            strORCAPatientKana2 = ""
            strORCAPatientName2 = ""
            strORCAPatientBirth2 = ""
            strORCAPatientSex2 = ""

            Dim strSQL As New String("")
            ' OR on the two patient numbers returns up to one row per patient, in no guaranteed
            ' order, which is why rows are matched by ptnum rather than by position.
            strSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.* FROM tbl_ptinf INNER JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & Replace(strWPTCode, "'", "''") & "' or tbl_ptnum.ptnum='" & Replace(strWPTCode2, "'", "''") & "'"

            Dim intRtn As Integer
            intRtn = Execute_QueryNpgSQL(strSQL, 1)

            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False
                    If strWPTCode = NpgsqlDataRdr.Item("ptnum").ToString.Trim Then
                        strORCAPatientCode = NpgsqlDataRdr.Item("ptnum").ToString.Trim
                        strORCAPatientID = NpgsqlDataRdr.Item("ptid").ToString.Trim
                        strORCAPatientKana = NpgsqlDataRdr.Item("kananame").ToString.Trim
                        If NpgsqlDataRdr.Item("name").ToString.Length > 0 Then
                            strORCAPatientName = NpgsqlDataRdr.Item("name").ToString.Trim
                        End If
                        strORCAPatientBirth = Convert_ORCADate(NpgsqlDataRdr.Item("birthday").ToString.Trim)
                        If NpgsqlDataRdr.Item("sex").ToString() = "1" Then
                            strORCAPatientSex = "男"
                        Else
                            strORCAPatientSex = "女"
                        End If
                    End If
                    If strWPTCode2 = NpgsqlDataRdr.Item("ptnum").ToString.Trim Then
                        strORCAPatientCode2 = NpgsqlDataRdr.Item("ptnum").ToString.Trim
                        strORCAPatientID2 = NpgsqlDataRdr.Item("ptid").ToString.Trim
                        strORCAPatientKana2 = NpgsqlDataRdr.Item("kananame").ToString.Trim
                        If NpgsqlDataRdr.Item("name").ToString.Length > 0 Then
                            strORCAPatientName2 = NpgsqlDataRdr.Item("name").ToString.Trim
                        End If
                        strORCAPatientBirth2 = Convert_ORCADate(NpgsqlDataRdr.Item("birthday").ToString.Trim)
                        If NpgsqlDataRdr.Item("sex").ToString() = "1" Then
                            strORCAPatientSex2 = "男"
                        Else
                            strORCAPatientSex2 = "女"
                        End If
                    End If
                Loop
                ORCA_Get_PatientData_Family = 0
            Else
                ORCA_Get_PatientData_Family = -1
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー")
            ORCA_Get_PatientData_Family = -1
        End Try

    End Function
    '患者IDの取得
    Function ORCA_Get_PTID(ByVal strWPTCode As String) As Integer

        ' Returns the internal ptid for a patient number as an Integer. Returns 0 when an
        ' exception occurs, including when the ptid text cannot be parsed.
        Dim strSQL As New String("")
        Dim strWPtid As String = ""

        ORCA_Get_PTID = 0

        Try
            strSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.* FROM tbl_ptinf INNER JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & Replace(strWPTCode, "'", "''") & "'"
            ' The result starts as Execute_QueryNpgSQL's return value. If the reader has no rows,
            ' that value stands as the function's result instead of 0.
            ORCA_Get_PTID = Execute_QueryNpgSQL(strSQL, 1)

            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False

                    strWPtid = NpgsqlDataRdr.Item("ptid").ToString
                    ' Integer.Parse throws on empty or non-numeric text; the Catch turns that into
                    ' 0.
                    ORCA_Get_PTID = Integer.Parse(strWPtid)
                    Exit Do

                Loop

                NpgsqlDataRdr.Close()

            End If

        Catch ex As Exception
            ORCA_Get_PTID = 0
        End Try

    End Function
    ''' <summary>
    ''' Loads the tbl_syskanri rows with kanricd 5113 into intRoomRateCode and intRoomRateKingaku,
    ''' using each row's kbncd directly as the array index. Returns 0 on success and -1 on any
    ''' exception. An exception can leave the arrays partly filled.
    ''' </summary>
    Function ORCA_Get_Room_Rate() As Integer

        Dim intRtn As Integer
        Dim strSQL As New String("")
        Dim intwCode As Integer
        ORCA_Get_Room_Rate = 0


        Try

            ' Slots 1 to 20 are reset so that codes missing from the table read as 0. Slot 0 is
            ' not touched.
            For intwCode = 1 To 20
                intRoomRateCode(intwCode) = 0
                intRoomRateKingaku(intwCode) = 0
            Next

            ' intRoomRateCount is reset but not incremented below, so after this call it stays 0.
            intRoomRateCount = 0


            strSQL = "select * FROM tbl_syskanri where kanricd='5113' order by kbncd"

            intRtn = Execute_QueryNpgSQL(strSQL, 1)
            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then
                Do Until NpgsqlDataRdr.Read() = False
                    ' The code doubles as the index. For example, kbncd "3" with kanritbl "5000"
                    ' sets intRoomRateCode(3)=3 and intRoomRateKingaku(3)=5000, and gaps in the
                    ' codes stay 0. A non-numeric value, or an index the arrays cannot hold,
                    ' raises an exception, and the result becomes -1.
                    intwCode = Integer.Parse(NpgsqlDataRdr.Item("kbncd").ToString())

                    intRoomRateCode(intwCode) = intwCode
                    intRoomRateKingaku(intwCode) = Integer.Parse(NpgsqlDataRdr.Item("kanritbl").ToString())
                Loop
                NpgsqlDataRdr.Close()
            End If

            ORCA_Get_Room_Rate = 0
        Catch ex As Exception

            ORCA_Get_Room_Rate = -1

        End Try


    End Function
    ''' <summary>
    ''' Fetches the mobile phone, email and home phone for a patient number. The three globals are
    ''' cleared before the Try, so they are blank even on failure.
    ''' </summary>
    Function ORCA_Get_Tel(ByVal strwCode As String) As Integer
        Dim strSQL As New String("")

        ORCA_Get_Tel = 0

        strPatientKeitaiTel = ""
        strPatientEMail = ""
        strPatientHomeTel = ""

        '電話番号
        Try

            strSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.* FROM tbl_ptinf INNER JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & Replace(strwCode, "'", "''") & "'"
            ' The result is Execute_QueryNpgSQL's return value unless a row is read, which sets it
            ' to 0, or an exception occurs, which sets it to -1.
            ORCA_Get_Tel = Execute_QueryNpgSQL(strSQL, 1)

            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False

                    ' Values are stored untrimmed; a DBNull column becomes "" through ToString.
                    strPatientKeitaiTel = NpgsqlDataRdr.Item("keitai_tel").ToString
                    strPatientEMail = NpgsqlDataRdr.Item("email").ToString
                    strPatientHomeTel = NpgsqlDataRdr.Item("home_tel1").ToString
                    ORCA_Get_Tel = 0

                    Exit Do

                Loop
                NpgsqlDataRdr.Close()
            End If

        Catch ex As Exception
            ORCA_Get_Tel = -1
        End Try

    End Function
    'ORCAデータベースのTensuテーブルのデータを取得する
    Function ORCA_Get_TensuCode(ByVal strwCode As String, ByVal strWYMD As String) As String
        ' Returns the trimmed name of the tbl_tensu row for the given srycd, or "" when no row
        ' matches or an exception occurs.
        Dim intRtn As Integer
        Dim strSQL As New String("")


        ORCA_Get_TensuCode = ""

        Try

            ' yukoedymd='99999999' selects the row whose validity has no end date; only the first
            ' such row is read.
            strSQL = "SELECT *  FROM tbl_tensu WHERE srycd='" & Replace(strwCode, "'", "''") & "' AND yukoedymd='99999999'"

            intRtn = Execute_QueryNpgSQL(strSQL, 1)
            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False

                    ORCA_Get_TensuCode = NpgsqlDataRdr.Item("name").ToString.Trim

                    Exit Do

                Loop
                NpgsqlDataRdr.Close()
            End If
        Catch ex As Exception
            ORCA_Get_TensuCode = ""
        End Try

    End Function
    ''' <summary>
    ''' Loads the tbl_syskanri rows with kanricd 1012 and edyukymd '99999999' into
    ''' strORCAYoyakuDetailCode and strORCAYoyakuDetailName, in kbncd order starting at index 1, and
    ''' returns the row count. An exception returns 0 even though the rows read so far remain in the
    ''' arrays.
    ''' </summary>
    Function ORCA_Get_Yoyaku_Detail() As Integer
        Dim strSQL As New String("")
        Dim intRtn As Integer
        Dim intwCode As Integer

        ORCA_Get_Yoyaku_Detail = 0

        ' Slots 0 to 100 are cleared, so leftovers from an earlier, longer load do not survive.
        For intwCode = 0 To 100
            strORCAYoyakuDetailCode(intwCode) = ""
            strORCAYoyakuDetailName(intwCode) = ""
        Next

        ORCA_Get_Yoyaku_Detail = 0

        Try

            strSQL = "SELECT * FROM tbl_syskanri Where kanricd='1012' AND edyukymd='99999999' ORDER BY kbncd"

            intRtn = Execute_QueryNpgSQL(strSQL, 1)
            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False
                    ' The function's own return variable is both the row counter and the array
                    ' index, so the first row lands at index 1 and the final value is the count;
                    ' for example, three rows fill indices 1 to 3 and the function returns 3.
                    ORCA_Get_Yoyaku_Detail = ORCA_Get_Yoyaku_Detail + 1

                    ' A row with a null kbncd still takes an index; its code slot keeps "".
                    If Not IsDBNull(NpgsqlDataRdr.Item("kbncd")) Then
                        strORCAYoyakuDetailCode(ORCA_Get_Yoyaku_Detail) = NpgsqlDataRdr.Item("kbncd").ToString.Trim
                    End If

                    If Not IsDBNull(NpgsqlDataRdr.Item("kanritbl")) Then
                        ' The name is the first 20 characters of kanritbl, trimmed; shorter text is
                        ' padded first.
                        strORCAYoyakuDetailName(ORCA_Get_Yoyaku_Detail) = NpgsqlDataRdr.Item("kanritbl").ToString.PadRight(20).Substring(0, 20).Trim
                    End If

                Loop
                NpgsqlDataRdr.Close()
            End If

        Catch ex As Exception
            ORCA_Get_Yoyaku_Detail = 0
        End Try


    End Function

    'ORCA予約枠詳細名称を取得する
    Function ORCA_Get_Yoyaku_Detail_Name(ByVal strwCode As String) As String
        ' Returns the name stored for the first code in strORCAYoyakuDetailCode that equals
        ' strwCode, or "" if none matches. The search covers only indices 1 to
        ' intORCAYoyakuDetailCount, so with a count of 0 nothing can match.
        Dim i As Integer


        Dim strWName As String
        strWName = ""

        For i = 1 To intORCAYoyakuDetailCount

            If strORCAYoyakuDetailCode(i) = strwCode Then
                strWName = strORCAYoyakuDetailName(i)
                Exit For
            End If

        Next

        Return strWName


    End Function

    ''' <summary>
    ''' Same pattern as ORCA_Get_Yoyaku_Detail, but for kanricd 1028, with a cleared range of 0 to
    ''' 20. Each name is the first 20 characters of kanritbl, trimmed. The function returns the row
    ''' count, or 0 after an exception.
    ''' </summary>
    Function ORCA_Get_Yoyaku_Naiyo() As Integer
        Dim strSQL As New String("")
        Dim intRtn As Integer
        Dim intwCode As Integer

        ORCA_Get_Yoyaku_Naiyo = 0

        For intwCode = 0 To 20
            strORCAYoyakuNaiyoCode(intwCode) = ""
            strORCAYoyakuNaiyo(intwCode) = ""
        Next

        ORCA_Get_Yoyaku_Naiyo = 0

        Try

            strSQL = "SELECT * FROM tbl_syskanri Where kanricd='1028' AND edyukymd='99999999' ORDER BY kbncd"

            intRtn = Execute_QueryNpgSQL(strSQL, 1)
            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False
                    ORCA_Get_Yoyaku_Naiyo = ORCA_Get_Yoyaku_Naiyo + 1

                    If Not IsDBNull(NpgsqlDataRdr.Item("kbncd")) Then
                        strORCAYoyakuNaiyoCode(ORCA_Get_Yoyaku_Naiyo) = NpgsqlDataRdr.Item("kbncd").ToString.Trim
                    End If

                    If Not IsDBNull(NpgsqlDataRdr.Item("kanritbl")) Then
                        strORCAYoyakuNaiyo(ORCA_Get_Yoyaku_Naiyo) = NpgsqlDataRdr.Item("kanritbl").ToString.PadRight(20).Substring(0, 20).Trim
                    End If

                Loop
                NpgsqlDataRdr.Close()

            End If

        Catch ex As Exception
            ORCA_Get_Yoyaku_Naiyo = 0
        End Try


    End Function
    ''' <summary>
    ''' Linear lookup in strORCAYoyakuNaiyoCode, bounded by intORCAYoyakuNaiyoCount. The first match
    ''' wins; no match returns "".
    ''' </summary>
    Function ORCA_Get_Yoyaku_Naiyo_Name(ByVal strwCode As String) As String
        Dim i As Integer


        Dim strWName As String
        strWName = ""

        For i = 1 To intORCAYoyakuNaiyoCount

            If strORCAYoyakuNaiyoCode(i) = strwCode Then
                strWName = strORCAYoyakuNaiyo(i)
                Exit For
            End If

        Next

        Return strWName


    End Function
    ''' <summary>
    ''' Same pattern for kanricd 0051, with slots 0 to 20 cleared. It differs from the other loaders
    ''' in how it truncates names and in showing any exception message before returning 0.
    ''' </summary>
    Function ORCA_Get_Yoyaku_Renraku() As Integer
        Dim strSQL As New String("")
        Dim intRtn As Integer
        Dim intwCode As Integer
        Dim intstrWLen As Integer
        ORCA_Get_Yoyaku_Renraku = 0
        intstrWLen = 0
        For intwCode = 0 To 20
            strORCAYoyakuRenrakuCode(intwCode) = ""
            strORCAYoyakuRenraku(intwCode) = ""
        Next

        ORCA_Get_Yoyaku_Renraku = 0

        Try

            strSQL = "SELECT * FROM tbl_syskanri Where kanricd='0051' AND edyukymd='99999999' ORDER BY kbncd"

            intRtn = Execute_QueryNpgSQL(strSQL, 1)
            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False
                    ORCA_Get_Yoyaku_Renraku = ORCA_Get_Yoyaku_Renraku + 1

                    If Not IsDBNull(NpgsqlDataRdr.Item("kbncd")) Then
                        strORCAYoyakuRenrakuCode(ORCA_Get_Yoyaku_Renraku) = NpgsqlDataRdr.Item("kbncd").ToString.Trim
                    End If

                    If Not IsDBNull(NpgsqlDataRdr.Item("kanritbl")) Then
                        ' The cut length is the trimmed text length, capped at 20. For example,
                        ' "ABC   " gives length 3 and the name "ABC", while a 25-character value
                        ' keeps its first 20 characters. Taking the Substring of the untrimmed
                        ' text never runs past its end, because the trimmed length cannot exceed
                        ' the full length.
                        intstrWLen = NpgsqlDataRdr.Item("kanritbl").ToString.Trim.Length
                        If 20 < intstrWLen Then
                            intstrWLen = 20
                        End If
                        strORCAYoyakuRenraku(ORCA_Get_Yoyaku_Renraku) = NpgsqlDataRdr.Item("kanritbl").ToString.Substring(0, intstrWLen).Trim
                    End If

                Loop
                NpgsqlDataRdr.Close()

            End If

        Catch ex As Exception
            ORCA_Get_Yoyaku_Renraku = 0
            MessageBox.Show(ex.Message)

        End Try

    End Function

    'ORCA連絡名称を取得する
    Function ORCA_Get_Yoyaku_Renraku_Name(ByVal strwCode As String) As String
        ' Linear lookup in strORCAYoyakuRenrakuCode, bounded by intORCAYoyakuRenrakuCount. The
        ' first match wins; no match returns "".
        Dim i As Integer


        Dim strWName As String
        strWName = ""

        For i = 1 To intORCAYoyakuRenrakuCount

            If strORCAYoyakuRenrakuCode(i) = strwCode Then
                strWName = strORCAYoyakuRenraku(i)
                Exit For
            End If

        Next

        Return strWName


    End Function

    'ORCA受付内容名称を取得する
    Function ORCA_Get_UketukeNaiyo_Name(ByVal strwCode As String) As String
        ' Linear lookup in strORCAUketukeNaiyoCode, bounded by intORCAUketukeNaiyoCount. The first
        ' match wins; no match returns "".
        Dim i As Integer


        Dim strWName As String
        strWName = ""

        For i = 1 To intORCAUketukeNaiyoCount

            If strORCAUketukeNaiyoCode(i) = strwCode Then
                strWName = strORCAUketukeNaiyo(i)
                Exit For
            End If

        Next

        Return strWName

    End Function
    '患者IDの取得
    Function ORCA_GetID(ByVal strWPTCode As String) As Integer

        ' Fills strWORCA_PTNumber, PTName, PTSex and PTBirth for a patient number. Each field is
        ' assigned only when its column is not null; the birthday goes through
        ' Convert_ORCADate_Wareki2.
        Dim intRtn As Integer
        Dim strSQL As New String("")
        Dim strWPtid As String = ""

        Try
            strWORCA_PTNumber = ""
            strWORCA_PTName = ""
            strWORCA_PTSex = ""
            strWORCA_PTBirth = ""

            strSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.* FROM tbl_ptinf INNER JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid WHERE tbl_ptnum.ptnum='" & Replace(strWPTCode, "'", "''") & "'"
            intRtn = Execute_QueryNpgSQL(strSQL, 1)

            If NpgsqlDataRdr Is Nothing = False AndAlso NpgsqlDataRdr.HasRows = True Then

                Do Until NpgsqlDataRdr.Read() = False

                    strWPtid = NpgsqlDataRdr.Item("ptid").ToString

                    If Not IsDBNull(NpgsqlDataRdr.Item("name")) Then
                        strWORCA_PTName = NpgsqlDataRdr.Item("name").ToString
                    End If

                    If Not IsDBNull(NpgsqlDataRdr.Item("ptnum")) Then
                        strWORCA_PTNumber = NpgsqlDataRdr.Item("ptnum").ToString
                    End If

                    If Not IsDBNull(NpgsqlDataRdr.Item("sex")) Then
                        strWORCA_PTSex = NpgsqlDataRdr.Item("sex").ToString
                    End If

                    ' This overwrites the raw sex code stored just above: "1" becomes 男 and any
                    ' other non-null value becomes 女. A null sex leaves "".
                    If Not IsDBNull(NpgsqlDataRdr.Item("sex")) Then

                        If NpgsqlDataRdr.Item("sex").ToString() = "1" Then
                            strWORCA_PTSex = "男"
                        Else
                            strWORCA_PTSex = "女"
                        End If

                    End If

                    If Not IsDBNull(NpgsqlDataRdr.Item("birthday")) Then
                        strWORCA_PTBirth = Convert_ORCADate_Wareki2(NpgsqlDataRdr.Item("birthday").ToString)
                    End If

                    Exit Do

                Loop
                NpgsqlDataRdr.Close()

            End If

            ' 0 is returned whenever no exception occurs, including when no patient matched. A
            ' caller can detect a miss only from strWORCA_PTNumber still being "".
            ORCA_GetID = 0
        Catch ex As Exception
            ORCA_GetID = -1
        End Try

    End Function
End Module
