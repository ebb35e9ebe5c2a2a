' The version-up check (ヘルプ → バージョンアップ確認): the local folder, the mode switch and the
' download the web path runs through.
Public Class UpdateTests

    ''' <summary>
    ''' Each test gets a fresh random folder under the temp path, removed with its contents in
    ''' TearDown.
    ''' </summary>
    Private strDir As String

    <SetUp>
    Public Sub MakeFolder()
        strDir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(strDir)
    End Sub

    <TearDown>
    Public Sub RemoveFiles()
        Directory.Delete(strDir, True)
        ' local_update.dat is removed too, because its presence switches Update_Mode_Web off for
        ' later tests.
        File.Delete(Path.Combine(basNetKyoutu7.Get_AppPath2(), "local_update.dat"))
    End Sub

    Private Sub WriteHtml(strVersion As String)
        basAutoUpdate7.strUpdateLocal = strDir
        ' The page is named after the executable and written in Shift_JIS, with the version inside
        ' an html tag.
        File.WriteAllText(Path.Combine(strDir, basNetKyoutu7.Get_AppExeName2() & ".html"),
            "<html>最新版 " & strVersion & " は公開中です。</html>", System.Text.Encoding.GetEncoding("Shift_JIS"))
    End Sub

    <Test>
    Public Sub LocalFolderWithANewerVersionIsAnUpdate()
        WriteHtml("Ver-99.0.0.0")
        Assert.IsTrue(basAutoUpdate7.Check_Update_Local())
        ' The stored version keeps its "Ver-" prefix.
        Assert.AreEqual("Ver-99.0.0.0", basAutoUpdate7.strUpdate_Version)

        ' The assembly's own version is not newer, so no update is reported.
        WriteHtml("Ver-" & GetType(frmMain).Assembly.GetName().Version.ToString)
        Assert.IsFalse(basAutoUpdate7.Check_Update_Local())
    End Sub

    <Test>
    Public Sub VersionAtTheStartOfThePageIsRead()
        basAutoUpdate7.strUpdateLocal = strDir
        Dim strHtml As String = Path.Combine(strDir, basNetKyoutu7.Get_AppExeName2() & ".html")
        ' No html tag this time: the version starts the file.
        File.WriteAllText(strHtml, "Ver-" & GetType(frmMain).Assembly.GetName().Version.ToString & " は公開中です。", System.Text.Encoding.GetEncoding("Shift_JIS"))
        Assert.IsFalse(basAutoUpdate7.Check_Update_Local())

        File.WriteAllText(strHtml, "Ver-99.0.0.0 は公開中です。", System.Text.Encoding.GetEncoding("Shift_JIS"))
        Assert.IsTrue(basAutoUpdate7.Check_Update_Local())
        Assert.AreEqual("Ver-99.0.0.0", basAutoUpdate7.strUpdate_Version)
    End Sub

    <Test>
    Public Sub LocalUpdateDatTurnsOffTheWebMode()
        ' The file holds the folder followed by a line break; the path comes back without it.
        File.WriteAllText(Path.Combine(basNetKyoutu7.Get_AppPath2(), "local_update.dat"), strDir & vbCrLf)
        Assert.IsFalse(basAutoUpdate7.Update_Mode_Web())
        Assert.AreEqual(strDir, basAutoUpdate7.strUpdateLocal)
    End Sub

    <Test>
    Public Sub DownloadFetchesTheFileOrGivesTheError()
        ' 250 is above 127, so bytes altered by a text conversion would fail the comparison.
        Dim bytData As Byte() = {1, 2, 3, 250}
        Dim intPort As Integer = FreePort()
        Using server As New System.Net.HttpListener
            server.Prefixes.Add("http://127.0.0.1:" & intPort & "/")
            server.Start()
            ' The callback serves a single request with these bytes and then closes the response.
            server.BeginGetContext(Sub(ar)
                                       Dim ctx = server.EndGetContext(ar)
                                       ctx.Response.OutputStream.Write(bytData, 0, bytData.Length)
                                       ctx.Response.Close()
                                   End Sub, Nothing)
            Dim strFile As String = Path.Combine(strDir, "new.exe")

            ' "" means success, and the file must hold exactly the served bytes.
            Assert.AreEqual("", basAutoUpdate7.DownLoadFile_VBOnly("http://127.0.0.1:" & intPort & "/new.exe", strFile))
            Assert.AreEqual(bytData, File.ReadAllBytes(strFile))
        End Using

        ' The listener is disposed and a new free port has no server, so the download fails and
        ' returns non-empty error text.
        Assert.IsNotEmpty(basAutoUpdate7.DownLoadFile_VBOnly("http://127.0.0.1:" & FreePort() & "/new.exe", Path.Combine(strDir, "x")))
    End Sub

    Private Function FreePort() As Integer
        ' Port 0 lets the system choose an unused port, which is read back and then released by
        ' Stop.
        Dim listener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, System.Net.IPEndPoint).Port
        listener.Stop()
    End Function
End Class
