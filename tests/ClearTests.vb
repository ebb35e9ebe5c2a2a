' The main job against the stand-in database (stubs/orcadb.sh) as frmMain joins it: settings from
' the .ini, Open_ORCA_DB_Tran, then PtByomei_Nyugaikbn_Clear. Needs an X display for the cursor.
Public Class ClearTests

    ''' <summary>
    ''' Seeding and reading back go over their own connections with this string, outside basNpgsql7,
    ''' so they see only committed rows.
    ''' </summary>
    Private Const Seed As String = "host=127.0.0.1;port=5432;database=orca;user id=orca;password=standin"

    ' Rows: two outpatient and one inpatient on the day, one outpatient updated that day, and one
    ' outpatient on another day.
    <SetUp>
    Public Sub SeedRows()
        Using conn As New Npgsql.NpgsqlConnection(Seed)
            conn.Open()
            ' Seeded flags in id order read "2122": id 2 carries code 1, id 3 matches the day only
            ' by upymd, and id 4 matches it by neither date.
            Using cmd As New Npgsql.NpgsqlCommand("DELETE FROM tbl_ptbyomei; INSERT INTO tbl_ptbyomei (id, creymd, upymd, nyugaikbn) VALUES " &
                    "(1, @d, @d, '2'), (2, @d, @d, '1'), (3, @o, @d, '2'), (4, @o, @o, '2')", conn)
                ' Dates are stored as yyyyMMdd text, while the tests pass the day to the clear as
                ' "2026/12/15".
                cmd.Parameters.AddWithValue("d", "20261215")
                cmd.Parameters.AddWithValue("o", "20261214")
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The seed commits on its own connection before the transaction opens, so the module's
        ' transaction starts from these four rows.
        OpenWith("127.0.0.1")
    End Sub

    <TearDown>
    Public Sub CloseConnection()
        ' Ends each test's transaction; OpenWith closes first too, so
        ' UnreachableServerGivesMinusOne can reopen against another host.
        basNpgsql7.Close_ORCA_DB_Tran()
    End Sub

    Private Sub OpenWith(strHost As String)
        basNpgsql7.Close_ORCA_DB_Tran()
        basORCA7.strORCAIPAddress = strHost
        basORCA7.strORCA_DBID = "orca"
        basORCA7.strORCA_DBPass = "standin"
        basORCA7.Put_Sys_ORCA2()
        ' Blanking the host before Get_Sys_ORCA2 makes Open_ORCA_DB_Tran connect with the value
        ' read back from the .ini rather than the one just set.
        basORCA7.strORCAIPAddress = ""
        basORCA7.Get_Sys_ORCA2()
        basNpgsql7.Open_ORCA_DB_Tran()
    End Sub

    ''' <summary>
    ''' One character per row in id order, e.g. "2122" after seeding, with a cleared row showing as
    ''' a space.
    ''' </summary>
    Private Function Flags() As String
        Dim strFlags As String = ""
        Using conn As New Npgsql.NpgsqlConnection(Seed)
            conn.Open()
            Using cmd As New Npgsql.NpgsqlCommand("SELECT nyugaikbn FROM tbl_ptbyomei ORDER BY id", conn)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        strFlags &= rdr.GetString(0)
                    End While
                End Using
            End Using
        End Using
        Return strFlags
    End Function

    <Test>
    Public Sub ClearsTheChosenCodeOnTheDayAndLogsIt()
        ' Code "2" on 2026/12/15 hits id 1 by creymd and id 3 by upymd, so 2 rows; id 2 has code 1
        ' and id 4 neither date.
        Assert.AreEqual(2, basORCA_PTByomei_Nyugaikbn_Clear.PtByomei_Nyugaikbn_Clear("2", "2026/12/15"))

        Assert.AreEqual(" 1 2", Flags())
        ' Flags reads over a separate connection, so " 1 2" shows the clear was committed.
        StringAssert.EndsWith(",更新処理終了,対象件数＝2", LastLogLine())
    End Sub

    Private Function LastLogLine() As String
        ' The log sits under the app folder as log\yyyy\MM\dd.csv for today and is read in the
        ' system's default encoding.
        Dim strLines As String() = File.ReadAllLines(Path.Combine(basNetKyoutu7.Get_AppPath2(), "log",
            Date.Today.ToString("yyyy"), Date.Today.ToString("MM"), Date.Today.ToString("dd") & ".csv"), System.Text.Encoding.Default)
        ' Only the last line is checked, since every test run appends to the same day's file.
        Return strLines(strLines.Length - 1)
    End Function

    <Test>
    Public Sub TrialRefusesAnEvenDayAndLogsItUnderAutoRun()
        ' Reset to 0 after the form is disposed so the later tests do not inherit the flag.
        basORCA_PTByomei_Nyugaikbn_Clear.intAutoRun = 1
        Using f As New frmMain
            ' The 14th is the even day the test name refers to.
            f.txtSDay.Value = New Date(2026, 12, 14)
            ' PerformClick needs a shown window; the handler is what 開始 runs.
            GetType(frmMain).GetMethod("cmdStart_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdStart, EventArgs.Empty})
        End Using
        basORCA_PTByomei_Nyugaikbn_Clear.intAutoRun = 0

        StringAssert.Contains(",試用中制限,", LastLogLine())
        ' "2122" is the seeded state, so the refused run wrote nothing.
        Assert.AreEqual("2122", Flags())
    End Sub

    <Test>
    Public Sub EmptyCodeClearsEveryCode()
        ' With no code every flag on the day goes, ids 1 to 3 including code 1, leaving only id 4.
        Assert.AreEqual(3, basORCA_PTByomei_Nyugaikbn_Clear.PtByomei_Nyugaikbn_Clear("", "2026/12/15"))
        Assert.AreEqual("   2", Flags())
    End Sub

    <Test>
    Public Sub DayWithoutRowsGivesZeroAndChangesNothing()
        ' No row has 20261213 in creymd or upymd.
        Assert.AreEqual(0, basORCA_PTByomei_Nyugaikbn_Clear.PtByomei_Nyugaikbn_Clear("2", "2026/12/13"))
        Assert.AreEqual("2122", Flags())
    End Sub

    <Test>
    Public Sub ClearOpensItsTransactionBesideTheFirstConnection()
        basNpgsql7.Close_ORCA_DB_Tran()
        ' The plain connection is opened before the transaction, so the clear must work while both
        ' are open.
        basNpgsql7.Open_ORCA_DB()
        basNpgsql7.Open_ORCA_DB_Tran()
        Try
            Assert.AreEqual(2, basORCA_PTByomei_Nyugaikbn_Clear.PtByomei_Nyugaikbn_Clear("2", "2026/12/15"))
        Finally
            ' Only the plain connection is closed here; TearDown ends the transaction.
            basNpgsql7.Close_ORCA_DB()
        End Try
        Assert.AreEqual(" 1 2", Flags())
    End Sub

    <Test>
    Public Sub ARowReadInTheTransactionLeavesTheClearFree()
        ' The reader stays open on the transaction's connection, and Npgsql runs one reader per
        ' connection at a time.
        Assert.AreEqual(0, basNpgsql7.Execute_QueryNpgSQL_TimeOut_Tran("SELECT id FROM tbl_ptbyomei", 1))
        Assert.IsTrue(basNpgsql7.NpgsqlDataRdr2.Read())

        Assert.AreEqual(2, basORCA_PTByomei_Nyugaikbn_Clear.PtByomei_Nyugaikbn_Clear("2", "2026/12/15"))
    End Sub

    <Test>
    Public Sub UnreachableServerGivesMinusOne()
        ' PostgreSQL listens on 127.0.0.1 alone, so port 5432 of 127.0.0.2 is closed.
        OpenWith("127.0.0.2")
        ' -1 stands for the failed connection, and the seeded flags stay as they were.
        Assert.AreEqual(-1, basORCA_PTByomei_Nyugaikbn_Clear.PtByomei_Nyugaikbn_Clear("2", "2026/12/15"))
        Assert.AreEqual("2122", Flags())
    End Sub
End Class
