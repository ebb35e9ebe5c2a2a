''' <summary>
''' Shared helpers for a Windows Forms program: INI read and write through kernel32's ANSI profile
''' functions, dated CSV logging beside the module's assembly, Japanese era (wareki) date
''' formatting, half-width katakana code conversion, character-class checks, file and dialog
''' wrappers, and reflection lookups of form controls. Almost every function stands alone. The
''' shared state is strStartUpCommand, filled only when Get_CommandLine runs, and strMyMachineName,
''' computed from the host name when the module is first used. Log_Write chains Get_AppPath2,
''' CreateForderName2Date and Put_LogData_MonthInDay to reach a per-day file. Many helpers swallow
''' exceptions and return "", 0, False or 1 instead, so callers must check those values; others,
''' such as Add_Day, the yyyyMMdd converters and ReadFileAsBytes, let exceptions reach the caller.
''' </summary>
Module basNetKyoutu7

    ''****************************************************************************
    ''機能　　：プライベートプロファイルに書き込む___________WritePrivateProfileString
    '             書式　　：WritePrivateProfileString(app,key,val,file)
    ''app:プロファイル上のセクション名　key:プロファイル上のキー
    ''val:キーに設定された文字列　file:プロファイルのファイル名
    ''未定義時はnothingを指定する。
    ''戻り値　 ：非０＝成功
    ''備考　　：指定したセクション・キーに一致する文字列がない場合、
    ''　　　　　新しい文字列データが追加される。
    ''　　　　　val（セットする文字列）にnothingが指定された場合には
    ''　　　　　既存のデータに一致するキーが存在すればキーが削除される。
    ''機能説明：プロファイルを操作するためのAPI
    ''　　　　　プロファイル（ファイル名.ini）をテキストエディットで操作します。
    ''　　　　　この関数により、プロファイル特有の[Section] key=Value の
    ''　　　　　キー項目にValueを書き込みます。
    ''　　　　　既存のキーが存在した場合には上書きします。
    ''追加情報：プロファイル特有の[Section]直下にある行は、キーがなくても
    ''　　　　　書き込めます。デフォルトキー扱いになり、
    ''　　　　　GetPrivateProfileString(Section,nothing,"Default Value",Value)
    ''　　　　　で取得できます。<-であればValueに"-"が入ります。
    ''****************************************************************************
    Public Declare Function WritePrivateProfileString Lib "kernel32" _
    Alias "WritePrivateProfileStringA" (ByVal lpAppName As String, _
     ByVal lpKeyName As String, ByVal lpString As String, _
     ByVal lpFileName As String) As Integer

    ''****************************************************************************
    ''機能　　：プライベートプロファイルから読み込む_______GetPrivateProfileString
    '             書式　　：GetPrivateProfileString(app,key,default,dest,size,file)
    ''app:プロファイル上のセクション名　key:プロファイル上のキー
    ''default:[デフォルト]ファイルを検出できない時の戻り値
    ''dest:読み込んだデータの書き込み先　size:書き込む最大サイズ（バッファ長）
    ''file:プロファイルのファイル名
    ''未定義時はnothingを指定する。
    ''戻り値　 ：非０＝実際に書き込まれたバッファ長
    ''備考　　：指定したセクション・キーに一致する文字列が存在しない場合、
    ''　　　　　defaultに指定したバッファ（文字列）が書き込まれます。
    ''　　　　　キーにnothingが指定された場合、セクションに属するキーの
    ''　　　　　一覧がnullで区切られて返ります。
    ''　　　　　セクション・キーが[nothing]の時、ファイル内に指定された
    ''　　　　　セクションの一覧がnullで区切られて返ります。
    ''　　　　　指定したセクションがファイル内に存在しない場合、nothingが返り
    ''　　　　　指定したkeyに値が設定されていない場合は、""が返ります。
    ''機能説明：プロファイルを操作するためのAPI
    ''　　　　　プロファイル（ファイル名.ini）をテキストエディットで操作します。
    ''　　　　　この関数により、プロファイル特有の[Section] key=Value の
    ''　　　　　キー項目から「Value」を読み込みます。
    ''　　　　　セクション単位では読み込みはできません。
    ''追加情報：プロファイル特有の[Section]直下にある行は、キーがなくても
    ''　　　　　値を保持する事が出来ます。デフォルトキー扱いとなり、
    ''　　　　　GetPrivateProfileString(Section,nothing,"Default",dest)
    ''　　　　　で取得できます。<-であればdestに"<-"が入ります。
    ''****************************************************************************
    Public Declare Function GetPrivateProfileString Lib "kernel32" _
    Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
     ByVal lpKeyName As String, ByVal lpDefault As String, _
     ByVal lpReturnedString As System.Text.StringBuilder, _
     ByVal nSize As UInt32, ByVal lpFileName As String) As UInt32

    '**************************************************
    'コマンドラインを得る
    '**************************************************
    Public strStartUpCommand As String = ""
    ''' <summary>
    ''' Host name from DNS with every hyphen removed, evaluated once when the module is first
    ''' touched, so a host named PC-01-A gives PC01A and a later rename is not seen.
    ''' </summary>
    Public strMyMachineName As String = Net.Dns.GetHostName.Replace("-", "")


    '************************************************************
    '機能：テキストの読み込み
    'Get_File_Text_toString(ファイル名)
    ' ファイル名：フルパスで指定
    'ファイル内容を文字列に格納して返す
    '************************************************************
    Public Function Get_File_Text_toString(ByVal strWTextFileName As String) As String

        ' Starts empty so that a failure anywhere below yields "". A StreamReader given only a
        ' path detects the encoding from a byte order mark and otherwise reads UTF-8.
        Get_File_Text_toString = ""

        Try
            'オブジェクト作成
            Dim sr = New System.IO.StreamReader(strWTextFileName)

            'すべてのファイルを読み込む
            Get_File_Text_toString = sr.ReadToEnd

            'ファイルを閉じる
            sr.Close()
        Catch ex As Exception
            ' A missing or unreadable file returns "" just as an empty file does, so callers
            ' cannot tell the two apart.
            Get_File_Text_toString = ""
        End Try

    End Function

    '**************************************************
    '文字列の置換え機能。指定文字を変換する
    '**************************************************
    Private Function SetEscape(ByVal strSet As String) As String
        ' Each of these characters gets a backslash prefix in turn. No replacement inserts another
        ' listed character, so the loop order does not change the result.
        Dim strKey As String = ";#=:"
        Dim strTmp As String = strSet
        Dim w As Integer
        Dim wackey As String

        Try
            For w = 0 To (strKey.Length) - 1
                wackey = strKey.Substring(w, 1)
                ' Every occurrence becomes a two-character escape, e.g. "a=b;c" turns into
                ' "a\=b\;c". Backslashes already in the text are left as they are.
                strTmp = strTmp.Replace(wackey, "\" & wackey)
            Next w

            Return strTmp
        Catch ex As Exception
            ' Reached when strSet is Nothing, because Replace is then called on a null reference;
            ' the caller gets "" instead of an exception.
            Return ""
        End Try
    End Function

    '**************************************************
    '文字列の再置換機能。元に戻す
    '**************************************************
    Private Function ResetEscape(ByVal strSet As String) As String
        Dim strKey As String = ";#=:"
        Dim strTmp As String = strSet
        Dim w As Integer = 0
        Dim wackey As String

        Try
            For w = 0 To (strKey.Length) - 1
                wackey = strKey.Substring(w, 1)
                ' Undoes SetEscape by dropping the backslash before each listed character, so
                ' "a\=b\;c" returns to "a=b;c". A backslash that the original text already had
                ' before one of these characters is dropped as well, so such text does not come
                ' back unchanged.
                strTmp = strTmp.Replace("\" & wackey, wackey)
            Next w
            Return strTmp
        Catch ex As Exception
            Return ""
        End Try
    End Function

    '**************************************************
    '日付からフォルダ名を作成する（1:年\月\日　それ以外:年\月）
    '**************************************************
    Public Function CreateForderName2Date(ByVal intwFlag As Integer) As String

        ' Flag 1 gives year\month\day and any other value gives year\month, from today's local
        ' date with two-digit month and day. On 5 March 2024, flag 1 gives 2024\03\05. There is no
        ' leading or trailing backslash, so callers add their own separators.
        If intwFlag = 1 Then
            CreateForderName2Date = Date.Today.ToString("yyyy") & "\" & Date.Today.ToString("MM") & "\" & Date.Today.ToString("dd")
        Else
            CreateForderName2Date = Date.Today.ToString("yyyy") & "\" & Date.Today.ToString("MM")
        End If

    End Function

    Public Sub Put_LogData_MonthInDay(ByVal strWForder As String, ByVal strWFileName As String, ByVal strWData As String, ByVal strWData2 As String)
        'フォルダが無ければ作成
        Dim ReportFile As String = ""
        Dim strWTarget As String = ""

        ' Any failure, such as no write access, ends in the empty Catch below, so logging never
        ' interrupts the caller and a lost entry leaves no trace.
        Try
            ' Flag 2 selects the year\month layout, so one month's logs share a folder and the
            ' caller's file name separates the days.
            strWTarget = CreateForderName2Date(2)
            ReportFile = strWForder & "\" & strWTarget

            ' CreateDirectory builds every missing level, so the year folder does not need to
            ' exist first.
            If System.IO.Directory.Exists(ReportFile) = False Then
                '★収納先のフォルダ作成
                System.IO.Directory.CreateDirectory(ReportFile & "\")
            End If

            'フォルダ追加
            ReportFile = ReportFile & "\" & strWFileName

            ' Append mode makes each call add to the existing day file. Encoding.Default is the
            ' system ANSI code page on .NET Framework, which decides how non-ASCII text is stored.
            Dim objWriter As New System.IO.StreamWriter(ReportFile, True, System.Text.Encoding.Default)   '文字コード注意：Default:sjis-mac  
            ' One row per call: timestamp, this assembly's name, then both data values. The fields
            ' are not quoted, so a comma inside strWData or strWData2 produces extra columns.
            objWriter.Write(Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & "," & My.Application.Info.AssemblyName & "," & strWData & "," & strWData2 & vbCrLf)
            objWriter.Close()
        Catch ex As Exception

        End Try


    End Sub
    Public Function Log_Write(ByVal strWData As String, ByVal strWData2 As String) As Integer
        Dim strLogHome As String = ""

        Dim strWFileName As String = ""

        ' The log root sits beside this module's assembly, so with Put_LogData_MonthInDay an entry
        ' written on the 5th goes to ...\log\yyyy\MM\05.csv.
        strLogHome = Get_AppPath2() & "\log"

        strWFileName = Date.Today.Day.ToString("00")

        ' An empty first value skips logging entirely, while a Nothing value raises from .Length
        ' here because nothing catches it. The function returns 0 in every case that reaches the
        ' end.
        If strWData.Length > 0 Then Call Put_LogData_MonthInDay(strLogHome, strWFileName & ".csv", strWData, strWData2)

        Return 0

    End Function
    Public Function Add_Day(ByVal strWDate As String, ByVal intWAdd As Integer) As String
        Dim date2 As Date

        ' Parses with the current culture and lets bad text raise to the caller. For example,
        ' "2024/02/28" plus 2 gives "2024/03/01", and a negative count moves backwards.
        date2 = Date.Parse(strWDate).AddDays(intWAdd)
        Add_Day = date2.ToString("yyyy/MM/dd")

    End Function
    Public Function Add_Month(ByVal strWDate As String, ByVal intWAdd As Integer) As String
        Dim date2 As Date

        Try

            ' AddMonths clamps to the last valid day and the format below fixes the day at a
            ' literal 01 anyway, so "2024/01/31" plus 1 yields "2024/02/01".
            date2 = Date.Parse(strWDate).AddMonths(intWAdd)
            Add_Month = date2.ToString("yyyy/MM/01")
        Catch ex As Exception
            ' After the message the function returns Nothing, the default for a String result that
            ' was never assigned.
            MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Function
    Public Function Add_Month2(ByVal strWDate As String, ByVal intWAdd As Integer, ByVal strWFormat As String) As String
        Dim date2 As Date

        Try

            date2 = Date.Parse(strWDate).AddMonths(intWAdd)
            ' Same as Add_Month but keeps the day that AddMonths produced and uses the caller's
            ' pattern, so "2024/01/31", 1, "yyyy/MM/dd" gives "2024/02/29".
            Add_Month2 = date2.ToString(strWFormat)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Function
    Public Function File_Copy(ByVal strwFrom As String, ByVal strwTo As String) As Integer
        ' True または 1 を指定した場合、例外は発生しません。
        Try
            ' Returns 0 on success and 1 on any failure, such as a missing source file or an
            ' unwritable destination.
            System.IO.File.Copy(strwFrom, strwTo, True)
            Return 0
        Catch ex As Exception
            Return 1
        End Try

    End Function

    Public Function File_Move(ByVal strwFrom As String, ByVal strwTo As String) As Integer
        Try
            ' There is no overwrite here, unlike File_Copy, so an existing destination makes
            ' File.Move raise and the function return 1.
            System.IO.File.Move(strwFrom, strwTo)
            Return 0
        Catch ex As Exception
            Return 1
        End Try

    End Function
    ''' <summary>
    ''' The layout is chosen by intWFlag. Flags 1, 5, 6 and 8 give kanji era names and flags 2, 3, 4
    ''' and 7 give one-letter era codes. Any other flag returns the era letter alone, with no year
    ''' or date.
    ''' </summary>
    Public Function Convert_Date_Wareki(ByVal dtWork As DateTime, ByVal intWFlag As Integer) As String

        Dim strWWork As String = ""
        Dim strWWork2 As String = ""

        Dim intW2 As Integer = 0
        Dim intW1 As Integer = 0
        Dim cjc As New System.Globalization.JapaneseCalendar

        ' Both arrays are indexed by JapaneseCalendar.GetEra minus one, so era 1 maps to the first
        ' entry and era 5 to the last, and both must keep this order.
        Dim wareki2() As String = {"明治", "大正", "昭和", "平成", "令和"}
        Dim warekiChar() As String = {"M", "T", "S", "H", "R"}

        '西暦を和暦へ : cjc.GetEra(dt)
        '和暦の年数を取得する : cjc.GetYear(dt)
        '返還後の値は、令和になってます。

        intW1 = Year(dtWork)
        intW2 = Month(dtWork)
        Select Case intWFlag
            Case 1, 5, 6, 8
                '和暦漢字
                If (intW1 = 2019 AndAlso intW2 >= 5) OrElse intW1 > 2019 Then
                    ' Reiwa is decided from the Gregorian year and month rather than from GetEra,
                    ' so dates from May 2019 onward get Reiwa whatever era data the runtime has.
                    ' The era year is the year minus 2018, e.g. 2020 gives 2.
                    strWWork = "令和"
                    strWWork2 = (intW1 - 2018).ToString()
                Else
                    ' Earlier dates take the era and era year from the runtime calendar; 1 April
                    ' 2012 gives era 4 and year 24, i.e. 平成24.
                    strWWork = wareki2(cjc.GetEra(dtWork) - 1)
                    strWWork2 = cjc.GetYear(dtWork).ToString
                End If
                ' The kanji layouts share the era and year and differ only in the month-day tail.
                ' In flag 6, ddd is the current culture's abbreviated day name.
                If intWFlag = 1 Then
                    '平成24年4月1日
                    strWWork = strWWork & strWWork2 & "年" & dtWork.ToString("M月d日")

                ElseIf intWFlag = 5 Then
                    '平成24年4月
                    strWWork = strWWork & strWWork2 & "年" & dtWork.ToString("M月")

                ElseIf intWFlag = 6 Then
                    '平成24年4月1日(日)
                    strWWork = strWWork & strWWork2 & "年" & dtWork.ToString("M月d日(ddd)")

                ElseIf intWFlag = 8 Then
                    '平成24年4月1日 9時5分
                    strWWork = strWWork & strWWork2 & "年" & dtWork.ToString("M月d日 H時m分")
                End If

            Case Else
                '和暦英字
                If (intW1 = 2019 AndAlso intW2 >= 5) OrElse intW1 > 2019 Then
                    strWWork = "R"
                    ' The letter forms pad the era year to two digits, e.g. R02, except flag 2,
                    ' which keeps it bare, e.g. R2.
                    strWWork2 = (intW1 - 2018).ToString("00")
                    If intWFlag = 2 Then
                        strWWork2 = (intW1 - 2018).ToString()
                    End If
                Else
                    strWWork = warekiChar(cjc.GetEra(dtWork) - 1)
                    strWWork2 = cjc.GetYear(dtWork).ToString("D2")
                    If intWFlag = 2 Then
                        strWWork2 = cjc.GetYear(dtWork).ToString()
                    End If
                End If


                ' The slash inside these format strings is the current culture's date separator,
                ' while the slash after the era year is literal. Flag 4 prints a literal 01 as the
                ' day whatever the actual day is, so 15 April 2012 gives H24/04/01.
                If intWFlag = 2 Then
                    'H24/4/1
                    strWWork = strWWork & strWWork2 & "/" & dtWork.ToString("M/d")
                ElseIf intWFlag = 3 Then
                    'H24/04/01
                    strWWork = strWWork & strWWork2 & "/" & dtWork.ToString("MM/dd")
                ElseIf intWFlag = 4 Then
                    'H24/04
                    strWWork = strWWork & strWWork2 & "/" & dtWork.ToString("MM/01")
                ElseIf intWFlag = 7 Then
                    'H24/04/01(月)
                    strWWork = strWWork & strWWork2 & "/" & dtWork.ToString("MM/dd(ddd)")

                End If
        End Select

        Return strWWork

    End Function
    Public Function Convert_Date_Wareki_KanjiKana(ByVal strWDate As String, ByVal intWFlag As Integer) As String

        ' Starts empty so that a Nothing input, which makes Replace raise, returns "" through the
        ' Catch.
        Convert_Date_Wareki_KanjiKana = ""
        Try
            If intWFlag = 1 Then
                ' Flag 1 shortens kanji era names to their letters, e.g. 平成24年4月1日 becomes
                ' H24年4月1日; the rest of the text is untouched.
                Convert_Date_Wareki_KanjiKana = strWDate.Replace("明治", "M")
                Convert_Date_Wareki_KanjiKana = Convert_Date_Wareki_KanjiKana.Replace("大正", "T")
                Convert_Date_Wareki_KanjiKana = Convert_Date_Wareki_KanjiKana.Replace("昭和", "S")
                Convert_Date_Wareki_KanjiKana = Convert_Date_Wareki_KanjiKana.Replace("平成", "H")
                Convert_Date_Wareki_KanjiKana = Convert_Date_Wareki_KanjiKana.Replace("令和", "R")
            Else
                ' Any other flag expands letters back, and every uppercase M, T, S, H or R
                ' anywhere in the text is replaced, not only a leading era code. For example,
                ' H24/4/1 becomes 平成24/4/1. The kanji inserted by one step contain none of these
                ' letters, so the later steps leave them alone.
                Convert_Date_Wareki_KanjiKana = strWDate.Replace("M", "明治")
                Convert_Date_Wareki_KanjiKana = Convert_Date_Wareki_KanjiKana.Replace("T", "大正")
                Convert_Date_Wareki_KanjiKana = Convert_Date_Wareki_KanjiKana.Replace("S", "昭和")
                Convert_Date_Wareki_KanjiKana = Convert_Date_Wareki_KanjiKana.Replace("H", "平成")
                Convert_Date_Wareki_KanjiKana = Convert_Date_Wareki_KanjiKana.Replace("R", "令和")
            End If

        Catch ex As Exception
            Convert_Date_Wareki_KanjiKana = ""
        End Try
    End Function

    ''' <summary>
    ''' Builds an era year-and-month label: flag 1 in kanji, flag 2 as an unpadded letter form, and
    ''' any other flag as a padded letter form.
    ''' </summary>
    Public Function Convert_Date_WarekiMonth(ByVal dtWork As DateTime, ByVal intWFlag As Integer) As String
        Dim cjc As New System.Globalization.JapaneseCalendar

        Dim wareki2() As String = {"明治", "大正", "昭和", "平成", "令和"}
        Dim warekiChar() As String = {"M", "T", "S", "H", "R"}

        Dim intW1 As Integer = 0
        Dim intW2 As Integer = 0

        intW1 = Year(dtWork)
        intW2 = Month(dtWork)

        If intWFlag = 1 Then
            If (intW1 = 2019 AndAlso intW2 >= 5) OrElse intW1 > 2019 Then
                ' The kanji Reiwa branch pads the era year, so April 2020 gives 令和02年4月. The
                ' earlier-era branch below does not pad, giving e.g. 平成24年4月.
                Convert_Date_WarekiMonth = "令和" & (intW1 - 2018).ToString("00") & "年" & intW2.ToString() & "月"
            Else
                Convert_Date_WarekiMonth = wareki2(cjc.GetEra(dtWork) - 1)
                Convert_Date_WarekiMonth = Convert_Date_WarekiMonth & cjc.GetYear(dtWork).ToString() & "年" & dtWork.ToString("M月")

            End If


        Else
            'H24/4
            If (intW1 = 2019 AndAlso intW2 >= 5) OrElse intW1 > 2019 Then
                If intWFlag = 2 Then
                    ' Flag 2 gives e.g. R2/4 for April 2020; other flags give R02/04, with a
                    ' two-digit year and month.
                    Convert_Date_WarekiMonth = "R" & (intW1 - 2018).ToString & "/" & intW2.ToString
                Else
                    Convert_Date_WarekiMonth = "R" & (intW1 - 2018).ToString("00") & "/" & intW2.ToString("00")
                End If
            Else
                Convert_Date_WarekiMonth = warekiChar(cjc.GetEra(dtWork) - 1)
                If intWFlag = 2 Then
                    Convert_Date_WarekiMonth = Convert_Date_WarekiMonth & cjc.GetYear(dtWork).ToString() & "/" & dtWork.ToString("M")
                Else
                    Convert_Date_WarekiMonth = Convert_Date_WarekiMonth & cjc.GetYear(dtWork).ToString("D2") & "/" & dtWork.ToString("MM")
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Classifies the whole string: 1 when every character is in the Katakana block, 2 for
    ''' Hiragana, 3 for CJK ideographs, else 0. Because the patterns use *, an empty string already
    ''' matches the first test and returns 1. Half-width katakana lie outside the Katakana block,
    ''' and mixed text returns 0.
    ''' </summary>
    Public Function Check_CharacterSet7(ByVal strWData As String) As Integer
        Dim intWWork As Integer = 0

        If System.Text.RegularExpressions.Regex.IsMatch(strWData, "^\p{IsKatakana}*$") Then
            intWWork = 1
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(strWData, "^\p{IsHiragana}*$") Then
            intWWork = 2
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(strWData, "^\p{IsCJKUnifiedIdeographs}*$") Then
            intWWork = 3
        End If

        Return intWWork

    End Function

    ''' <summary>
    ''' Each character is encoded as its 1-based position in strConvert plus 31, so the space at
    ''' position 1 becomes code 32 and ｡ at position 2 becomes 33. Characters missing from the table
    ''' become code 31. Convert_JIS7toSJIS reverses this with the same table.
    ''' </summary>
    Public Function Convert_JIS7(ByVal strData As String) As String
        Dim p As Integer
        Dim intWAsc As Integer
        Dim strString As String

        Const strConvert As String = _
        " ｡｢｣､･ｦｧｨｩｪｫｬｭｮｯｰｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾖﾗﾘﾙﾚﾛﾜﾝﾞﾟ"

        Convert_JIS7 = ""

        If strData.Length = 0 Then Exit Function

        strString = ""
        Convert_JIS7 = ""
        For p = 1 To strData.Length
            strString = strData.Substring(p - 1, 1)
            ' Binary comparison keeps the lookup exact, with no width or case folding between the
            ' table characters and the input.
            intWAsc = InStr(strConvert, strString, CompareMethod.Binary)
            If intWAsc <> 0 Then
            Else
                intWAsc = 0
            End If
            Convert_JIS7 = Convert_JIS7 & Convert.ToChar(intWAsc + 31)
        Next p

    End Function

    Public Function Convert_JIS7toSJIS(ByVal strData As String) As String
        Dim p As Integer
        Dim intWAsc As Integer
        Dim strString As String

        Const strConvert As String = _
        " ｡｢｣､･ｦｧｨｩｪｫｬｭｮｯｰｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾖﾗﾘﾙﾚﾛﾜﾝﾞﾟ"

        Convert_JIS7toSJIS = ""

        If strData.Length = 0 Then Exit Function

        strString = ""
        Convert_JIS7toSJIS = ""
        For p = 1 To strData.Length
            Dim Character As Char = strData.Chars(p - 1)

            intWAsc = Asc(Character)
            ' Subtracting 32 turns code 32 into index 0 of the table. Codes below 32, including
            ' the 31 that Convert_JIS7 writes for unknown characters, clamp to index 0 and come
            ' back as a space. Input codes must not exceed 95, the code Convert_JIS7 gives the
            ' table's last character.
            intWAsc = intWAsc - 32
            If intWAsc < 0 Then intWAsc = 0
            strString = strString & strConvert.Substring(intWAsc, 1)
        Next p

        Convert_JIS7toSJIS = strString

    End Function
    Public Function Get_Yobi_Alph(ByVal datData As Date) As String
        ' Englishの書式で曜日を取得

        Get_Yobi_Alph = ""

        Try
            ' The culture is fixed to en-US, so the full English day name, e.g. Monday, comes out
            ' whatever the current culture is.
            Dim c As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")

            Get_Yobi_Alph = datData.ToString("dddd", c)
        Catch ex As Exception
            Get_Yobi_Alph = ""
        End Try

    End Function

    ''' <summary>
    ''' Round-trips the text through code page 932, so characters that Shift_JIS cannot hold come
    ''' back as the encoding's fallback characters. The result shows what would survive saving as
    ''' Shift_JIS.
    ''' </summary>
    Public Function Convert_UTF2SJIS(ByVal strWData As String) As String

        Convert_UTF2SJIS = ""

        '.NET Frameworkの文字コードを示すEncodingオブジェクトを作成する
        'Shift JIS
        Dim sjisEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(932)

        '文字列をShift JISのbyte配列に変換
        Dim sjisBytes As Byte() = sjisEnc.GetBytes(strWData)

        'Shift JISのbyte配列を文字列に変換
        Convert_UTF2SJIS = sjisEnc.GetString(sjisBytes)


    End Function
    Public Function CovertData_YYYYMMDD(ByVal strwData As String, ByVal strwFormat As String) As String

        Dim date1 As Date
        Dim strWWork As String = ""
        Dim strWFmt As String = ""

        CovertData_YYYYMMDD = ""

        ' Expects at least eight characters laid out as yyyyMMdd. An empty string returns "",
        ' while shorter or non-date text raises from Substring or Date.Parse to the caller.
        If strwData.Length = 0 Then Exit Function

        If strwFormat.Length = 0 Then
            strWFmt = "yyyy/MM/dd"
        Else
            strWFmt = strwFormat
        End If

        ' Inserts slashes before parsing, so "20240315" becomes "2024/03/15", which Date.Parse
        ' reads with the current culture. An empty strwFormat falls back to yyyy/MM/dd.
        strWWork = strwData.Substring(0, 4) & "/" & strwData.Substring(4, 2) & "/" & strwData.Substring(6, 2)

        date1 = Date.Parse(strWWork)
        CovertData_YYYYMMDD = date1.ToString(strWFmt)

    End Function
    ''' <summary>
    ''' Takes the same yyyyMMdd input as CovertData_YYYYMMDD, but the era always comes from
    ''' JapaneseCalendar, with no Reiwa check by year. Flags 1, 4 and 5 give kanji forms, flag 2 an
    ''' unpadded letter form, and any other flag a padded one such as H24/04/01.
    ''' </summary>
    Public Function CovertData_YYYYMMDD_Wareki(ByVal strwData As String, ByVal intwFlag As Integer) As String

        '年号情報
        Dim cjc As New System.Globalization.JapaneseCalendar
        '和暦定数
        Dim wareki2() As String = {"明治", "大正", "昭和", "平成", "令和"}
        Dim warekiChar() As String = {"M", "T", "S", "H", "R"}
        Dim date1 As Date
        Dim strWWork As String = ""
        Dim strWWork3 As String = ""

        CovertData_YYYYMMDD_Wareki = ""

        If strwData.Length = 0 Then Exit Function

        strWWork3 = strwData.Substring(0, 4) & "/" & strwData.Substring(4, 2) & "/" & strwData.Substring(6, 2)

        date1 = Date.Parse(strWWork3)
        '和暦漢字
        If intwFlag = 1 Then
            strWWork = wareki2(cjc.GetEra(date1) - 1)
            strWWork = strWWork & cjc.GetYear(date1).ToString & "年" & date1.ToString("M月d日")
        ElseIf intwFlag = 4 Then
            strWWork = wareki2(cjc.GetEra(date1) - 1)
            strWWork = strWWork & cjc.GetYear(date1).ToString & "年" & date1.ToString("M月d日(ddd)")
        ElseIf intwFlag = 5 Then
            strWWork = wareki2(cjc.GetEra(date1) - 1)
            strWWork = strWWork & cjc.GetYear(date1).ToString & "年" & date1.ToString("M月")
        Else
            '和暦英字
            strWWork = warekiChar(cjc.GetEra(date1) - 1)
            If intwFlag = 2 Then
                strWWork = strWWork & cjc.GetYear(date1).ToString & "/" & date1.ToString("M/d")
            Else
                strWWork = strWWork & cjc.GetYear(date1).ToString("D2") & "/" & date1.ToString("MM/dd")
            End If
        End If

        CovertData_YYYYMMDD_Wareki = strWWork

    End Function

    ''' <summary>
    ''' Rewrites a leading 令和 form into Gregorian before checking; any other text goes to IsDate
    ''' unchanged. Any exception, such as from text shorter than the expected layout, returns False.
    ''' </summary>
    Public Function Is_Date_Wareki(ByVal strWDate As String, ByVal intWFlag As Integer) As Boolean

        Dim strWWork As String = ""
        Dim strWWork3 As String = ""
        Dim strWWork4 As String = ""

        Is_Date_Wareki = False


        Try
            strWWork = strWDate
            If strWDate.Substring(0, 2) = "令和" Then
                If intWFlag = 1 Then
                    ' With flag 1 the expected layout is 令和, a two-digit year, one separator, then
                    ' MM/dd. For example, 令和02年05/01 takes 02 and 05/01 and becomes 2020/05/01
                    ' before IsDate.
                    strWWork3 = strWDate.Substring(5, 5)
                    strWWork4 = strWDate.Substring(2, 2)
                Else
                    strWWork3 = strWDate.Substring(4, 5)
                    strWWork4 = strWDate.Substring(1, 2)

                End If
                strWWork = (Int32.Parse(strWWork4) + 2018).ToString & "/" & strWWork3
            End If

            Return IsDate(strWWork)
        Catch ex As Exception
            Is_Date_Wareki = False
        End Try

    End Function

    Public Function Get_AppExeName2() As String
        ' Returns the running program's executable name without its extension, e.g. app for
        ' C:\x\app.exe. This can differ from the assembly that Get_AppPath2 uses.
        Get_AppExeName2 = ""
        '＜呼び出し方法＞
        'コード内でアプリケーションの実行ファイル名(拡張子除)が欲しい場合、
        '下記のように取得してUseできます
        'strExeNameに実行ファイル名(拡張子を除く)が返されます
        'Dim strExeName As String = Get_AppExeName2()

        Get_AppExeName2 = System.IO.Path.GetFileNameWithoutExtension(System.Windows.Forms.Application.ExecutablePath)

    End Function

    ''' <summary>
    ''' Returns the folder of the assembly that contains this module, not the current directory;
    ''' Log_Write builds its log root from it.
    ''' </summary>
    Public Function Get_AppPath2() As String
        '＜呼び出し方法＞
        'ここではApplicaitonsPathを取得
        'Dim strAplPath As String = Get_AppPath2()
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    End Function
    ''' <summary>
    ''' Returns everything before the last backslash, so C:\a\b.txt gives C:\a. A string without a
    ''' backslash returns "", and a trailing backslash gives the path without it.
    ''' </summary>
    Public Function Get_Forder_FullPath(ByVal strWFullFileName As String) As String

        'フルパスがはいる
        Get_Forder_FullPath = ""
        Dim j As Integer
        Dim strWWork As String = ""

        ' The scan runs from the end with 1-based positions, so Substring(0, j - 1) stops just
        ' before the backslash at position j.
        For j = strWFullFileName.Length To 1 Step -1
            strWWork = strWFullFileName.Substring(j - 1, 1)
            If strWWork = "\" Then
                Get_Forder_FullPath = strWFullFileName.Substring(0, j - 1)
                Exit For
            End If
        Next j

    End Function

    Public Function Get_CommandLine() As String

        Dim strWork As String = ""

        ' Each argument is followed by one space, so arguments a and b give "a b " with a trailing
        ' space, and no arguments give "". Quotes that grouped an argument are not restored.
        For Each strWork2 In My.Application.CommandLineArgs
            strWork = strWork & strWork2 & " "
        Next

        ' Also stores the joined text in the shared strStartUpCommand, which stays "" until this
        ' function has run.
        strStartUpCommand = strWork

        Return strWork

    End Function

    Public Sub Set_Font2Comb(ByVal objWork As System.Windows.Forms.ComboBox)

        Dim family As System.Drawing.FontFamily
        For Each family In System.Drawing.FontFamily.Families
            ' Appends every installed font family name without clearing the list first, so a
            ' second call lists each family twice.
            objWork.Items.Add(family.Name)
        Next
    End Sub

    Public Sub Set_Font2Comb_wako(ByVal objWork As WakoComboBox7.WakoComboBox7)

        Dim family As System.Drawing.FontFamily
        For Each family In System.Drawing.FontFamily.Families
            ' Same as Set_Font2Comb for the custom combo box; only its Items.Add is used, and
            ' existing items are kept.
            objWork.Items.Add(family.Name)
        Next
    End Sub

    Public Function Add_PrinterName2WAKOComb(ByVal objComb As WakoComboBox7.WakoComboBox7) As Integer
        Dim strWPrinter As String
        Dim intWCount As Integer = 0

        'インストールされているプリンタ名を追加
        For Each strWPrinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            ' Appends without clearing; the returned count is the number of names added in this
            ' call, and 0 when no printer is installed.
            objComb.Items.Add(strWPrinter)
            intWCount += 1
        Next

        Return intWCount

    End Function

    Public Function Chose_Color(ByVal objWColor As System.Drawing.Color) As System.Drawing.Color

        Dim objColorDialog As New ColorDialog()

        ' The incoming color is preset so that Cancel returns it unchanged; only OK replaces it
        ' with the dialog's choice.
        Chose_Color = objWColor
        objColorDialog.Color = objWColor
        '「ユーザー設定」を開いておく
        objColorDialog.FullOpen = True
        '使用可能なすべての色を表示する
        objColorDialog.AnyColor = True
        '純色のみ選択できるようにする
        objColorDialog.SolidColorOnly = True
        'カスタムカラーを追加
        objColorDialog.CustomColors = New Integer() {&H8040FF, &HFF8040, &H80FF40, &H4080FF}
        'ヘルプを表示する
        objColorDialog.ShowHelp = True
        'ダイアログを表示する
        If objColorDialog.ShowDialog() = DialogResult.OK Then

            Chose_Color = objColorDialog.Color
        End If
        objColorDialog.Dispose()
        Return Chose_Color

    End Function
    Public Function File_Found_Delete(ByVal strWFileName As String) As Boolean
        Dim intWWork As Integer = (0)

        Try
            ' Returns True only when the file existed and Delete succeeded. A missing file, or a
            ' failed delete whose exception is swallowed, both give False.
            If System.IO.File.Exists(strWFileName) Then
                System.IO.File.Delete(strWFileName)
                intWWork = 1
            Else
            End If
        Catch ex As Exception

        End Try

        Return intWWork <> 0

    End Function
    Public Function File_Found(ByVal strWFileName As String) As Boolean

        If System.IO.File.Exists(strWFileName) Then
            File_Found = True
        Else
            File_Found = False
        End If
    End Function
    Public Sub Get_Files_AddListbox(ByVal strWForder As String, ByVal strWFillter As String, ByRef objListBox As System.Windows.Forms.ListBox)

        Dim strFile() As String

        'フォルダの下にあるすべてのフォルダのすべてのファイル
        strFile = System.IO.Directory.GetFiles(strWForder, strWFillter, System.IO.SearchOption.AllDirectories)

        ' GetFiles searches every subfolder and runs before the clear, so a missing folder raises
        ' to the caller with the list untouched. Otherwise the list is replaced by the full paths
        ' that match the filter, e.g. *.csv.
        objListBox.Items.Clear()
        '結果を取得
        objListBox.Items.AddRange(strFile)

    End Sub
    Public Function Get_FileNameInFullPath7(ByVal strWorkFull As String) As String
        Dim i As Integer
        Dim j As Integer
        Dim strWork As String = ""
        ' フルパスからファイル名部分を切り出し
        Get_FileNameInFullPath7 = ""
        ' Returns the text after the last backslash. For C:\a\b.txt (length 10, last backslash at
        ' position 5), Substring(5, 5) gives b.txt. No backslash, or a trailing one, returns "".
        j = strWorkFull.Length
        For i = j To 1 Step -1
            strWork = strWorkFull.Substring(i - 1, 1)
            If strWork = "\" Then
                Get_FileNameInFullPath7 = strWorkFull.Substring(i, j - i)
                Exit For
            End If
        Next
    End Function

    Public Function Get_FileNameInURL7(ByVal strwFullURL As String) As String
        Dim i As Integer
        Dim j As Integer
        Dim strWork As String = ""

        ' URLからファイル名部分を切り出し
        Get_FileNameInURL7 = ""
        ' Same scan as Get_FileNameInFullPath7 but on forward slashes, so a query string after the
        ' last slash stays in the result, e.g. .../f.zip?x=1 gives f.zip?x=1.
        j = strwFullURL.Length
        For i = j To 1 Step -1
            strWork = strwFullURL.Substring(i - 1, 1)
            If strWork = "/" Then
                Get_FileNameInURL7 = strwFullURL.Substring(i, j - i)
                Exit For
            End If
        Next
    End Function


    Public Function Get_FileName(ByVal strWFileName As String, ByVal strWPath As String, ByVal strWFillter As String, ByVal strWTitle As String) As String
        Try
            Dim DlgOpen As New OpenFileDialog

            ' Returns the chosen path, or "" on Cancel or error. CheckFileExists is False, so a
            ' typed name that does not exist is still returned.
            Get_FileName = ""
            'ファイル名をセットする
            DlgOpen.FileName = strWFileName
            '初期表示するパスをセットする
            DlgOpen.InitialDirectory = strWPath
            'フィルタをセットする
            DlgOpen.Filter = strWFillter
            'フィルタの初期表示位置をセットする
            DlgOpen.FilterIndex = 1
            'タイトルをセットする
            DlgOpen.Title = strWTitle
            '「ファイル名」に現在のディレクトリを復元するかどうか
            DlgOpen.RestoreDirectory = True
            '指定したファイル名が存在しない時に警告を出すかどうか
            DlgOpen.CheckFileExists = False
            '指定したパス名が存在しない時に警告を出すかどうか
            DlgOpen.CheckPathExists = True
            '複数のファイルを選択するかどうか
            DlgOpen.Multiselect = False
            '「読み取り専用ファイルとして開く」チェックボックスを表示するかどうか
            DlgOpen.ShowReadOnly = True
            '初期表示で「読み取り専用ファイルとして開く」チェックボックスをオンにする
            DlgOpen.ReadOnlyChecked = True
            '無効なパスがないかチェックする
            DlgOpen.ValidateNames = True
            'ダイアログを表示し、[開く]ボタンがクリックされたかを調べる
            If DlgOpen.ShowDialog() = DialogResult.OK Then
                'OKボタンがクリックされたとき、
                'ファイル名を返す
                Get_FileName = DlgOpen.FileName
            Else
                Get_FileName = ""
            End If
            'ダイアログボックスを破棄する
            DlgOpen.Dispose()
        Catch ex As Exception
            ' Errors while setting up or showing the dialog, such as a malformed Filter string,
            ' are shown in a message box and yield "".
            MessageBox.Show("エラー発生：" & ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Get_FileName = ""
        End Try

    End Function


    Public Function Get_Forder(ByVal strwTitle As String, ByVal strwDefault As String) As String
        ' A backslash is appended to strwDefault before it becomes the starting folder; Cancel
        ' returns "".
        Dim fbd As New FolderBrowserDialog

        '初期表示するフォルダを指定
        fbd.SelectedPath = strwDefault & "\"
        '「新しいフォルダ作成」ボタン
        fbd.ShowNewFolderButton = True
        ''説明文（２行まで）
        fbd.Description = strwTitle
        'ダイアログを表示する
        If fbd.ShowDialog() = DialogResult.OK Then
            '選択されたフォルダを返す
            Get_Forder = fbd.SelectedPath
        Else
            Get_Forder = ""

        End If
        fbd.Dispose()

    End Function

    Public Function Save_FileName(ByVal strWFileName As String, ByVal strWPath As String, ByVal strWFillter As String, ByVal strWTitle As String) As String
        Dim DlgSave As New SaveFileDialog()

        ' Returns the chosen path or "" on Cancel. The dialog asks before overwriting, so a
        ' returned path can name an existing file the user agreed to replace.
        Save_FileName = ""
        'はじめのファイル名を指定する
        DlgSave.FileName = strWFileName
        '初期表示するフォルダを指定する
        DlgSave.InitialDirectory = strWPath
        'フィルタを設定する
        DlgSave.Filter = strWFillter
        'フィルタ選択の初期位置を設定する
        DlgSave.FilterIndex = 1
        'タイトル
        DlgSave.Title = strWTitle
        'ダイアログが閉じる前にカレントディレクトリを復元する
        DlgSave.RestoreDirectory = True
        'ファイルが既存の場合は警告を表示する
        DlgSave.OverwritePrompt = True
        'パスが存在しない場合は警告を表示する
        DlgSave.CheckPathExists = True

        'ダイアログを表示する
        If DlgSave.ShowDialog() = DialogResult.OK Then
            Save_FileName = DlgSave.FileName
        Else
            Save_FileName = ""
        End If
        DlgSave.Dispose()

    End Function

    Public Function Get_GetumatuDay(ByVal strwDate As String) As String

        ' Convert.ToDateTime parses with the current culture and raises on bad text, which nothing
        ' here catches.
        Dim wdate As DateTime = Convert.ToDateTime(strwDate)
        ' Takes day 1 of the next month and subtracts one day. DateSerial rolls month 13 into
        ' January of the next year, so "2024/12/10" gives "2024/12/31" and "2024/02/10" gives
        ' "2024/02/29".
        Dim date1 As DateTime = DateSerial(wdate.Year, wdate.Month + 1, 1).AddDays(-1)

        Return date1.ToString("yyyy/MM/dd")

    End Function

    Private Function GetProfileString(ByVal strAppName As String, ByVal strKeyName As String, _
 ByVal strDefault As String, ByVal strwIniFileName As String) As String

        Try
            Dim objResult As New System.Text.StringBuilder(1024)
            Dim intBuffSize As Integer

            ' Passes one less than the 1024-character capacity as the buffer size, so a longer
            ' value comes back cut off.
            intBuffSize = CInt(GetPrivateProfileString(strAppName, strKeyName, strDefault, objResult, objResult.Capacity - 1, strwIniFileName))
            ' A zero count covers a key whose value is empty and, when strDefault is "", a missing
            ' key. Both return strDefault, so an empty value cannot be told from a missing one.
            If intBuffSize > 0 Then
                GetProfileString = objResult.ToString()
            Else
                GetProfileString = strDefault
            End If

        Catch ex As Exception
            GetProfileString = strDefault
        End Try

    End Function

    Public Function WriteProfileString(ByVal strAppName As String, ByVal strKeyName As String, _
 ByVal strSet As String, ByVal strwIniFileName As String) As Boolean

        Try
            Dim intResult As Integer

            ' The A alias passes strings in the system ANSI code page, so text outside it does not
            ' reach the file intact. Any nonzero result counts as success.
            intResult = WritePrivateProfileString(strAppName, strKeyName, strSet, strwIniFileName)
            If intResult > 0 Then
                WriteProfileString = True
            Else
                WriteProfileString = False
            End If

        Catch ex As Exception
            WriteProfileString = False
        End Try

    End Function

    Public Function Get_Value2CheckBox(ByVal objWork As System.Windows.Forms.CheckBox) As Integer

        ' Checkboxの値を取得

        Get_Value2CheckBox = 0

        Try

            ' Maps Checked to 1 and unchecked to 0; a Nothing box raises inside the Try and still
            ' yields 0.
            If objWork.Checked Then
                '要求あり
                Get_Value2CheckBox = 1
            Else
                '要求なし
                Get_Value2CheckBox = 0
            End If
        Catch ex As Exception

        End Try

    End Function

    Public Function Get_XML_Key_Value(ByVal strWXML As String, ByVal strWKey As String) As String
        Dim intPoint1 As Integer = 0
        Dim intPoint2 As Integer = 0

        Dim intPoint3 As Integer = strWKey.Length + 1

        Get_XML_Key_Value = ""

        Try
            ' Only the first opening tag written with a type attribute and the first closing tag
            ' for the key are used.
            intPoint1 = strWXML.IndexOf("<" & strWKey & " type=")
            intPoint2 = strWXML.IndexOf("</" & strWKey)

            If intPoint1 >= 0 Then

                ' The value starts a fixed 15 characters past the end of "<key" (intPoint3 counts
                ' the < plus the key) and runs up to the closing tag. A missing closing tag makes
                ' the length negative, so Substring raises and "" comes back.
                Get_XML_Key_Value = strWXML.Substring(intPoint3 + intPoint1 + 15, intPoint2 - (intPoint3 + intPoint1 + 15))

            End If

        Catch ex As Exception
            Get_XML_Key_Value = ""

        End Try

    End Function
    Public Function Sleep_Time(ByVal intWSecond As Integer) As Integer

        Dim intWMSecond As Integer = 0

        ' Blocks the calling thread for intWSecond seconds with a wait cursor. On the UI thread
        ' the form cannot repaint or respond until the call returns, and then the default cursor
        ' is restored.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        intWMSecond = intWSecond * 1000

        Threading.Thread.Sleep(intWMSecond)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Function

    Public Function FindControlByFieldName(ByVal frm As Form, ByVal name As String) As Object
        ' Looks up a member by exact, case-sensitive name on the form's own runtime class, trying
        ' a property first and then a field. DeclaredOnly means members inherited from base
        ' classes, including Form's own properties, are never matched. Nothing comes back when
        ' neither exists.
        Dim t As Type = frm.GetType()

        'プロパティを調べる
        Dim pi_Name = t.GetProperty(name, _
                        System.Reflection.BindingFlags.DeclaredOnly Or _
                        System.Reflection.BindingFlags.Instance Or _
                        System.Reflection.BindingFlags.Public Or _
                        System.Reflection.BindingFlags.NonPublic)
        If pi_Name IsNot Nothing Then
            ' Nothing is passed as the index list, so only non-indexed properties can be read.
            Return pi_Name.GetValue(frm, Nothing)
        End If

        'Form クラスのプロパティ（Form.Button1 など）ではなく、
        'フィールド （Form.vb で定義 frm.button1) へのアクセスを試みる
        'フィールドを調べる
        Dim fi_Name = t.GetField(name, _
                        System.Reflection.BindingFlags.DeclaredOnly Or _
                        System.Reflection.BindingFlags.Instance Or _
                        System.Reflection.BindingFlags.Public Or _
                        System.Reflection.BindingFlags.NonPublic)
        If fi_Name Is Nothing Then
            Return Nothing
        End If
        Return fi_Name.GetValue(frm)

    End Function

    ''' <summary>
    ''' Form内のControlを配列で取得する。
    ''' </summary>
    ''' <param name="frm">対象となるForm。</param>
    ''' <param name="name">Controlの名前。（この後ろに通し番号がつくこと。）</param>
    ''' <returns>Controlの配列。（見つからない時はNothing。</returns>
    ''' <remarks></remarks>
    Public Function Get_ControlArrayByName(ByVal frm As Form, ByVal name As String) As Object

        Dim al As New System.Collections.ArrayList
        Dim c As Object
        Dim i As Integer = 1
        Do
            ' Probes name1, name2 and so on, and stops at the first missing number, so with
            ' Label1, Label2 and Label4 only the first two are returned.
            c = FindControlByFieldName(frm, name & i.ToString)
            i += 1
            If c Is Nothing Then
                Exit Do
            End If
            al.Add(c)
        Loop
        If al.Count = 0 Then
            Return Nothing
        Else
            ' The array is typed after the first element, so every found member must be of that
            ' type or a subtype. Nothing comes back when name1 itself is missing.
            Return al.ToArray(al(0).GetType)
        End If

    End Function

    Public Function Is_KatakanaAll(ByVal strWTarget As String) As Boolean

        ' Requires at least one character, so "" is False. Accepts the Katakana block, the
        ' phonetic extensions U+31F0–U+31FF, the combining voiced and semi-voiced marks
        ' U+3099–U+309C, and the half-width forms U+FF65–U+FF9F.
        If System.Text.RegularExpressions.Regex.IsMatch(strWTarget, "^[\p{IsKatakana}\u31F0-\u31FF\u3099-\u309C\uFF65-\uFF9F]+$") Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Is_KatakanaHalf_7(ByVal strWTarget As String) As Boolean

        ' Like Is_KatakanaAll but without the phonetic extensions and combining marks. Full-width
        ' characters of the Katakana block also pass.
        If System.Text.RegularExpressions.Regex.IsMatch(strWTarget, "^[\p{IsKatakana}\uFF65-\uFF9F]+$") Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Is_KatakanaHalf2_7(ByVal strWTarget As String) As Boolean

        ' Adds the ASCII space and round parentheses to the allowed set, so "ｱｲｳ (ｴｵ)" passes
        ' while a full-width space does not.
        If System.Text.RegularExpressions.Regex.IsMatch(strWTarget, "^[\p{IsKatakana}\uFF65-\uFF9F\ \(\)]+$") Then
            Return True
        Else
            Return False
        End If
    End Function

    Function Is_Numeric(ByVal strWTarget As String) As Boolean

        ' NumberStyles.Any with a Nothing provider uses the current culture. It admits signs,
        ' thousands separators, a decimal point, an exponent, a currency symbol, parentheses and
        ' surrounding spaces, so "(1,000)" counts as numeric.
        Is_Numeric = Double.TryParse(strWTarget, System.Globalization.NumberStyles.Any, Nothing, Nothing)

    End Function

    Public Function Age(ByVal dtBirthDate As Date, ByVal dtWDate As Date) As Integer
        Dim By As Integer = -1
        Dim ci As System.Globalization.CultureInfo = _
            System.Globalization.CultureInfo.CurrentCulture

        ' Switches the thread to the invariant culture for the calculation and restores the saved
        ' culture after the Try, so the restore runs on both the success and the error path. A
        ' result of -1 signals an error.
        Try
            '西暦として計算がしたいので
            '現在のスレッドのカルチャオブジェクトを取得し和暦フラグをオフにする
            System.Threading.Thread.CurrentThread.CurrentCulture = _
            System.Globalization.CultureInfo.InvariantCulture

            If IsNothing(dtBirthDate) OrElse _
                    IsNothing(dtWDate) Then
                By = -1
            Else

                '年数の差を計算し年の差として設定
                By = Int32.Parse(DateDiff("yyyy", dtBirthDate, dtWDate))

                '日付（格好はyyyy/MM/dd)を作成している
                '生年月日とこの時点で生年と同い年の月日を比較し
                'まだ誕生日を迎えていない場合は1を引く
                If dtWDate < DateSerial(dtWDate.Year, dtBirthDate.Month, dtBirthDate.Day) Then
                    ' DateDiff with "yyyy" counts changes of year number, not full years: 31 Dec
                    ' 2000 to 1 Jan 2001 gives 1, and this step brings it to 0 because the
                    ' birthday is still ahead. A 29 Feb birthday in a non-leap year becomes 1 Mar
                    ' through DateSerial's rollover, so the age goes up on 1 Mar.
                    By = By - 1
                End If
            End If
        Catch ex As Exception
            By = -1
        End Try

        'カルチャを元に戻す
        System.Threading.Thread.CurrentThread.CurrentCulture = ci

        Return By
    End Function

    '**************************************************
    'カナ氏名の検索条件（濁音・半濁音も含める）を作成する
    '**************************************************
    Public Function SQL_COLLATE2017(ByVal strWData As String) As String
        Dim strWWork As String = ""

        Try
            ' Returns only the tail of a condition, starting with " Like", so the caller writes
            ' the column before it; single quotes are doubled. For example, "は" gives " Like 'は%'
            ' or カナ氏名 Like 'ば%' or カナ氏名 Like 'ぱ%'".
            strWWork = " Like '" & Replace(strWData, "'", "''") & "%'"
            ' Only these single hiragana get extra voiced or semi-voiced prefixes. The added terms
            ' always name the カナ氏名 column and carry no parentheses, so when the fragment is joined
            ' with AND, SQL binds the AND before these OR terms unless the caller adds
            ' parentheses.
            If strWData = "か" Then
                strWWork &= " or カナ氏名 Like 'が%'"
            ElseIf strWData = "き" Then
                strWWork &= " or カナ氏名 Like 'ぎ%'"
            ElseIf strWData = "く" Then
                strWWork &= " or カナ氏名 Like 'ぐ%'"
            ElseIf strWData = "け" Then
                strWWork &= " or カナ氏名 Like 'げ%'"
            ElseIf strWData = "こ" Then
                strWWork &= " or カナ氏名 Like 'ご%'"
            ElseIf strWData = "さ" Then
                strWWork &= " or カナ氏名 Like 'ざ%'"
            ElseIf strWData = "し" Then
                strWWork &= " or カナ氏名 Like 'じ%'"
            ElseIf strWData = "す" Then
                strWWork &= " or カナ氏名 Like 'ず%'"
            ElseIf strWData = "せ" Then
                strWWork &= " or カナ氏名 Like 'ぜ%'"
            ElseIf strWData = "そ" Then
                strWWork &= " or カナ氏名 Like 'ぞ%'"
            ElseIf strWData = "た" Then
                strWWork &= " or カナ氏名 Like 'だ%'"
            ElseIf strWData = "ち" Then
                strWWork &= " or カナ氏名 Like 'ぢ%'"
            ElseIf strWData = "つ" Then
                strWWork &= " or カナ氏名 Like 'づ%'"
            ElseIf strWData = "て" Then
                strWWork &= " or カナ氏名 Like 'で%'"
            ElseIf strWData = "と" Then
                strWWork &= " or カナ氏名 Like 'ど%'"
            ElseIf strWData = "は" Then
                strWWork &= " or カナ氏名 Like 'ば%' or カナ氏名 Like 'ぱ%'"
            ElseIf strWData = "ひ" Then
                strWWork &= " or カナ氏名 Like 'び%' or カナ氏名 Like 'ぴ%'"
            ElseIf strWData = "ふ" Then
                strWWork &= " or カナ氏名 Like 'ぶ%' or カナ氏名 Like 'ぷ%'"
            ElseIf strWData = "へ" Then
                strWWork &= " or カナ氏名 Like 'べ%' or カナ氏名 Like 'ぺ%'"
            ElseIf strWData = "ほ" Then
                strWWork &= " or カナ氏名 Like 'ぼ%' or カナ氏名 Like 'ぽ%'"
            End If
        Catch ex As Exception

        End Try

        Return strWWork

    End Function

    '**************************************************
    'ファイルをバイト配列として読み込む
    '**************************************************
    Public Function ReadFileAsBytes(ByVal strWFileName As String) As Byte()

        ' Opens the file read-only and sizes the buffer to the whole file; an empty file gives a
        ' zero-length array. A missing file raises to the caller, and a file longer than
        ' Integer.MaxValue bytes makes CInt raise.
        Using fs As New System.IO.FileStream(strWFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim bs(CInt(fs.Length) - 1) As Byte
            fs.Read(bs, 0, bs.Length)
            Return bs
        End Using

    End Function

    Public Function Label(ByVal objParent As Object, ByVal strName As String) As System.Windows.Forms.Label
        ' Late-bound lookup by name in objParent's Controls. A name not found there gives Nothing,
        ' and only direct children are searched.
        Return objParent.Controls(strName)
    End Function

    ''' <summary>
    ''' Cuts a fixed-layout field by bytes: the text as Shift_JIS (code page 932), intWLength bytes
    ''' from the 1-based intWStart, decoded again. A range past the end stops at the end.
    ''' </summary>
    Public Function GARROLIO_MidB(ByVal strWData As String, ByVal intWStart As Integer, ByVal intWLength As Integer) As String
        Dim sjisEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(932)
        Dim bytWData As Byte() = sjisEnc.GetBytes(strWData)

        ' A start past the last byte returns "". A start of 0 or less makes GetString raise, so
        ' intWStart must be at least 1.
        If intWStart > bytWData.Length Then Return ""
        ' Lengths count bytes. For "aあb" (1, 2 and 1 bytes), start 2 with length 2 yields あ, while
        ' start 3 cuts あ in half and that lone byte decodes to a fallback character.
        Return sjisEnc.GetString(bytWData, intWStart - 1, Math.Min(intWLength, bytWData.Length - intWStart + 1))

    End Function

End Module
