' The INI settings job: what the ORCA接続情報 dialog stores and what start-up reads back.
Public Class SettingsTests

    Private Function IniPath() As String
        ' The .ini sits in the app folder and is named after the executable.
        Return Path.Combine(basNetKyoutu7.Get_AppPath2(), basNetKyoutu7.Get_AppExeName2() & ".ini")
    End Function

    <SetUp>
    Public Sub RemoveIni()
        ' File.Delete raises no error when the file is absent, so a first run needs no check.
        File.Delete(IniPath())
    End Sub

    <Test>
    Public Sub SavedSettingsComeBack()
        basORCA7.strORCAIPAddress = "127.0.0.1"
        basORCA7.strORCA_DBID = "orca"
        ' An '=' inside the value checks that everything after the key's '=' comes back intact.
        basORCA7.strORCA_DBPass = "pass=word"
        basORCA7.intORCA_DBTimeOut = 45
        basORCA7.intORCAKanjyaKeta = 8
        basORCA7.Put_Sys_ORCA2()

        ' Blanking the fields makes the assertions see only what Get_Sys_ORCA2 read from the file.
        basORCA7.strORCAIPAddress = "" : basORCA7.strORCA_DBID = "" : basORCA7.strORCA_DBPass = ""
        basORCA7.intORCA_DBTimeOut = 0 : basORCA7.intORCAKanjyaKeta = 0
        basORCA7.Get_Sys_ORCA2()

        Assert.AreEqual("127.0.0.1", basORCA7.strORCAIPAddress)
        Assert.AreEqual("orca", basORCA7.strORCA_DBID)
        Assert.AreEqual("pass=word", basORCA7.strORCA_DBPass)
        Assert.AreEqual(45, basORCA7.intORCA_DBTimeOut)
        Assert.AreEqual(8, basORCA7.intORCAKanjyaKeta)
    End Sub

    <Test>
    Public Sub MissingKeysGiveTheirDefaults()
        ' Only the section and IPAdd exist, so the other keys fall back to 6, 30 and an empty DB
        ' id.
        File.WriteAllText(IniPath(), "[ORCA]" & vbCrLf & "IPAdd=127.0.0.1" & vbCrLf)

        basORCA7.Get_Sys_ORCA2()

        Assert.AreEqual(6, basORCA7.intORCAKanjyaKeta)
        Assert.AreEqual(30, basORCA7.intORCA_DBTimeOut)
        Assert.AreEqual("127.0.0.1", basORCA7.strORCAIPAddress)
        Assert.AreEqual("", basORCA7.strORCA_DBID)
    End Sub
End Class
