' Stand-ins for two Windows/desktop commands, run by the launchers stubs/net and stubs/xdg-open:
'   net user NAME /domain : Windows' net, answering from a tab-separated directory file
'                           (GALVENO_NET_DIRECTORY, by default stubs/net-directory.tsv)
'   xdg-open PATH         : the desktop's opener; appends PATH to a log file
'                           (GALVENO_OPEN_LOG, by default xdg-open.log in the temporary folder)
Module Commands
    Function Main(ByVal args() As String) As Integer
        Select Case args(0)
            Case "net" : Return NetUser(args.Skip(1).ToArray())
            Case "xdg-open" : Return XdgOpen(args(1))
        End Select
        Return 1
    End Function

    Private Function XdgOpen(ByVal strPath As String) As Integer
        Dim strLog As String = Environment.GetEnvironmentVariable("GALVENO_OPEN_LOG")
        If String.IsNullOrEmpty(strLog) Then strLog = IO.Path.Combine(IO.Path.GetTempPath(), "xdg-open.log")
        IO.File.AppendAllText(strLog, strPath & vbLf)
        Return 0
    End Function

    ' The directory file: a header row (account name, then the labels), one row per account.
    Private Function NetUser(ByVal args() As String) As Integer
        If args.Length < 3 OrElse args(0).ToLower <> "user" OrElse args(2).ToLower <> "/domain" Then
            Console.WriteLine("このコマンドの構文は次のとおりです: NET USER ユーザー名 /DOMAIN")
            Return 1
        End If
        Dim strFile As String = Environment.GetEnvironmentVariable("GALVENO_NET_DIRECTORY")
        If String.IsNullOrEmpty(strFile) Then strFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "net-directory.tsv")
        Dim strLines() As String = IO.File.ReadAllLines(strFile)
        Dim strLabels() As String = strLines(0).Split(ControlChars.Tab)
        For Each strLine As String In strLines.Skip(1)
            Dim strValues() As String = strLine.Split(ControlChars.Tab)
            If String.Equals(strValues(0), args(1), StringComparison.OrdinalIgnoreCase) Then
                Console.WriteLine("ユーザー名".PadRight(29) & strValues(0))
                For intCol As Integer = 1 To strLabels.Length - 1
                    Console.WriteLine(strLabels(intCol).PadRight(29) & If(intCol < strValues.Length, strValues(intCol), ""))
                Next
                Console.WriteLine("コマンドは正常に終了しました。")
                Return 0
            End If
        Next
        Console.WriteLine("ユーザー名が見つかりません。")
        Return 2
    End Function
End Module
