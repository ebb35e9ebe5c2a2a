Option Strict Off
Option Explicit On
Imports System.Net
''' <summary>
''' Checks whether a newer release exists and, if the user agrees, replaces the program's exe and
''' manual.pdf and then restarts the application. The source is either a web page at strUpdateURL or
''' a folder named in local_update.dat, and Update_Mode_Web chooses between them and fills
''' strUpdateLocal. Each path runs a check, then the exe replacement, then the manual replacement.
''' Each check reads the "Ver-" token from an HTML page and stores it in strUpdate_Version. Each
''' replacement first renames the current file aside, so a failed download or copy can move it back.
''' </summary>
Module basAutoUpdate7
	
	''' <summary>
	''' Address of the version page; its ".html" suffix is replaced with ".exe" and ".pdf" to form
	''' the two download addresses.
	''' </summary>
	Public strUpdateURL As String
	''' <summary>
	''' Folder holding &lt;exe name&gt;.html, .exe and .pdf for local updates; it is filled from the
	''' first line of local_update.dat.
	''' </summary>
	Public strUpdateLocal As String = ""
	''' <summary>
	''' Written by the check functions only when a differing version is found, and shown in the
	''' confirmation prompt.
	''' </summary>
	Public strUpdate_Version As String
	
	Function Auto_Update7(ByVal intWManual As Integer) As Integer
		'最新版のダウンロード先を取得
		
		Dim blnRet As Boolean
		Dim intRet As Integer
		' Returns 1 only when an exception reaches the Catch; an up-to-date program, a declined
		' prompt or a failed download all return 0.
		Auto_Update7 = 0
		
		Try
			blnRet = Check_Update()
			
			If blnRet = True Then
				If MessageBox.Show("最新版 " & strUpdate_Version & "に更新しますか？", "更新確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
					intRet = Download_Update_File()
					If intRet = 0 Then
						' The manual is fetched only after the exe was replaced; its result is
						' ignored and the restart launches the new exe.
						intRet = Download_Update_Manual_File()
						Application.Restart()
					End If
				End If
			Else
				MessageBox.Show("最新のバージョンです。", "更新版なし", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Auto_Update7 = 0
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Auto_Update7 = 1
		End Try
	End Function
	
	
	''' <summary>
	''' Same flow as Auto_Update7, but it reads the page from strUpdateLocal and copies the files
	''' from that folder instead of downloading them.
	''' </summary>
	Function Auto_Update7_Local(ByVal intWManual As Integer) As Integer
		'最新版のダウンロード先を取得
		
		Dim blnRet As Boolean
		Dim intRet As Integer
		Auto_Update7_Local = 0
		
		Try
			blnRet = Check_Update_Local()
			
			If blnRet = True Then
				If MessageBox.Show("最新版 " & strUpdate_Version & "に更新しますか？", "更新確認(ローカル対応）", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
					intRet = Download_Update_File_Local()
					If intRet = 0 Then
						intRet = Download_Update_Manual_File_Local()
						Application.Restart()
					End If
				End If
			Else
				MessageBox.Show("最新のバージョンです。", "更新版なし", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Auto_Update7_Local = 0
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Auto_Update7_Local = 1
		End Try
	End Function
	
	Public Function Check_Update() As Boolean
		'VCアップデーター Check_Updateの代入
		Dim strNewVersion As String
		Dim strSource As String
		Dim intPosStart As Integer
		Dim intPosEnd As Integer
		Dim strVersion As String
		
		strNewVersion = ""
		strVersion = String.Format("Ver-{0}", My.Application.Info.Version.ToString)
		
		intPosStart = 0
		intPosEnd = 0
		
		Try
			Using wc As System.Net.WebClient = New WebClient
				' Code page 932 is Shift_JIS, the same encoding the local page is read with.
				wc.Encoding = System.Text.Encoding.GetEncoding(932)
				strSource = wc.DownloadString(strUpdateURL)
			End Using
			intPosStart = strSource.IndexOf("Ver-", 0)
			
			If intPosStart >= 0 Then
				' The version runs up to " は". If that text is missing, intPosEnd is -1 and
				' Substring throws, which the Catch rethrows to the caller.
				intPosEnd = strSource.IndexOf(" は", intPosStart)
				strNewVersion = strSource.Substring(intPosStart, intPosEnd - intPosStart)
			End If
			
			If strNewVersion.Length > 0 AndAlso strNewVersion <> strVersion Then
				Check_Update = True
				strUpdate_Version = strNewVersion
			Else
				Check_Update = False
			End If
		Catch ex As Exception
			Throw
		End Try
	End Function
	
	Public Function Check_Update_Local() As Boolean
		'VCアップデーター Check_Updateの代入
		Dim strNewVersion As String
		Dim strSource As String
		Dim intPosStart As Integer
		Dim intPosEnd As Integer
		Dim strVersion As String
		Dim strLocalFile As String
		
		strNewVersion = ""
		strVersion = String.Format("Ver-{0}", My.Application.Info.Version.ToString)
		
		intPosStart = 0
		intPosEnd = 0
		
		Try
			strLocalFile = strUpdateLocal & "\" & basNetKyoutu7.Get_AppExeName2() & ".html"
			Dim file_reader As System.IO.StreamReader = New System.IO.StreamReader(strLocalFile, System.Text.Encoding.GetEncoding("Shift_JIS"))
			strSource = file_reader.ReadToEnd()
			file_reader.Close()
			
			intPosStart = strSource.IndexOf("Ver-", 0)
			
			If intPosStart >= 0 Then
				intPosEnd = strSource.IndexOf(" は", intPosStart)
				strNewVersion = strSource.Substring(intPosStart, intPosEnd - intPosStart)
			End If
			
			If strNewVersion.Length > 0 AndAlso strNewVersion <> strVersion Then
				Check_Update_Local = True
				strUpdate_Version = strNewVersion
			Else
				Check_Update_Local = False
			End If
		Catch ex As Exception
			Throw
		End Try
	End Function
	
	Function Download_Update_File() As Integer
		
		Dim strExeFile As String
		Dim strExeFilePath As String
		Dim strDLExeFilePath As String
		Dim strDLresult As String
		
		strExeFile = basNetKyoutu7.Get_AppExeName2()
		strExeFilePath = basNetKyoutu7.Get_AppPath2() & "\"
		strDLExeFilePath = strUpdateURL.Replace(".html", ".exe")
		'VCアップデーター Download_Update_Fileの代入
		strDLresult = ""
		
		Download_Update_File = 0
		
		Try
			' A leftover .old from an earlier update is removed, because File.Move fails when the
			' target already exists.
			If basNetKyoutu7.File_Found(strExeFilePath & strExeFile & ".old") = True Then
				System.IO.File.Delete(strExeFilePath & strExeFile & ".old")
			End If
			
			' The current exe is renamed rather than overwritten, so the download writes a fresh
			' .exe and a failure can restore the original.
			System.IO.File.Move(strExeFilePath & strExeFile & ".exe", strExeFilePath & strExeFile & ".old")
			strDLresult = DownLoadFile_VBOnly(strDLExeFilePath, strExeFilePath & strExeFile & ".exe")
			
			If strDLresult.Length = 0 Then
				Download_Update_File = 0
			Else
				System.IO.File.Move(strExeFilePath & strExeFile & ".old", strExeFilePath & strExeFile & ".exe")
				MessageBox.Show(strDLresult, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Download_Update_File = 1
				Exit Function
			End If
		Catch ex As Exception
			' Failures in the delete or rename return 1 without showing a message.
			Download_Update_File = 1
		End Try
	End Function
	
	Function Download_Update_File_Local() As Integer
		
		Dim strExeFile As String
		Dim strExeFilePath As String
		Dim strDLExeFilePath As String
		Dim strDLresult As String
		
		strExeFile = basNetKyoutu7.Get_AppExeName2()
		strExeFilePath = basNetKyoutu7.Get_AppPath2() & "\"
		strDLExeFilePath = strUpdateLocal & "\" & basNetKyoutu7.Get_AppExeName2() & ".exe"
		'VCアップデーター Download_Update_Fileの代入
		strDLresult = ""
		
		Download_Update_File_Local = 0
		
		Try
			If basNetKyoutu7.File_Found(strExeFilePath & strExeFile & ".old") = True Then
				System.IO.File.Delete(strExeFilePath & strExeFile & ".old")
			End If
			
			System.IO.File.Move(strExeFilePath & strExeFile & ".exe", strExeFilePath & strExeFile & ".old")
			
			Try 'Downloadは出来なかったので、コピーにする
				' Overwrite is False, which works because the current exe was just moved to .old.
				System.IO.File.Copy(strDLExeFilePath, strExeFilePath & strExeFile & ".exe", False)
				Download_Update_File_Local = 0
			Catch ex As Exception
				System.IO.File.Move(strExeFilePath & strExeFile & ".old", strExeFilePath & strExeFile & ".exe")
				MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Download_Update_File_Local = 1
				Exit Function
			End Try
		Catch ex As Exception
			Download_Update_File_Local = 1
		End Try
	End Function
	
	
	Function Download_Update_Manual_File() As Integer
		
		Dim strExeFile As String
		Dim strExeFilePath As String
		Dim strDLExeFilePath As String
		Dim strDLresult As String
		
		strExeFile = "manual.pdf"
		strExeFilePath = basNetKyoutu7.Get_AppPath2() & "\"
		strDLExeFilePath = strUpdateURL.Replace(".html", ".pdf")
		'VCアップデーター Download_Update_Fileの代入
		strDLresult = ""
		
		Download_Update_Manual_File = 0
		
		Try
			If basNetKyoutu7.File_Found(strExeFilePath & strExeFile & ".old2") = True Then
				System.IO.File.Delete(strExeFilePath & strExeFile & ".old2")
			End If
			
			If basNetKyoutu7.File_Found(strExeFilePath & strExeFile) = True Then
				' The manual is optional: it is renamed aside only when present.
				System.IO.File.Move(strExeFilePath & strExeFile, strExeFilePath & strExeFile & ".old2")
			End If
			strDLresult = DownLoadFile_VBOnly(strDLExeFilePath, strExeFilePath & strExeFile)
			
			If strDLresult.Length = 0 Then
				Download_Update_Manual_File = 0
			Else
				' If no earlier manual existed, this restore has no .old2 to move and throws, so
				' the outer Catch returns 1 without the message.
				System.IO.File.Move(strExeFilePath & strExeFile & ".old2", strExeFilePath & strExeFile)
				MessageBox.Show(strDLresult, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Download_Update_Manual_File = 1
				Exit Function
			End If
		Catch ex As Exception
			Download_Update_Manual_File = 1
		End Try
	End Function
	
    Function Download_Update_Manual_File_Local() As Integer

        Dim strExeFile As String
        Dim strExeFilePath As String
        Dim strDLExeFilePath As String
        Dim strDLresult As String

        strExeFile = "manual.pdf"
        strExeFilePath = basNetKyoutu7.Get_AppPath2() & "\"
        strDLExeFilePath = strUpdateLocal & "\" & basNetKyoutu7.Get_AppExeName2() & ".pdf"

        strDLresult = ""

        Download_Update_Manual_File_Local = 0

        Try
            If basNetKyoutu7.File_Found(strExeFilePath & strExeFile & ".old2") = True Then
                System.IO.File.Delete(strExeFilePath & strExeFile & ".old2")
            End If

            If basNetKyoutu7.File_Found(strExeFilePath & strExeFile) = True Then
                System.IO.File.Move(strExeFilePath & strExeFile, strExeFilePath & strExeFile & ".old2")
            End If

            Try 'Downloadは出来なかったので、コピーにする
                ' The copy does not overwrite, which works because any existing manual.pdf was
                ' renamed to .old2 above.
                System.IO.File.Copy(strDLExeFilePath, strExeFilePath & strExeFile)
                Download_Update_Manual_File_Local = 0
            Catch ex As Exception
                System.IO.File.Move(strExeFilePath & strExeFile & ".old2", strExeFilePath & strExeFile)
                MessageBox.Show(ex.Message, "エラー発生", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Download_Update_Manual_File_Local = 1
                Exit Function
            End Try
        Catch ex As Exception
            Download_Update_Manual_File_Local = 1
        End Try
    End Function
	
	Function DownLoadFile_VBOnly(ByVal strWURL As String, ByVal strWFile As String) As String
		
		DownLoadFile_VBOnly = ""
		
		Try
			' The call shows a progress dialog, uses a 600000 ms timeout and overwrites the
			' target. Its exception message becomes the return value, so an empty string means
			' success.
			My.Computer.Network.DownloadFile(strWURL, strWFile, "username", "password", True, 600000, True, FileIO.UICancelOption.DoNothing)
		Catch ex As Exception
			DownLoadFile_VBOnly = ex.Message
		End Try
	End Function
	
	Function Update_Mode_Web() As Boolean
		'----------------------------------------------------------------------
		' ローカル更新用の設定ファイルがあれば、更新元フォルダを読み込む
		' Function : Web上の更新を行う場合、True を返す
		'----------------------------------------------------------------------
		
		Dim strConfigFile As String = ""
		
		' The web mode is the default, and it is kept when no config file exists or reading the
		' file throws.
		Update_Mode_Web = True
		
		Try
			strConfigFile = basNetKyoutu7.Get_AppPath2() & "\" & "local_update.dat"
			
			If basNetKyoutu7.File_Found(strConfigFile) = True Then
				' If reading the file fails after this line, the Catch sets the result back to
				' True, but strUpdateLocal may already hold a value.
				Update_Mode_Web = False '強制更新用の設定ファイルが存在すると、Web上の更新をスルー
				Dim file_reader As System.IO.StreamReader = New System.IO.StreamReader(strConfigFile, System.Text.Encoding.GetEncoding("Shift_JIS"))
				strUpdateLocal = file_reader.ReadLine()
				file_reader.Close()
			End If
		Catch ex As Exception
			Update_Mode_Web = True
		End Try
	End Function
End Module
