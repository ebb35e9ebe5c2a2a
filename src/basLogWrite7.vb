''' <summary>
''' Writes an application log entry through Put_LogData_MonthInDay into the log subfolder of the
''' path Get_AppPath2 returns, in a file named by today's two-digit day of month such as 07.csv, and
''' returns 0 in every case.
''' </summary>
Module basLogWrite7
    Public Function Write_LogData(ByVal strWData As String, ByVal strWData2 As String) As Integer
        '----------------------------------------------------------------------
        '　機能：アプリケーションログを書く
        '　引数：STRING         : strWData     書き込むべき文字列
        '　　　：STRING         : strWData2    書き込むべき文字列２
        '　備考：
        '----------------------------------------------------------------------
        Dim strLogFolder As String
        Dim strLogDay As String

        strLogFolder = Get_AppPath2() & "\" & "log"                 'ログフォルダの指定
        strLogDay = System.DateTime.Today.Day.ToString("00")

        ' An empty first text writes nothing, whatever the second text holds.
        If strWData.Length > 0 Then
            Put_LogData_MonthInDay(strLogFolder, strLogDay & ".csv", strWData, strWData2)
        End If

        Return (0)
    End Function
End Module
