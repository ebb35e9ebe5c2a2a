Imports System
Imports System.Reflection
Imports System.IO
Imports Microsoft.Win32
Imports System.Net.NetworkInformation

Module basKariPass7
    Public intDedbugMode As Integer = 0                         'DEBUGMODE SET = 1
    Public strMemberHP As String                                '会員HPAdr
    Public strProductID1 As String
    Public strProductID2 As String
    Public intPassHoushiki As Integer
    ''' <summary>
    ''' Set to 1 when Check_PassWord accepts a password and to 0 when the check throws; the early
    ''' rejections for an empty or wrong-length password leave it unchanged.
    ''' </summary>
    Public intUserComplet As Integer

    Public intFreeDay As Integer
    Public strPassMsg As String
    Public strPassMsg2 As String
    Public lngNoPassEnd As Integer


    ''' <summary>
    ''' Builds a password from the user code in three parts: intW1 random letters in A to J, the
    ''' transformed user code written in reverse order, then intW2 random letters in C to L. For
    ''' example, code "A5Z" with intW1 = 2 and intW2 = 1 gives something like "DA" &amp; "Z4B" &amp;
    ''' "K".
    ''' </summary>
    Public Function Create_Pass(ByRef strWUID As String, ByRef intW1 As Integer, ByRef intW2 As Integer) As String
        '-------------------------------------------------------------------------------
        '機能  PASSワードの生成
        '返送  発生したPASSワード
        '引数  STRING           : strWUID     ユーザーコード
        '      INTEGER          : intW1       先頭エリアの文字数
        '      INTEGER          : intW2       最後尾エリアの文字数
        '備考  
        '-------------------------------------------------------------------------------
        Dim strCPass As String = ""
        Dim strWBuf As String
        Dim strZBuf As String
        Dim strWPass As String
        Dim strZPass As String
        Dim strTBuf As String
        Dim intNCopy As Integer

        Dim intWNum As Integer
        Dim intWBuf As Integer
        Dim intpos As Integer
        Dim intAscii As Integer
        Dim intZAscii As Integer

        '--- 字の反転パスワードの作成 --------------------------------------------
        intWNum = strWUID.Length
        ' Pre-filled with spaces so Mid can overwrite each position in place; the transformed code
        ' has the same length as the user code.
        strZPass = New String(" "c, intWNum)
        For intpos = 1 To intWNum
            strWBuf = strWUID.Substring(intpos - 1, 1)                 '１文字取得
            ' Digits map to their complement to 9, so 5 becomes 4 and 0 becomes 9; Check_PassWord
            ' tests the same rule as a sum of 9.
            If IsNumeric(strWBuf) Then                                  '数字ならば
                intWBuf = Convert.ToInt32(strWBuf)
                intZAscii = 9 - intWBuf
                strTBuf = intZAscii.ToString.Trim
                Mid(strZPass, intpos, 1) = strTBuf.Substring(0, 1)
            Else
                ' Any other character moves to the next character code, so A becomes B, except Z,
                ' which stays Z because the shift is set to 0.
                intAscii = 1
                If strWBuf = "Z" Then
                    intAscii = 0
                End If
                strTBuf = CStr(Chr(Asc(strWBuf) + intAscii))
                Mid(strZPass, intpos, 1) = strTBuf.Substring(0, 1)
            End If
        Next intpos
        '--- 字のシャッフル作成 --------------------------------------------------
        strWPass = ""
        strZBuf = ""
        strTBuf = ""
        For intNCopy = 1 To intW1                                       '先頭エリア
            ' Rnd() is in [0,1), so Int(Rnd() * 10) is 0 to 9 and the prefix letters run from A
            ' (65) to J (74); the suffix loop below starts at 67, giving C to L.
            strWPass = strWPass & CStr(Chr(65 + Int(Rnd() * 10)))
        Next intNCopy

        For intNCopy = 1 To intW2                                       '最後尾エリア
            strZBuf = strZBuf & CStr(Chr(67 + Int(Rnd() * 10)))
        Next intNCopy
        '--- 反転文字のコピー ----------------------------------------------------
        intWBuf = strZPass.Length                                       'ｺﾋﾟｰパスの長さ
        ' Walks the transformed code from its last character to its first, so "B4Z" is appended as
        ' "Z4B".
        For intpos = intWBuf To 1 Step -1
            strTBuf = strTBuf & strZPass.Substring(intpos - 1, 1)
        Next intpos
        '--- パスワードの集計 ----------------------------------------------------
        strCPass = strWPass & strTBuf & strZBuf                         '結果パス

        Return (strCPass)
    End Function

    ''' <summary>
    ''' Returns 0 only when the password has exactly the user code's length and each position holds
    ''' the transform of the same position in the code, as built by the first loop of Create_Pass,
    ''' so "A5Z" is accepted with "B4Z"; any other input returns 1.
    ''' </summary>
    Public Function Check_PassWord(ByRef strWUID As String, ByRef strWUPass As String) As Integer
        '-------------------------------------------------------------------------------------
        '機能  パスワードの検査
        '返送  0 OK 1 パスエラー
        '引数  STRING     strWUID     Input  ユーザーコード
        '      STRING     strWUPass   Input  ユーザーパスワード
        '備考  
        '-------------------------------------------------------------------------------------
        Dim strWBuf As String
        Dim strPBuf As String
        Dim intAscii As Integer
        Dim intNum As Integer
        Dim intWBuf As Integer
        Dim intpos As Integer
        Dim intRCode As Integer

        intRCode = 1
        Try
            intNum = strWUID.Length                                             'ＩＤ長さ
            ' Rejects an empty password and a length mismatch before the loop, so the Substring
            ' calls below stay within both strings.
            If strWUPass.Length = 0 Then                                        'パスの指定がない
                Return 1
            End If
            If strWUID.Length <> strWUPass.Length Then                          'IDとパスの長さが異なる
                Return 1
            End If

            For intpos = 1 To intNum                                            'すべてチェック
                strWBuf = strWUID.Substring(intpos - 1, 1)                      '１文字取得
                strPBuf = strWUPass.Substring(intpos - 1, 1)                    '１文字取得パス

                If IsNumeric(strWBuf) Then                                      '数字ならば
                    intWBuf = Convert.ToInt32(strWBuf)                          '文字
                    ' If the password character is not a digit, this conversion throws and the
                    ' Catch turns the result into 1.
                    intAscii = Convert.ToInt32(strPBuf)                         'パス
                    If intWBuf + intAscii <> 9 Then                             '足して９でない
                        Return 1
                    End If
                Else
                    intAscii = 1
                    If strWBuf = "Z" Then
                        intAscii = 0
                    End If
                    If strPBuf <> CStr(Chr(Asc(strWBuf) + intAscii)) Then       '足して１でない
                        Return 1
                    End If
                End If
            Next intpos

            intUserComplet = 1
            intRCode = 0

        Catch ex As Exception
            intRCode = 1
            intUserComplet = 0
        End Try

        Return (intRCode)

    End Function

    ''' <summary>
    ''' Returns the MAC address, as hex digits without separators, of the first Ethernet adapter
    ''' whose name matches one of the three listed names, or an empty string when none matches.
    ''' </summary>
    Public Function Get_MacNumber() As String
        Dim strMacAddress As String = ""
        Dim IP As System.Net.NetworkInformation.IPGlobalProperties = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties()
        Dim NIC As System.Net.NetworkInformation.NetworkInterface
        Dim NICS As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

        For Each NIC In NICS
            If (NIC.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Ethernet) _
             AndAlso ((NIC.Name = "ローカル エリア接続") Or (NIC.Name = "イーサネット") _
                  Or (NIC.Name = "Ethernet0")) Then

                strMacAddress = NIC.GetPhysicalAddress().ToString()
                Exit For
            End If
        Next
        Return strMacAddress
    End Function
    ''' <summary>
    ''' Returns the address of the first interface, in enumeration order, whose status is Up, with
    ''' no check on adapter type or name; empty when no interface is up.
    ''' </summary>
    Public Function Get_MacNumber2() As String
        Dim strMacAddress As String = ""
        Dim NICS As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

        For Each NIC In NICS
            If NIC.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then
                strMacAddress = NIC.GetPhysicalAddress.ToString
                Exit For
            End If
        Next
        Return strMacAddress
    End Function

    ''' <summary>
    ''' Reads the UserData value stored under HKEY_CURRENT_USER\Software\&lt;exe name&gt;\UserData,
    ''' where the exe name is the running assembly's file name without folder and extension; a
    ''' missing key, a missing value or any exception all yield an empty string.
    ''' </summary>
    Public Function Get_UserNumber() As String
        '-------------------------------------------------------------------------------
        '機能  ユーザーデータの読み込み
        '返送  ユーザーデータ
        '引数  なし
        '備考  
        '      
        '-------------------------------------------------------------------------------
        Dim strWData As String = ""
        Dim strWk As String = ""
        Dim strWk2 As String = ""

        Try
            strWk = System.Reflection.Assembly.GetExecutingAssembly().Location
            strWk2 = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            ' Strips the folder and the .exe extension in either case, so C:\Apps\Tool.exe becomes
            ' Tool; Put_UserNumber derives the same name so both use one key.
            strWk = strWk.Replace(strWk2 & "\", "")
            strWk = strWk.Replace(".EXE", "")
            strWk = strWk.Replace(".exe", "")
            '
            Dim regkey2 As Microsoft.Win32.RegistryKey
            ' OpenSubKey returns Nothing rather than throwing when the key does not exist, which
            ' the check below handles.
            regkey2 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & strWk & "\UserData", True)
            If regkey2 Is Nothing Then
                strWData = ""
            Else
                strWData = CStr(regkey2.GetValue("UserData", ""))
                regkey2.Close()
            End If

        Catch ex As Exception
            strWData = ""
        End Try

        Return strWData
    End Function

    ''' <summary>
    ''' Stores the given text as the UserData value under the same per-executable key that
    ''' Get_UserNumber reads, creating the key if needed; any failure is swallowed and nothing is
    ''' reported to the caller.
    ''' </summary>
    Public Sub Put_UserNumber(ByRef strWData As String)
        '-------------------------------------------------------------------------------
        '機能  ユーザーデータの保存
        '返送  なし
        '引数  strWData   :  ユーザーデータ
        '備考  
        '      
        '-------------------------------------------------------------------------------
        Dim strWk As String = ""
        Dim strWk2 As String = ""

        Try
            strWk = System.Reflection.Assembly.GetExecutingAssembly().Location
            strWk2 = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            strWk = strWk.Replace(strWk2 & "\", "")
            strWk = strWk.Replace(".EXE", "")
            strWk = strWk.Replace(".exe", "")

            Dim regkey As Microsoft.Win32.RegistryKey
            regkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & strWk & "\UserData")
            regkey.SetValue("UserData", strWData)
            regkey.Close()
        Catch ex As Exception
            strWk2 = ""
        End Try
    End Sub
End Module
