' Builds the master tables from staging tables and writes selected master data to an Excel
' workbook. Group rows are first staged into tmp_group one at a time by inSertTempGroupinfo.
' inSertTempToMaster then merges tmp_computer, tmp_group, tmp_user and tmp_usergroup into their m_
' tables. The merge adds new keys, copies changed fields, clears del_ymd for keys still present,
' and stamps del_ymd on keys that have gone. GetWhereYMD returns the newest one or two distinct
' ymd values of m_group as a quoted list. PutExcel checks the output path, then fills one sheet
' per ticked checkbox through the PutExcel2… writers, saves the book and always shuts Excel down.
Option Explicit On

Imports galveNo.basComm
Imports galveNo.basCommForm
Imports galveNo.basExcel
Imports galveNo.basFile

Partial Public Class frmReportsCSVDE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These two labels are the only strWhere values GetWhereYMD recognizes: the first asks for the
    ''' newest ymd only, the second for the newest two.
    ''' </summary>
    Private Const mMSG_最新 = "最新のみ"
    Private Const mMSG_最新前回 = "最新と前回"

    ''' <summary>
    ''' Adds one group row to tmp_group under strYmd. A blank sAMAccountName skips the row and
    ''' still returns ok. Any other value is trimmed before it is stored. An error is shown to the
    ''' user and returns failed.
    ''' </summary>
    Private Function inSertTempGroupinfo(strDiv() As String, strYmd As String, infNo As minfRecNo) As eRetCode

        ' The result stays failed unless the blank-name branch or a completed insert sets it to
        ' ok; the Catch path leaves it failed.
        inSertTempGroupinfo = eRetCode.failed

        Dim objCmd As New System.Data.OleDb.OleDbCommand
        Dim strSql As String = ""

        Const cst_thisMethod As String = "inSertTempGroupinfo."
        Dim strMsg As String = ""

        'データの存在チェック
        If strDiv(infNo.iNoSAMAccountName).Trim.Length = 0 Then

            inSertTempGroupinfo = eRetCode.ok
        Else

            Try

                objCmd.Connection = pDBConn

                'Temp　に登録
                strSql = " InSert Into tmp_group ( "          '----------------------------
                strSql = strSql & "  ymd"
                strSql = strSql & " ,groupName"
                strSql = strSql & " ,comment1"
                strSql = strSql & " ,comment2"
                strSql = strSql & " ,member"
                strSql = strSql & " ) Values ("
                ' OleDb binds ? placeholders by position, not by name, so the five markers map to
                ' the five columns in the order listed above.
                strSql = strSql & "  ?"
                strSql = strSql & " ,?"   'groupName
                strSql = strSql & " ,?"   'comment1
                strSql = strSql & " ,?"   'comment2
                strSql = strSql & " ,?"   'member
                strSql = strSql & " ) "
                objCmd.CommandText = strSql
                ' The AddWithValue calls must follow the column order of the INSERT, because the
                ' "@..." names are ignored. For example, swapping the comment1 and comment2 lines
                ' would store each value in the other column.
                objCmd.Parameters.AddWithValue("@ymd", strYmd)
                ' The field positions come from infNo. An index outside strDiv throws inside the
                ' Try, so it is reported like a database error and the function returns failed.
                objCmd.Parameters.AddWithValue("@groupName", strDiv(infNo.iNoSAMAccountName).Trim)
                objCmd.Parameters.AddWithValue("@comment1", strDiv(infNo.iNoDescription).Trim)
                objCmd.Parameters.AddWithValue("@comment2", strDiv(infNo.iNoInfo).Trim)
                objCmd.Parameters.AddWithValue("@member", strDiv(infNo.iNoMember).Trim)
                objCmd.ExecuteNonQuery()

                inSertTempGroupinfo = eRetCode.ok

            Catch ex As Exception

                strMsg = cst_thisMethod & "で処理エラーがありました."
                strMsg = strMsg & vbCrLf & " " & ex.Message
                strMsg = strMsg & vbCrLf & "のエラーがありました."
                MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Exit Function
            Finally

            End Try

        End If

    End Function
    ''' <summary>
    ''' Merges every staging table into its master table in a fixed order of steps on pDBConn and
    ''' returns ok only if all of them run. strWork names the current step, so the error message
    ''' shows where it stopped. Steps that finished before an exception have already been executed
    ''' and are not undone here.
    ''' </summary>
    Private Function inSertTempToMaster() As eRetCode

        inSertTempToMaster = eRetCode.failed

        Dim objCmd As New System.Data.OleDb.OleDbCommand
        Dim strSql As String = ""

        Const cst_thisMethod As String = "inSertTempGroupinfo."
        Dim strMsg As String = ""
        Dim strWork As String = ""

        Try
            'メッセージ表示
            pShowMessageLabel(Me, lblMessage, True, "保存中です...")
            ' One command object is reused, and each step replaces its CommandText before
            ' executing, so no parameters are involved in any step.
            objCmd.Connection = pDBConn

            '----------------------------
            strWork = "INSERT : m_computer"
            '----------------------------
            strSql = "INSERT INTO m_computer ( "
            strSql = strSql & " ymd, computerName, lastLogonTimestamp"
            strSql = strSql & ", lastLogonymd, OU ) "
            strSql = strSql & " Select "
            strSql = strSql & "t.ymd, t.computerName, t.lastLogonTimestamp"
            strSql = strSql & ", t.lastLogonymd, t.OU"
            strSql = strSql & " From tmp_computer As t "
            '
            strSql = strSql & "    LEFT Join m_computer As m "
            ' The LEFT JOIN plus the "m.ymd is null" test keeps only the tmp rows whose
            ' computerName matched no master row that has a ymd. This makes the insert add only
            ' new computers.
            strSql = strSql & "        On (t.computerName = m.computerName) "
            '
            strSql = strSql & " Where m.ymd is null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '----------------------------
            strWork = "INSERT : m_group"
            '----------------------------
            strSql = "INSERT INTO m_group ( "
            strSql = strSql & " ymd, groupName, comment1"
            strSql = strSql & " , comment2, member )"
            strSql = strSql & " Select "
            strSql = strSql & " t.ymd, t.groupName, t.comment1"
            strSql = strSql & " , t.comment2, t.member"
            strSql = strSql & " From tmp_group As t "
            '
            strSql = strSql & "    LEFT Join m_group As m "
            ' Groups are matched on groupName alone, so a tmp_group row whose name already exists
            ' in m_group is left to the update step instead of being inserted again.
            strSql = strSql & "        On (t.groupName = m.groupName) "
            '
            strSql = strSql & " Where m.ymd Is Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()


            '----------------------------
            strWork = "INSERT : m_user"
            '----------------------------
            strSql = "INSERT INTO m_user ( "
            strSql = strSql & " AccountName, displayName, lastLogonTimestamp"
            strSql = strSql & " , lastLogonymd, mail, memberOf"
            strSql = strSql & " , sn, title, department"
            strSql = strSql & " , company, userPrincipalName, extensionAttribute1"
            strSql = strSql & " , OU, ymd,displayNamesp )"
            strSql = strSql & " Select "
            strSql = strSql & " t.AccountName, t.displayName, t.lastLogonTimestamp"
            strSql = strSql & " , t.lastLogonymd, t.mail, t.memberOf"
            strSql = strSql & " , t.sn, t.title, t.department"
            strSql = strSql & " , t.company, t.userPrincipalName, t.extensionAttribute1"
            strSql = strSql & " , t.OU, t.ymd, t.displayNamesp"
            strSql = strSql & " From tmp_user As t "
            '
            strSql = strSql & "    LEFT Join m_user As m "
            ' Users are keyed on AccountName. A tmp_user row is inserted only when no m_user row
            ' has the same AccountName.
            strSql = strSql & "    On t.AccountName = m.AccountName"
            '
            strSql = strSql & " Where m.AccountName Is Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '----------------------------
            strWork = "INSERT : m_usergroup"
            '----------------------------
            strSql = "INSERT INTO m_usergroup ( "
            strSql = strSql & " AccountName, groupName, ymd )"
            strSql = strSql & " Select "
            strSql = strSql & " t.AccountName, t.groupName, t.ymd"
            strSql = strSql & " From tmp_usergroup As t "
            '
            strSql = strSql & "    LEFT Join m_usergroup As m "
            ' Membership rows are keyed on the pair groupName plus AccountName, so one account in
            ' three groups gives three separate m_usergroup rows. This table has no update step,
            ' only insert, clear and mark.
            strSql = strSql & "    On (t.groupName = m.groupName) "
            strSql = strSql & "    And (t.AccountName = m.AccountName)"
            '
            strSql = strSql & " Where m.AccountName Is Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '----------------------------
            strWork = "UPDATE : m_computer"
            '----------------------------
            strSql = "UPDATE m_computer AS m "
            ' Existing computers take the staged lastLogonTimestamp, lastLogonymd and OU, and
            ' del_ymd is emptied. Only rows where at least one of these fields differs are
            ' touched.
            strSql = strSql & "    INNER JOIN tmp_computer AS t "
            strSql = strSql & "    ON m.computerName       = t.computerName "
            strSql = strSql & " SET  "
            strSql = strSql & "  m.lastLogonTimestamp  = [t].[lastLogonTimestamp]"
            strSql = strSql & " , m.lastLogonymd       = [t].[lastLogonymd]"
            strSql = strSql & " , m.OU                 = [t].[OU]"
            strSql = strSql & " , m.del_ymd            = null "

            ' A comparison with Null is not true in SQL, so a field that is Null on either side
            ' never counts as changed by itself. Such a row is updated only when another listed
            ' field differs.
            strSql = strSql & " WHERE m.lastLogonTimestamp <> [t].[lastLogonTimestamp]"
            strSql = strSql & " Or    m.lastLogonymd       <> [t].[lastLogonymd]"
            strSql = strSql & " Or    m.OU                 <> [t].[OU]"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '----------------------------
            strWork = "UPDATE : m_group"
            '----------------------------
            strSql = "Update m_group As m "
            strSql = strSql & "    INNER JOIN tmp_group As t "
            ' The same pattern is used for groups: rows matched on groupName are copied over when
            ' comment1, comment2 or member differ.
            strSql = strSql & "    On m.groupName = t.groupName "
            strSql = strSql & " Set "
            strSql = strSql & "  m.comment1  = [t].[comment1]"
            strSql = strSql & " , m.comment2 = [t].[comment2]"
            strSql = strSql & " , m.member   = [t].[member]"
            strSql = strSql & " , m.del_ymd            = null "
            strSql = strSql & " WHERE m.comment1 <> [t].[comment1] "
            strSql = strSql & " Or    m.comment2 <> [t].[comment2] "
            strSql = strSql & " Or    m.member   <> [t].[member]"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            ' Every user field from tmp_user is copied onto the master row with the same
            ' AccountName whenever any of them differs.
            strWork = "UPDATE : m_user"
            '----------------------------
            strSql = "UPDATE m_user AS m "
            strSql = strSql & " INNER Join tmp_user As t "
            strSql = strSql & "    On m.AccountName = t.AccountName "
            strSql = strSql & " Set "
            strSql = strSql & "   m.displayName        = [t].[displayName]"
            strSql = strSql & " , m.lastLogonTimestamp = [t].[lastLogonTimestamp]"
            strSql = strSql & " , m.lastLogonymd       = [t].[lastLogonymd]"
            strSql = strSql & " , m.mail               = [t].[mail]"
            strSql = strSql & " , m.memberOf           = [t].[memberOf]"
            strSql = strSql & " , m.sn                 = [t].[sn]"
            strSql = strSql & " , m.title              = [t].[title]"
            strSql = strSql & " , m.department         = [t].[department]"
            strSql = strSql & " , m.company            = [t].[company]"
            strSql = strSql & " , m.userPrincipalName  = [t].[userPrincipalName]"
            strSql = strSql & " , m.extensionAttribute1= [t].[extensionAttribute1]"
            strSql = strSql & " , m.OU                 = [t].[OU]"
            strSql = strSql & " , m.displayNamesp      = [t].[displayNamesp]"
            strSql = strSql & " , m.del_ymd            = null "
            strSql = strSql & " WHERE m.displayName        <> [t].[displayName] "
            strSql = strSql & " Or    m.lastLogonTimestamp <> [t].[lastLogonTimestamp] "
            strSql = strSql & " Or    m.lastLogonymd       <> [t].[lastLogonymd]"
            strSql = strSql & " Or    m.mail               <> [t].[mail]"
            strSql = strSql & " Or    m.memberOf           <> [t].[memberOf]"
            strSql = strSql & " Or    m.sn                 <> [t].[sn]"
            strSql = strSql & " Or    m.title              <> [t].[title]"
            strSql = strSql & " Or    m.department         <> [t].[department]"
            strSql = strSql & " Or    m.company            <> [t].[company]"
            strSql = strSql & " Or    m.userPrincipalName  <> [t].[userPrincipalName]"
            strSql = strSql & " Or    m.extensionAttribute1<> [t].[extensionAttribute1]"
            strSql = strSql & " Or    m.OU                 <> [t].[OU]"
            strSql = strSql & " Or    m.displayNamesp      <> [t].[displayNamesp]"
            ' This Null test lets a master row with no displayNamesp be filled even when all other
            ' fields are equal, which the <> tests alone would not do.
            strSql = strSql & " Or    m.displayNamesp      is null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '
            '--------------------------
            strWork = "UPDATE : m_computer Clear Delete ymd"
            '--------------------------
            strSql = "UPDATE m_computer AS m "
            ' This step empties del_ymd on every master computer that is present in tmp_computer,
            ' including rows the update above skipped because nothing changed. For example, a
            ' computer marked deleted last run that returns unchanged is revived here.
            strSql = strSql & " INNER JOIN tmp_computer AS t "
            strSql = strSql & " ON m.computerName = t.computerName "
            strSql = strSql & " SET m.del_ymd = Null"
            strSql = strSql & " WHERE m.del_ymd Is Not Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '--------------------------
            strWork = "UPDATE : m_group  Clear Delete ymd"
            '--------------------------
            strSql = "UPDATE m_group AS m "
            strSql = strSql & " INNER JOIN tmp_group AS t "
            strSql = strSql & " ON m.groupName = t.groupName "
            strSql = strSql & " SET m.del_ymd = Null"
            strSql = strSql & " WHERE m.del_ymd   Is Not Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '--------------------------
            strWork = "UPDATE : m_user  Clear Delete ymd"
            '--------------------------
            strSql = "Update m_user AS m "
            strSql = strSql & " INNER Join tmp_user AS t "
            strSql = strSql & " ON m.AccountName = t.AccountName "
            strSql = strSql & " SET m.del_ymd = Null"
            strSql = strSql & " WHERE m.del_ymd Is Not Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '--------------------------
            strWork = "UPDATE : m_usergroup  Clear Delete ymd"
            strSql = "Update m_usergroup AS m "
            '--------------------------
            strSql = strSql & " INNER JOIN tmp_usergroup AS t "
            ' The same pair key as the insert is used, so only the exact group and account
            ' combination found in tmp_usergroup is revived.
            strSql = strSql & "    ON (m.groupName = t.groupName) "
            strSql = strSql & "    And (m.AccountName = t.AccountName) "
            strSql = strSql & " SET m.del_ymd = Null"
            strSql = strSql & " WHERE m.del_ymd is Not null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '--------------------------
            strWork = "UPDATE : m_computer Delete"
            '--------------------------
            strSql = "UPDATE m_computer AS m "
            ' Master computers with no match in tmp_computer are stamped with Now(). The test on
            ' empty del_ymd keeps the first stamp, so a computer missing for three runs keeps the
            ' time it first went missing. This step touches only rows absent from tmp, so it never
            ' overlaps the clearing step above.
            strSql = strSql & " LEFT JOIN tmp_computer AS t "
            strSql = strSql & " ON m.computerName = t.computerName "
            strSql = strSql & " SET m.del_ymd = Now()"
            strSql = strSql & " WHERE t.computerName Is Null"
            strSql = strSql & " And   m.del_ymd      Is Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '--------------------------
            strWork = "UPDATE : m_group Delete"
            '--------------------------
            strSql = "UPDATE m_group AS m "
            strSql = strSql & " LEFT JOIN tmp_group AS t "
            strSql = strSql & " ON m.groupName = t.groupName "
            strSql = strSql & " SET m.del_ymd = Now()"
            strSql = strSql & " WHERE m.del_ymd   Is Null"
            strSql = strSql & " AND   t.groupName Is Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '--------------------------
            strWork = "UPDATE : m_user Delete"
            '--------------------------
            strSql = "Update m_user AS m "
            strSql = strSql & " Left Join tmp_user AS t "
            strSql = strSql & " ON m.AccountName = t.AccountName "
            strSql = strSql & " SET m.del_ymd = Now()"
            strSql = strSql & " WHERE m.del_ymd Is Null"
            strSql = strSql & " And   t.AccountName Is Null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()

            '--------------------------
            strWork = "UPDATE : m_usergroup Delete"
            strSql = "Update m_usergroup AS m "
            '--------------------------
            strSql = strSql & " LEFT JOIN tmp_usergroup AS t "
            ' A membership counts as gone when its group and account pair is absent from
            ' tmp_usergroup, even if the user and the group each still exist.
            strSql = strSql & "    ON (m.groupName = t.groupName) "
            strSql = strSql & "    And (m.AccountName = t.AccountName) "
            strSql = strSql & " SET m.del_ymd = Now()"
            strSql = strSql & " WHERE t.AccountName Is Null"
            strSql = strSql & " And   m.del_ymd is null"
            objCmd.CommandText = strSql
            objCmd.ExecuteNonQuery()


            ' ok is set only after the last marking step has run.
            inSertTempToMaster = eRetCode.ok

        Catch ex As Exception

            strMsg = cst_thisMethod & "で処理エラーがありました."
            strMsg = strMsg & vbCrLf & " 処理 : " & strWork
            strMsg = strMsg & vbCrLf & " " & ex.Message
            strMsg = strMsg & vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Exit Function

        Finally

        End Try

    End Function


    '指定条件で該当する　ｙｍｄ群を返す
    Public Function GetWhereYMD(ByVal strWhere As String) As String


        ' The result is "" when m_group has no rows, and the Catch leaves whatever text had been
        ' built when the error occurred.
        GetWhereYMD = ""

        Dim objCmd As New System.Data.OleDb.OleDbCommand
        Dim objReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim strSql As String = ""
        Dim intCnt As Integer = 0
        Dim intGetMax As Integer = 1

        Try
            ' Any strWhere other than the two labels keeps the default limit of 1, so only the
            ' newest ymd is returned.
            Select Case strWhere
                Case mMSG_最新
                    intGetMax = 1
                Case mMSG_最新前回
                    intGetMax = 2
            End Select

            objCmd.Connection = pDBConn

            '------------------------------
            strSql = "Select "                                          '----------------------
            strSql = strSql & " m.ymd "
            strSql = strSql & " FROM m_group As m"

            ' Grouping by ymd gives each ymd once, and the descending order puts the newest first,
            ' so reading stops after the wanted count.
            strSql = strSql & " Group by m.ymd"
            strSql = strSql & " Order by m.ymd desc "
            objCmd.CommandText = strSql
            objReader = objCmd.ExecuteReader

            If objReader.HasRows Then
                While objReader.Read

                    intCnt = intCnt + 1
                    ' With ymd values A, B and C, newest first, and a limit of 2, the loop builds
                    ' 'A' and then 'A','B'. Each value is passed through pIn2String before it is
                    ' quoted.
                    If intCnt = 1 Then
                        GetWhereYMD = "'" & pIn2String(objReader.Item("ymd"), False, "") & "'"
                    Else
                        GetWhereYMD = GetWhereYMD & ",'" & pIn2String(objReader.Item("ymd"), False, "") & "'"
                    End If

                    ' The loop exits once intCnt reaches intGetMax, so rows after the limit are
                    ' never read.
                    If intCnt >= intGetMax Then Exit While

                End While


                'DBクローズ
                objReader.Close()
            End If

        Catch ex As Exception
        Finally

            ' Finally runs after success and after an error, so the reader and the command are
            ' released on both paths.
            If objReader IsNot Nothing Then objReader.Close()
            objCmd.Dispose()
            objCmd = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Writes the ticked reports into a new workbook at the chosen folder and file name. It returns
    ''' ok once the book is saved, including when a stop was requested part way through. On any path
    ''' check failure it shows a message and returns failed without starting Excel.
    ''' </summary>
    Private Function PutExcel() As eRetCode

        PutExcel = eRetCode.failed

        Dim bolInitEX As Boolean = False
        Dim bolErr As Boolean = False

        Dim objExcel As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim objwkBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim objWkSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing

        Dim strPathToFolder As String = TxtFolderPut.Text
        Dim strPathToBook As String = TxtFileExcel.Text
        Dim strMsg As String = ""

        Dim mrdResult As DialogResult = DialogResult.No

        Dim dtStart As Date = Now()

        'ファイル名の要素をチェック  
        If strPathToBook.ToLower.IndexOf(".xlsx") = -1 Then
            ' The name gets ".xlsx" only when that text appears nowhere in it, in any case. For
            ' example, "report" becomes "report.xlsx", while "Report.XLSX" is kept as it is.
            strPathToBook = strPathToBook & ".xlsx"
        End If
        'ファイル名に年月日を加える
        If ChkFileYMD.Checked = True Then
            ' When the date option is ticked, the name is passed through pGetFileName2NoExtendNet,
            ' and then "_", today as yyyyMMdd and ".xlsx" are appended.
            strPathToBook = pGetFileName2NoExtendNet(strPathToBook)
            strPathToBook = strPathToBook & "_" & Format(Now(), "yyyyMMdd") & ".xlsx"
        End If

        'フォルダ名とファイル名を繋ぐ
        strPathToBook = pAdd_PathFileNet(strPathToFolder, strPathToBook)

        '既存のファイルは削除してから保存する
        pRetVal = pChk_File(strPathToBook)
        ' pChk_File returning failed is taken to mean no file exists, so nothing needs deleting.
        If pRetVal = eRetCode.failed Then
            'ファイルが存在していない場合は、その名前を指定して「SAVE」処理
        Else

            ' A file that cannot be deleted, for example because it is open, sets bolErr so Excel
            ' is never started.
            pRetVal = pFileDelete(strPathToBook, "")
            If pRetVal = eRetCode.failed Then
                strMsg = "出力先ファイルが使用中です."
                MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                bolErr = True
            End If

        End If

        '出力方向の取得
        If ChkOrientationVertical.Checked Then
            ' The orientation is read into mOrientation before any sheet is written.
            mOrientation = xlPortrait
        Else
            mOrientation = xlLandscape
        End If

        'フォルダ名の存在チェック
        If strPathToFolder.Length = 0 Then

            strMsg = "出力先フォルダが未設定です."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            bolErr = True

        Else

            '出力先のチェック
            If pChk_Folder(strPathToFolder) = eRetCode.failed Then
                strMsg = "出力先フォルダが存在しません."
                MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                bolErr = True
            End If

        End If

        ' All path checks run first and only set bolErr, so several messages can appear, but Excel
        ' starts only if none of them failed.
        If bolErr = False Then

            lblMinute.Text = ""

            'ボタン表示
            CmdStop.Visible = True
            CmdStop.Enabled = True
            ' mbolStop is reset before work starts; each sheet block tests it, so a stop request
            ' skips every sheet not yet begun.
            mbolStop = False

            Try

                'EXCELのハンドラー取得
                objExcel = New Microsoft.Office.Interop.Excel.Application
                ' bolInitEX is set right after Excel is created, so the cleanup below quits it
                ' even when a later step throws.
                bolInitEX = True

                'エクセルの表示設定を隠す
                objExcel.DisplayAlerts = False
                ' Hiding alerts and screen updates keeps Excel from prompting or redrawing while
                ' the sheets are filled.
                objExcel.ScreenUpdating = False
                objExcel.Visible = False

                'ワークブック　新規
                objExcel.Workbooks().Add()
                ' The new book becomes the active workbook, and its sheets are addressed through
                ' objwkBook from here on.
                objwkBook = objExcel.ActiveWorkbook

                '処理を自動から手動に切り替え
                objExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual

                'コンピュータ情報
                If mbolStop = False And ChkComputer.Checked Then
                    'sheetの設定
                    objwkBook.Sheets.Add()
                    ' Sheets.Add with no arguments inserts before the active sheet and activates
                    ' the new one. Adding ⑤ down to ① therefore leaves ① first in tab order.
                    objWkSheet = objwkBook.ActiveSheet
                    objWkSheet.Name = "⑤コンピュータ情報"
                    lblMessageStatus.Text = "[" & objWkSheet.Name & "]を処理中です..."
                    'メイン
                    pShowMessageLabel(Me, lblMessage, True, "Excel出力中です (1/5)...")
                    ' pRetVal receives each writer's result, but each following block overwrites
                    ' it.
                    pRetVal = PutExcel2ComputerInfo(objExcel, objwkBook, objWkSheet)
                End If

                'グループユーザー情報
                If mbolStop = False And ChkGroupUser.Checked Then
                    'sheetの設定
                    objwkBook.Sheets.Add()
                    objWkSheet = objwkBook.ActiveSheet
                    objWkSheet.Name = "④グループユーザー情報"
                    lblMessageStatus.Text = "[" & objWkSheet.Name & "]を処理中です..."
                    'メイン
                    pShowMessageLabel(Me, lblMessage, True, "Excel出力中です (2/5)...")
                    pRetVal = PutExcel2GroupUserInfo(objExcel, objwkBook, objWkSheet)
                End If

                'グループ情報
                If mbolStop = False And ChkGroup.Checked Then
                    'sheetの設定
                    objwkBook.Sheets.Add()
                    objWkSheet = objwkBook.ActiveSheet
                    objWkSheet.Name = "③グループ情報"
                    lblMessageStatus.Text = "[" & objWkSheet.Name & "]を処理中です..."
                    'メイン
                    pShowMessageLabel(Me, lblMessage, True, "Excel出力中です (3/5)...")
                    pRetVal = PutExcel2GroupInfo(objExcel, objwkBook, objWkSheet)
                End If

                'ユーザーグループ情報
                If mbolStop = False And ChkUserGroup.Checked Then
                    'sheetの設定
                    objwkBook.Sheets.Add()
                    objWkSheet = objwkBook.ActiveSheet
                    objWkSheet.Name = "②ユーザーグループ情報"
                    lblMessageStatus.Text = "[" & objWkSheet.Name & "]を処理中です..."
                    'メイン
                    pShowMessageLabel(Me, lblMessage, True, "Excel出力中です (4/5)...")
                    pRetVal = PutExcel2UserGroupInfo(objExcel, objwkBook, objWkSheet)
                End If

                'ユーザー情報
                If mbolStop = False And ChkUser.Checked Then
                    'sheetの設定
                    objwkBook.Sheets.Add()
                    objWkSheet = objwkBook.ActiveSheet
                    objWkSheet.Name = "①ユーザー情報"
                    lblMessageStatus.Text = "[" & objWkSheet.Name & "]を処理中です..."
                    '
                    pShowMessageLabel(Me, lblMessage, True, "Excel出力中です (5/5)...")
                    'メイン
                    pRetVal = PutExcel2UserInfo(objExcel, objwkBook, objWkSheet)
                End If

                '"Sheet"で始まるシートは削除する
                For Each objWkSheet In objwkBook.Sheets
                    ' Sheets whose names start with "sheet" in any case, such as the blank sheets
                    ' a new workbook starts with, are removed so that only the report sheets
                    ' remain.
                    If objWkSheet.Name.ToLower.IndexOf("sheet") = 0 Then
                        objWkSheet.Delete()
                    End If
                Next

                '自動処理を手動から自動に切り替え
                objExcel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic


                ' SaveAs uses the full path built above and runs after calculation is set back to
                ' automatic.
                objwkBook.SaveAs(strPathToBook)

                PutExcel = eRetCode.ok

            Catch ex As Exception

                strMsg = "PutExcel.で処理エラーがありました."
                strMsg = strMsg & vbCrLf & " " & ex.Message
                strMsg = strMsg & vbCrLf & "のエラーがありました."
                MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' bolErr makes the function leave after the cleanup below, so the caller receives
                ' failed.
                bolErr = True

            Finally

            End Try

        End If

        ' Excel is quit after success and after an error alike, but only when it was created. The
        ' book is closed without saving first, so no save prompt stops Quit.
        If bolInitEX Then
            If objwkBook IsNot Nothing Then objwkBook.Close(False)
            objExcel.DisplayAlerts = True
            objExcel.ScreenUpdating = True
            objExcel.Visible = False
            objExcel.Quit()
            objExcel = Nothing
        End If

        ' The stop button and progress bar are hidden on every path that got past the checks,
        ' whether it succeeded, failed or was stopped.
        CmdStop.Visible = False
        CmdStop.Enabled = False
        objProgressBar.Visible = False

        'エラーの場合
        If bolErr Then

            '結果を返す
            Exit Function

        End If


        ' After a stop, the book has still been saved with the sheets finished so far, and the
        ' function returns ok, but no offer to open it is made.
        If mbolStop Then
            strMsg = "Excel処理を中止しました."
            MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else

            strMsg = "Excelを開きますか."
            mrdResult = MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)


            'Excelを開く
            If mrdResult = DialogResult.Yes Then
                pOpenExploer(strPathToBook)
            End If

            ' The elapsed seconds are divided by 60 and shown as minutes. For example, 90 seconds
            ' displays as "1.50".
            lblMinute.Text = (DateDiff(DateInterval.Second, dtStart, Now) / 60).ToString("0.00")

        End If

        Exit Function


    End Function


End Class
