''' <summary>
''' Access(Jet 4.0) データベース
''' </summary>
Module basAccessDB
    ''' <summary>
    ''' Jet 4.0 で接続する. 失敗すれば failed (bolMsg なら理由を表示する).
    ''' </summary>
    Public Function pOLEDBConnectDB(ByVal strFile As String, ByRef rConn As OleDb.OleDbConnection,
                                    ByVal strUser As String, ByVal strPassword As String, ByVal bolMsg As Boolean) As eRetCode
        ' Optional parts are added only when not empty, so an empty user and an empty password
        ' give a string with just the provider and data source.
        Dim strConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile & ";"
        If strUser.Length > 0 Then strConn &= "User ID=" & strUser & ";"
        If strPassword.Length > 0 Then strConn &= "Jet OLEDB:Database Password=" & strPassword & ";"
        Try
            ' rConn is set before Open. If Open throws, the caller still gets back the unopened
            ' connection object.
            rConn = New OleDb.OleDbConnection(strConn)
            rConn.Open()
            Return eRetCode.ok
        Catch ex As Exception
            ' A failure always ends as failed and never as an exception. bolMsg only decides
            ' whether the reason is shown.
            If bolMsg Then MessageBox.Show(ex.Message, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return eRetCode.failed
        End Try
    End Function
End Module
