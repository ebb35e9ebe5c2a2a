' The database module (basNpgsql7) on its three connections, against tables made here beside the
' stand-in's tbl_ptbyomei, with only the columns the functions read. Needs an X display.
Public Class NpgsqlTests

    ''' <summary>
    ''' DDL and seeding run over this direct connection, outside the module's three connections.
    ''' </summary>
    Private Const Seed As String = "host=127.0.0.1;port=5432;database=orca;user id=orca;password=standin"

    ''' <summary>
    ''' Each '|'-separated entry is the body of a CREATE TABLE whose first space-separated word is
    ''' the table name; hospnum defaults to 1 so inserts may leave it out.
    ''' </summary>
    Private Const Tables As String =
        "tbl_ptnum (hospnum int DEFAULT 1, ptid numeric, ptnum char(20))|" &
        "tbl_ptinf (hospnum int DEFAULT 1, ptid numeric, name text, kananame text, sex char(1), birthday char(8))|" &
        "tbl_uketuke (ukeymd char(8), ukeid int, uketime char(6), ptid numeric)|" &
        "tbl_yyk (ptid numeric, yykymd char(8), yykid int, yyktime char(4), sryka char(2), drcd text, srynaiyo text, kakren text, yykkbn text)|" &
        "tbl_yykcom (yykymd char(8), yykid int, comment text)|" &
        "tbl_syskanri (kanricd char(4), kbncd text, edyukymd char(8), kanritbl text)|" &
        "tbl_jyurrk (ptid numeric, nyugaikbn char(1), sryymd char(8), srykbn2 char(2), srykbn3 char(2), srykbn4 char(2), sryka char(2))|" &
        "tbl_srykarrk (ptid numeric, sryka char(2), lastymd char(8))|" &
        "tbl_pthkninf (hospnum int DEFAULT 1, ptid numeric, hknid numeric, hknnum char(3), hknjanum text, hihknjaname text, honkzkkbn char(1), kigo text, num text, tekstymd char(8), tekedymd char(8), kakuninymd char(8))|" &
        "tbl_ptkohinf (hospnum int DEFAULT 1, ptid numeric, kohid numeric, kohnum char(3), ftnjanum text, jkysnum text, tekstymd char(8), tekedymd char(8))|" &
        "tbl_hkncombi (hospnum int DEFAULT 1, ptid numeric, hkncombinum numeric, hknid numeric, hknnum char(3), koh1id numeric DEFAULT 0, koh1hknnum char(3), koh2id numeric DEFAULT 0, tekstymd char(8), tekedymd char(8), syu_tanseidoname text, koh1_tanseidoname text, koh2_tanseidoname text)|" &
        "tbl_ptnyuinrrk (ptid numeric, hkncombinum char(4), rrknum int, rrkedanum int)"

    ''' <summary>
    ''' Each statement runs on a fresh connection without a transaction, so it is committed before
    ''' the module's connections read.
    ''' </summary>
    Private Sub Run(strSQL As String)
        Using conn As New Npgsql.NpgsqlConnection(Seed)
            conn.Open()
            Using cmd As New Npgsql.NpgsqlCommand(strSQL, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Sub RunOnEachTable(strCommand As String)
        ' tbl_clm_uid is appended by name only, because MakeTables builds its columns separately;
        ' for "tbl_ptnum (hospnum …" the first word gives "tbl_ptnum".
        For Each strTable As String In (Tables & "|tbl_clm_uid").Split("|"c)
            Run(strCommand & strTable.Split(" "c)(0))
        Next
    End Sub

    <OneTimeSetUp>
    Public Sub MakeTables()
        ' IF EXISTS lets a run that ended before OneTimeTearDown leave tables behind without
        ' CREATE failing.
        RunOnEachTable("DROP TABLE IF EXISTS ")
        For Each strTable As String In Tables.Split("|"c)
            Run("CREATE TABLE " & strTable)
        Next
        Dim strUid As String = ""
        ' Builds 20 pairs from hkncombi1, uid1 to hkncombi20, uid20, 40 text columns after ptid
        ' and sryka.
        For i As Integer = 1 To 20
            strUid &= ", hkncombi" & i & " text, uid" & i & " text"
        Next
        Run("CREATE TABLE tbl_clm_uid (ptid numeric, sryka char(2)" & strUid & ")")
    End Sub

    <OneTimeTearDown>
    Public Sub DropTables()
        RunOnEachTable("DROP TABLE ")
    End Sub

    <SetUp>
    Public Sub Open()
        ' Every table made here is emptied before each test; tbl_ptbyomei is not on the list, so
        ' the test that uses it deletes its rows itself.
        RunOnEachTable("DELETE FROM ")
        basORCA7.strORCAIPAddress = "127.0.0.1"
        basORCA7.strORCA_DBID = "orca"
        basORCA7.strORCA_DBPass = "standin"
        basORCA7.intORCAKanjyaKeta = 6
        ' All three connections open for every test and TearDown closes all three.
        basNpgsql7.Open_ORCA_DB()
        basNpgsql7.Open_ORCA_DB2()
        basNpgsql7.Open_ORCA_DB3()
    End Sub

    <TearDown>
    Public Sub Close()
        basNpgsql7.Close_ORCA_DB()
        basNpgsql7.Close_ORCA_DB2()
        basNpgsql7.Close_ORCA_DB3()
    End Sub

    <Test>
    Public Sub ReadsOnTheSecondAndThirdConnectionsSucceedInTheirOwnSlots()
        Run("DELETE FROM tbl_ptbyomei; INSERT INTO tbl_ptbyomei (creymd) VALUES ('20261215')")

        ' Both calls return 0 on success and leave their readers in NpgsqlDataRdr2 and
        ' NpgsqlDataRdr3.
        Assert.AreEqual(0, basNpgsql7.Execute_QueryNpgSQL2("SELECT creymd FROM tbl_ptbyomei", 1))
        Assert.AreEqual(0, basNpgsql7.Execute_QueryNpgSQL3("SELECT creymd FROM tbl_ptbyomei", 1))
        ' Reading the third reader before the second shows the second stays open after the third
        ' query.
        Assert.IsTrue(basNpgsql7.NpgsqlDataRdr3.Read())
        Assert.IsTrue(basNpgsql7.NpgsqlDataRdr2.Read())
    End Sub

    <Test>
    Public Sub HighestReceptionNumberOfTodayIsReturned()
        Dim strToday As String = Date.Today.ToString("yyyyMMdd")
        ' ukeid runs from 0 to 3 today, and the highest, 3, comes back as text.
        Run("INSERT INTO tbl_uketuke (ukeymd, ukeid) VALUES ('" & strToday & "', 0), ('" & strToday & "', 1), ('" & strToday & "', 2), ('" & strToday & "', 3)")

        Assert.AreEqual("3", basNpgsql7.Get_UketukeNumberMax())
    End Sub

    <Test>
    Public Sub CombinationIsFoundOnlyWhereItIsStored()
        ' Slots 3 to 5 are blanked so values left by other tests cannot match.
        basNpgsql7.strHokenCombi(1) = "0001" : basNpgsql7.strHokenCombi(2) = "0002"
        For i As Integer = 3 To 5
            basNpgsql7.strHokenCombi(i) = ""
        Next

        ' "0001" sits in slot 1, so 1; "0003" is in no slot, so 0.
        Assert.AreEqual(1, basNpgsql7.Get_HKNCombi("0001"))
        Assert.AreEqual(0, basNpgsql7.Get_HKNCombi("0003"))
    End Sub

    <Test>
    Public Sub ShortCodeListNamesAreKept()
        ' One row for each of three kanricd values; each function returns its row count, 1, and
        ' stores the kanritbl text at index 1 of its own array.
        Run("INSERT INTO tbl_syskanri VALUES ('1012', '01', '99999999', '午前'), ('1028', '01', '99999999', '初診'), ('1005', '01', '99999999', '内科')")

        Assert.AreEqual(1, basNpgsql7.ORCA_Get_Yoyaku_Detail())
        Assert.AreEqual("午前", basNpgsql7.strORCAYoyakuDetailName(1))
        Assert.AreEqual(1, basNpgsql7.ORCA_Get_Yoyaku_Naiyo())
        Assert.AreEqual("初診", basNpgsql7.strORCAYoyakuNaiyo(1))
        Assert.AreEqual(1, basNpgsql7.ORCA_Get_Ka_Data())
        Assert.AreEqual("内科", basNpgsql7.strORCAKaName(1))
    End Sub

    <Test>
    Public Sub PhoneAndBlankFaxComeFromTheirPaddedFields()
        ' kanritbl is fixed-width: a 7-character prefix, a field padded to 100, the phone padded
        ' to 15, then 15 blanks, which must come back as "" for the fax.
        Run("INSERT INTO tbl_syskanri VALUES ('1002', '', '99999999', '1000001" & "東京都".PadRight(100) & "03-1234-5678".PadRight(15) & New String(" "c, 15) & "')")

        Assert.AreEqual(0, basNpgsql7.ORCA_GET_HospitalData2())
        Assert.AreEqual("03-1234-5678", basNpgsql7.strORCAHospitalTel)
        Assert.AreEqual("", basNpgsql7.strORCAHospitalFax)
    End Sub

    <Test>
    Public Sub StoredDatesWithoutSeparatorsAreRead()
        Run("INSERT INTO tbl_jyurrk VALUES (1, '2', '20261201', '01', '', '', '01'); INSERT INTO tbl_srykarrk VALUES (1, '01', '20261201')")

        ' The function returns a Date's ToString in the current culture, while ORCA_GetLastDay
        ' hands back the stored yyyyMMdd text.
        Assert.AreEqual(New Date(2026, 12, 1).ToString, basNpgsql7.ORCA_GetZenkaiSyohoDay("1", "", "20261215"))
        Assert.AreEqual("20261201", basNpgsql7.ORCA_GetLastDay("1", ""))
    End Sub

    <Test>
    Public Sub ReservationWithoutACommentIsKept()
        ' No tbl_yykcom row exists for this reservation, yet it still counts, and "0930" is
        ' returned as "09:30".
        Run("INSERT INTO tbl_yyk VALUES (1, '20261215', 5, '0930', '01', '10001', '1', '', '1')")

        Assert.AreEqual(1, basNpgsql7.ORCA_GetYoyaku("1", "20261215"))
        Assert.AreEqual("09:30", basNpgsql7.strWYoyakuTime(1))
    End Sub

    <Test>
    Public Sub InsuranceCheckJudgesTheRequestedInsurance()
        Run("INSERT INTO tbl_ptnum (ptid, ptnum) VALUES (1, '000001'); INSERT INTO tbl_pthkninf (ptid, hknid, tekedymd) VALUES (1, 1, '20200331'), (1, 2, '99999999')")

        ' On 2026/12/15, hknid 2, valid to 99999999, gives "OK-", while hknid 1, ended 20200331,
        ' gives "NG-".
        Assert.AreEqual("OK-", basNpgsql7.ORCA_Cheack_Hoken("1", "2", "", "2026/12/15", 0))
        Assert.AreEqual("NG-", basNpgsql7.ORCA_Cheack_Hoken("1", "1", "", "2026/12/15", 0))
    End Sub

    <Test>
    Public Sub UidLookupSkipsEmptyCombinationSlots()
        Run("INSERT INTO tbl_clm_uid (ptid, sryka, hkncombi1, uid1, hkncombi2, uid2) VALUES (1, '01', '0001', 'U1', '0002', 'U2')")

        ' Slot 2 holds U2; slot 3 is null in the row, so the lookup gives "" rather than failing.
        Assert.AreEqual("U2", basNpgsql7.ORCA_Get_HokenUID("1", "01", 2))
        Assert.AreEqual("", basNpgsql7.ORCA_Get_HokenUID("1", "01", 3))
    End Sub

    <Test>
    Public Sub PatientCodeWithAQuoteIsLookedUp()
        ' The doubled quote in the SQL literal stores the number as 0'1, which the lookup must
        ' find with the quote in the argument.
        Run("INSERT INTO tbl_ptnum (ptid, ptnum) VALUES (1, '0''1'); INSERT INTO tbl_ptinf (ptid, name, sex, birthday) VALUES (1, '山田 花子', '2', '19800101')")

        Assert.AreEqual(0, basNpgsql7.ORCA_GetID_Uketuke2("0'1", "20261215"))
        Assert.AreEqual("山田 花子", basNpgsql7.strWORCA_PTName)
    End Sub

    <Test>
    Public Sub MainInsuranceIsTakenFromThePatientNumber()
        ' The patient numbered 2 has the internal id 1, and the other way round.
        Run("INSERT INTO tbl_ptnum (ptid, ptnum) VALUES (1, '2'), (2, '1'); INSERT INTO tbl_ptinf (ptid) VALUES (1), (2);" &
            "INSERT INTO tbl_hkncombi (ptid, hkncombinum, hknid, hknnum, tekstymd, tekedymd) VALUES (1, 1, 1, '060', '20200101', '99999999'), (2, 1, 1, '060', '20200101', '99999999');" &
            "INSERT INTO tbl_pthkninf (ptid, hknid, hknjanum) VALUES (1, 1, '11111111'), (2, 1, '22222222')")

        ' "2" must be taken as the patient number, ptid 1, giving "11111111"; taking it as ptid 2
        ' would give "22222222".
        Assert.AreEqual(0, basNpgsql7.ORCA_Get_HokenFromHknnum2("2", "060", "2026/12/15"))
        Assert.AreEqual("11111111", basNpgsql7.strHokenNumber(1))
    End Sub

    <Test>
    Public Sub AdmissionInsuranceNamesBothSubsidiesAndStartsAnewForEachPatient()
        ' Patient 000001's combination names a main insurance and both subsidies; patient 000002's
        ' has zero ids and empty names.
        Run("INSERT INTO tbl_ptnum (ptid, ptnum) VALUES (1, '000001'), (2, '000002'); INSERT INTO tbl_ptnyuinrrk VALUES (1, '0001', 1, 1), (2, '0001', 1, 1);" &
            "INSERT INTO tbl_hkncombi (ptid, hkncombinum, hknid, koh1id, koh2id, syu_tanseidoname, koh1_tanseidoname, koh2_tanseidoname) VALUES (1, 1, 1, 1, 2, '国保', '公費一', '公費二'), (2, 1, 0, 0, 0, '', '', '');" &
            "INSERT INTO tbl_pthkninf (ptid, hknid, hknnum) VALUES (1, 1, '060'); INSERT INTO tbl_ptkohinf (ptid, kohid, kohnum) VALUES (1, 1, '051'), (1, 2, '052')")

        Assert.AreEqual("0001", basNpgsql7.ORCA_GET_Hoken_NyuinRireki("000001"))
        ' The main insurance name is joined with the first subsidy name, and the second subsidy
        ' goes to strPatientKohiName(2).
        Assert.AreEqual("国保公費一", basNpgsql7.strPatientHokenName)
        Assert.AreEqual("公費二", basNpgsql7.strPatientKohiName(2))

        Assert.AreEqual("0001", basNpgsql7.ORCA_GET_Hoken_NyuinRireki("000002"))
        ' Empty values here show that nothing is carried over from the previous patient.
        Assert.AreEqual("", basNpgsql7.strPatientHokenName)
        Assert.AreEqual("", basNpgsql7.strPatientHokenCode)
    End Sub
End Class
