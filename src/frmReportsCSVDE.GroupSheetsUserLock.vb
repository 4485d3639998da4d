' Exports group records and group membership records from the OleDb connection pDBConn into Excel
' worksheets, and refreshes account details for active users from net user output. The two export
' functions share one shape: a COUNT query sizes the progress bar, a second reader writes a header
' row and one row per record, and then the sheet is formatted. The EX formatting helpers receive
' only objExl, so the range they act on is set by selecting it first, and each Select must come
' before its helper. All three functions share the form's progress bar and the mbolStop flag,
' which is checked once per record, so stopping keeps the rows already written. GetUserLock writes
' back to m_user with one parameterized UPDATE per account.
Imports EX = galveNo.basExcel
Imports XL = Microsoft.Office.Interop.Excel

Partial Public Class frmReportsCSVDE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' グループ情報をExcelシートに出力 
    ''' </summary>
    ''' <param name="objExl">Excelの大元</param>
    ''' <param name="objWk">ワークブック</param>
    ''' <param name="objSh">出力するシート</param>
    Private Function PutExcel2GroupInfo(ByVal objExl As XL.Application _
                                , ByVal objWk As XL.Workbook _
                                , ByVal objSh As XL.Worksheet) As basComm.eRetCode

        ' Stays failed if anything in the Try throws; ok once the sheet is written.
        PutExcel2GroupInfo = eRetCode.failed
        Dim strSQL As String = ""

        Dim objCmd As New OleDb.OleDbCommand
        Dim objDR As OleDb.OleDbDataReader = Nothing
        Dim intRow As Long = 0
        Dim strTxt As String = ""
        Dim intCol As Integer = 0

        Dim strVal() As String = Nothing
        Dim intColMaxCnt As Integer = 0
        Dim strColName As String = ""
        Dim lngDataMaxCnt As Long = 0
        Dim intCharWidth As Single = 0
        Dim bolDel As Boolean = False

        Try

            objCmd.Connection = pDBConn

            strSQL = "Select "
            strSQL &= " COUNT(mg.groupName) as 件数"
            strSQL &= " FROM m_group AS mg"

            objCmd.CommandText = strSQL
            ' COUNT returns a single row, and its value only sizes the progress bar; the export
            ' loop below is not bounded by it.
            objDR = objCmd.ExecuteReader
            If objDR.HasRows = False Then
            Else
                objDR.Read()
                lngDataMaxCnt = basComm.pIn2Number(objDR.Item("件数"))
            End If
            objDR.Close()


            objProgressBar.Visible = True
            '最小、最大値を設定 
            objProgressBar.Minimum = 0
            ' The maximum is count + 2 because intRow runs one ahead of the record number once the
            ' header is written. With 3 groups the values set are 1, 3 and 4, so the largest is
            ' count + 1 and stays in range.
            objProgressBar.Maximum = CInt(lngDataMaxCnt + 2)
            objProgressBar.Value = 0
            ' Lets the form process pending messages so the bar repaints before the long query
            ' runs.
            System.Windows.Forms.Application.DoEvents()

            strSQL = "SELECT "
            strSQL &= "   mg.ymd AS 年月日 "
            strSQL &= " , mg.groupName AS グループ名"
            strSQL &= " , mg.comment1 AS コメント1"
            strSQL &= " , mg.comment2 AS コメント2 "
            strSQL &= " , mg.del_ymd as グループ削除日"

            strSQL &= " From m_group AS mg"
            strSQL &= " ORDER BY "
            strSQL &= "       mg.groupName "

            objCmd.CommandText = strSQL
            ' objCmd is reused; the count reader was closed above, so a new reader can be opened
            ' on the same command.
            objDR = objCmd.ExecuteReader
            If objDR.HasRows = False Then
            Else
                Do While objDR.Read
                    intRow += 1

                    objProgressBar.Value = CInt(intRow)

                    bolDel = False
                    ' Column names come from the reader, so the header goes to row 1 on the first
                    ' record, and strVal is sized only once. intRow is then bumped so data starts
                    ' on row 2. With no rows, HasRows is false, nothing is written or formatted,
                    ' and the function still returns ok.
                    If intRow = 1 Then

                        intColMaxCnt = objDR.FieldCount
                        ' strColName is used as the last column in the A1-style addresses built
                        ' below, for row shading, the header range and the border range.
                        strColName = EX.pGetExcelColNo2ColName(intColMaxCnt)
                        ReDim strVal(objDR.FieldCount - 1)

                        For intCol = 0 To objDR.FieldCount - 1
                            objSh.Cells(intRow, intCol + 1).Value = basComm.pIn2String(objDR.GetName(intCol), False, "")
                        Next
                        intRow += 1
                    End If
                    For intCol = 0 To objDR.FieldCount - 1
                        strVal(intCol) = basComm.pIn2String(objDR.Item(intCol), False, "")
                    Next

                    ' Index 3 is コメント2 (fields: 年月日, グループ名, コメント1, コメント2, グループ削除日). A value that
                    ' begins with the literal X’ is written as a blank cell.
                    If strVal(3).IndexOf("X’") = 0 Then strVal(3) = ""

                    ' Assigning the whole string array to a one-row range writes every field in
                    ' one COM call instead of one call per cell.
                    objSh.Range(objSh.Cells(intRow, 1), objSh.Cells(intRow, objDR.FieldCount)).Value = strVal

                    ' Pumping messages only every 100 sheet rows keeps the UI alive without paying
                    ' for DoEvents on every record.
                    If (intRow Mod 100) = 0 Then System.Windows.Forms.Application.DoEvents()

                    ' Any non-empty group deletion date marks the row, and the row is then
                    ' selected across all columns and shaded gray.
                    If basComm.pIn2String(objDR.Item("グループ削除日"), False, "").Length > 0 Then bolDel = True

                    If bolDel = True Then
                        objSh.Range("A" & intRow.ToString & ":" & strColName & intRow.ToString).Select()
                        EX.pDrawBackColorLiteGray(objExl)
                    End If

                    ' The flag is checked after the current row is written, so a stop still runs
                    ' the formatting below on the rows exported so far.
                    If mbolStop Then
                        Exit Do
                    End If
                Loop

                objSh.Cells.Select()
                objSh.Cells.EntireColumn.AutoFit()
                ' After the sheet-wide AutoFit, any column still wider than 50 is set to 30, so
                ' long comments cannot widen the sheet; the wrap set on the comment columns below
                ' lets their text flow instead.
                For intCol = 0 To intColMaxCnt - 1
                    objSh.Columns(intCol + 1).select
                    Call objSh.Columns(intCol + 1).EntireColumn.AutoFit

                    intCharWidth = objExl.Selection.ColumnWidth
                    If intCharWidth > 50 Then objExl.Selection.ColumnWidth = 30
                Next
                objExl.Cells.Select()
                objExl.Selection.Font.Size = 10

                ' Row 1, from A to the last column, gets the green title fill, centering and the
                ' AutoFilter.
                objSh.Range("A1:" & strColName & "1").Select()
                EX.pDrawBackTitleColorLiteGreen(objExl)
                EX.pSelectionCenter(objExl)
                EX.pSelectionAutoFilter(objExl)
                ' intRow is now the last written sheet row, because it is incremented before each
                ' write, so the border covers the header and all data rows.
                objSh.Range("A1:" & strColName & CStr(intRow)).Select()
                EX.pDrawBoxLine(objExl)

                '折り返している項目のセル幅で、文字列の長さにあうように 
                objSh.Columns("C:D").Select()
                ' Columns C and D are コメント1 and コメント2; wrapping with vertical centering keeps tall
                ' comment cells readable next to one-line cells.
                With objExl.Selection
                    .VerticalAlignment = EX.xlCenter
                    .WrapText = True
                    .Orientation = 0
                    .AddIndent = False
                    .ShrinkToFit = False
                    .ReadingOrder = EX.xlContext
                    .MergeCells = False
                End With

                ' D2 is passed as the freeze cell, which is just below the header row and to the
                ' right of columns A to C.
                EX.pFreezePanes(objExl, objSh, "D2")

                ' Leaves the cursor on the first data cell after all the selection-based
                ' formatting.
                objSh.Range("A2").Select()
                With objSh.pagesetup
                    .LeftMargin = objExl.Application.InchesToPoints(0.22) '左余白
                    .RightMargin = objExl.Application.InchesToPoints(0.22) '右余白
                    ' &F, &P and &N are Excel footer codes for the file name, page number and page
                    ' count.
                    .LeftFooter = "FileName:&F"
                    .CenterFooter = "&P / &N"
                    .Orientation = mOrientation
                    ' Zoom must be False for FitToPagesWide and FitToPagesTall to apply. The
                    ' result prints one page wide with as many pages tall as needed, and row 1
                    ' repeats on each page.
                    .Zoom = False
                    .FitToPagesWide = 1 '横のセル数をページに設定
                    .FitToPagesTall = False '縦をページ数に設定できる
                    '行列で繰り返したい場合はこのプロパティ
                    .PrintTitleRows = "$1:$1"
                    .PrintTitleColumns = ""

                End With


            End If
            ' Reached even when the query returned no rows.
            PutExcel2GroupInfo = eRetCode.ok

        Catch ex As Exception
            ' The error text is shown to the user, and the return value stays failed.
            strTxt = "PutExcel2GroupInfo.で処理エラーがありました."
            strTxt &= vbCrLf & " " & ex.Message
            strTxt &= vbCrLf & "のエラーがありました."

            MessageBox.Show(Me _
                , strTxt _
                , "確認" _
                , System.Windows.Forms.MessageBoxButtons.OK _
                , MessageBoxIcon.Exclamation)
        Finally
            ' Closes the reader if a query or a sheet write threw while it was open.
            If objDR IsNot Nothing Then objDR.Close()
        End Try

        ' The bar is hidden after both success and error.
        objProgressBar.Visible = False

        Return PutExcel2GroupInfo
    End Function

    ''' <summary>
    ''' グループユーザー情報をExcelシートに出力 
    ''' </summary>
    ''' <param name="objExl">Excelの大元</param>
    ''' <param name="objWk">ワークブック</param>
    ''' <param name="objSh">出力するシート</param>
    Private Function PutExcel2GroupUserInfo(ByVal objExl As XL.Application _
                                    , ByVal objWk As XL.Workbook _
                                    , ByVal objSh As XL.Worksheet) As basComm.eRetCode

        PutExcel2GroupUserInfo = eRetCode.failed
        Dim strSQL As String = ""

        Dim objCmd As New OleDb.OleDbCommand
        Dim objDR As OleDb.OleDbDataReader = Nothing
        Dim intRow As Long = 0
        Dim strTxt As String = ""
        Dim intCol As Integer = 0
        Dim i As Integer = 0
        Dim bolPut As Boolean = False
        Dim strVal() As String = Nothing
        Dim intColMaxCnt As Integer = 0
        Dim strColName As String = ""
        Dim lngDataMaxCnt As Long = 0
        Dim intCharWidth As Single = 0
        Dim bolDel As Boolean = False
        ' Both checkbox states are read once, so toggling them during the DoEvents calls does not
        ' change a run already in progress.
        Dim bolCheck As Boolean = Me.ChkDefaultGroup.Checked
        Dim bolDelGroupDel As Boolean = Me.ChkGourpUserPutDel.Checked
        Dim strGroupList() As String = Nothing
        Dim strTargetRec As String = ""

        Try
            ' If the default group list cannot be loaded, filtering is turned off and every
            ' membership row is exported instead of aborting.
            If bolCheck Then
                pRetVal = GetDefultGroupList(strGroupList)
                If pRetVal <> eRetCode.ok Then
                    bolCheck = False
                End If
            End If

            objCmd.Connection = pDBConn

            strSQL = "SELECT "
            strSQL &= " COUNT(mg.groupName) AS 件数"
            strSQL &= " FROM ("
            strSQL &= "     m_group AS mg "
            strSQL &= "         INNER JOIN m_usergroup AS mug "
            strSQL &= "             ON   mg.groupName = mug.groupName)"
            strSQL &= "         INNER JOIN m_user AS mu "
            strSQL &= "             ON  mug.AccountName = mu.AccountName"

            objCmd.CommandText = strSQL
            objDR = objCmd.ExecuteReader
            If objDR.HasRows = False Then
            Else
                objDR.Read()
                lngDataMaxCnt = basComm.pIn2Number(objDR.Item("件数"))
            End If
            objDR.Close()


            objProgressBar.Visible = True
            '最小、最大値を設定 
            objProgressBar.Minimum = 0
            ' This uses the same +2 margin as the group sheet. Rows skipped by filtering decrement
            ' intRow, so Value never passes count + 1.
            objProgressBar.Maximum = CInt(lngDataMaxCnt + 2)
            objProgressBar.Value = 0
            System.Windows.Forms.Application.DoEvents()

            ' This gives ten fields, so strColName is the tenth column. The inner joins leave out
            ' groups with no members and memberships whose account has no m_user row.
            strSQL = "SELECT "
            strSQL &= "   mg.ymd AS 年月日"
            strSQL &= " , mg.groupName AS グループ名"
            strSQL &= " , mug.AccountName AS ID"
            strSQL &= " , mu.displayName AS 表示名"
            strSQL &= " , mg.comment1 AS コメント1"
            strSQL &= " , mg.comment2 AS コメント2"
            strSQL &= " , mg.del_ymd as グループ削除日"
            strSQL &= " , mu.lastLogonymd as 最終ログオン日"
            strSQL &= " , mu.del_ymd as ユーザー削除日"
            strSQL &= " , mug.del_ymd as ユーザーグループ削除日"
            strSQL &= " FROM ("
            strSQL &= "     m_group AS mg "
            strSQL &= "         INNER JOIN m_usergroup AS mug "
            strSQL &= "             ON   mg.groupName = mug.groupName)"
            strSQL &= "         INNER JOIN m_user AS mu "
            strSQL &= "             ON  mug.AccountName = mu.AccountName"
            strSQL &= " ORDER BY "
            strSQL &= "       mg.groupName, mug.AccountName"

            objCmd.CommandText = strSQL
            objDR = objCmd.ExecuteReader
            If objDR.HasRows = False Then
            Else
                Do While objDR.Read
                    intRow += 1
                    bolPut = True
                    bolDel = False

                    objProgressBar.Value = CInt(intRow)

                    ' If the first record is then skipped, intRow drops back to 1 and the next
                    ' record makes it 2, so the header is never written twice.
                    If intRow = 1 Then

                        intColMaxCnt = objDR.FieldCount
                        strColName = EX.pGetExcelColNo2ColName(intColMaxCnt)
                        ReDim strVal(objDR.FieldCount - 1)

                        For intCol = 0 To objDR.FieldCount - 1
                            objSh.Cells(intRow, intCol + 1).Value = basComm.pIn2String(objDR.GetName(intCol), False, "")
                        Next
                        intRow += 1
                    End If
                    If bolCheck = False Then
                        bolPut = True
                    Else
                        ' The group name is lowercased and stripped of full-width and ASCII
                        ' spaces, so "Sales Team" becomes "salesteam". It matches a list entry
                        ' only when the two are exactly equal, so entries must be in that same
                        ' form to exclude anything.
                        strTargetRec = basComm.pIn2String(objDR.Item("グループ名"), False, "").ToLower

                        strTargetRec = strTargetRec.Replace("　", "")
                        strTargetRec = strTargetRec.Replace(" ", "")

                        For i = 0 To strGroupList.Count - 1
                            If strTargetRec = strGroupList(i) Then
                                bolPut = False
                                Exit For
                            End If
                        Next
                        ' Rows of deleted groups are skipped only when default-group filtering is
                        ' active; otherwise they are exported and shaded.
                        If bolDelGroupDel = True And bolPut = True Then
                            If basComm.pIn2String(objDR.Item("グループ削除日"), False, "").Length > 0 Then bolPut = False
                        End If
                    End If
                    ' Decrementing lets the next kept record reuse this sheet row, so skipped
                    ' records leave no blank rows.
                    If bolPut = False Then
                        intRow -= 1
                    Else
                        For intCol = 0 To objDR.FieldCount - 1
                            strVal(intCol) = basComm.pIn2String(objDR.Item(intCol), False, "")
                        Next
                        ' Index 5 is コメント2 in this field order, and it gets the same X’ blanking
                        ' as the group sheet.
                        If strVal(5).IndexOf("X’") = 0 Then strVal(5) = ""

                        objSh.Range(objSh.Cells(intRow, 1), objSh.Cells(intRow, objDR.FieldCount)).Value = strVal

                        ' Only the first non-empty date applies, in this order: group deletion,
                        ' then user deletion, then membership deletion.
                        If basComm.pIn2String(objDR.Item("グループ削除日"), False, "").Length > 0 Then
                            bolDel = True
                        ElseIf basComm.pIn2String(objDR.Item("ユーザー削除日"), False, "").Length > 0 Then
                            bolDel = True
                            ' For a deleted user, the last column (ユーザーグループ削除日) is overwritten
                            ' with the last logon date, or with the user deletion date when no
                            ' logon is recorded.
                            If basComm.pIn2String(objDR.Item("最終ログオン日"), False, "").Length = 0 Then
                                objSh.Range(strColName & intRow.ToString).Value = basComm.pIn2String(objDR.Item("ユーザー削除日"), False, "yyyy/MM/dd")
                            Else
                                objSh.Range(strColName & intRow.ToString).Value = basComm.pIn2String(objDR.Item("最終ログオン日"), False, "yyyy/MM/dd")
                            End If
                        ElseIf basComm.pIn2String(objDR.Item("ユーザーグループ削除日"), False, "").Length > 0 Then
                            bolDel = True
                            objSh.Range(strColName & intRow.ToString).Value = basComm.pIn2String(objDR.Item("ユーザーグループ削除日"), False, "yyyy/MM/dd")
                            ' Column F is コメント2; the leading apostrophe makes Excel store the note
                            ' as text.
                            objSh.Range("F" & intRow.ToString).Value = "'グループから削除"
                        End If

                        If bolDel Then
                            objSh.Range("A" & intRow.ToString & ":" & strColName & intRow.ToString).Select()
                            EX.pDrawBackColorLiteGray(objExl)
                        End If
                    End If

                    If (intRow Mod 100) = 0 Then System.Windows.Forms.Application.DoEvents()
                    If mbolStop Then
                        Exit Do
                    End If
                Loop

                objSh.Cells.Select()
                objSh.Cells.EntireColumn.AutoFit()
                For intCol = 0 To intColMaxCnt - 1
                    objSh.Columns(intCol + 1).select
                    Call objSh.Columns(intCol + 1).EntireColumn.AutoFit

                    intCharWidth = objExl.Selection.ColumnWidth
                    If intCharWidth > 50 Then objExl.Selection.ColumnWidth = 30
                Next
                objExl.Cells.Select()
                objExl.Selection.Font.Size = 10

                objSh.Range("A1:" & strColName & "1").Select()
                EX.pDrawBackTitleColorLiteGreen(objExl)
                EX.pSelectionCenter(objExl)
                EX.pSelectionAutoFilter(objExl)
                ' If every record was skipped, intRow ends at 1, so only the header row is boxed.
                objSh.Range("A1:" & strColName & CStr(intRow)).Select()
                EX.pDrawBoxLine(objExl)

                '折り返している項目のセル幅で、文字列の長さにあうように 
                objSh.Columns("E:F").Select()
                With objExl.Selection
                    .VerticalAlignment = EX.xlCenter
                    .WrapText = True
                    .Orientation = 0
                    .AddIndent = False
                    .ShrinkToFit = False
                    .ReadingOrder = EX.xlContext
                    .MergeCells = False
                End With

                ' Freezing at D2 keeps 年月日, グループ名 and ID in view while scrolling right.
                EX.pFreezePanes(objExl, objSh, "D2")

                objSh.Range("A2").Select()
                With objSh.pagesetup
                    .LeftMargin = objExl.Application.InchesToPoints(0.22) '左余白
                    .RightMargin = objExl.Application.InchesToPoints(0.22) '右余白
                    .LeftFooter = "FileName:&F"
                    .CenterFooter = "&P / &N"
                    .Orientation = mOrientation
                    .Zoom = False
                    .FitToPagesWide = 1 '横のセル数をページに設定
                    .FitToPagesTall = False '縦をページ数に設定できる
                    '行列で繰り返したい場合はこのプロパティ
                    .PrintTitleRows = "$1:$1"
                    .PrintTitleColumns = ""

                End With


            End If
            PutExcel2GroupUserInfo = eRetCode.ok

        Catch ex As Exception
            strTxt = "PutExcel2GroupUserInfo.で処理エラーがありました."
            strTxt &= vbCrLf & " " & ex.Message
            strTxt &= vbCrLf & "のエラーがありました."

            MessageBox.Show(Me _
                , strTxt _
                , "確認" _
                , System.Windows.Forms.MessageBoxButtons.OK _
                , MessageBoxIcon.Exclamation)
        Finally
            If objDR IsNot Nothing Then objDR.Close()
        End Try

        objProgressBar.Visible = False

        Return PutExcel2GroupUserInfo
    End Function

    ''' <summary>
    ''' ユーザーロック状態を取得: 削除されていない m_user の各アカウントを net user で調べ, 六つの項目を書き込む.
    ''' 見つからないアカウントの行はそのまま.
    ''' </summary>
    Private Function GetUserLock() As basComm.eRetCode

        GetUserLock = eRetCode.failed
        ' These labels must equal the field names in the net user output exactly. Their order sets
        ' both the SET order of the UPDATE and the order in which parameters are added.
        Dim strColumns() As String = {"アカウント有効", "アカウント期限", "パスワード有効期間", "パスワード変更可能", "最終ログオン日時", "コメント"}
        Dim lstAccount As New List(Of String)
        Dim objCmd As New OleDb.OleDbCommand
        Dim objDR As OleDb.OleDbDataReader = Nothing
        Dim objMatch As System.Text.RegularExpressions.Match = Nothing
        Dim strOutput As String = ""
        Dim strValue() As String = Nothing
        Dim intIdx As Integer = 0
        Dim lngGet As Long = 0
        Dim strTxt As String = ""

        Try
            objCmd.Connection = pDBConn
            ' All accounts are read into a list and the reader is closed first, because the same
            ' command and connection then run the UPDATEs.
            objCmd.CommandText = "SELECT mu.AccountName FROM m_user AS mu WHERE mu.del_ymd Is Null ORDER BY mu.AccountName"
            objDR = objCmd.ExecuteReader
            While objDR.Read
                lstAccount.Add(basComm.pIn2String(objDR.Item("AccountName")))
            End While
            objDR.Close()

            ' The flag is cleared so a stop left from an earlier run does not end this loop at
            ' once.
            CmdStop.Visible = True
            CmdStop.Enabled = True
            mbolStop = False
            objProgressBar.Visible = True
            objProgressBar.Minimum = 0
            ' Value is incremented before each account, so it reaches at most lstAccount.Count,
            ' below this maximum.
            objProgressBar.Maximum = lstAccount.Count + 1
            objProgressBar.Value = 0
            pShowMessageLabel(Me, lblMessage, True, "ユーザーロック状態を取得中です...")

            ' 値は ? の順 (六つの項目, AccountName) に渡す
            objCmd.CommandText = "UPDATE m_user SET [" & String.Join("] = ?, [", strColumns) & "] = ? WHERE AccountName = ?"
            ' The text built above reads "UPDATE m_user SET [アカウント有効] = ?, … [コメント] = ? WHERE
            ' AccountName = ?"; the brackets allow the Japanese column names.
            For Each strAccount As String In lstAccount
                If mbolStop Then Exit For
                objProgressBar.Value += 1
                lblMessageStatus.Text = "[" & strAccount & "]を処理中です..."
                ' An account whose net user call does not return ok is skipped: its row is left
                ' unchanged and it is not counted.
                If basDirectory.pGetNetUser(strAccount, strOutput) = eRetCode.ok Then
                    ' Reallocating per account stops values carrying over from the previous
                    ' account. A label missing from this output stays Nothing and is written as
                    ' DBNull, clearing the stored value.
                    ReDim strValue(strColumns.Length - 1)
                    ' Splitting on both CRLF and LF handles either line ending; blank lines simply
                    ' fail the match.
                    For Each strLine As String In strOutput.Split({vbCrLf, vbLf}, StringSplitOptions.None)
                        ' 項目名は最初の二つ以上続く空白の前
                        objMatch = System.Text.RegularExpressions.Regex.Match(strLine, "^(.*?) {2,}(.*)$")
                        ' IndexOf runs before the Success test, but a failed match has an empty
                        ' Groups(1), so the AndAlso test leaves strValue alone. For "コメント    abc",
                        ' the index is 5 and the value is "abc"; a repeated label keeps its last
                        ' value.
                        intIdx = Array.IndexOf(strColumns, objMatch.Groups(1).Value)
                        If objMatch.Success AndAlso intIdx > -1 Then strValue(intIdx) = objMatch.Groups(2).Value.Trim
                    Next
                    ' The reused command must drop the previous account's parameters. OleDb binds
                    ' ? placeholders by position, so the "@" names do not affect binding.
                    objCmd.Parameters.Clear()
                    For intIdx = 0 To strColumns.Length - 1
                        ' CObj gives both branches of If the type Object, so DBNull and String can
                        ' be mixed.
                        objCmd.Parameters.AddWithValue("@" & strColumns(intIdx), If(strValue(intIdx) Is Nothing, CObj(DBNull.Value), strValue(intIdx)))
                    Next
                    objCmd.Parameters.AddWithValue("@AccountName", strAccount)
                    objCmd.ExecuteNonQuery()
                    ' Counts only the accounts actually updated, for the label shown afterwards.
                    lngGet += 1
                End If
                ' Runs once per account, so the form stays responsive between net user calls.
                System.Windows.Forms.Application.DoEvents()
            Next
            ' Also set when the loop ended early through the stop flag.
            GetUserLock = eRetCode.ok

        Catch ex As Exception
            strTxt = "GetUserLock.で処理エラーがありました."
            strTxt &= vbCrLf & " " & ex.Message
            strTxt &= vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strTxt, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        ' Runs after both success and error; 1234 accounts display as "1,234 ".
        lblPrevGetPut.Text = lngGet.ToString("#,##0") & " "
        lblMessageStatus.Text = ""
        objProgressBar.Visible = False
        CmdStop.Visible = False
        ' The notice appears only when stopped, and the flag is reset so the next run starts
        ' clean.
        If mbolStop Then
            MessageBox.Show(Me, "ユーザーロック状態の取得を中止しました.", "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        mbolStop = False

    End Function

End Class
