''' <summary>
''' ドメインのユーザー情報 (net user NAME /domain)
''' </summary>
Module basDirectory
    ''' <summary>
    ''' net user の出力を rOutput に返す. コマンドが失敗すれば failed.
    ''' </summary>
    Public Function pGetNetUser(ByVal strAccount As String, ByRef rOutput As String) As eRetCode
        ' The account is wrapped in double quotes, so a name containing spaces reaches net as one
        ' argument.
        Dim objInfo As New ProcessStartInfo("net", "user """ & strAccount & """ /domain")
        objInfo.UseShellExecute = False
        objInfo.CreateNoWindow = True
        objInfo.RedirectStandardOutput = True
        objInfo.StandardOutputEncoding = Console.OutputEncoding
        rOutput = ""
        Try
            Using objProcess As Process = Process.Start(objInfo)
                ' Output is read asynchronously before the wait starts, so a full output pipe
                ' cannot stall net while the loop polls HasExited.
                Dim objRead As Threading.Tasks.Task(Of String) = objProcess.StandardOutput.ReadToEndAsync()
                ' 画面が止まらないように待つ
                Do Until objProcess.HasExited
                    pSleepDoEvents(50)
                Loop
                rOutput = objRead.Result
                ' On a nonzero exit code the result is failed, but rOutput still holds whatever
                ' was read.
                If objProcess.ExitCode = 0 Then Return eRetCode.ok
            End Using
        Catch ex As Exception
        End Try
        ' Any exception, for example when the process fails to start, is swallowed and also gives
        ' failed.
        Return eRetCode.failed
    End Function
End Module
