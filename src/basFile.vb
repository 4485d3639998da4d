''' <summary>
''' ファイル、フォルダの操作
''' </summary>
Module basFile
    ' Windows がファイル名に使えない文字
    Private Const mINVALID_CHARS As String = "\/:*?""<>|"

    Public Function pChk_File(ByVal strFile As String) As eRetCode
        ' File.Exists returns False rather than throwing for an invalid path or denied access, so
        ' those cases also give failed.
        If IO.File.Exists(strFile) Then Return eRetCode.ok
        Return eRetCode.failed
    End Function

    Public Function pChk_Folder(ByVal strFolder As String) As eRetCode
        ' Directory.Exists behaves the same way, so a bad path gives failed instead of an
        ' exception.
        If IO.Directory.Exists(strFolder) Then Return eRetCode.ok
        Return eRetCode.failed
    End Function

    Public Function pAdd_PathFileNet(ByVal strPath As String, ByVal strFile As String) As String
        ' If strFile is an absolute path, Path.Combine returns it alone and strPath is ignored.
        Return IO.Path.Combine(strPath, strFile)
    End Function

    Public Function pGetPath2Exe() As String
        Return pGetAppPath()
    End Function

    ''' <summary>
    ''' ファイルを削除する. 削除できなければ failed (strMsg があれば表示する).
    ''' </summary>
    Public Function pFileDelete(ByVal strFile As String, Optional ByVal strMsg As String = "") As eRetCode
        Try
            ' File.Delete does not throw for a missing file, so a missing file still returns ok.
            IO.File.Delete(strFile)
            Return eRetCode.ok
        Catch ex As Exception
            ' With the default empty strMsg, a failure is silent.
            If strMsg.Length > 0 Then MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return eRetCode.failed
        End Try
    End Function

    Public Function pGetFileName2NoExtendNet(ByVal strFile As String) As String
        Return IO.Path.GetFileNameWithoutExtension(strFile)
    End Function

    Public Function pGetFilePathName2FileNameNet(ByVal strPathFile As String) As String
        Return IO.Path.GetFileName(strPathFile)
    End Function

    Public Function pGetFilePathName2PathNameNet(ByVal strPathFile As String) As String
        ' GetDirectoryName returns Nothing for a root path, so the If maps that case to "".
        Return If(IO.Path.GetDirectoryName(strPathFile), "")
    End Function

    Public Function pGetPath2DeskTop() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    End Function

    ''' <summary>
    ''' Windows がファイル名に使えない文字があれば failed (bolMsg なら知らせる).
    ''' </summary>
    Public Function pChkFileName2InvalidChar(ByVal strName As String, ByVal bolMsg As Boolean) As eRetCode
        ' The name fails if it contains any one of the nine listed characters, and the message
        ' lists all of them.
        If strName.IndexOfAny(mINVALID_CHARS.ToCharArray) = -1 Then Return eRetCode.ok
        If bolMsg Then
            MessageBox.Show("ファイル名に次の文字は使えません." & vbCrLf & mINVALID_CHARS, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return eRetCode.failed
    End Function

    ''' <summary>
    ''' フォルダやファイルを既定のアプリケーションで開く
    ''' </summary>
    Public Sub pOpenExploer(ByVal strPath As String)
        ' UseShellExecute True lets a folder or a document open in the program associated with it.
        Dim objInfo As New ProcessStartInfo(strPath) With {.UseShellExecute = True}
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' Mono のシェル実行は文書を xdg-open に渡さないので, 直接 xdg-open に頼む.
            objInfo = New ProcessStartInfo("xdg-open", """" & strPath & """") With {.UseShellExecute = False}
        End If
        ' Exceptions from Process.Start are not caught here and reach the caller.
        Process.Start(objInfo)
    End Sub

    Public Sub pOpenTextFile(ByVal strFile As String)
        ' A text file opens in whatever program is associated with its extension.
        Call pOpenExploer(strFile)
    End Sub
End Module
