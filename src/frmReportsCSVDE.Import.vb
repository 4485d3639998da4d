Option Strict Off
Option Explicit On

Imports System.Text     ' 文字コード判定用
Imports System.IO       ' 標準文字コード取得用
Imports System.Data.OleDb
Imports galveNo.basComm

Partial Public Class frmReportsCSVDE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Key that stands for UTF-8. When strKey equals it, Encoding.UTF8 is used directly instead of
    ''' looking an encoding up by name. Any combo box choice other than "sjis" ends up here.
    ''' </summary>
    Private Const mKEY_CODE_UTF8 As String = "UTF8"     ' UTF8をキー情報として保持.

    ''' <summary>
    ''' 取込ファイルの各項目が何列目にあるか (SetDivToiNo が見出し行から決める)
    ''' </summary>
    Public Structure minfRecNo
        ''' <summary>
        ''' Each field holds a zero-based index into the array that ReadFields returns. SetDivToiNo
        ''' must set all 24 before any data row is indexed, because a field left at its default of 0
        ''' would quietly read the first column.
        ''' </summary>
        Dim iNoDN As Integer, iNoObjectClass As Integer, iNoWhenCreated As Integer, iNoWhenChanged As Integer, iNoName As Integer, iNoCN As Integer
        Dim iNoDescription As Integer, iNoDisplayName As Integer, iNoSAMAccountName As Integer, iNoLastLogonTimestamp As Integer, iNoInfo As Integer, iNoMail As Integer
        Dim iNoMemberOf As Integer, iNoMember As Integer, iNoUserParameters As Integer, iNoMsNPAllowDialin As Integer, iNoTitle As Integer, iNoUserCertificate As Integer
        Dim iNoGivenName As Integer, iNoDepartment As Integer, iNoCompany As Integer, iNoMDBStorageQuota As Integer, iNoMDBOverQuotaLimit As Integer, iNoExtensionAttribute1 As Integer
    End Structure

    ''' <summary>
    ''' CSVDEファイルを取り込み
    ''' </summary>
    Private Function importCSVDEFileToFieldParser(ByVal strFile As String) As eRetCode
        '戻り値を-1(エラー)で初期化
        importCSVDEFileToFieldParser = basComm.eRetCode.failed

        '最初読込データカウント
        Dim strLine As String = ""
        Dim intCol As Integer = 0
        Dim intstrPos As Integer = 0
        Dim intstrNextPos As Integer = 0
        ' First OU component of the current row's DN. It is worked out again for each data row and
        ' stored in the ou column of TEMP_CSVDE.
        Dim strOu As String = ""
        '区切り文字群
        Dim arrDiv As String() = Nothing

        ' Number of data rows fully processed. It drives the progress bar, decides when DoEvents
        ' runs, and decides whether lblPrevYmd is updated at the end.
        Dim lngNTime As Long = 0
        ' Raw lastLogonTimestamp, a count of 100-nanosecond intervals since 1601-01-01. That is
        ' why datBase below is 1601/1/1.
        Dim lngLastNTime As Long = 0
        Dim intSDate As Integer = 0
        Dim datLastLogontimestamp As DateTime = Now()
        Dim datBase As DateTime = CDate("1601/1/1")
        ' yyyyMMdd stamp written into the ymd column of every row this run inserts, e.g. a run on
        ' 2 March gives the same 8-digit value for all rows. It is also passed to DeleteTables.
        Dim strToday As String = Format(Now, "yyyyMMdd")
        Dim strDelimiter As String = ""
        '指定ファイルの全ての行を読み込みます。
        '行は配列の要素で戻ります。
        Dim strAll() As String = Nothing
        ' Starts at -1 so the first kept line lands at index 0 after the increment.
        Dim intIdx As Integer = -1

        Dim strKey As String = "Shift_JIS"
        Dim strMsg As String = ""
        Dim strWork As String = ""

        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand

        Dim bolError As Boolean = False
        ' Stays False until the first parsed record has been used as the header.
        Dim bolHeaderRead As Boolean = False
        Dim strSql As String = ""
        ' Filled ByRef by SetDivToiNo from the header, then passed by value to each insert helper.
        Dim infNo As New minfRecNo
        Dim objParser As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing

        ' The stop button and mbolStop are set up before any reading. Both read loops poll
        ' mbolStop, and clearing it here keeps a stop left over from an earlier run from ending
        ' this one at once.
        CmdStop.Visible = True
        CmdStop.Enabled = True
        mbolStop = False

        objProgressBar.Visible = True

        ' The encoding is chosen from the combo text, compared in lower case. "SJIS" or "sjis"
        ' gives Shift_JIS; "UTF8", a blank box or any other text gives UTF-8.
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

            ' The parser and the pre-scan reader get the same Encoding object, so both decode the
            ' file identically.
            Dim objEncoding As Encoding = If(strKey = mKEY_CODE_UTF8, Encoding.UTF8, Encoding.GetEncoding(strKey))
            objParser = New Microsoft.VisualBasic.FileIO.TextFieldParser(strFile, objEncoding)

            ' A separate reader makes a full first pass. It collects the non-blank lines to size
            ' the progress bar and to detect the delimiter. The parser later reads the file again
            ' from its own start.
            Dim sr As New System.IO.StreamReader(strFile, objEncoding)
            '(1) objParser.TextFieldType
            'TextFieldType.Delimitedを指定すると区切り文字で区切られたファイルを読み込めます。
            'TextFieldType.FixedWidthを指定すると区切り文字なしで列の幅が固定されたファイルを読み込みます。
            '(2) objParser.Delimiters
            '区切り文字を指定するには TextFieldParser.Delimiters プロパティをセットします。

            '先頭行から空白行までドキュメントと判断してスルー（メモリ節約）
            '文字区切りに設定している文字が見つかれば、文字区切りと判断
            Do
                ' ReadLine returns Nothing at end of file. VB string comparison treats Nothing as
                ' equal to "", so blank lines and end of file both take the empty branch and are
                ' not stored. The Loop Until test then ends the loop only at end of file.
                strLine = sr.ReadLine()  '1行読み込み
                If strLine = "" Then
                Else
                    intIdx = intIdx + 1
                    ReDim Preserve strAll(intIdx)
                    strAll(intIdx) = strLine
                    If mbolStop Then
                        Exit Do
                    Else
                        ' Index 1 is the second non-blank line, the first after the header. A tab
                        ' anywhere in it selects tab-delimited; otherwise comma is used. A file
                        ' with only one non-blank line leaves strDelimiter empty.
                        If intIdx = 1 Then
                            If strDelimiter.Length = 0 Then
                                If strLine.IndexOf(vbTab) > -1 Then
                                    strDelimiter = vbTab
                                Else
                                    strDelimiter = ","
                                End If
                            Else
                            End If
                        End If
                    End If
                End If
            Loop Until strLine Is Nothing
            ' Only the pre-scan reader is closed here. objParser, created earlier, has not
            ' consumed anything yet, so it still starts at the first line.
            sr.Close()

            ' With no non-blank lines the Try is left with the result still failed. This happens
            ' before DeleteTables, so the existing temp table contents stay as they were.
            If strAll Is Nothing Then
                Exit Try
            Else
                ' テーブルの初期化.
                If DeleteTables(strToday) = eRetCode.failed Then Exit Try

                ' This one command is reused for every TEMP_CSVDE insert. The helper methods build
                ' their own commands on the same pDBConn.
                myCommand.Connection = pDBConn

                objParser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                ' The field type and delimiter must be set before the first ReadFields call, since
                ' the parser has not started reading yet.
                objParser.SetDelimiters(strDelimiter)

                '値の両端にあるダブルクォーテーションを読み込まない
                objParser.HasFieldsEnclosedInQuotes = ChkChar34.Checked
                'フィールドの前後にあるスペースを削除しない
                objParser.TrimWhiteSpace = False

                ' Maximum is the non-blank line count plus one. lngNTime counts only data rows,
                ' which number at most strAll.Length - 1, so Value stays in range. Example: a
                ' header plus 100 rows gives Maximum 102, and Value reaches 99 before the last row
                ' is read.
                objProgressBar.Maximum = strAll.Length + 1
                objProgressBar.Minimum = 0
                objProgressBar.Value = 0

                While Not objParser.EndOfData
                    If mbolStop Then
                        Exit While
                    Else
                        ' Pumps window messages so a click on CmdStop can set mbolStop and the bar
                        ' can repaint. It is skipped whenever lngNTime is a multiple of 100,
                        ' including 0 while the header is being read.
                        If (lngNTime Mod 100 <> 0) Then
                            Application.DoEvents()
                        End If
                        ' Value is set before the row is read, so the bar shows rows already
                        ' completed.
                        objProgressBar.Value = lngNTime

                        ' TextFieldParser skips blank lines by itself. When
                        ' HasFieldsEnclosedInQuotes is on, a quoted field may contain the
                        ' delimiter.
                        arrDiv = objParser.ReadFields()   '1行の内で、区切り文字で区切ったフィールド値を配列で取得
                        'フィールド毎のデータをすべて取り込む
                        If bolHeaderRead = False Then
                            strWork = "項目取得先の番号決定"
                            ' The first record is treated as the header. Columns may come in any
                            ' order, as long as all 24 expected names appear in it.
                            pRetVal = SetDivToiNo(arrDiv, infNo)
                            If pRetVal = eRetCode.failed Then
                                strMsg = "解析処理でエラーがありました."
                                strMsg = strMsg + vbCrLf + "取込ファイルの形式が正しくありません."
                                MessageBox.Show(Me, strMsg, _
                                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                bolError = True
                                Exit While
                            End If
                            bolHeaderRead = True
                            ' The header row is not inserted, and lngNTime is not advanced for it.
                            Continue While
                        Else
                        End If

                        ' Every ASCII apostrophe in every field becomes ’ before the values are
                        ' wrapped in single quotes below, so an apostrophe in the data does not
                        ' end a SQL literal early. Stored values therefore differ from the file
                        ' wherever they contained an apostrophe. The helpers receive this
                        ' already-replaced array.
                        For intCol = 0 To arrDiv.Length - 1
                            arrDiv(intCol) = arrDiv(intCol).Replace("'", "’")
                        Next
                        'ou=xxxxxx の format なのでxxxxxの箇所についての処理
                        If arrDiv(infNo.iNoDN).IndexOf("OU=") = -1 Then
                            strOu = ""
                        Else
                            ' Takes the text between the first "OU=" and the next comma. Example:
                            ' "CN=PC01,OU=Sales,DC=corp" gives a position of 8 and a next comma at
                            ' 16. The length is 16-8-3=5, so the result is "Sales".
                            intstrPos = arrDiv(infNo.iNoDN).IndexOf("OU=")
                            intstrNextPos = arrDiv(infNo.iNoDN).IndexOf(",", intstrPos + 1)
                            ' If no comma follows the OU, IndexOf returns -1, the length comes out
                            ' negative, and strOu is "". "OU=," gives a length of 0 and also "".
                            ' The search is case-sensitive, so "ou=" is never found.
                            If (intstrNextPos - intstrPos - 3) > 0 Then
                                strOu = arrDiv(infNo.iNoDN).Substring(intstrPos + 3, intstrNextPos - intstrPos - 3)
                            Else
                                strOu = ""
                            End If
                        End If
                        ' Columns and values are matched by position, not by name. The 24 names
                        ' here must stay in step with the 24 values below. As written, the sn
                        ' position receives the userParameters field and userPrincipalName
                        ' receives the mDBStorageQuota field.
                        strSql = " InSert Into TEMP_CSVDE ( "
                        strSql = strSql + " ymd"                    '1
                        strSql = strSql + " ,DN"                    '1
                        strSql = strSql + " ,objectClass"           '1
                        strSql = strSql + " ,whenCreated"           '6
                        strSql = strSql + " ,whenChanged"           '7
                        strSql = strSql + " ,name"                  '13
                        strSql = strSql + " ,cn"                    '55
                        strSql = strSql + " ,description"           '56
                        strSql = strSql + " ,displayName"           '58
                        strSql = strSql + " ,sAMAccountName"        '71
                        strSql = strSql + " ,lastLogonTimestamp"    '81
                        strSql = strSql + " ,ou"                    '84
                        strSql = strSql + " ,info"                  '94
                        strSql = strSql + " ,mail"                  '117
                        strSql = strSql + " ,memberOf"              '118
                        strSql = strSql + " ,member"                '152
                        strSql = strSql + " ,sn"                    '153
                        strSql = strSql + " ,title"                 '155
                        strSql = strSql + " ,givenName"             '156
                        strSql = strSql + " ,department"            '157
                        strSql = strSql + " ,company"               '160
                        strSql = strSql + " ,userPrincipalName"             '160
                        strSql = strSql + " ,mDBOverQuotaLimit"     '166
                        strSql = strSql + " ,extensionAttribute1"     '167
                        strSql = strSql + " ) Values ("
                        '1
                        strSql = strSql + "  '" + strToday + "'"
                        '2 1
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoDN).Trim + "'"
                        '2 1
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoObjectClass).Trim + "'"
                        '3 5
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoWhenCreated).Trim + "'"
                        '4 6
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoWhenChanged).Trim + "'"
                        '5 13
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoName).Trim + "'"
                        '6 54
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoCN).Trim + "'"
                        '7 55
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoDescription).Trim + "'"
                        '8 57
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoDisplayName).Trim + "'"
                        '9 70
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoSAMAccountName).Trim + "'"
                        '10 80
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoLastLogonTimestamp).Trim + "'"
                        '11 83
                        strSql = strSql + " ,'" + strOu.Trim + "'"
                        '12 93
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoInfo).Trim + "'"
                        '13 116
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoMail).Trim + "'"
                        '14 116
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoMemberOf).Trim + "'"
                        '15 117
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoMember).Trim + "'"
                        '16 151
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoUserParameters).Trim + "'"
                        '17 154
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoTitle).Trim + "'"
                        '18 156
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoGivenName).Trim + "'"
                        '19 157
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoDepartment).Trim + "'"
                        '20 158
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoCompany).Trim + "'"
                        '21 159
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoMDBStorageQuota).Trim + "'"
                        '22 165
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoMDBOverQuotaLimit).Trim + "'"
                        '23 166
                        strSql = strSql + " ,'" + arrDiv(infNo.iNoExtensionAttribute1).Trim + "'"

                        strSql = strSql + " ) "
                        strWork = "TEMP_CSVDE.に格納"
                        ' Each row is inserted as soon as it is parsed. An exception here goes to
                        ' the Catch block, whose message does not include strWork.
                        myCommand.CommandText = strSql
                        myCommand.ExecuteNonQuery()

                        '基本的はデータを取り込む
                        lngLastNTime = CLng(pIn2Number(arrDiv(infNo.iNoLastLogonTimestamp).Trim))
                        ' Integer division by TimeSpan.TicksPerDay (864,000,000,000 intervals)
                        ' gives whole days since 1601-01-01. Example: 1,728,000,000,000 becomes 2
                        ' days, so the date is 1601/1/3. A raw value of 0 leaves the date at
                        ' 1601/1/1, and the helpers then write null instead.
                        intSDate = CInt(lngLastNTime \ TimeSpan.TicksPerDay)
                        ' DateAdd adds whole days only, so the time of day is dropped.
                        datLastLogontimestamp = DateAdd(DateInterval.Day, intSDate, datBase)

                        ' Dispatch is on the trimmed, lower-cased objectClass field. Other classes
                        ' get only their TEMP_CSVDE row. In that case pRetVal keeps the ok from
                        ' the previous step, since any failure has already left the loop.
                        If (arrDiv(infNo.iNoObjectClass).Trim.ToLower = "user") Then
                            strWork = "tmp_user.に格納"
                            pRetVal = inSertTempUserinfo(arrDiv, lngLastNTime, datLastLogontimestamp, strToday, infNo)

                        ElseIf arrDiv(infNo.iNoObjectClass).Trim.ToLower = "group" Then
                            strWork = "tmp_group.に格納"
                            pRetVal = inSertTempGroupinfo(arrDiv, strToday, infNo)

                        ElseIf arrDiv(infNo.iNoObjectClass).Trim.ToLower = "computer" Then
                            strWork = "tmp_computer.に格納"
                            pRetVal = inSertTempComputerinfo(arrDiv, lngLastNTime, datLastLogontimestamp, strToday, infNo)

                        End If
                        ' A failed helper has already shown its own message. Leaving the loop here
                        ' leads to a second, summary message naming the step in strWork.
                        If pRetVal = eRetCode.failed Then
                            bolError = True
                            Exit While
                        End If
                        ' A row is counted only after its TEMP_CSVDE insert and its class-specific
                        ' insert have both succeeded.
                        lngNTime = lngNTime + 1
                    End If

                End While

            End If


            ' The checks go in order: error first, then stop. Only a run that read every row
            ' without error reaches inSertTempToMaster, and its result becomes this function's
            ' return value. Every other path returns failed.
            If bolError = True Then
                strMsg = "解析処理でエラーがありました."
                strMsg = strMsg + vbCrLf + "[" + strWork + "]でエラーがありました."
                strMsg = strMsg + vbCrLf + "処理を中止しました."
                MessageBox.Show(Me, strMsg, _
                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ElseIf mbolStop = True Then
                strMsg = "解析処理を中止しました."
                MessageBox.Show(Me, strMsg, _
                                    "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                importCSVDEFileToFieldParser = inSertTempToMaster()
            End If

        Catch ex As Exception
            ' Covers exceptions from opening or parsing the file and from any insert run directly
            ' in this method. The return value stays failed.
            strMsg = "処理エラーがありました."
            strMsg = strMsg + vbCrLf + " " + ex.Message
            strMsg = strMsg + vbCrLf + "のエラーがありました."
            MessageBox.Show(Me, strMsg, _
                            "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' The parser is closed and the progress bar and cursor reset on every path, including
            ' after an exception.
            If objParser IsNot Nothing Then objParser.Close()
            objProgressBar.Visible = False
            objProgressBar.Value = 0
            Cursor.Current = Cursors.Default
        End Try

        ' Runs after the Try on every path. lblPrevYmd gets the current time whenever at least one
        ' data row was processed, even if the run was later stopped or failed.
        mbolStop = False
        CmdStop.Visible = False
        objProgressBar.Visible = False
        If (lngNTime > 0) Then
            lblPrevYmd.Text = Format(Now(), "yyyy/MM/dd HH:mm:ss")
        End If

    End Function

    ''' <summary>
    ''' Maps header names to column indexes in rinfNo. Names are compared case-insensitively but not
    ''' trimmed, and unknown names are ignored. Success needs exactly 24 matches. A repeated name
    ''' counts each time it appears, and its last position wins.
    ''' </summary>
    Private Function SetDivToiNo(ByVal strDiv As String(), ByRef rinfNo As minfRecNo) As eRetCode
        '戻り値を-1(エラー)で初期化
        SetDivToiNo = basComm.eRetCode.failed
        Dim intCol As Integer = 0
        Dim intCount As Integer = 0

        ' The loop index is the zero-based field position, which ReadFields uses for every later
        ' record.
        For intCol = 0 To strDiv.Length - 1
            Select Case strDiv(intCol).ToLower
                Case "dn" ' 00
                    rinfNo.iNoDN = intCol : intCount = intCount + 1
                Case "objectclass" ' 01 2,
                    rinfNo.iNoObjectClass = intCol : intCount = intCount + 1
                Case "whencreated" ' 04 6
                    rinfNo.iNoWhenCreated = intCol : intCount = intCount + 1
                Case "whenchanged" ' 05 7
                    rinfNo.iNoWhenChanged = intCol : intCount = intCount + 1
                Case "name" ' 12 16
                    rinfNo.iNoName = intCol : intCount = intCount + 1
                Case "cn" ' 54 71
                    rinfNo.iNoCN = intCol : intCount = intCount + 1
                Case "description" ' 55 72
                    rinfNo.iNoDescription = intCol : intCount = intCount + 1
                Case "displayname" ' 57 96
                    rinfNo.iNoDisplayName = intCol : intCount = intCount + 1
                Case "samaccountname" ' 70 106
                    rinfNo.iNoSAMAccountName = intCol : intCount = intCount + 1
                Case "lastlogontimestamp" ' 80 110
                    rinfNo.iNoLastLogonTimestamp = intCol : intCount = intCount + 1
                Case "info" ' 83 113
                    rinfNo.iNoInfo = intCol : intCount = intCount + 1
                Case "mail" ' 93 125
                    rinfNo.iNoMail = intCol : intCount = intCount + 1
                Case "memberof" ' 116 175
                    rinfNo.iNoMemberOf = intCol : intCount = intCount + 1
                Case "member" ' 117 176
                    rinfNo.iNoMember = intCol : intCount = intCount + 1
                Case "userparameters" ' 151 231
                    rinfNo.iNoUserParameters = intCol : intCount = intCount + 1
                Case "msnpallowdialin" ' 152
                    rinfNo.iNoMsNPAllowDialin = intCol : intCount = intCount + 1
                Case "title" ' 154 253
                    rinfNo.iNoTitle = intCol : intCount = intCount + 1
                Case "usercertificate" ' 155 254
                    rinfNo.iNoUserCertificate = intCol : intCount = intCount + 1
                Case "givenname" ' 156 256
                    rinfNo.iNoGivenName = intCol : intCount = intCount + 1
                Case "department" ' 157 295
                    rinfNo.iNoDepartment = intCol : intCount = intCount + 1
                Case "company" ' 158 296
                    rinfNo.iNoCompany = intCol : intCount = intCount + 1
                Case "mdbstoragequota" ' 159
                    rinfNo.iNoMDBStorageQuota = intCol : intCount = intCount + 1
                Case "mdboverquotalimit"   ' 165 363
                    rinfNo.iNoMDBOverQuotaLimit = intCol : intCount = intCount + 1
                Case "extensionattribute1"   ' 166 363
                    rinfNo.iNoExtensionAttribute1 = intCol : intCount = intCount + 1
            End Select
        Next
        ' 24 is the number of Case branches above, so a header missing any one of them fails.
        If intCount = 24 Then
            SetDivToiNo = basComm.eRetCode.ok
        Else
            SetDivToiNo = basComm.eRetCode.failed
        End If

    End Function

    ''' <summary>
    ''' Empties the five staging tables one after another. The caller stops when this returns
    ''' failed, so parsing never starts over partly cleared tables.
    ''' </summary>
    Private Function DeleteTables(ByVal strYMD As String) As eRetCode
        '戻り値を-1(エラー)で初期化
        DeleteTables = basComm.eRetCode.failed

        Dim strSql As String = ""
        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim strErrMsg As String = ""    'エラーメッセージ

        Try
            myCommand.Connection = pDBConn

            ' Each statement runs on its own. If one throws, the tables before it are already
            ' empty, the ones after it are untouched, a message is shown and failed is returned.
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

    ''' <summary>
    ''' Returns the number of rows in m_user, or 0 when the reader has no rows or an error occurs.
    ''' On error a message is also shown.
    ''' </summary>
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
            ' Reads the count through its alias 件数 and passes it through pIn2Number before
            ' returning it.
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

    ''' <summary>
    ''' Writes one tmp_computer row for a computer record. lastLogonymd is null when the raw
    ''' timestamp is 0, and otherwise holds the converted date as yyyy/MM/dd.
    ''' </summary>
    Private Function inSertTempComputerinfo(ByVal strDiv As String(), ByVal lngNTtime As Long, ByVal datLastLogOn As Date, _
                                            ByVal strymd As String, ByVal infNo As minfRecNo) As eRetCode
        '戻り値を-1(エラー)で初期化
        inSertTempComputerinfo = basComm.eRetCode.failed

        Dim strSql As String = ""
        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim strErrMsg As String = ""    'エラーメッセージ

        Dim arrDiv2 As String() = Nothing
        Dim strOU As String = ""
        Dim intLoop As Integer = 0

        Try
            myCommand.Connection = pDBConn
            ' The DN is split on commas, and the first piece that begins with "OU=" sets strOU.
            ' Example: "CN=PC01,OU=Servers,OU=HQ,DC=corp" gives "Servers". With no OU piece, strOU
            ' stays "".
            arrDiv2 = strDiv(infNo.iNoDN).Split(New Char() {","c}) ' 00
            For intLoop = 0 To arrDiv2.Length - 1
                If arrDiv2(intLoop).IndexOf("OU=") = 0 Then
                    If strOU.Length = 0 Then
                        If arrDiv2(intLoop).Length = 0 Then
                            strOU = "<設定なし>"
                        Else
                            ' Replace removes every "OU=" in the piece, not only the leading one.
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
            ' The computer name is taken from the cn field.
            strSql = strSql + " ,'" + strDiv(infNo.iNoCN).Trim + "'"
            strSql = strSql + " ,'" + strDiv(infNo.iNoLastLogonTimestamp).Trim + "'"
            ' A raw timestamp of 0 gives a null date; otherwise the whole-day date from the caller
            ' is formatted.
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

    ''' <summary>
    ''' For a user record this writes one tmp_usergroup row per group found in memberOf, then one
    ''' tmp_user row. A blank sAMAccountName returns ok and writes nothing.
    ''' </summary>
    Private Function inSertTempUserinfo(ByVal strDiv As String(), ByVal lngNTtime As Long, ByVal datLastLogOn As Date, _
                                            ByVal strYmd As String, ByVal infNo As minfRecNo) As eRetCode
        '戻り値を-1(エラー)で初期化
        inSertTempUserinfo = basComm.eRetCode.failed

        Dim strSql As String = ""
        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
        Dim strErrMsg As String = ""    'エラーメッセージ

        Dim strOU As String = ""
        Dim arrDiv As String() = Nothing
        Dim arrDiv2 As String() = Nothing
        Dim arrDiv4 As String() = Nothing
        ' Department is read once, trimmed. It is used both whole and split.
        Dim strDepartment As String = strDiv(infNo.iNoDepartment).Trim
        Dim strDomain As String = ""
        Dim intFor As Integer = 0

        If strDiv(infNo.iNoSAMAccountName).Trim.Length = 0 Then
            inSertTempUserinfo = basComm.eRetCode.ok
        Else
            Try
                myCommand.Connection = pDBConn
                strOU = ""
                ' arrDiv starts with one empty entry, so it is never Nothing. Empty entries are
                ' skipped when the group rows are written, so this seed produces no row.
                ReDim arrDiv(0)
                arrDiv(0) = ""
                ' Example: "HQ:Sales" splits into two parts, so strDomain is "HQ". "Sales" or
                ' "A:B:C" gives "-". strDomain is later written into the userPrincipalName
                ' position.
                arrDiv2 = strDepartment.Split(New Char() {":"c})    '区切り
                If arrDiv2.Length = 2 Then
                    strDomain = arrDiv2(0)
                Else
                    strDomain = "-"
                End If
                ' Same first-OU rule as for computers: the first comma piece that begins with
                ' "OU=", with every "OU=" removed from it.
                arrDiv2 = strDiv(infNo.iNoDN).Split(New Char() {","c}) ' 00
                For intFor = 0 To arrDiv2.Length - 1
                    If arrDiv2(intFor).IndexOf("OU=") = 0 Then
                        If strOU.Length = 0 Then
                            If arrDiv2(intFor).Length = 0 Then
                                strOU = "<設定なし>"
                            Else
                                strOU = arrDiv2(intFor).Replace("OU=", "")
                            End If
                        End If
                    End If
                Next

                ' A blank memberOf yields the single entry "なし", so the user still gets one
                ' tmp_usergroup row.
                If strDiv(infNo.iNoMemberOf).Trim.Length = 0 Then
                    ReDim arrDiv(0)
                    arrDiv(0) = "なし"
                Else
                    ' Splitting on commas leaves pieces such as "DC=corp;CN=Admins" where two DNs
                    ' are joined by ';'. Example: "CN=Staff,OU=G,DC=corp;CN=Admins,OU=G,DC=corp"
                    ' yields "Staff" from the first branch and "Admins" from the second.
                    arrDiv2 = strDiv(infNo.iNoMemberOf).Split(New Char() {","c}) ' 00
                    For intFor = 0 To arrDiv2.Length - 1
                        If arrDiv2(intFor).IndexOf("CN=") = 0 Then
                            ' Each group name, with every "CN=" removed, is passed along with
                            ' arrDiv to pAddArrange2Moji. The loop below writes whatever non-empty
                            ' entries arrDiv then holds.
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
                ' One insert is made per non-empty entry. An exception partway through leaves the
                ' earlier group rows in place and returns failed.
                For intFor = 0 To arrDiv.Length - 1
                    If arrDiv(intFor).Length = 0 Then
                    Else
                        strSql = " InSert Into tmp_usergroup ( "
                        strSql = strSql + "  ymd"
                        strSql = strSql + " ,AccountName"
                        strSql = strSql + " ,groupName"
                        strSql = strSql + " ) Values ("
                        strSql = strSql + "  '" + strYmd + "'"
                        strSql = strSql + " ,'" + strDiv(infNo.iNoSAMAccountName).Trim + "'"
                        strSql = strSql + " ,'" + arrDiv(intFor) + "'"
                        strSql = strSql + " ) "

                        myCommand.CommandText = strSql
                        myCommand.ExecuteNonQuery()
                    End If
                Next

                ' displayNamesp is displayName with half-width and full-width spaces removed.
                ' Example: "Sales Desk" becomes "SalesDesk".
                Dim strName As String = strDiv(infNo.iNoDisplayName).Trim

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
                ' Values are matched by position: the sn position gets the cn field,
                ' userPrincipalName gets strDomain, department gets the whole trimmed department,
                ' and OU gets the first DN OU.
                strSql = strSql + "  '" + strYmd + "'"                   '1
                strSql = strSql + " ,'" + strDiv(infNo.iNoSAMAccountName).Trim + "'" '2
                strSql = strSql + " ,'" + strDiv(infNo.iNoDisplayName).Trim + "'" '3
                strSql = strSql + " ,'" + strDiv(infNo.iNoLastLogonTimestamp).Trim + "'" '4
                ' As for computers, a raw timestamp of 0 stores a null lastLogonymd.
                If lngNTtime = 0 Then
                    strSql = strSql + " , null "
                Else
                    strSql = strSql + " ,'" + Format(datLastLogOn, "yyyy/MM/dd") + "'"
                End If
                strSql = strSql + " ,'" + strDiv(infNo.iNoMail).Trim + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNoMemberOf).Trim + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNoCN).Trim + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNoTitle).Trim + "'"
                strSql = strSql + " ,'" + strDepartment + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNoCompany).Trim + "'"
                strSql = strSql + " ,'" + strDomain + "'"
                strSql = strSql + " ,'" + strDiv(infNo.iNoExtensionAttribute1).Trim + "'"
                strSql = strSql + " ,'" + strOU + "'"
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
