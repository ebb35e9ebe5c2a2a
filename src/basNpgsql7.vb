' Gives the program shared access to a PostgreSQL database through three parallel connection
' slots, and holds a large set of Public fields and arrays at module level. Each slot pairs a
' connection, a command and a reader with an open flag. An Open function builds the connection
' string through Create_Connection_Npgsql2, opens the connection once and sets the flag; an
' Execute function binds the slot's command to that connection and runs SQL; a Close function
' closes the connection and clears the flag. Query results stay in the slot's reader field, and
' the caller reads them after Execute returns, until the next query on the same slot closes that
' reader. Slot 2 also serves as the transaction slot through Open_ORCA_DB_Tran and
' Close_ORCA_DB_Tran. The remaining functions look up cached code arrays, fill combo boxes and run
' fixed queries on slot 1.
Option Strict Off
Option Explicit On

Imports Npgsql

Partial Module basNpgsql7
    ''' <summary>
    ''' Both Create_Connection functions reset this to an empty string. The connection string in
    ''' actual use is kept in basORCA7.strConnectionORCA instead.
    ''' </summary>
    Public strNpgsqlConnection As String
    Public NpgsqlConnOpen As Boolean = False
    ''' <summary>
    ''' Slot 1 reader, filled by Execute_QueryNpgSQL and Execute_QueryNpgSQL_TimeOut when intRetFlag
    ''' is nonzero. The next slot-1 query closes it, so a caller must finish reading before issuing
    ''' another query on slot 1.
    ''' </summary>
    Public NpgsqlDataRdr As NpgsqlDataReader 'テーブルコメント検索用データリーダー
    Public NpgsqlDataRdr2 As NpgsqlDataReader 'テーブルコメント検索用データリーダー
    Public NpgsqlDataRdr3 As NpgsqlDataReader
    ''' <summary>
    ''' Slot 1 connection, created and opened by Open_ORCA_DB and closed by Close_ORCA_DB. Slots 2
    ''' and 3 repeat this pattern with NpgsqlConn2 and NpgsqlConn3, each with its own command,
    ''' reader and open flag.
    ''' </summary>
    Public NpgsqlConn As NpgsqlConnection 'PostgreSQLとのコネクション
    Public NpgsqlConn2 As NpgsqlConnection 'PostgreSQLとのコネクション
    Public NpgsqlConn3 As NpgsqlConnection 'PostgreSQLとのコネクション
    ''' <summary>
    ''' Created empty by the matching Open function. Each Execute call sets its CommandText, timeout
    ''' and Connection again, so nothing carries over between queries except what the last call
    ''' left.
    ''' </summary>
    Public NpgsqlCmd As NpgsqlCommand
    Public NpgsqlCmd2 As NpgsqlCommand
    Public NpgsqlCmd3 As NpgsqlCommand
    Public NpgsqlDataAdapter As NpgsqlDataAdapter
    ''' <summary>
    ''' Set only by Open_ORCA_DB_Tran, on slot 2, and only when that slot was not already open.
    ''' </summary>
    Public NpgsqlTran As NpgsqlTransaction
    ''' <summary>
    ''' Shared by all five Execute functions. Each clears it on entry and sets it to the exception
    ''' message on failure, so it reflects only the most recent call.
    ''' </summary>
    Public NpgsqlErrorMsg As String
    Public intNpgsqlTransaction As Integer = 0
    Public intNpgsqlTimeOut As Integer = 30

    Public strNowPatientID As String

    ''' <summary>
    ''' Arrays declared with (n) hold n + 1 elements, 0 to n. The shown lookups start at index 1, so
    ''' strHokenCombi(5), for example, gives slots 1 to 5 and leaves index 0 unused.
    ''' </summary>
    Public strWYoyakuDay(5) As String
    Public strWYoyakuTime(5) As String
    Public strWYoyakuKa(5) As String
    Public strWYoyakuDoctor(5) As String
    Public strWYoyakuNaiyo(5) As String
    Public strWYoyakuMemo(5) As String
    Public strWYoyakuKakunin(5) As String
    Public strWYoyakuKubun(5) As String
    Public strWYoyakuMark(5) As String
    Public strWUketukeDay(10) As String
    Public strWUketukeTime(10) As String
    Public strWUketukeKa(10) As String
    Public strWUketukeKaCode(10) As String
    Public strWUketukeNaiyo(10) As String
    Public strWUketukeNaiyoCode(10) As String
    Public strWUketukeYoyaku(10) As String
    Public strWUketukeNumber(10) As String
    Public strWUketukeHoken(10) As String
    Public strSyohoDay(3) As String


    Public strORCAHospitalCode As String
    Public strORCAHospitalName As String
    Public strORCAHospitalKenCode As String
    Public strORCAHospitalTensu As String
    Public strORCAHospitalKubun As String
    Public strORCAHospitalID As String
    Public strORCAHospitalZip As String
    Public strORCAHospitalAddress As String
    Public strORCAHospitalTel As String
    Public strORCAHospitalFax As String


    Public strORCAYoyakuDetailCode(100) As String
    Public strORCAYoyakuDetailName(100) As String
    Public intORCAYoyakuDetailCount As Integer

    Public strRirekiKaCode(30) As String
    Public strRirekiKaName(30) As String
    Public strRirekiKaFirstDay(30) As String
    Public strRirekiKaLastDay(30) As String
    Public intRirekiKaCount As Integer
    Public strKaLastDay As String
    Public strWPatientLastDay As String
    Public strWPatientLastKa As String


    Public strHokenkubun(5) As String
    Public strHokenNumber(5) As String
    Public strHokenKigo(5) As String
    Public strHokenBango(5) As String
    Public strHokenHojo(5) As String
    Public strHokenYuko(5) As String
    Public strHokenKakunin(5) As String
    Public strHokenFutan(5) As String
    Public strHokenHonka(5) As String
    Public strHokenYukoStart(5) As String
    Public strHokenYukoEnd(5) As String
    Public strHokenHihoName(5) As String
    Public strHokenGetDay(5) As String
    Public strHokenKohi(5) As String

    Public strKohi1kubun(5) As String
    Public strKohi1FNumber(5) As String
    Public strKohi1JNumber(5) As String
    Public strKohi2FNumber(5) As String
    Public strKohi2JNumber(5) As String
    Public strKohiYuko(5) As String
    Public strKohiYukoStart(5) As String
    Public strKohiYukoEnd(5) As String
    Public strKohi2Yuko(5) As String
    Public strKohiKakunin(5) As String
    Public strKohi2Kakunin(5) As String
    Public strHohiFutan(5) As String
    ''' <summary>
    ''' Read by Get_HKNCombi and Convert_Combi2Number, which scan slots 1 to 5 in order and stop at
    ''' the first match.
    ''' </summary>
    Public strHokenCombi(5) As String
    Public strHokenID(5) As String
    Public strKohiID(5) As String
    Public strKohi2ID(5) As String
    Public strHokenSyuSeido(5) As String
    Public strKohiSeido(5) As String
    Public strKohi2Seido(5) As String
    Public intHokenCount As Integer

    Public strNyuinDay(10) As String
    Public strTaiinDay(10) As String
    Public strNyuinKa(10) As String
    Public strNyuinByotoCode(10) As String
    Public intNyuinCount As Integer = 0

    Public strWORCA_UkeNumber As String
    Public strWORCA_UkeTime As String
    Public strWORCA_YoyakuTime As String
    Public strWORCA_PTNumber As String
    Public strWORCA_PTName As String
    Public strWORCA_PTSex As String
    Public strWORCA_PTBirth As String
    Public strORCAKanjyaJyotai_1 As String

    Public strPatientID As String

    Public strPatientHokenNumber As String = ""
    Public strPatientHokenKigo As String = ""
    Public strPatientHokenBango As String = ""
    Public strPatientHokenHonka As String = ""
    Public strPatientHokenStart As String = ""
    Public strPatientHokenEnd As String = ""
    Public strPatientHokenCode As String = ""
    Public strPatientHokenName As String = ""
    Public intPatientKohiCount As Integer = 0
    Public strPatientKohiName(5) As String
    Public strPatientKohiNumberF(5) As String
    Public strPatientKohiNumberJ(5) As String
    Public strPatientKohiStart(5) As String
    Public strPatientKohiEnd(5) As String

    ''' <summary>
    ''' Parallel arrays: index i of strORCAKaCode and of strORCAKaName describe one entry, for i
    ''' from 1 to intORCAKaCount. That count must not exceed 50, because Get_ORCA_Ka_Name_ForValue
    ''' and Add_Ka_Data2CombBox index both arrays up to it.
    ''' </summary>
    Public strORCAKaCode(50) As String
    Public strORCAKaName(50) As String

    ''' <summary>
    ''' Must be kept in step with the two arrays above. While it is 0, Get_ORCA_Ka_Name_ForValue
    ''' returns "" for every code and Add_Ka_Data2CombBox leaves the box empty.
    ''' </summary>
    Public intORCAKaCount As Integer = 0

    Public strORCANyukinCode(10) As String
    Public strORCANyukinName(10) As String
    Public strORCANyukinName2(10) As String
    Public strORCANyukinGroup(10) As String
    Public strORCANyukinBunrui1(10) As String
    Public strORCANyukinBunrui2(10) As String
    Public strORCANyukinBunrui3(10) As String
    Public intORCANyukinCount As Integer = 0

    ''' <summary>
    ''' strORCAByotoCode and strORCAByotoName are paired the same way for indices 1 to
    ''' intORCAByotoCount, which Add_Byoto_Data2CombBox reads.
    ''' </summary>
    Public strORCAByotoCode(50) As String
    Public strORCAByotoName(50) As String
    Public strORCAByotoNyuinCode(50) As String
    Public strORCAByotoNyuinName(50) As String
    Public intORCAByotoCount As Integer = 0

    Public strORCADoctorCode(50) As String
    Public strORCADoctorName(50) As String
    Public strORCADoctorMayakuNum(50) As String
    Public intORCADoctorCount As Integer = 0

    Public strORCAKeikaDay(10) As String
    Public intORCAKeikaCount As Integer
    Public strORCAYoyakuNaiyoCode(20) As String
    Public strORCAYoyakuNaiyo(20) As String
    Public intORCAYoyakuNaiyoCount As Integer
    Public strORCAYoyakuRenrakuCode(20) As String
    Public strORCAYoyakuRenraku(20) As String
    Public intORCAYoyakuRenrakuCount As Integer
    Public strORCAUketukeNaiyoCode(10) As String
    Public strORCAUketukeNaiyo(10) As String
    Public intORCAUketukeNaiyoCount As Integer = 0

    Public intRoomRateCode(20) As Integer
    Public intRoomRateKingaku(20) As Integer

    Public intRoomRateCount As Integer = 0

    Public strPatientKeitaiTel As String
    Public strPatientEMail As String
    Public strPatientHomeTel As String


    Public strORCAPatientCode As String
    Public strORCAPatientID As String
    Public strORCAPatientKana As String
    Public strORCAPatientName As String
    Public strORCAPatientBirth As String
    Public strORCAPatientSex As String
    Public strORCAPatientAge As String
    Public strORCAPatientHomeZip As String
    Public strORCAPatientHomeAdd As String
    Public strORCAPatientHomeAdd2 As String
    Public strORCAPatientHomeTel As String
    Public strORCAPatientHomeTel2 As String
    Public strORCAPatientEmail As String
    Public strORCAPatientSetainushi As String
    Public strORCAPatientZokugara As String
    Public strORCAPatientJob As String
    Public strORCAPatientMobile As String
    Public strORCAPatientFax As String

    Public strORCAPatientCode2 As String
    Public strORCAPatientID2 As String
    Public strORCAPatientKana2 As String
    Public strORCAPatientName2 As String
    Public strORCAPatientBirth2 As String
    Public strORCAPatientSex2 As String

    Public strDrugYCode As String
    Public blnYohoCode As Boolean
    Public strDTaniCode As String
    Public strDtaniName As String
    ''' <summary>
    ''' Each flag is True only between a successful Open and a successful Close of its slot. The
    ''' Open functions skip all work while it is True, and the Close functions do nothing while it
    ''' is False.
    ''' </summary>
    Public blnOpenORCADB As Boolean = False
    Public blnOpenORCADB2 As Boolean = False
    Public blnOpenORCADB3 As Boolean = False

    '---------------------------------------------------------------------------------------
    '   機能      : ORCA基本設定を参照する
    '---------------------------------------------------------------------------------------
    Public Function Create_Connection_Npgsql() As String
        Dim strwConnString As String = ""

        ' Both builders reset strNpgsqlConnection to an empty string and return the new string to
        ' the caller rather than storing it.
        strNpgsqlConnection = ""

        ' The host comes from basORCA7.strORCAIPAddress. Port 5432, database orca and user orca
        ' are fixed in this variant.
        strwConnString = "Server=" & basORCA7.strORCAIPAddress & ";Port=5432;Database=orca;User Id=orca;Password=YOUR_DB_PASSWORD;"
        Return strwConnString

    End Function

    Public Function Create_Connection_Npgsql2() As String
        Dim strwConnString As String = ""


        strNpgsqlConnection = ""

        ' Same shape as Create_Connection_Npgsql, but the user and password come from
        ' basORCA7.strORCA_DBID and strORCA_DBPass. All four Open functions build their connection
        ' string through this one.
        strwConnString = "Server=" & basORCA7.strORCAIPAddress & ";Port=5432;Database=orca;User Id=" & basORCA7.strORCA_DBID & ";Password=" & basORCA7.strORCA_DBPass & ";"
        Return strwConnString

    End Function


    Public Function Open_ORCA_DB() As Integer
        Dim rtn As Integer = 0

        Try
            ' The flag makes the call idempotent: a second call while slot 1 is open returns 0
            ' without creating or replacing the connection.
            If blnOpenORCADB = False Then
                ' Each Open overwrites basORCA7.strConnectionORCA, so it holds the string of the
                ' slot opened last, although all Open functions build the same string.
                basORCA7.strConnectionORCA = Create_Connection_Npgsql2()
                'PGコネクション生成
                NpgsqlConn = New NpgsqlConnection(basORCA7.strConnectionORCA)
                'PGコマンド生成
                NpgsqlCmd = New NpgsqlCommand
                'ORCAに接続
                NpgsqlConn.Open()
                ' Set only after Open succeeds. If Open throws, the catch leaves the flag False,
                ' so the next call starts again from scratch.
                blnOpenORCADB = True
            End If
        Catch ex As Exception
            ' Failure returns -1 and discards the exception itself. NpgsqlConn still refers to the
            ' connection object that failed to open.
            rtn = -1
            blnOpenORCADB = False
        End Try

        Return rtn

    End Function

    Public Function Open_ORCA_DB2() As Integer
        Dim rtn As Integer = 0

        Try
            ' Same flow as Open_ORCA_DB, for slot 2, which Execute_QueryNpgSQL2 and
            ' Execute_QueryNpgSQL_TimeOut_Tran use.
            If blnOpenORCADB2 = False Then
                basORCA7.strConnectionORCA = Create_Connection_Npgsql2()
                'PGコネクション生成
                NpgsqlConn2 = New NpgsqlConnection(basORCA7.strConnectionORCA)
                'PGコマンド生成
                NpgsqlCmd2 = New NpgsqlCommand
                'ORCAに接続
                NpgsqlConn2.Open()
                blnOpenORCADB2 = True
            End If
        Catch ex As Exception
            rtn = -1
            blnOpenORCADB2 = False
        End Try

        Return rtn

    End Function

    Public Function Open_ORCA_DB3() As Integer
        Dim rtn As Integer = 0

        Try
            ' Same flow again, for slot 3, which Execute_QueryNpgSQL3 uses.
            If blnOpenORCADB3 = False Then
                basORCA7.strConnectionORCA = Create_Connection_Npgsql2()
                'PGコネクション生成
                NpgsqlConn3 = New NpgsqlConnection(basORCA7.strConnectionORCA)
                'PGコマンド生成
                NpgsqlCmd3 = New NpgsqlCommand
                'ORCAに接続
                NpgsqlConn3.Open()
                blnOpenORCADB3 = True
            End If
        Catch ex As Exception
            rtn = -1
            blnOpenORCADB3 = False
        End Try

        Return rtn

    End Function


    Public Function Open_ORCA_DB_Tran() As Integer
        Dim rtn As Integer = 0

        Try
            ' NpgsqlConn2 is slot 2, so this uses the blnOpenORCADB2 flag that Open_ORCA_DB2 and
            ' Close_ORCA_DB2 use for it.
            If blnOpenORCADB2 = False Then
                ' Unlike Open_ORCA_DB2, this starts a transaction on the new connection and keeps
                ' it in NpgsqlTran. If slot 2 is already open, it returns 0 without starting one,
                ' so the return value does not show whether a transaction is active.
                basORCA7.strConnectionORCA = Create_Connection_Npgsql2()
                'PGコネクション生成
                NpgsqlConn2 = New NpgsqlConnection(basORCA7.strConnectionORCA)
                'PGコマンド生成
                NpgsqlCmd2 = New NpgsqlCommand
                'ORCAに接続
                NpgsqlConn2.Open()

                'トランザクションスタート
                NpgsqlTran = NpgsqlConn2.BeginTransaction()
                blnOpenORCADB2 = True
            End If
        Catch ex As Exception
            ' If BeginTransaction throws after Open has succeeded, the flag is still set False
            ' here, so a later Open on slot 2 creates a new connection.
            rtn = -1
            blnOpenORCADB2 = False
        End Try


        Return rtn

    End Function

    Public Function Close_ORCA_DB() As Integer
        Dim rtn As Integer = 0

        Try
            ' Close runs only when the flag says the slot is open, so calling this twice returns 0
            ' both times.
            If blnOpenORCADB = True Then
                NpgsqlConn.Close()
                ' If Close throws, the catch returns -1 before this line runs, so the flag stays
                ' True.
                blnOpenORCADB = False
            End If

            Return rtn

        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function Close_ORCA_DB2() As Integer
        Dim rtn As Integer = 0

        Try
            ' Same as Close_ORCA_DB, for slot 2. NpgsqlCmd2 and any reader in NpgsqlDataRdr2 are
            ' left as they are.
            If blnOpenORCADB2 = True Then
                NpgsqlConn2.Close()
                blnOpenORCADB2 = False
            End If

            Return rtn

        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function Close_ORCA_DB3() As Integer
        Dim rtn As Integer = 0

        Try
            ' Same as Close_ORCA_DB, for slot 3.
            If blnOpenORCADB3 = True Then
                NpgsqlConn3.Close()
                blnOpenORCADB3 = False
            End If

            Return rtn

        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function Close_ORCA_DB_Tran() As Integer
        Dim rtn As Integer = 0

        Try
            ' Nothing in this function commits or rolls back NpgsqlTran.
            If blnOpenORCADB2 = True Then
                ' This closes NpgsqlConn2 under the blnOpenORCADB2 flag, matching
                ' Open_ORCA_DB_Tran. The flag stays True if Close throws.
                NpgsqlConn2.Close()
                blnOpenORCADB2 = False
            End If

            Return rtn

        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Runs one SQL text on slot 1. It returns 0 or a non-negative row count on success and -1 on
    ''' failure, with the failure message in NpgsqlErrorMsg.
    ''' </summary>
    Public Function Execute_QueryNpgSQL(ByVal strwSQL As String, ByVal intRetFlag As Integer) As Integer
        ' rtn starts at -1 so that the reader path, which never assigns it, comes out as 0 through
        ' the check below.
        Dim rtn As Integer = -1

        Try
            ' The wait cursor is set inside Try but reset after End Try, so it is restored after
            ' both success and failure.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            NpgsqlErrorMsg = ""

            ' Npgsql runs only one reader at a time per connection, so the previous slot-1 reader
            ' is closed before the command runs again. A caller still reading NpgsqlDataRdr loses
            ' it here.
            If NpgsqlDataRdr Is Nothing = False Then
                If NpgsqlDataRdr.IsClosed = False Then
                    NpgsqlDataRdr.Close()
                End If
            End If

            With NpgsqlCmd
                .CommandType = CommandType.Text
                ' Fixed timeout of 600 seconds. Execute_QueryNpgSQL_TimeOut is the variant that
                ' takes the timeout from basORCA7.intORCA_DBTimeOut.
                .CommandTimeout = 600
                .CommandText = strwSQL
                ' The command is bound to the connection on every call, so this works only after
                ' Open_ORCA_DB has run. Otherwise execution throws and the function returns -1.
                .Connection = NpgsqlConn
            End With

            ' intRetFlag 0 runs a statement and keeps its affected-row count. Any other value
            ' opens a reader, which is left in NpgsqlDataRdr for the caller to read.
            If intRetFlag = 0 Then
                rtn = NpgsqlCmd.ExecuteNonQuery()
            Else
                NpgsqlDataRdr = NpgsqlCmd.ExecuteReader()
            End If
            ' DoEvents lets the form process pending messages, such as repaints, after a query
            ' that may have taken a long time.
            System.Windows.Forms.Application.DoEvents()

            ' -1 maps to 0, so success gives 0 for reads and the affected-row count for
            ' statements. For example, an UPDATE touching 3 rows returns 3, and one touching none
            ' returns 0.
            If rtn = -1 Then
                rtn = 0
            End If
        Catch exp As Exception
            'UPDATE COMMAND FALSE
            NpgsqlErrorMsg = exp.Message
            ' Log_Write's return value is overwritten on the next line, so only -1 reaches the
            ' caller.
            rtn = Log_Write("SQL実行", exp.Message)

            rtn = -1
        Finally
        End Try

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Return rtn
    End Function

    ''' <summary>
    ''' Slot 2 counterpart of Execute_QueryNpgSQL, without the cursor change or DoEvents. It runs on
    ''' NpgsqlConn2 and reads into NpgsqlDataRdr2.
    ''' </summary>
    Public Function Execute_QueryNpgSQL2(ByVal strwSQL As String, ByVal intRetFlag As Integer) As Integer
        Dim rtn As Integer = -1

        Try
            NpgsqlErrorMsg = ""

            If NpgsqlDataRdr2 Is Nothing = False Then
                If NpgsqlDataRdr2.IsClosed = False Then
                    NpgsqlDataRdr2.Close()
                End If
            End If

            With NpgsqlCmd2
                .CommandType = CommandType.Text
                .CommandText = strwSQL
                .CommandTimeout = 600
                .Connection = NpgsqlConn2
            End With

            If intRetFlag = 0 Then
                ' A -1 from ExecuteNonQuery is left unchanged by the check below, so it returns as
                ' -1, the same value as a failure.
                rtn = NpgsqlCmd2.ExecuteNonQuery()
            Else
                NpgsqlDataRdr2 = NpgsqlCmd2.ExecuteReader()
                ' The reader path sets 0 directly instead of relying on a mapping from -1.
                rtn = 0
            End If

            ' Here positive row counts are turned into 0, and a successful read returns 0.
            If rtn > 0 Then
                rtn = 0
            End If
        Catch exp As Exception
            'UPDATE COMMAND FALSE
            NpgsqlErrorMsg = exp.Message
            rtn = Log_Write("SQL実行", exp.Message)

            rtn = -1
        Finally
        End Try

        Return rtn
    End Function

    ''' <summary>
    ''' Slot 3 counterpart of Execute_QueryNpgSQL2, using NpgsqlCmd3, NpgsqlConn3 and
    ''' NpgsqlDataRdr3. Because these are separate objects, a caller can keep a slot-1 or slot-2
    ''' reader open while querying here.
    ''' </summary>
    Public Function Execute_QueryNpgSQL3(ByVal strwSQL As String, ByVal intRetFlag As Integer) As Integer
        Dim rtn As Integer = -1

        Try
            NpgsqlErrorMsg = ""

            ' Only NpgsqlDataRdr3 is closed. Readers on the other slots belong to other
            ' connections and are not touched.
            If NpgsqlDataRdr3 Is Nothing = False Then
                If NpgsqlDataRdr3.IsClosed = False Then
                    NpgsqlDataRdr3.Close()
                End If
            End If

            With NpgsqlCmd3
                .CommandType = CommandType.Text
                .CommandText = strwSQL
                .CommandTimeout = 600
                .Connection = NpgsqlConn3
            End With

            If intRetFlag = 0 Then
                rtn = NpgsqlCmd3.ExecuteNonQuery()
            Else
                NpgsqlDataRdr3 = NpgsqlCmd3.ExecuteReader()
                rtn = 0
            End If

            If rtn > 0 Then
                rtn = 0
            End If
        Catch exp As Exception
            'UPDATE COMMAND FALSE
            NpgsqlErrorMsg = exp.Message
            rtn = Log_Write("SQL実行", exp.Message)

            rtn = -1
        Finally
        End Try

        Return rtn
    End Function

    ''' <summary>
    ''' Same as Execute_QueryNpgSQL on slot 1, except for where the timeout comes from and the
    ''' absence of DoEvents.
    ''' </summary>
    Public Function Execute_QueryNpgSQL_TimeOut(ByVal strwSQL As String, ByVal intRetFlag As Integer) As Integer
        Dim rtn As Integer = -1

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            NpgsqlErrorMsg = ""

            If NpgsqlDataRdr Is Nothing = False Then
                If NpgsqlDataRdr.IsClosed = False Then
                    NpgsqlDataRdr.Close()
                End If
            End If

            With NpgsqlCmd
                .CommandType = CommandType.Text
                ' The timeout comes from basORCA7.intORCA_DBTimeOut, in seconds as CommandTimeout
                ' expects. In ADO.NET, 0 means no limit.
                .CommandTimeout = basORCA7.intORCA_DBTimeOut
                .CommandText = strwSQL
                .Connection = NpgsqlConn
            End With

            If intRetFlag = 0 Then
                rtn = NpgsqlCmd.ExecuteNonQuery()
            Else
                NpgsqlDataRdr = NpgsqlCmd.ExecuteReader()
            End If

            If rtn = -1 Then
                rtn = 0
            End If
        Catch exp As Exception
            'UPDATE COMMAND FALSE
            NpgsqlErrorMsg = exp.Message
            rtn = Log_Write("SQL実行", exp.Message)

            rtn = -1
        Finally
        End Try

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Return rtn
    End Function

    ''' <summary>
    ''' Slot 2 counterpart of Execute_QueryNpgSQL_TimeOut, paired with Open_ORCA_DB_Tran and
    ''' Close_ORCA_DB_Tran. It keeps the mapping of -1 to 0, so statement row counts come back
    ''' unchanged, unlike Execute_QueryNpgSQL2.
    ''' </summary>
    Public Function Execute_QueryNpgSQL_TimeOut_Tran(ByVal strwSQL As String, ByVal intRetFlag As Integer) As Integer
        Dim rtn As Integer = -1

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            NpgsqlErrorMsg = ""

            If NpgsqlDataRdr2 Is Nothing = False Then
                If NpgsqlDataRdr2.IsClosed = False Then
                    NpgsqlDataRdr2.Close()
                End If
            End If

            With NpgsqlCmd2
                .CommandType = CommandType.Text
                .CommandTimeout = basORCA7.intORCA_DBTimeOut
                .CommandText = strwSQL
                ' Runs on NpgsqlConn2, the connection on which Open_ORCA_DB_Tran began NpgsqlTran.
                .Connection = NpgsqlConn2
            End With

            If intRetFlag = 0 Then
                rtn = NpgsqlCmd2.ExecuteNonQuery()
            Else
                NpgsqlDataRdr2 = NpgsqlCmd2.ExecuteReader()
            End If

            If rtn = -1 Then
                rtn = 0
            End If
        Catch exp As Exception
            'UPDATE COMMAND FALSE
            NpgsqlErrorMsg = exp.Message
            rtn = Log_Write("SQL実行", exp.Message)

            rtn = -1
        Finally
        End Try

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Return rtn
    End Function

    ''' <summary>
    ''' Maps a code to its name by a linear scan of indices 1 to intORCAKaCount and returns the
    ''' first match. For example, with strORCAKaCode(2) = "02" and strORCAKaName(2) = "B", the input
    ''' "02" returns "B".
    ''' </summary>
    Public Function Get_ORCA_Ka_Name_ForValue(ByVal strWKaCode As String) As String

        Dim rtn As String = ""
        Dim intcnt As Integer = 0

        Try
            ' An empty code returns "" without scanning. A Nothing code throws on .Length, and the
            ' catch then also returns "".
            If strWKaCode.Length > 0 Then
                For intcnt = 1 To intORCAKaCount
                    If strWKaCode = strORCAKaCode(intcnt) Then
                        rtn = strORCAKaName(intcnt)
                        Exit For
                    End If
                Next intcnt
            End If
        Catch ex As Exception
            ' Errors, including an index past 50, give "" rather than a partial result.
            rtn = ""
        End Try

        Return rtn
    End Function
    ''' <summary>
    ''' Replaces the items with one "code-name" string per cached entry, in index order; for
    ''' example, code "01" and name "A" give "01-A". It returns 0, or -1 if any step throws, which
    ''' can leave the list partly filled.
    ''' </summary>
    Public Function Add_Ka_Data2CombBox(objComb As GarrolioComboBox7.GarrolioComboBox7) As Integer
        Dim intCnt As Integer = 0
        Try
            objComb.Items.Clear()
            For intCnt = 1 To basNpgsql7.intORCAKaCount
                objComb.Items.Add(basNpgsql7.strORCAKaCode(intCnt) & "-" & basNpgsql7.strORCAKaName(intCnt))
            Next intCnt
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Same as Add_Ka_Data2CombBox, but built from strORCAByotoCode and strORCAByotoName up to
    ''' intORCAByotoCount.
    ''' </summary>
    Public Function Add_Byoto_Data2CombBox(objComb As GarrolioComboBox7.GarrolioComboBox7) As Integer
        Dim intCnt As Integer = 0
        Try
            objComb.Items.Clear()
            For intCnt = 1 To basNpgsql7.intORCAByotoCount
                objComb.Items.Add(basNpgsql7.strORCAByotoCode(intCnt) & "-" & basNpgsql7.strORCAByotoName(intCnt))
            Next intCnt
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other combo-box fillers, this reads from the database on slot 1 rather than from
    ''' cached arrays, so Open_ORCA_DB must have run first.
    ''' </summary>
    Public Function Add_Generic_Data2CombBox(objComb As GarrolioComboBox7.GarrolioComboBox7) As Integer
        Dim intRtn As Integer = 0
        Dim strwSQL As String
        Dim wGeneric As String
        Try
            objComb.Items.Clear()
            strwSQL = "SELECT * FROM tbl_genericname" &
                                " ORDER BY yakkakjncd"

            ' The status from Execute_QueryNpgSQL is not checked. When no reader comes back, the
            ' function still returns 0, leaving an empty list.
            intRtn = Execute_QueryNpgSQL(strwSQL, 1)

            If NpgsqlDataRdr Is Nothing = False Then
                If NpgsqlDataRdr.HasRows = True Then
                    Do Until NpgsqlDataRdr.Read = False
                        ' Both columns are trimmed and joined with "-" in the same code-name
                        ' format as the other fillers. For example, "123" and "X" give "123-X".
                        wGeneric = NpgsqlDataRdr.Item("yakkakjncd").ToString.Trim & "-" & NpgsqlDataRdr.Item("genericname").ToString.Trim
                        objComb.Items.Add(wGeneric)
                        ' Calling DoEvents for each row keeps the form responsive while a long
                        ' list loads.
                        System.Windows.Forms.Application.DoEvents()
                    Loop
                    ' The reader is closed only when rows came back. An empty result leaves it
                    ' open until the next slot-1 query closes it.
                    NpgsqlDataRdr.Close()
                End If

            End If

            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function Get_HKNCombi(ByVal strWCombi As String) As Integer
        Dim rtn As Integer = 0
        Dim intCnt As Integer

        intCnt = 1
        ' There is no Try here. VB's = treats Nothing as "", so an empty input matches the first
        ' unset slot, and Integer.Parse then throws to the caller, as it does for any matched slot
        ' that is not numeric.
        While intCnt <= 5
            If strHokenCombi(intCnt) = strWCombi Then
                ' This returns the first of slots 1 to 5 whose combination equals strWCombi,
                ' parsed as a number. For example, slots "0001","0002" with input "0002" give 2.
                ' It returns 0 when no slot holds the input.
                rtn = Integer.Parse(strHokenCombi(intCnt))
                Exit While
            End If
            intCnt = intCnt + 1
        End While
        Return rtn
    End Function

    ''' <summary>
    ''' Returns the slot position of the combination, not its value. With slots 1 and 2 holding
    ''' "0001" and "0003", the input "0003" gives 2 here but 3 from Get_HKNCombi; no match gives 0.
    ''' </summary>
    Public Function Convert_Combi2Number(strwCombi As String) As Integer
        Dim rtn As Integer = 0
        Dim intcnt As Integer

        intcnt = 1
        Do While intcnt <= 5
            ' VB's = treats Nothing as "", so an empty input matches the first unset slot and
            ' returns that slot's index.
            If strwCombi = strHokenCombi(intcnt) Then
                rtn = intcnt
                Exit Do
            End If
            intcnt = intcnt + 1
        Loop

        Return rtn
    End Function
    ''' <summary>
    ''' Returns 1 when any tbl_ptinf row joined to the patient's ptnum has contition_1 equal to "01"
    ''' or "04". Otherwise it returns the result of Execute_QueryNpgSQL, which is 0 after a
    ''' successful query, and it returns 0 after any exception.
    ''' </summary>
    Public Function ORCA_Check_FukusuPrint(strwPTCode As String) As Integer
        Dim strwSQL As String
        Dim strwPTNUM As String
        Dim rtn As Integer = 0
        '20221220
        Try
            ' The caller's code is converted by Create_OrcaKanjyaCode before the lookup. Single
            ' quotes are then doubled so the value stays inside the SQL string literal.
            strwPTNUM = Create_OrcaKanjyaCode(strwPTCode)
            If strwPTNUM IsNot Nothing Then
                strwPTNUM = strwPTNUM.Replace("'", "''")
            End If
            strwSQL = "SELECT tbl_ptinf.* FROM tbl_ptinf" &
                " INNER JOIN tbl_ptnum ON tbl_ptinf.ptid=tbl_ptnum.ptid" &
                " where ptnum='" & strwPTNUM & "'"

            rtn = Execute_QueryNpgSQL(strwSQL, 1)

            If NpgsqlDataRdr Is Nothing = False Then
                If NpgsqlDataRdr.HasRows = True Then
                    Do Until NpgsqlDataRdr.Read = False
                        ' Null contition_1 values are skipped, and the first row holding "01" or
                        ' "04" ends the loop.
                        If IsDBNull(NpgsqlDataRdr.Item("contition_1")) = False Then
                            If NpgsqlDataRdr.Item("contition_1").ToString = "01" OrElse NpgsqlDataRdr.Item("contition_1").ToString = "04" Then
                                rtn = 1
                                Exit Do
                            End If
                        End If
                    Loop
                End If

            End If
            ' The slot-1 reader is not closed here; the next Execute_QueryNpgSQL call closes it.
            Return rtn
        Catch ex As Exception
            ' Any exception returns 0, the same value as finding no matching row.
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Returns today's highest nonzero ukeid from tbl_uketuke as a string, or "" when there is none
    ''' or when anything fails.
    ''' </summary>
    Public Function Get_UketukeNumberMax() As String

        Dim rtn As String = ""
        Dim strTodayDay As String
        Dim strwSQL As String
        Dim intRtn As Integer
        Try
            ' Today's date from the local clock, written as eight digits in year, month, day order
            ' to compare with ukeymd as text.
            strTodayDay = Date.Today.ToString("yyyyMMdd")
            ' LIMIT 3 fetches up to three rows, of which only the first is read.
            strwSQL = "SELECT * FROM tbl_uketuke" &
                                " Where ukeymd='" & strTodayDay & "'" &
                                " AND ukeid<>0" &
                                " order by ukeid DESC LIMIT 3 OFFSET 0"
            intRtn = Execute_QueryNpgSQL(strwSQL, 1)

            If NpgsqlDataRdr Is Nothing = False Then
                If NpgsqlDataRdr.HasRows = True Then
                    Do Until NpgsqlDataRdr.Read = False
                        ' Rows arrive in descending ukeid order, so the first row read holds the
                        ' highest number.
                        If IsDBNull(NpgsqlDataRdr.Item("ukeid")) = False Then
                            ' The loop exits after one row whatever it holds, so a null ukeid in
                            ' that row leaves "". Ids 12, 11 and 10, for example, give "12".
                            rtn = NpgsqlDataRdr.Item("ukeid").ToString
                        End If
                        Exit Do
                    Loop
                    ' As in Add_Generic_Data2CombBox, the reader is closed only when rows existed.
                    NpgsqlDataRdr.Close()
                End If

            End If


        Catch ex As Exception
        End Try

        ' Because the catch is empty, any failure, including a connection that is closed or was
        ' never opened, comes back as "".
        Return rtn

    End Function
End Module
