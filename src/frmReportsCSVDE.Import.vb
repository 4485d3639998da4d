Option Strict Off
Option Explicit On

Imports System.Text     ' 文字コード判定用
Imports System.IO       ' 標準文字コード取得用
Imports System.Data.OleDb
Imports galveNo.basComm

Partial Public Class frmReportsCSVDE
    Inherits System.Windows.Forms.Form

    Private Const mKEY_CODE_UTF8 As String = "UTF8"     ' UTF8をキー情報として保持.

    ''' <summary>
    ''' 取込ファイルの各項目が何列目にあるか (SetDivToiNo が見出し行から決める)
    ''' </summary>
    Public Structure minfRecNo
        Dim iNo00 As Integer, iNo01 As Integer, iNo04 As Integer, iNo05 As Integer, iNo12 As Integer, iNo54 As Integer
        Dim iNo55 As Integer, iNo57 As Integer, iNo70 As Integer, iNo80 As Integer, iNo83 As Integer, iNo93 As Integer
        Dim iNo116 As Integer, iNo117 As Integer, iNo151 As Integer, iNo152 As Integer, iNo154 As Integer, iNo155 As Integer
        Dim iNo156 As Integer, iNo157 As Integer, iNo158 As Integer, iNo159 As Integer, iNo165 As Integer, iNo166 As Integer
    End Structure

    ''' <summary>
    ''' CSVDEファイルを取り込み
    ''' </summary>
    Private Function importCSVDEFileToFieldParser(ByVal strFile As String) As eGetSave
        '戻り値を-1(エラー)で初期化
        importCSVDEFileToFieldParser = basComm.eRetCode.failed

        '最初読込データカウント
        Dim strLine As String = ""
        Dim intCol As Integer = 0
        Dim intstrPos As Integer = 0
        Dim intstrNextPos As Integer = 0
        Dim strOu As String = ""
        '区切り文字群
        Dim arrDiv As String() = Nothing
        Dim arrDiv2 As String() = Nothing
        Dim arrDiv3 As String() = Nothing
        Dim arrDiv4 As String() = Nothing
        Dim intidxDiv4 As Integer = -1

        Dim lngNTime As Long = 0
        Dim lngLastNTime As Long = 0
        Dim intSDate As Integer = 0
        Dim datLastLogontimestamp As DateTime = Now()
        Dim datBase As DateTime = CDate("1601/1/1")
        Dim strToday As String = Format(Now, "yyyyMMdd")
        Dim strEnclose As String = ""
        '指定ファイルの全ての行を読み込みます。
        '行は配列の要素で戻ります。
        Dim strAll() As String = Nothing
        Dim intIdx As Integer = -1

        Dim strKey As String = "Shift_JIS"
        Dim strSql As String = ""
        Dim strFieldSql As String = ""

        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim mydr As System.Data.OleDb.OleDbDataReader = Nothing

        Dim bolStartLine As Boolean = False
        Dim bolWorste As Boolean = False
        Dim strNothing As String = ""
        Dim imfNo As New minfRecNo
        Dim foo As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing

        CmdStop.Visible = True
        CmdStop.Enabled = True
        mbolStop = False

        objProgressBar.Visible = True

        Select Case CmbCharCode.Text.ToLower
            Case "sjis"
                strKey = "Shift_JIS"
            Case "utf8"
                strKey = mKEY_CODE_UTF8
            Case Else
                strKey = mKEY_CODE_UTF8
        End Select

        Try
            Cursor.Current = Cursors.WaitCursor

            Dim objEncoding As Encoding = If(strKey = mKEY_CODE_UTF8, Encoding.UTF8, Encoding.GetEncoding(strKey))
            foo = New Microsoft.VisualBasic.FileIO.TextFieldParser(strFile, objEncoding)

            Dim r As New System.IO.StreamReader(strFile, objEncoding)
            '(1) foo.TextFieldType
            'TextFieldType.Delimitedを指定すると区切り文字で区切られたファイルを読み込めます。
            'TextFieldType.FixedWidthを指定すると区切り文字なしで列の幅が固定されたファイルを読み込みます。
            '(2) foo.Delimiters
            '区切り文字を指定するには TextFieldParser.Delimiters プロパティをセットします。

            '先頭行から空白行までドキュメントと判断してスルー（メモリ節約）
            '文字区切りに設定している文字が見つかれば、文字区切りと判断
            Do
                strLine = r.ReadLine()  '1行読み込み
                If strLine = "" Then
                Else
                    intIdx = intIdx + 1
                    ReDim Preserve strAll(intIdx)
                    strAll(intIdx) = strLine
                    If mbolStop Then
                        Exit Do
                    Else
                        If intIdx = 1 Then
                            If strEnclose.Length = 0 Then
                                If strLine.IndexOf(vbTab) > -1 Then
                                    strEnclose = vbTab
                                Else
                                    strEnclose = ","
                                End If
                            Else
                            End If
                        End If
                    End If
                End If
            Loop Until strLine Is Nothing
            r.Close()

            If strAll Is Nothing Then
                Exit Try
            Else
                ' テーブルの初期化.
                If DeleteTables(strToday) = eRetCode.failed Then Exit Try

                myCommand.Connection = pDBConn

                foo.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                foo.SetDelimiters(strEnclose)

                '値の両端にあるダブルクォーテーションを読み込まない
                foo.HasFieldsEnclosedInQuotes = ChkChar34.Checked
                'フィールドの前後にあるスペースを削除しない
                foo.TrimWhiteSpace = False

                objProgressBar.Maximum = strAll.Length + 1
                objProgressBar.Minimum = 0
                objProgressBar.Value = 0

                While Not foo.EndOfData
                    If mbolStop Then
                        Exit While
                    Else
                        If (lngNTime Mod 100 <> 0) Then
                            Application.DoEvents()
                        End If
                        objProgressBar.Value = lngNTime

                        arrDiv = foo.ReadFields()   '1行の内で、区切り文字で区切ったフィールド値を配列で取得
                        'フィールド毎のデータをすべて取り込む
                        If bolWorste = False Then
                            strFieldSql = "項目取得先の番号決定"
                            pRetVal = SetDivToiNo(arrDiv, imfNo)
                            If pRetVal = eRetCode.failed Then
                                strSql = "解析処理でエラーがありました."
                                strSql = strSql + vbCrLf + "取込ファイルの形式が正しくありません."
                                MessageBox.Show(Me, strSql, _
                                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                bolStartLine = True
                                Exit While
                            End If
                            bolWorste = True
                            Continue While
                        Else
                        End If

                        For intCol = 0 To arrDiv.Length - 1
                            arrDiv(intCol) = arrDiv(intCol).Replace("'", "’")
                        Next
                        'ou=xxxxxx の format なのでxxxxxの箇所についての処理
                        If arrDiv(imfNo.iNo00).IndexOf("OU=") = -1 Then
                            strOu = ""
                        Else
                            intstrPos = arrDiv(imfNo.iNo00).IndexOf("OU=")
                            intstrNextPos = arrDiv(imfNo.iNo00).IndexOf(",", intstrPos + 1)
                            If (intstrNextPos - intstrPos - 3) > 0 Then
                                strOu = arrDiv(imfNo.iNo00).Substring(intstrPos + 3, intstrNextPos - intstrPos - 3)
                            Else
                                strOu = ""
                            End If
                        End If
                        strNothing = " InSert Into TEMP_CSVDE ( "
                        strNothing = strNothing + " ymd"                    '1
                        strNothing = strNothing + " ,DN"                    '1
                        strNothing = strNothing + " ,objectClass"           '1
                        strNothing = strNothing + " ,whenCreated"           '6
                        strNothing = strNothing + " ,whenChanged"           '7
                        strNothing = strNothing + " ,name"                  '13
                        strNothing = strNothing + " ,cn"                    '55
                        strNothing = strNothing + " ,description"           '56
                        strNothing = strNothing + " ,displayName"           '58
                        strNothing = strNothing + " ,sAMAccountName"        '71
                        strNothing = strNothing + " ,lastLogonTimestamp"    '81
                        strNothing = strNothing + " ,ou"                    '84
                        strNothing = strNothing + " ,info"                  '94
                        strNothing = strNothing + " ,mail"                  '117
                        strNothing = strNothing + " ,memberOf"              '118
                        strNothing = strNothing + " ,member"                '152
                        strNothing = strNothing + " ,sn"                    '153
                        strNothing = strNothing + " ,title"                 '155
                        strNothing = strNothing + " ,givenName"             '156
                        strNothing = strNothing + " ,department"            '157
                        strNothing = strNothing + " ,company"               '160
                        strNothing = strNothing + " ,userPrincipalName"             '160
                        strNothing = strNothing + " ,mDBOverQuotaLimit"     '166
                        strNothing = strNothing + " ,extensionAttribute1"     '167
                        strNothing = strNothing + " ) Values ("
                        '1
                        strNothing = strNothing + "  '" + strToday + "'"
                        '2 1
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo00).Trim + "'"
                        '2 1
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo01).Trim + "'"
                        '3 5
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo04).Trim + "'"
                        '4 6
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo05).Trim + "'"
                        '5 13
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo12).Trim + "'"
                        '6 54
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo54).Trim + "'"
                        '7 55
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo55).Trim + "'"
                        '8 57
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo57).Trim + "'"
                        '9 70
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo70).Trim + "'"
                        '10 80
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo80).Trim + "'"
                        '11 83
                        strNothing = strNothing + " ,'" + strOu.Trim + "'"
                        '12 93
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo83).Trim + "'"
                        '13 116
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo93).Trim + "'"
                        '14 116
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo116).Trim + "'"
                        '15 117
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo117).Trim + "'"
                        '16 151
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo151).Trim + "'"
                        '17 154
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo154).Trim + "'"
                        '18 156
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo156).Trim + "'"
                        '19 157
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo157).Trim + "'"
                        '20 158
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo158).Trim + "'"
                        '21 159
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo159).Trim + "'"
                        '22 165
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo165).Trim + "'"
                        '23 166
                        strNothing = strNothing + " ,'" + arrDiv(imfNo.iNo166).Trim + "'"

                        strNothing = strNothing + " ) "
                        strFieldSql = "TEMP_CSVDE.に格納"
                        myCommand.CommandText = strNothing
                        myCommand.ExecuteNonQuery()

                        '基本的はデータを取り込む
                        lngLastNTime = CLng(pIn2Number(arrDiv(imfNo.iNo80).Trim))
                        intSDate = CInt((lngLastNTime \ 864000000000))
                        datLastLogontimestamp = DateAdd(DateInterval.Day, intSDate, datBase)

                        If (arrDiv(imfNo.iNo01).Trim.ToLower = "user") Then
                            strFieldSql = "tmp_user.に格納"
                            pRetVal = inSertTempUserinfo(arrDiv, lngLastNTime, datLastLogontimestamp, strToday, imfNo)

                        ElseIf arrDiv(imfNo.iNo01).Trim.ToLower = "group" Then
                            strFieldSql = "tmp_group.に格納"
                            pRetVal = inSertTempGroupinfo(arrDiv, strToday, imfNo)

                        ElseIf arrDiv(imfNo.iNo01).Trim.ToLower = "computer" Then
                            strFieldSql = "tmp_computer.に格納"
                            pRetVal = inSertTempComputerinfo(arrDiv, lngLastNTime, datLastLogontimestamp, strToday, imfNo)

                        End If
                        If pRetVal = eRetCode.failed Then
                            bolStartLine = True
                            Exit While
                        End If
                        lngNTime = lngNTime + 1
                    End If

                End While

            End If


            If bolStartLine = True Then
                strSql = "解析処理でエラーがありました."
                strSql = strSql + vbCrLf + "[" + strFieldSql + "]でエラーがありました."
                strSql = strSql + vbCrLf + "処理を中止しました."
                MessageBox.Show(Me, strSql, _
                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ElseIf mbolStop = True Then
                strSql = "解析処理を中止しました."
                MessageBox.Show(Me, strSql, _
                                    "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                importCSVDEFileToFieldParser = inSertTempToMaster()
            End If

        Catch ex As Exception
            strSql = "処理エラーがありました."
            strSql = strSql + vbCrLf + " " + ex.Message
            strSql = strSql + vbCrLf + "のエラーがありました."
            MessageBox.Show(Me, strSql, _
                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If foo IsNot Nothing Then foo.Close()
            objProgressBar.Visible = False
            objProgressBar.Value = 0
            Cursor.Current = Cursors.Default
        End Try

        mbolStop = False
        CmdStop.Visible = False
        objProgressBar.Visible = False
        If (lngNTime > 0) Then
            lblPrevYmd.Text = Format(Now(), "yyyy/MM/dd HH:mm:ss")
        End If

    End Function

    Private Function SetDivToiNo(ByVal strDiv As String(), ByRef rinfNo As minfRecNo) As eRetCode
        '戻り値を-1(エラー)で初期化
        SetDivToiNo = basComm.eRetCode.failed
        Dim intCol As Integer = 0
        Dim intCount As Integer = 0

        For intCol = 0 To strDiv.Length - 1
            Select Case strDiv(intCol).ToLower
                Case "dn" ' 00
                    rinfNo.iNo00 = intCol : intCount = intCount + 1
                Case "objectclass" ' 01 2,
                    rinfNo.iNo01 = intCol : intCount = intCount + 1
                Case "whencreated" ' 04 6
                    rinfNo.iNo04 = intCol : intCount = intCount + 1
                Case "whenchanged" ' 05 7
                    rinfNo.iNo05 = intCol : intCount = intCount + 1
                Case "name" ' 12 16
                    rinfNo.iNo12 = intCol : intCount = intCount + 1
                Case "cn" ' 54 71
                    rinfNo.iNo54 = intCol : intCount = intCount + 1
                Case "description" ' 55 72
                    rinfNo.iNo55 = intCol : intCount = intCount + 1
                Case "displayname" ' 57 96
                    rinfNo.iNo57 = intCol : intCount = intCount + 1
                Case "samaccountname" ' 70 106
                    rinfNo.iNo70 = intCol : intCount = intCount + 1
                Case "lastlogontimestamp" ' 80 110
                    rinfNo.iNo80 = intCol : intCount = intCount + 1
                Case "info" ' 83 113
                    rinfNo.iNo83 = intCol : intCount = intCount + 1
                Case "mail" ' 93 125
                    rinfNo.iNo93 = intCol : intCount = intCount + 1
                Case "memberof" ' 116 175
                    rinfNo.iNo116 = intCol : intCount = intCount + 1
                Case "member" ' 117 176
                    rinfNo.iNo117 = intCol : intCount = intCount + 1
                Case "userparameters" ' 151 231
                    rinfNo.iNo151 = intCol : intCount = intCount + 1
                Case "msnpallowdialin" ' 152
                    rinfNo.iNo152 = intCol : intCount = intCount + 1
                Case "title" ' 154 253
                    rinfNo.iNo154 = intCol : intCount = intCount + 1
                Case "usercertificate" ' 155 254
                    rinfNo.iNo155 = intCol : intCount = intCount + 1
                Case "givenname" ' 156 256
                    rinfNo.iNo156 = intCol : intCount = intCount + 1
                Case "department" ' 157 295
                    rinfNo.iNo157 = intCol : intCount = intCount + 1
                Case "company" ' 158 296
                    rinfNo.iNo158 = intCol : intCount = intCount + 1
                Case "mdbstoragequota" ' 159
                    rinfNo.iNo159 = intCol : intCount = intCount + 1
                Case "mdboverquotalimit"   ' 165 363
                    rinfNo.iNo165 = intCol : intCount = intCount + 1
                Case "extensionattribute1"   ' 166 363
                    rinfNo.iNo166 = intCol : intCount = intCount + 1
            End Select
        Next
        If intCount = 24 Then
            SetDivToiNo = basComm.eRetCode.ok
        Else
            SetDivToiNo = basComm.eRetCode.failed
        End If

    End Function

    Private Function DeleteTables(ByVal strYMD As String) As eRetCode
        '戻り値を-1(エラー)で初期化
        DeleteTables = basComm.eRetCode.failed

        Dim strSql As String = ""
        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim mydr As System.Data.OleDb.OleDbDataReader = Nothing
        Dim strErrMsg As String = ""    'エラーメッセージ

        Try
            myCommand.Connection = pDBConn

            strSql = "Delete From TEMP_CSVDE"
            myCommand.CommandText = strSql
            myCommand.ExecuteNonQuery()
            strSql = "Delete From tmp_user"
            myCommand.CommandText = strSql
            myCommand.ExecuteNonQuery()
            strSql = "Delete From tmp_usergroup"
            myCommand.CommandText = strSql
            myCommand.ExecuteNonQuery()
            strSql = "Delete From tmp_group"
            myCommand.CommandText = strSql
            myCommand.ExecuteNonQuery()
            strSql = "Delete From tmp_computer"
            myCommand.CommandText = strSql
            myCommand.ExecuteNonQuery()
            DeleteTables = basComm.eRetCode.ok

        Catch ex As Exception
            strErrMsg = "DeleteTables.で処理エラーがありました."
            strErrMsg = strErrMsg + vbCrLf + " " + ex.Message
            strErrMsg = strErrMsg + vbCrLf + "のエラーがありました."
            MessageBox.Show(Me, strErrMsg, _
                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally

        End Try
    End Function

    Private Function GetUserCount() As Integer
        GetUserCount = 0

        Dim strSql As String = ""
        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim mydr As System.Data.OleDb.OleDbDataReader = Nothing
        Dim strErrMsg As String = ""    'エラーメッセージ

        Try
            myCommand.Connection = pDBConn

            strSql = "Select "
            strSql = strSql + " count(*) as 件数 "
            strSql = strSql + " FROM m_user As m"
            myCommand.CommandText = strSql
            mydr = myCommand.ExecuteReader

            If mydr.HasRows = False Then
                Exit Function
            End If
            mydr.Read()
            GetUserCount = pIn2Number(mydr("件数"))
            mydr.Close()

        Catch ex As Exception
            strErrMsg = "ChkUserCount.で処理エラーがありました."
            strErrMsg = strErrMsg + vbCrLf + " " + ex.Message
            strErrMsg = strErrMsg + vbCrLf + "のエラーがありました."
            MessageBox.Show(Me, strErrMsg, _
                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally

        End Try
    End Function

    Private Function inSertTempComputerinfo(ByVal strDiv As String(), ByVal lngNTtime As Long, ByVal datLastLogOn As Date, _
                                            ByVal strymd As String, ByVal infNo As minfRecNo) As eRetCode
        '戻り値を-1(エラー)で初期化
        inSertTempComputerinfo = basComm.eRetCode.failed

        Dim strSql As String = ""
        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim mydr As System.Data.OleDb.OleDbDataReader = Nothing
        Dim strErrMsg As String = ""    'エラーメッセージ

        Dim arrDiv2 As String() = Nothing
        Dim strOU As String = ""
        Dim intLoop As Integer = 0

        Try
            myCommand.Connection = pDBConn
            arrDiv2 = strDiv(infNo.iNo00).Split(New Char() {","c}) ' 00
            For intLoop = 0 To arrDiv2.Length - 1
                If arrDiv2(intLoop).IndexOf("OU=") = 0 Then
                    If strOU.Length = 0 Then
                        If arrDiv2(intLoop).Length = 0 Then
                            strOU = "<設定なし>"
                        Else
                            strOU = arrDiv2(intLoop).Replace("OU=", "")
                        End If
                    End If
                End If
            Next

            strSql = " InSert Into tmp_computer ( "
            strSql = strSql + "  ymd"
            strSql = strSql + " ,computerName"
            strSql = strSql + " ,lastLogonTimestamp"
            strSql = strSql + " ,lastLogonymd"
            strSql = strSql + " ,OU"
            strSql = strSql + " ) Values ("
            strSql = strSql + "  '" + strymd + "'"
            strSql = strSql + " ,'" + strDiv(infNo.iNo54).Trim + "'"
            strSql = strSql + " ,'" + strDiv(infNo.iNo80).Trim + "'"
            If lngNTtime = 0 Then
                strSql = strSql + " , null "
            Else
                strSql = strSql + " ,'" + Format(datLastLogOn, "yyyy/MM/dd") + "'"
            End If
            strSql = strSql + " ,'" + strOU.Trim + "'"
            strSql = strSql + " ) "

            myCommand.CommandText = strSql
            myCommand.ExecuteNonQuery()
            inSertTempComputerinfo = basComm.eRetCode.ok

        Catch ex As Exception
            strErrMsg = "inSertTempComputerinfo.で処理エラーがありました."
            strErrMsg = strErrMsg + vbCrLf + " " + ex.Message
            strErrMsg = strErrMsg + vbCrLf + "のエラーがありました."
            MessageBox.Show(Me, strErrMsg, _
                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally

        End Try

    End Function

    Private Function inSertTempUserinfo(ByVal strDiv As String(), ByVal lngNTtime As Long, ByVal datLastLogOn As Date, _
                                            ByVal strYmd As String, ByVal infNo As minfRecNo) As eRetCode
        '戻り値を-1(エラー)で初期化
        inSertTempUserinfo = basComm.eRetCode.failed

        Dim strSql As String = ""
        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim mydr As System.Data.OleDb.OleDbDataReader = Nothing
        Dim strErrMsg As String = ""    'エラーメッセージ

        Dim strDepartment As String = ""
        Dim arrDiv As String() = Nothing
        Dim arrDiv2 As String() = Nothing
        Dim arrDiv4 As String() = Nothing
        Dim strUserDN As String = strDiv(infNo.iNo157).Trim
        Dim strDomain As String = ""
        Dim intNoGp As Integer = -1
        Dim intFor As Integer = 0

        If strDiv(infNo.iNo70).Trim.Length = 0 Then
            inSertTempUserinfo = basComm.eRetCode.ok
        Else
            Try
                myCommand.Connection = pDBConn
                strDepartment = ""
                intNoGp = -1
                ReDim arrDiv(0)
                arrDiv(0) = ""
                arrDiv2 = strUserDN.Split(New Char() {":"c})    '区切り
                If arrDiv2.Length = 2 Then
                    strDomain = arrDiv2(0)
                Else
                    strDomain = "-"
                End If
                arrDiv2 = strDiv(infNo.iNo00).Split(New Char() {","c}) ' 00
                For intFor = 0 To arrDiv2.Length - 1
                    If arrDiv2(intFor).IndexOf("OU=") = 0 Then
                        If strDepartment.Length = 0 Then
                            If arrDiv2(intFor).Length = 0 Then
                                strDepartment = "<設定なし>"
                            Else
                                strDepartment = arrDiv2(intFor).Replace("OU=", "")
                            End If
                        End If
                    End If
                Next

                If strDiv(infNo.iNo116).Trim.Length = 0 Then
                    ReDim arrDiv(0)
                    arrDiv(0) = "なし"
                    intNoGp = 0
                Else
                    arrDiv2 = strDiv(infNo.iNo116).Split(New Char() {","c}) ' 00
                    For intFor = 0 To arrDiv2.Length - 1
                        If arrDiv2(intFor).IndexOf("CN=") = 0 Then
                            pAddArrange2Moji(arrDiv2(intFor).Replace("CN=", ""), arrDiv)
                        Else
                            If arrDiv2(intFor).IndexOf("DC=") = 0 Then
                                arrDiv4 = arrDiv2(intFor).Split(New Char() {";"c})
                                If arrDiv4.Length = 2 Then
                                    If arrDiv4(1).IndexOf("CN=") = 0 Then
                                        pAddArrange2Moji(arrDiv4(1).Replace("CN=", ""), arrDiv)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                For intFor = 0 To arrDiv.Length - 1
                    If arrDiv(intFor).Length = 0 Then
                    Else
                        strSql = " InSert Into tmp_usergroup ( "
                        strSql = strSql + "  ymd"
                        strSql = strSql + " ,AccountName"
                        strSql = strSql + " ,groupName"
                        strSql = strSql + " ) Values ("
                        strSql = strSql + "  '" + strYmd + "'"
                        strSql = strSql + " ,'" + strDiv(infNo.iNo70).Trim + "'"
                        strSql = strSql + " ,'" + arrDiv(intFor) + "'"
                        strSql = strSql + " ) "

                        myCommand.CommandText = strSql
                        myCommand.ExecuteNonQuery()
                    End If
                Next

                Dim strName As String = strDiv(infNo.iNo57).Trim

                strName = strName.Replace(" ", "")
                strName = strName.Replace("　", "")
                strSql = " InSert Into tmp_user ( "
                strSql = strSql + "  ymd"
                strSql = strSql + " ,AccountName"
                strSql = strSql + " ,displayName"
                strSql = strSql + " ,lastLogonTimestamp"
                strSql = strSql + " ,lastLogonymd "
                strSql = strSql + " ,mail"
                strSql = strSql + " ,memberOf"
                strSql = strSql + " ,sn"
                strSql = strSql + " ,title"
                strSql = strSql + " ,department"
                strSql = strSql + " ,company"
                strSql = strSql + " ,userPrincipalName"
                strSql = strSql + " ,extensionAttribute1"
                strSql = strSql + " ,OU "
                strSql = strSql + " ,displayNamesp "
                strSql = strSql + " ) Values ("
                strSql = strSql + "  '" + strYmd + "'"                   '1
                strSql = strSql + " ,'" + strDiv(infNo.iNo70).Trim + "'" '2
                strSql = strSql + " ,'" + strDiv(infNo.iNo57).Trim + "'" '3
                strSql = strSql + " ,'" + strDiv(infNo.iNo80).Trim + "'" '4
                If lngNTtime = 0 Then
                    strSql = strSql + " , null "
                Else
                    strSql = strSql + " ,'" + Format(datLastLogOn, "yyyy/MM/dd") + "'"
                End If
                strSql = strSql + " ,'" + strDiv(infNo.iNo93).Trim + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNo116).Trim + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNo54).Trim + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNo154).Trim + "'"
                strSql = strSql + " ,'" + strUserDN + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNo158).Trim + "'"
                strSql = strSql + " ,'" + strDomain + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNo166).Trim + "'"
                strSql = strSql + " ,'" + strDepartment + "'"
                strSql = strSql + " ,'" + strName + "'"
                strSql = strSql + " ) "

                myCommand.CommandText = strSql
                myCommand.ExecuteNonQuery()
                inSertTempUserinfo = basComm.eRetCode.ok

            Catch ex As Exception
                strErrMsg = "inSertTempUserinfo.で処理エラーがありました."
                strErrMsg = strErrMsg + vbCrLf + " " + ex.Message
                strErrMsg = strErrMsg + vbCrLf + "のエラーがありました."
                MessageBox.Show(Me, strErrMsg, _
                                "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally

            End Try
        End If

    End Function

End Class
