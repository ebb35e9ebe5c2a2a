Option Strict Off
Option Explicit On

Imports Npgsql
Partial Module basNpgsql7

    '保険組み合わせ

    '-------------------------------------------------------------------------------
    '   受付IDを取得（指定日）
    '
    '   戻り値    0=正常 -1=異常
    '   機能      受付IDを取得する
    '   備考
    '-------------------------------------------------------------------------------
    Public Function ORCA_GetID_Uketuke2(ByVal strWPTCode As String, ByVal strWDay As String) As Integer
        Dim IntRtn As Integer
        Dim strSQL As String
        Dim strWPTID As String

        ' Looks up the patient by patient number, then reads that patient's reception and
        ' reservation rows for strWDay. Results go into the module-level strWORCA_* fields rather
        ' than being returned. The method returns 0 whenever nothing throws, including when the
        ' patient number matches no row. It returns -1 only when a query or conversion throws, and
        ' in that case the fields may be partly filled.
        strWPTID = ""
        Try
            ' All outputs are blanked first, so a caller reading them after a miss sees empty
            ' strings instead of the previous patient's data.
            strWORCA_UkeNumber = ""
            strWORCA_UkeTime = ""
            strWORCA_YoyakuTime = ""
            strWORCA_PTNumber = ""
            strWORCA_PTName = ""
            strWORCA_PTSex = ""
            strWORCA_PTBirth = ""

            '主の情報
            strSQL = "SELECT tbl_ptnum.ptnum, tbl_ptinf.* "
            strSQL = strSQL & "FROM tbl_ptinf "
            strSQL = strSQL & "INNER JOIN tbl_ptnum ON tbl_ptinf.ptid = tbl_ptnum.ptid "
            strSQL = strSQL & "WHERE tbl_ptnum.ptnum=@ptnum"
            ' Only this first query is parameterised. The parameter is added to the shared
            ' NpgsqlCmd just before the call and cleared right after, so it does not carry into
            ' the later queries that go through the same helper.
            NpgsqlCmd.Parameters.AddWithValue("ptnum", strWPTCode)
            IntRtn = Execute_QueryNpgSQL(strSQL, 1)
            NpgsqlCmd.Parameters.Clear()
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    ' Only the first matching row is used (Exit Do below). Its ptid is the
                    ' internal id that the reception and reservation queries filter on.
                    Do While NpgsqlDataRdr.Read = True
                        strWPTID = NpgsqlDataRdr.Item("ptid").ToString
                        If IsDBNull(NpgsqlDataRdr.Item("name")) = False Then
                            strWORCA_PTName = NpgsqlDataRdr.Item("name").ToString
                        End If

                        If IsDBNull(NpgsqlDataRdr.Item("ptnum")) = False Then
                            strWORCA_PTNumber = NpgsqlDataRdr.Item("ptnum").ToString
                        End If

                        ' The raw sex code stored here is replaced by the check below whenever the
                        ' column is not null, so the field never ends up holding the raw code.
                        If IsDBNull(NpgsqlDataRdr.Item("sex")) = False Then
                            strWORCA_PTSex = NpgsqlDataRdr.Item("sex").ToString
                        End If

                        If IsDBNull(NpgsqlDataRdr.Item("sex")) = False Then
                            ' Any value other than "1", including unexpected codes, maps to 女.
                            If NpgsqlDataRdr.Item("sex").ToString = "1" Then
                                strWORCA_PTSex = "男"
                            Else
                                strWORCA_PTSex = "女"
                            End If
                        End If

                        If IsDBNull(NpgsqlDataRdr.Item("birthday")) = False Then
                            strWORCA_PTBirth = Convert_ORCADate_Wareki2(NpgsqlDataRdr.Item("birthday").ToString)
                        End If
                        Exit Do
                    Loop
                    ' The patient reader is closed before the next query fills NpgsqlDataRdr
                    ' again. Both follow-up queries sit inside the found-patient branch, so
                    ' strWPTID is never empty when they run.
                    NpgsqlDataRdr.Close()
                    ' strWDay is compared as text with ukeymd, so it must already be in the
                    ' column's stored format. ukeid<>0 excludes rows whose reception id is zero.
                    strSQL = "SELECT  tbl_uketuke.* FROM tbl_uketuke WHERE" & _
                            " tbl_uketuke.ptid=" & strWPTID & " AND tbl_uketuke.ukeymd='" & strWDay & "' AND tbl_uketuke.ukeid<>0"
                    IntRtn = Execute_QueryNpgSQL(strSQL, 1)
                    If Not NpgsqlDataRdr Is Nothing Then
                        If NpgsqlDataRdr.HasRows Then
                            Do While NpgsqlDataRdr.Read = True
                                If IsDBNull(NpgsqlDataRdr.Item("ukeid")) = False Then
                                    strWORCA_UkeNumber = NpgsqlDataRdr.Item("ukeid").ToString
                                End If
                                If IsDBNull(NpgsqlDataRdr.Item("uketime")) = False Then
                                    ' uketime is treated as HHMM text, so "0930" becomes "09:30".
                                    ' A value shorter than four characters makes Substring throw,
                                    ' which ends the method with -1.
                                    strWORCA_UkeTime = NpgsqlDataRdr.Item("uketime").ToString.Substring(0, 2) & ":" & NpgsqlDataRdr.Item("uketime").ToString.Substring(2, 2)
                                End If
                                Exit Do
                            Loop
                        End If

                    End If

                    ' Same pattern for the reservation table: only the first row's yyktime is
                    ' formatted, so "1415" gives "14:15".
                    strSQL = "SELECT  tbl_yyk.* FROM tbl_yyk WHERE" & _
                            " tbl_yyk.ptid=" & strWPTID & " AND tbl_yyk.yykymd='" & strWDay & "' AND tbl_yyk.yykid<>0"
                    IntRtn = Execute_QueryNpgSQL(strSQL, 1)
                    If Not NpgsqlDataRdr Is Nothing Then
                        If NpgsqlDataRdr.HasRows Then
                            Do While NpgsqlDataRdr.Read = True
                                If IsDBNull(NpgsqlDataRdr.Item("yyktime")) = False Then
                                    strWORCA_YoyakuTime = NpgsqlDataRdr.Item("yyktime").ToString.Substring(0, 2) & ":" & NpgsqlDataRdr.Item("yyktime").ToString.Substring(2, 2)
                                End If
                                Exit Do
                            Loop
                        End If
                    End If
                End If
            End If

            IntRtn = 0
        Catch ex As Exception
            IntRtn = -1
        End Try
        Return IntRtn

    End Function

    '-------------------------------------------------------------------------------
    '   病棟情報を取得する
    '
    '   戻り値    0以上＝病棟の数
    '   機能      病棟情報を取得する
    '   備考
    '-------------------------------------------------------------------------------
    Public Function ORCA_Get_Byoto_Data() As Integer
        Dim IntRtn As Integer
        Dim strSQL As String
        Dim intCount As Integer

        ' Fills the ward arrays from the kanricd 5001 rows whose end date is '99999999'. Entries
        ' are stored in kbncd order from index 1 upward, and the method returns how many rows were
        ' read.
        intCount = 0
        For IntRtn = 0 To 50
            ' Slots 0 to 50 are cleared first. Slot 0 is never filled below, and
            ' strORCAByotoNyuinName is cleared but not set anywhere in this method.
            strORCAByotoCode(IntRtn) = ""        '病棟コード
            strORCAByotoName(IntRtn) = ""        '病棟名称
            strORCAByotoNyuinCode(IntRtn) = ""    '入院コード
            strORCAByotoNyuinName(IntRtn) = ""    '入院名称１０文字
        Next

        IntRtn = 0
        Try
            strSQL = "SELECT * FROM tbl_syskanri Where kanricd='5001' AND edyukymd='99999999' ORDER BY kbncd"
            ' The helper's return value goes into intCount and is not used again; the ward count
            ' comes from counting rows in IntRtn.
            intCount = Execute_QueryNpgSQL(strSQL, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read = True
                        ' IntRtn was reset to 0 after the clearing loop, so it is incremented
                        ' before each store and the first row lands in slot 1.
                        IntRtn = IntRtn + 1

                        If IsDBNull(NpgsqlDataRdr.Item("kbncd")) = False Then
                            strORCAByotoCode(IntRtn) = NpgsqlDataRdr.Item("kbncd").ToString.Trim        '病棟コード
                        End If

                        If IsDBNull(NpgsqlDataRdr.Item("kanritbl")) = False Then
                            ' kanritbl is trimmed and then sliced with GARROLIO_MidB. Start 3,
                            ' length 20 gives the ward name, which is trimmed again. Start 57,
                            ' length 9 gives the admission code, which is not trimmed.
                            strORCAByotoName(IntRtn) = GARROLIO_MidB(NpgsqlDataRdr.Item("kanritbl").ToString().Trim, 3, 20).Trim        '病棟名称
                            strORCAByotoNyuinCode(IntRtn) = GARROLIO_MidB(NpgsqlDataRdr.Item("kanritbl").ToString().Trim, 57, 9)    '入院コード


                        End If
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If

        Catch ex As Exception
            ' On any exception the return is forced to 0 even though some slots may already hold
            ' data, so callers cannot tell a failure from an empty result.
            IntRtn = 0
        End Try
        Return IntRtn
    End Function

    ''' <summary>
    ''' Searches slots 1 to intORCAByotoCount for an exact code match and returns the first match's
    ''' name, or an empty string. intORCAByotoCount must already equal the number of loaded wards
    ''' (the value ORCA_Get_Byoto_Data returns), or later slots are ignored.
    ''' </summary>
    Public Function ORCA_Get_ByotoName(ByVal strwCode As String) As String
        Dim strwName As String
        Dim intI As Integer

        strwName = ""
        For intI = 1 To intORCAByotoCount
            If strORCAByotoCode(intI) = strwCode Then
                strwName = strORCAByotoName(intI)
                Exit For
            End If
        Next

        Return strwName

    End Function
    ''' <summary>
    ''' Returns the trimmed inputcoment of the tbl_ptcom row matching the patient id, code, zainum,
    ''' rennum and hospnum, or an empty string when nothing matches or the query throws. The numeric
    ''' keys are inserted unquoted, so each must be numeric text; only the code is quoted. When
    ''' several rows match, the loop keeps the last one read.
    ''' </summary>
    Public Function ORCA_Get_Comment(ByVal strWPTID As String, ByVal strWCD1 As String, _
                                      ByVal strWZaiNum As String, ByVal strWRenNum As String, _
                                      ByVal strWHospNum As String) As String
        Dim strSQL1 As String
        Dim strSQL2 As String
        Dim IntRtn As Integer
        Dim strCom As String

        strSQL1 = ""
        strSQL2 = ""
        strCom = ""
        Try

            strSQL1 = "SELECT * FROM tbl_ptcom"
            strSQL2 = " WHERE ptid=" & strWPTID
            strSQL2 = strSQL2 & " AND srycd='" & strWCD1 & "'"
            strSQL2 = strSQL2 & " AND zainum=" & strWZaiNum
            strSQL2 = strSQL2 & " AND rennum=" & strWRenNum
            strSQL2 = strSQL2 & " AND hospnum=" & strWHospNum
            IntRtn = Execute_QueryNpgSQL(strSQL1 & strSQL2, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read = True
                        strCom = NpgsqlDataRdr.Item("inputcoment").ToString.Trim
                    Loop
                End If
            End If
        Catch ex As Exception
            strCom = ""
        End Try
        Return strCom

    End Function

    ''' <summary>
    ''' Same lookup as ORCA_Get_Comment, but on the second connection. It calls Open_ORCA_DB2 first
    ''' (its result is ignored) and reads through Execute_QueryNpgSQL2 and NpgsqlDataRdr2, so the
    ''' primary reader's state is not touched by this call.
    ''' </summary>
    Public Function ORCA_Get_Comment2(ByVal strWPTID As String, ByVal strWCD1 As String, _
                                      ByVal strWZaiNum As String, ByVal strWRenNum As String, _
                                      ByVal strWHospNum As String) As String
        Dim strSQL1 As String
        Dim strSQL2 As String
        Dim IntRtn As Integer
        Dim strCom As String

        strSQL1 = ""
        strSQL2 = ""
        strCom = ""
        Try
            IntRtn = Open_ORCA_DB2()

            strSQL1 = "SELECT * FROM tbl_ptcom"
            strSQL2 = " WHERE ptid=" & strWPTID
            strSQL2 = strSQL2 & " AND srycd='" & strWCD1 & "'"
            strSQL2 = strSQL2 & " AND zainum=" & strWZaiNum
            strSQL2 = strSQL2 & " AND rennum=" & strWRenNum
            strSQL2 = strSQL2 & " AND hospnum=" & strWHospNum
            IntRtn = Execute_QueryNpgSQL2(strSQL1 & strSQL2, 1)
            If Not NpgsqlDataRdr2 Is Nothing Then
                If NpgsqlDataRdr2.HasRows Then
                    Do While NpgsqlDataRdr2.Read = True
                        strCom = NpgsqlDataRdr2.Item("inputcoment").ToString.Trim
                    Loop
                End If
            End If
        Catch ex As Exception
            strCom = ""
        End Try
        Return strCom

    End Function

    '-------------------------------------------------------------------------------
    '   医師情報を取得する
    '
    '   戻り値    0以上＝医師の数
    '   機能      医師情報を取得する
    '   備考
    '-------------------------------------------------------------------------------
    Public Function ORCA_Get_Doctor() As Integer
        Dim IntRtn As Integer
        Dim strSQL As String
        Dim intCount As Integer
        Dim strCode As String
        Dim intLen As Integer

        ' Loads doctors from the kanricd 1010 rows whose kbncd starts with '1' and whose end date
        ' is '99999999'. Each slot from 1 upward gets the code without its leading '1', the name
        ' and the 麻薬免許 field. Returns the row count, or 0 on an exception.
        intCount = 0
        For IntRtn = 0 To 50
            strORCADoctorCode(IntRtn) = ""        'コード
            strORCADoctorName(IntRtn) = ""        '名称
            strORCADoctorMayakuNum(IntRtn) = ""        '麻薬免許
        Next

        intLen = 0
        IntRtn = 0
        Try
            strSQL = "SELECT * FROM tbl_syskanri Where kanricd='1010' AND kbncd Like '1%' AND  edyukymd='99999999' ORDER BY kbncd"
            intCount = Execute_QueryNpgSQL(strSQL, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read = True
                        IntRtn = IntRtn + 1

                        If IsDBNull(NpgsqlDataRdr.Item("kbncd")) = False Then
                            strCode = NpgsqlDataRdr.Item("kbncd").ToString.Trim
                            intLen = strCode.Length
                            ' The leading character is dropped, so kbncd "10001" is stored as
                            ' "0001". The LIKE '1%' filter guarantees at least one character, so
                            ' the Substring length is never negative.
                            strORCADoctorCode(IntRtn) = strCode.Substring(1, intLen - 1)        'コード
                        End If

                        If IsDBNull(NpgsqlDataRdr.Item("kanritbl")) = False Then
                            ' Unlike the ward loader, kanritbl is not trimmed before slicing, so
                            ' any leading spaces count toward the offsets. The name comes from
                            ' start 97, length 40, and the licence field from start 286, length
                            ' 40.
                            strORCADoctorName(IntRtn) = GARROLIO_MidB(NpgsqlDataRdr.Item("kanritbl").ToString(), 97, 40).Trim        '名称

                            strORCADoctorMayakuNum(IntRtn) = GARROLIO_MidB(NpgsqlDataRdr.Item("kanritbl").ToString(), 286, 40).Trim        '麻薬免許
                        End If
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If

        Catch ex As Exception
            IntRtn = 0
        End Try
        Return IntRtn
    End Function

    '-------------------------------------------------------------------------------
    '   医師情報の続き
    '
    '   戻り値    0以上＝医師の数
    '   機能      医師情報を取得する
    '   備考
    '-------------------------------------------------------------------------------
    Public Function ORCA_Get_Doctor_Data() As Integer
        Dim IntRtn As Integer
        Dim strSQL As String
        Dim intCount As Integer

        ' Variant of ORCA_Get_Doctor that reads every kanricd 1010 row, not only those starting
        ' with '1', and keeps kbncd whole, so "10001" stays "10001". It clears and fills only code
        ' and name, so strORCADoctorMayakuNum keeps whatever an earlier ORCA_Get_Doctor call
        ' stored.
        intCount = 0
        For IntRtn = 0 To 50
            strORCADoctorCode(IntRtn) = ""        'コード
            strORCADoctorName(IntRtn) = ""        '名称
        Next

        IntRtn = 0
        Try
            strSQL = "SELECT * FROM tbl_syskanri Where kanricd='1010' AND edyukymd='99999999' ORDER BY kbncd"
            intCount = Execute_QueryNpgSQL(strSQL, 1)
            If Not NpgsqlDataRdr Is Nothing Then
                If NpgsqlDataRdr.HasRows Then
                    Do While NpgsqlDataRdr.Read = True
                        IntRtn = IntRtn + 1

                        If IsDBNull(NpgsqlDataRdr.Item("kbncd")) = False Then
                            strORCADoctorCode(IntRtn) = NpgsqlDataRdr.Item("kbncd").ToString.Trim        'コード
                        End If

                        If IsDBNull(NpgsqlDataRdr.Item("kanritbl")) = False Then
                            strORCADoctorName(IntRtn) = GARROLIO_MidB(NpgsqlDataRdr.Item("kanritbl").ToString(), 97, 40).Trim        '名称
                        End If
                    Loop
                    NpgsqlDataRdr.Close()
                End If
            End If

        Catch ex As Exception
            IntRtn = 0
        End Try
        Return IntRtn
    End Function

    ''' <summary>
    ''' Exact match against strORCADoctorCode, so strwCode must be in the form the last loader
    ''' stored. That is the full kbncd after ORCA_Get_Doctor_Data, or the code without its leading
    ''' '1' after ORCA_Get_Doctor. Returns an empty string when no slot up to intORCADoctorCount
    ''' matches.
    ''' </summary>
    Public Function ORCA_Get_Doctor_Name(ByVal strwCode As String) As String
        Dim strwName As String
        Dim intI As Integer

        strwName = ""
        For intI = 1 To intORCADoctorCount
            If strORCADoctorCode(intI) = strwCode Then
                strwName = strORCADoctorName(intI)
                Exit For
            End If
        Next

        Return strwName

    End Function

    ''' <summary>
    ''' Accepts a full kbncd and strips one leading '1' so it matches codes stored by
    ''' ORCA_Get_Doctor. "10001" is looked up as "0001", while "20001" is searched unchanged.
    ''' </summary>
    Public Function ORCA_Get_Doctor_Name2(ByVal strwCode As String) As String
        Dim strwName As String
        Dim intI As Integer
        Dim pCode As String
        Dim intLen As Integer

        strwName = ""
        pCode = strwCode
        intLen = 0
        '先頭が１の場合は１を削除する
        If pCode.Substring(0, 1) = "1" Then
            intLen = pCode.Length
            pCode = pCode.Substring(1, intLen - 1)
        End If
        For intI = 1 To intORCADoctorCount
            If strORCADoctorCode(intI) = pCode Then
                strwName = strORCADoctorName(intI)
                Exit For
            End If
        Next

        Return strwName

    End Function

    '-------------------------------------------------------------------------------
    '    医薬品情報マスターから医薬品名を取得
    '
    '   戻り値    医薬品名
    '   機能      医薬品情報マスターから医薬品名を取得
    '   備考
    '-------------------------------------------------------------------------------
    Public Function ORCA_Get_DrugName2(ByVal strWCode As String, ByVal strWDay As String) As String
        Dim IntRtn As Integer
        Dim strSQL As String
        Dim strWName As String
        Dim strW1Code As String
        Dim strW2Code As String

        ' Returns the name of the tbl_tensu row for strWCode that is valid on strWDay. It also
        ' sets strDrugYCode, blnYohoCode, strDTaniCode and strDtaniName as side results. These are
        ' reset first, so a miss leaves them empty or False.
        strWName = ""
        Try
            ' The cursor is restored after the Try block, so it goes back to default both on
            ' success and after a swallowed exception.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            strDrugYCode = ""
            blnYohoCode = False
            strDTaniCode = ""
            strDtaniName = ""

            ' Slashes are removed, so yyyy/mm/dd becomes yyyymmdd. The validity range is then
            ' checked by string comparison, which orders correctly only for fixed-width
            ' eight-digit dates.
            strW2Code = strWDay.Replace("/", "")
            strSQL = "SELECT * FROM tbl_tensu WHERE srycd='" & strWCode & "'"
            strSQL = strSQL & " AND yukostymd<='" & strW2Code & "'"
            strSQL = strSQL & " AND yukoedymd>='" & strW2Code & "'"

            ' Runs through Execute_QueryNpgSQL2 and NpgsqlDataRdr2, leaving the primary reader
            ' untouched. Unlike ORCA_Get_Comment2, it does not call Open_ORCA_DB2 first.
            IntRtn = Execute_QueryNpgSQL2(strSQL, 1)
            If Not NpgsqlDataRdr2 Is Nothing Then
                If NpgsqlDataRdr2.HasRows Then
                    Do While NpgsqlDataRdr2.Read = True
                        If NpgsqlDataRdr2.Item("name").ToString.Trim.Length > 0 Then
                            strWName = NpgsqlDataRdr2.Item("name").ToString.Trim
                        End If
                        If NpgsqlDataRdr2.Item("yakkakjncd").ToString.Trim.Length > 0 Then
                            strDrugYCode = NpgsqlDataRdr2.Item("yakkakjncd").ToString.Trim
                        End If
                        ' A code starting with "001" sets blnYohoCode. A code shorter than three
                        ' characters throws here; the name and strDrugYCode set above are still
                        ' returned, while the unit fields stay blank.
                        strW1Code = strWCode.Substring(0, 3)
                        If strW1Code = "001" Then
                            blnYohoCode = True
                        End If
                        If NpgsqlDataRdr2.Item("tanicd").ToString.Trim.Length > 0 Then
                            strDTaniCode = NpgsqlDataRdr2.Item("tanicd").ToString.Trim
                        End If
                        ' tanimojisu is compared as text: "1" or "12" sort after "0" and set the
                        ' unit name, while "0" or an empty value leave it blank.
                        If NpgsqlDataRdr2.Item("tanimojisu").ToString.Trim > "0" Then
                            strDtaniName = NpgsqlDataRdr2.Item("taniname").ToString.Trim
                        End If
                        ' Only the first row in the validity range is used.
                        Exit Do
                    Loop
                    NpgsqlDataRdr2.Close()
                End If
            End If
        Catch ex As Exception
        End Try
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Return strWName
    End Function

    Public Function ORCA_Get_Hoken(ByVal strWPTID As String, ByVal strWDay As String) As Integer
        Dim IntRtn As Integer
        Dim strSQL As String
        Dim i As Integer

        intHokenCount = 0

        '初期化
        For i = 0 To 5
            ' Slots 0 to 5 are cleared, and entries are stored from slot 1, so up to five
            ' combinations start from blank slots.
            strHokenNumber(i) = ""        'コード
            strHokenkubun(i) = ""
            strHokenKigo(i) = ""
            strHokenBango(i) = ""
            strKohi1FNumber(i) = ""
            strKohi1JNumber(i) = ""
            strKohi2FNumber(i) = ""
            strKohi2JNumber(i) = ""
            strHokenHojo(i) = ""
            strHokenYuko(i) = ""
            strHokenKakunin(i) = ""
            strHokenCombi(i) = ""
            strHokenID(i) = ""
            strKohiID(i) = ""
            strKohi2ID(i) = ""
            strHokenSyuSeido(i) = ""
            strKohiSeido(i) = ""
            strKohi2Seido(i) = ""
            strKohiYuko(i) = ""
            strKohi2Yuko(i) = ""
            strKohiKakunin(i) = ""
            strKohi2Kakunin(i) = ""
            strHokenFutan(i) = ""
            strHohiFutan(i) = ""
        Next

        'フォーマット 2015/03/28
        strWDay = strWDay.Replace("/", "")

        '主の情報
        strSQL = "SELECT tbl_hkncombi.* "
        strSQL = strSQL & "FROM tbl_hkncombi where"
        strSQL = strSQL & " ptid=" & strWPTID
        ' Only the end date is checked here, so combinations whose start date is after strWDay are
        ' included too. ORCA_Get_Hoken2 and ORCA_Get_Hoken3 add the start-date check.
        strSQL = strSQL & " AND tekedymd>='" & strWDay & "'"
        strSQL = strSQL & " AND delkbn<>'1'"
        strSQL = strSQL & " ORDER BY hkncombinum DESC"
        IntRtn = Execute_QueryNpgSQL(strSQL, 1)
        If Not NpgsqlDataRdr Is Nothing Then
            If NpgsqlDataRdr.HasRows Then
                Do While NpgsqlDataRdr.Read = True

                    intHokenCount = intHokenCount + 1
                    strHokenCombi(intHokenCount) = NpgsqlDataRdr.Item("hkncombinum").ToString.Trim
                    strHokenID(intHokenCount) = NpgsqlDataRdr.Item("hknid").ToString.Trim
                    strKohiID(intHokenCount) = NpgsqlDataRdr.Item("koh1id").ToString.Trim
                    strKohi2ID(intHokenCount) = NpgsqlDataRdr.Item("koh2id").ToString.Trim

                    strHokenkubun(intHokenCount) = NpgsqlDataRdr.Item("hknnum").ToString.Trim
                    strHokenSyuSeido(intHokenCount) = NpgsqlDataRdr.Item("syu_tanseidoname").ToString.Trim
                    strKohiSeido(intHokenCount) = NpgsqlDataRdr.Item("koh1_tanseidoname").ToString.Trim
                    strKohi2Seido(intHokenCount) = NpgsqlDataRdr.Item("koh2_tanseidoname").ToString.Trim

                    strHokenHojo(intHokenCount) = NpgsqlDataRdr.Item("hojokbn").ToString.Trim
                    ' gai_kftnrate is stored without Trim, unlike the other columns.
                    strHokenFutan(intHokenCount) = NpgsqlDataRdr.Item("gai_kftnrate").ToString

                    ' DoEvents lets the window process pending messages between rows.
                    Application.DoEvents()
                Loop
                ' The reader is closed before the per-slot lookups run their own queries. Each
                ' lookup gets the patient id, the matching id from slot i and the slot index i
                ' itself.
                NpgsqlDataRdr.Close()
                If intHokenCount > 0 Then
                    For i = 1 To intHokenCount
                        IntRtn = ORCA_GET_Hoken_Syuho(strWPTID, strHokenID(i), i)
                        IntRtn = ORCA_GET_Hoken_kohi1(strWPTID, strKohiID(i), i)
                        IntRtn = ORCA_GET_Hoken_kohi2(strWPTID, strKohi2ID(i), i)
                    Next
                End If
            End If
        End If

        Return intHokenCount
    End Function

    Public Function ORCA_Get_Hoken2(ByVal strWPTID As String, ByVal strWDay As String) As Integer
        Dim IntRtn As Integer
        Dim strSQL As String
        Dim i As Integer

        ' Same as ORCA_Get_Hoken, but a combination must also have started by strWDay, and one
        ' kind of combination is skipped (see below). Rows stay in descending hkncombinum order.
        intHokenCount = 0

        '初期化
        For i = 0 To 5
            strHokenNumber(i) = ""        'コード
            strHokenkubun(i) = ""
            strHokenKigo(i) = ""
            strHokenBango(i) = ""
            strKohi1FNumber(i) = ""
            strKohi1JNumber(i) = ""
            strKohi2FNumber(i) = ""
            strKohi2JNumber(i) = ""
            strHokenHojo(i) = ""
            strHokenYuko(i) = ""
            strHokenKakunin(i) = ""
            strHokenCombi(i) = ""
            strHokenID(i) = ""
            strKohiID(i) = ""
            strKohi2ID(i) = ""
            strHokenSyuSeido(i) = ""
            strKohiSeido(i) = ""
            strKohi2Seido(i) = ""
            strKohiYuko(i) = ""
            strKohi2Yuko(i) = ""
            strKohiKakunin(i) = ""
            strKohi2Kakunin(i) = ""
            strHokenFutan(i) = ""
            strHohiFutan(i) = ""
        Next

        'フォーマット 2015/03/28
        strWDay = strWDay.Replace("/", "")

        '主の情報
        strSQL = "SELECT tbl_hkncombi.* "
        strSQL = strSQL & "FROM tbl_hkncombi where"
        strSQL = strSQL & " ptid=" & strWPTID
        strSQL = strSQL & " AND tekedymd>='" & strWDay & "'"
        strSQL = strSQL & " AND delkbn<>'1'"
        strSQL = strSQL & " AND tekstymd<='" & strWDay & "'"
        strSQL = strSQL & " ORDER BY hkncombinum DESC"
        IntRtn = Execute_QueryNpgSQL(strSQL, 1)
        If Not NpgsqlDataRdr Is Nothing Then
            If NpgsqlDataRdr.HasRows Then
                Do While NpgsqlDataRdr.Read = True
                    ' A row with hknid "0", koh2id "0" and koh1hknnum "010" jumps to NextG before
                    ' intHokenCount is incremented, so it takes no slot. Any other row is kept,
                    ' for example hknid "0" with koh1hknnum "012".
                    If NpgsqlDataRdr.Item("hknid").ToString.Trim = "0" Then
                        If NpgsqlDataRdr.Item("koh2id").ToString.Trim = "0" Then
                            If NpgsqlDataRdr.Item("koh1hknnum").ToString.Trim = "010" Then
                                GoTo NextG
                            End If
                        End If
                    End If

                    intHokenCount = intHokenCount + 1
                    strHokenCombi(intHokenCount) = NpgsqlDataRdr.Item("hkncombinum").ToString.Trim
                    strHokenID(intHokenCount) = NpgsqlDataRdr.Item("hknid").ToString.Trim
                    strKohiID(intHokenCount) = NpgsqlDataRdr.Item("koh1id").ToString.Trim
                    strKohi2ID(intHokenCount) = NpgsqlDataRdr.Item("koh2id").ToString.Trim
                    strHokenkubun(intHokenCount) = NpgsqlDataRdr.Item("hknnum").ToString.Trim
                    strHokenSyuSeido(intHokenCount) = NpgsqlDataRdr.Item("syu_tanseidoname").ToString.Trim
                    strKohiSeido(intHokenCount) = NpgsqlDataRdr.Item("koh1_tanseidoname").ToString.Trim
                    strKohi2Seido(intHokenCount) = NpgsqlDataRdr.Item("koh2_tanseidoname").ToString.Trim
                    strHokenHojo(intHokenCount) = NpgsqlDataRdr.Item("hojokbn").ToString.Trim
                    strHokenFutan(intHokenCount) = NpgsqlDataRdr.Item("gai_kftnrate").ToString
' Skipped rows still pass through DoEvents, so the window stays responsive whichever branch a row
' takes.
NextG:
                    Application.DoEvents()
                Loop
                NpgsqlDataRdr.Close()
                If intHokenCount > 0 Then
                    For i = 1 To intHokenCount
                        IntRtn = ORCA_GET_Hoken_Syuho(strWPTID, strHokenID(i), i)
                        IntRtn = ORCA_GET_Hoken_kohi1(strWPTID, strKohiID(i), i)
                        IntRtn = ORCA_GET_Hoken_kohi2(strWPTID, strKohi2ID(i), i)
                    Next
                End If
            End If
        End If

        Return intHokenCount
    End Function

    Public Function ORCA_Get_Hoken3(ByVal strWPTID As String, ByVal strWDay As String) As Integer
        Dim IntRtn As Integer
        Dim strSQL As String
        Dim i As Integer

        ' Same filters and skip rule as ORCA_Get_Hoken2, but combinations are read in ascending
        ' hkncombinum order. Slot 1 therefore holds the lowest-numbered combination instead of the
        ' highest.
        intHokenCount = 0

        '初期化
        For i = 0 To 5
            strHokenNumber(i) = ""        'コード
            strHokenkubun(i) = ""
            strHokenKigo(i) = ""
            strHokenBango(i) = ""
            strKohi1FNumber(i) = ""
            strKohi1JNumber(i) = ""
            strKohi2FNumber(i) = ""
            strKohi2JNumber(i) = ""
            strHokenHojo(i) = ""
            strHokenYuko(i) = ""
            strHokenKakunin(i) = ""
            strHokenCombi(i) = ""
            strHokenID(i) = ""
            strKohiID(i) = ""
            strKohi2ID(i) = ""
            strHokenSyuSeido(i) = ""
            strKohiSeido(i) = ""
            strKohi2Seido(i) = ""
            strKohiYuko(i) = ""
            strKohi2Yuko(i) = ""
            strKohiKakunin(i) = ""
            strKohi2Kakunin(i) = ""
            strHokenFutan(i) = ""
            strHohiFutan(i) = ""
        Next

        'フォーマット 2015/03/28
        strWDay = strWDay.Replace("/", "")

        '主の情報
        strSQL = "SELECT tbl_hkncombi.* "
        strSQL = strSQL & "FROM tbl_hkncombi where"
        strSQL = strSQL & " ptid=" & strWPTID
        strSQL = strSQL & " AND tekedymd>='" & strWDay & "'"
        strSQL = strSQL & " AND delkbn<>'1'"
        strSQL = strSQL & " AND tekstymd<='" & strWDay & "'"
        strSQL = strSQL & " ORDER BY hkncombinum"
        IntRtn = Execute_QueryNpgSQL(strSQL, 1)
        If Not NpgsqlDataRdr Is Nothing Then
            If NpgsqlDataRdr.HasRows Then
                Do While NpgsqlDataRdr.Read = True
                    If NpgsqlDataRdr.Item("hknid").ToString.Trim = "0" Then
                        If NpgsqlDataRdr.Item("koh2id").ToString.Trim = "0" Then
                            If NpgsqlDataRdr.Item("koh1hknnum").ToString.Trim = "010" Then
                                GoTo NextG
                            End If
                        End If
                    End If

                    intHokenCount = intHokenCount + 1
                    strHokenCombi(intHokenCount) = NpgsqlDataRdr.Item("hkncombinum").ToString.Trim
                    strHokenID(intHokenCount) = NpgsqlDataRdr.Item("hknid").ToString.Trim
                    strKohiID(intHokenCount) = NpgsqlDataRdr.Item("koh1id").ToString.Trim
                    strKohi2ID(intHokenCount) = NpgsqlDataRdr.Item("koh2id").ToString.Trim
                    strHokenkubun(intHokenCount) = NpgsqlDataRdr.Item("hknnum").ToString.Trim
                    strHokenSyuSeido(intHokenCount) = NpgsqlDataRdr.Item("syu_tanseidoname").ToString.Trim
                    strKohiSeido(intHokenCount) = NpgsqlDataRdr.Item("koh1_tanseidoname").ToString.Trim
                    strKohi2Seido(intHokenCount) = NpgsqlDataRdr.Item("koh2_tanseidoname").ToString.Trim
                    strHokenHojo(intHokenCount) = NpgsqlDataRdr.Item("hojokbn").ToString.Trim
                    strHokenFutan(intHokenCount) = NpgsqlDataRdr.Item("gai_kftnrate").ToString
NextG:
                    Application.DoEvents()
                Loop
                NpgsqlDataRdr.Close()
                ' The per-slot lookups run only after the reader is closed, and only for slots
                ' that received a row, so skipped combinations get no detail queries.
                If intHokenCount > 0 Then
                    For i = 1 To intHokenCount
                        IntRtn = ORCA_GET_Hoken_Syuho(strWPTID, strHokenID(i), i)
                        IntRtn = ORCA_GET_Hoken_kohi1(strWPTID, strKohiID(i), i)
                        IntRtn = ORCA_GET_Hoken_kohi2(strWPTID, strKohi2ID(i), i)
                    Next
                End If
            End If
        End If
        Return intHokenCount
    End Function

End Module
