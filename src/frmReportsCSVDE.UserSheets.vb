' Exports two Excel worksheets: one row per user from m_user with a derived status column and row
' highlighting, and one row per user-group membership, with rows for deleted users grayed. Each
' function first runs a COUNT query to size the form's progress bar. It then reads the data query
' row by row, writing a header row from the field aliases and then one sheet row per record. After
' the loop it formats the sheet through the Excel Selection: every formatting helper call comes
' right after a Select of its target range, so that order must be kept. Both functions use the
' shared connection pDBConn, the stop flag mbolStop and mOrientation; each returns eRetCode.ok
' only if no exception reaches its Catch.
Imports galveNo.basComm
Imports galveNo.basReportsCSVDE
Imports System.Data.OleDb
Imports galveNo.basExcel

Partial Public Class frmReportsCSVDE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Default stale-logon threshold in days, used when txtDelNum yields 0 (for example when it is
    ''' left blank).
    ''' </summary>
    Private Const mDAY_NUM As Integer = 31          '日数基準

    ' ''' <summary>
    ' ''' Excel:出力：ユーザー情報
    ' ''' </summary>
    Private Function PutExcel2UserInfo(objExl As Microsoft.Office.Interop.Excel.Application,
                                       objWk As Microsoft.Office.Interop.Excel.Workbook,
                                       objSh As Microsoft.Office.Interop.Excel.Worksheet) _
                                      As eRetCode

        ' Starts as failed and is set to ok only as the last statement of the Try, so any
        ' exception returns failed after the message box.
        PutExcel2UserInfo = eRetCode.failed

        Dim strSQL As String = ""                                       ' SQL
        Dim objCmd As New OleDb.OleDbCommand                            ' OleDbCommand
        Dim objDR As OleDb.OleDbDataReader = Nothing                    ' DB レコードセット
        Dim lngCNT As Long = 0                                          ' カウンタ
        Dim strMSG As String = ""                                       ' MSG
        Dim i As Integer = 0                                            ' カウンタ(For Next)
        Dim iData() As String = Nothing                                 ' 出力データ
        Dim intColNum As Integer = 0                                    ' 列数
        Dim strColName As String = ""                                   ' 列名
        Dim strColName2 As String = ""                                  ' 列名(織込済み)
        Dim lngMaxRow As Long = 0                                       ' 最大行数
        Dim sngColumnWidth As Single = 0                                ' 列幅
        Dim lngGray As Integer = 0                                      ' 灰色
        Dim strStatus As String = ""                                    ' 状態
        Dim strBuf As String = ""                                       ' バッファ
        ' Token placed inside SQL aliases. Header cells replace it with vbCrLf so titles show on
        ' two lines. Field lookups by alias, such as "アカウント" & strCRLF & "期限", must include the
        ' same token.
        Dim strCRLF As String = "CRLF"                                  ' 改行文字
        ' Captured once so that every day comparison in one export measures against the same
        ' instant.
        Dim objNow As DateTime = Now                                    ' 現在日時
        Dim lngBaseDAY As Integer = pIn2Number(txtDelNum.Text)          ' 基準日数
        Dim intDAY As Integer = 0                                       ' 日数
        Dim bolOK2Draw As Boolean = False                               ' ok2draw

        Try

            ' 〇基準チェック ////////////////////////////////////////////////////////////
            ' 空白なら,31日とする.
            If lngBaseDAY = 0 Then
                lngBaseDAY = mDAY_NUM
            End If

            ' 件数取得
            With objCmd
                ' The count and data queries share this command and pDBConn, so the count reader
                ' must be closed before the second ExecuteReader.
                .Connection = pDBConn
                strSQL = "Select "
                strSQL &= " COUNT(mu.AccountName) as 件数"
                strSQL &= " FROM m_user AS mu"
                .CommandText = strSQL
                objDR = .ExecuteReader
            End With
            ' 最大行数取得
            If Not objDR.HasRows = True Then
                '存在なし
            Else
                objDR.Read()
                ' If the count query returns no row, lngMaxRow stays 0 and the bar maximum becomes
                ' 2.
                lngMaxRow = pIn2Number(objDR("件数"))
            End If
            Call objDR.Close()

            ' プログレスバーセット
            objProgressBar.Visible = True
            objProgressBar.Minimum = 0
            ' The bar value follows lngCNT, and lngCNT gets one extra step for the header. For 10
            ' users the last record sets the value to 11, which stays under the maximum of 12.
            objProgressBar.Maximum = lngMaxRow + 2
            objProgressBar.Value = 0
            ' Lets the form repaint the newly shown progress bar before the long query starts.
            Call System.Windows.Forms.Application.DoEvents()

            ' データ取り出し
            With objCmd
                strSQL = "SELECT "
                strSQL &= "   mu.ymd AS 年月日"
                ' Maps the account-enabled flag: 'Yes' becomes '-', and any other value becomes
                ' 'Lock'.
                strSQL &= " , IIF([mu.アカウント有効]='Yes','-','Lock') as アカウント" & strCRLF & "ロック"
                strSQL &= " , mu.AccountName AS ID"
                strSQL &= " , mu.displayName AS 表示名"
                ' Year/month copy for the sheet. The full date on the next line is the field the
                ' status rules read.
                strSQL &= " , Format$(mu.lastLogonymd,'yyyy/MM') as 最終ログオン年月"
                strSQL &= " , mu.lastLogonymd AS 最終ログオン日"
                strSQL &= " , mu.title AS 役職"
                strSQL &= " , mu.department AS 所属"
                strSQL &= " , mu.mail"
                strSQL &= " , mu.OU"
                strSQL &= " , mu.アカウント期限 as アカウント" & strCRLF & "期限"
                strSQL &= " , mu.パスワード有効期間 as パスワード" & strCRLF & "有効期間"
                strSQL &= " , mu.パスワード変更可能 as パスワード" & strCRLF & "変更可能"
                strSQL &= " , mu.最終ログオン日時 as user" & strCRLF & "最終ログオン"
                strSQL &= " , mu.コメント"
                ' Empty placeholder that reserves the status column; the loop fills it through
                ' strColName.
                strSQL &= " , '' as 状態 "
                strSQL &= " , mu.del_ymd as 削除日"
                strSQL &= " FROM m_user AS mu"
                strSQL &= " ORDER BY "
                strSQL &= " mu.AccountName"
                .CommandText = strSQL
                objDR = .ExecuteReader
            End With

            ' データ取り出し
            If Not objDR.HasRows = True Then
                '存在なし
            Else
                ' All sheet output and formatting sit inside this Else, so an empty m_user leaves
                ' the sheet blank but still returns ok.
                While objDR.Read()

                    strStatus = ""
                    lngGray = 0
                    lngCNT = lngCNT + 1
                    objProgressBar.Value = lngCNT
                    bolOK2Draw = False

                    ' Only on the first record: writes the header row to row 1 and sizes the
                    ' reused iData buffer. It then advances lngCNT so that data starts on row 2.
                    If lngCNT = 1 Then
                        intColNum = objDR.FieldCount
                        ' Column letters derived from the field count. With the 17 fields
                        ' selected, strColName2 is the last column (削除日) and strColName the one
                        ' before it (状態).
                        strColName2 = pGetExcelColNo2ColName(intColNum)
                        strColName = pGetExcelColNo2ColName(intColNum - 1)
                        ReDim iData(objDR.FieldCount - 1)
                        For i = 0 To objDR.FieldCount - 1
                            strBuf = pIn2String(objDR.GetName(i))
                            objSh.Cells(lngCNT, i + 1).Value = strBuf.Replace(strCRLF, vbCrLf)
                        Next i
                        lngCNT = lngCNT + 1
                    End If

                    For i = 0 To objDR.FieldCount - 1
                        iData(i) = pIn2String(objDR(i))
                    Next i
                    ' Writes the whole record in one Range assignment rather than one COM call per
                    ' cell.
                    objSh.Range(objSh.Cells(lngCNT, 1), objSh.Cells(lngCNT, objDR.FieldCount)).Value = iData

                    ' 〇状態セット /////////////////////////////////////////////////
                    ' ==========
                    ' 削除日がある？
                    ' ==========
                    If pIn2String(objDR("削除日")).Length > 0 Then
                        ' 【削除】
                        lngGray = 0
                        strStatus = "削除済み"
                        bolOK2Draw = True

                        ' アカウント　→　'-'
                        objSh.Range("B" & lngCNT.ToString()).Value = "-"

                        ' 最終ログオン日の表示
                        If pIn2String(objDR("最終ログオン日")).Length = 0 Then
                            ' For deleted users the last column is overwritten with the last logon
                            ' date, or with the deletion date when no logon date exists, both as
                            ' yyyy/MM/dd.
                            objSh.Range(strColName2 & lngCNT.ToString()).Value = pIn2String(objDR("削除日"), False, "yyyy/MM/dd")
                        Else
                            objSh.Range(strColName2 & lngCNT.ToString()).Value = pIn2String(objDR("最終ログオン日"), False, "yyyy/MM/dd")
                        End If
                        ' ==========
                        ' ログオン日なし！
                        ' ==========
                    ElseIf pIn2String(objDR("最終ログオン日")).Length = 0 Then
                        ' 【アクティブ・ログオン日ない】
                        lngGray = 1
                        bolOK2Draw = True
                        strStatus = "ログオン日なし"
                        ' ==========
                        ' ログオン日日数超過
                        ' ==========
                    ElseIf IsDate(pIn2String(objDR("最終ログオン日"), False, "")) = True Then
                        ' Counts days from the last logon to now. With the default base of 31, a
                        ' logon 40 days ago gives 40 > 31 and is flagged, while one exactly 31
                        ' days ago is not.
                        intDAY = DateDiff(DateInterval.Day,
                                          CType(pIn2String(objDR("最終ログオン日"), False, "yyyy/MM/dd"), Date),
                                          objNow)
                        If intDAY > lngBaseDAY Then
                            ' 【アクティブ・ログオン日日数超過】
                            lngGray = 1
                            strStatus = "ログオン日超過"
                            bolOK2Draw = True
                        End If
                    End If

                    ' ==========
                    ' アカウント期限
                    ' ==========
                    If bolOK2Draw = False Then
                        ' Runs only when no earlier rule matched and the expiry field parses as a
                        ' date.
                        If IsDate(pIn2String(objDR("アカウント" & strCRLF & "期限"), False, "")) = True Then
                            ' Measured from now to the expiry, so an expiry already in the past
                            ' gives a negative count.
                            intDAY = DateDiff(DateInterval.Day,
                                              objNow,
                                              CType(pIn2String(objDR("アカウント" & strCRLF & "期限"), False, ""), Date))
                            If intDAY < 0 Then
                                ' 【アクティブ・アカウント期限切れ】
                                lngGray = 1
                                strStatus = "アカウント期限超過"
                                bolOK2Draw = True
                            End If
                        End If
                    End If

                    ' ==========
                    ' パスワード変更可能期限
                    ' ==========
                    If bolOK2Draw = False Then
                        ' The password-period field is treated as a date and uses the same
                        ' past-date test as the account expiry.
                        If IsDate(pIn2String(objDR("パスワード" & strCRLF & "有効期間"), False, "")) = True Then
                            intDAY = DateDiff(DateInterval.Day,
                                              objNow,
                                              CType(pIn2String(objDR("パスワード" & strCRLF & "有効期間"), False, ""), Date))
                            If intDAY < 0 Then
                                ' 【アクティブ】
                                lngGray = 1
                                strStatus = "パスワード変更期限超過"
                                bolOK2Draw = True
                            End If
                        End If
                    End If

                    ' 〇描画処理
                    If bolOK2Draw = True Then
                        ' Highlights from column A through the last column of the current row.
                        objSh.Range("A" & lngCNT.ToString() & ":" & strColName2 & lngCNT.ToString()).Select()
                        If lngGray = 0 Then
                            Call pDrawBackColorLiteGray(objExl)
                        Else
                            Call pDrawBackColorLiteCyan(objExl)
                        End If
                    End If

                    ' 〇状態セット
                    objSh.Range(strColName & lngCNT.ToString()).Value = strStatus
                    ' Every 100 rows, lets pending UI events run. That is when a change to
                    ' mbolStop made by the form can take effect.
                    If (lngCNT Mod 100) = 0 Then
                        Call System.Windows.Forms.Application.DoEvents()
                    End If

                    ' Stopping skips the remaining records, but the formatting below still runs
                    ' and the function still returns ok.
                    If mbolStop = True Then
                        Exit While
                    End If

                End While

                ' Formatting starts here, and lngCNT now holds the last sheet row written.
                objSh.Cells.Select()
                objSh.Cells.EntireColumn.AutoFit()

                ' 幅の調整
                For i = 0 To intColNum - 1
                    objSh.Columns(i + 1).select()
                    objSh.Columns(i + 1).EntireColumn.AutoFit()
                    sngColumnWidth = objExl.Selection.ColumnWidth
                    ' Column numbers are fixed. Columns B and J to M get width 11, and any other
                    ' column wider than 50 after AutoFit is cut to 30. Adding or reordering SELECT
                    ' fields changes which data these numbers hit.
                    Select Case i + 1
                        Case 2, 10 To 13
                            objExl.Selection.ColumnWidth = 11
                        Case Else
                            If sngColumnWidth > 50 Then
                                objExl.Selection.ColumnWidth = 30
                            End If
                    End Select
                Next i

                objExl.Cells.Select()
                objExl.Selection.Font.Size = 10
                ' Header row from A1 to the last column: green fill, centered, with AutoFilter.
                objSh.Range("A1:" & strColName2 & "1").Select()
                Call pDrawBackTitleColorLiteGreen(objExl)
                Call pSelectionCenter(objExl)
                Call pSelectionAutoFilter(objExl)

                ' 罫線
                objSh.Range("A1:" & strColName2 & CStr(lngCNT)).Select()
                Call pDrawBoxLine(objExl)

                ' 改行を考慮.
                objSh.Columns("P:P").Select
                With objExl.Selection
                    .VerticalAlignment = xlCenter
                    .WrapText = True
                    .Orientation = 0
                    .AddIndent = False
                    .ShrinkToFit = False
                    .ReadingOrder = xlContext
                    .MergeCells = False
                End With

                ' ウィンドの固定
                Call pFreezePanes(objExl, objSh, "D2")

                objSh.Range("A2").Select()

                ' ---------------------------
                ' 用紙設定
                ' ---------------------------
                With objSh.PageSetup
                    ' Print setup fits one page wide with any number of pages tall and repeats row
                    ' 1 on each page. The footer shows the file name and page x / total.
                    .LeftMargin = objExl.Application.InchesToPoints(0.22)
                    .RightMargin = objExl.Application.InchesToPoints(0.22)
                    .LeftFooter = "FileName:&F"
                    .CenterFooter = "&P / &N"
                    .Orientation = mOrientation
                    .Zoom = False
                    .FitToPagesWide = 1
                    .FitToPagesTall = False
                    .PrintTitleRows = "$1:$1"
                    .PrintTitleColumns = ""
                End With
            End If
            PutExcel2UserInfo = eRetCode.ok

        Catch ex As Exception
            strMSG = "PutExcel2UserInfo.で処理エラーがありました."
            strMSG = strMSG & vbCrLf & " " & ex.Message
            strMSG = strMSG & vbCrLf & "のエラーがありました."
            ' The error is shown to the user and the function returns failed. The progress bar is
            ' left as it is.
            MessageBox.Show(Me,
                            strMSG,
                            "確認",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
        Finally
            ' Closes whichever reader objDR refers to last, whether the function succeeds or
            ' fails.
            If objDR IsNot Nothing Then objDR.Close()
        End Try

    End Function

    ' ''' <summary>
    ' ''' Excel:出力：ユーザーグループ情報
    ' ''' </summary>
    Private Function PutExcel2UserGroupInfo(objExl As Microsoft.Office.Interop.Excel.Application,
                                            objWk As Microsoft.Office.Interop.Excel.Workbook,
                                            objSh As Microsoft.Office.Interop.Excel.Worksheet) _
                                           As eRetCode

        ' Same flow as the user export, with no status column: only deleted users are highlighted.
        PutExcel2UserGroupInfo = eRetCode.failed

        Dim strSQL As String = ""
        Dim objCmd As New OleDb.OleDbCommand
        Dim objDR As OleDb.OleDbDataReader = Nothing
        Dim lngCNT As Long = 0
        Dim strMSG As String = ""
        Dim i As Integer = 0
        Dim iData() As String = Nothing
        Dim intColNum As Integer = 0
        Dim strColName As String = ""
        Dim lngMaxRow As Long = 0
        Dim sngColumnWidth As Single = 0
        Dim bolDraw As Boolean = False                                  ' 描画フラグ

        Try

            ' 件数取得
            With objCmd
                .Connection = basReportsCSVDE.pDBConn
                strSQL = "Select "
                strSQL &= " COUNT(mug.AccountName) as 件数"
                strSQL &= " FROM m_usergroup AS mug"
                .CommandText = strSQL
                objDR = .ExecuteReader
            End With
            ' 最大行数取得
            If objDR.HasRows = False Then
                '存在なし
            Else
                objDR.Read()
                lngMaxRow = pIn2Number(objDR("件数"))
            End If
            Call objDR.Close()

            ' プログレスバーセット
            objProgressBar.Visible = True
            objProgressBar.Minimum = 0
            ' As in the user export, the + 2 absorbs the header's extra lngCNT step.
            objProgressBar.Maximum = lngMaxRow + 2
            objProgressBar.Value = 0
            Call System.Windows.Forms.Application.DoEvents()

            ' データ取り出し
            With objCmd
                strSQL = "SELECT "
                strSQL &= "   mug.ymd AS 年月日 "
                strSQL &= " , mug.AccountName as ID"
                ' Both LEFT JOINs keep every m_usergroup row. A membership whose user or group is
                ' missing from m_user or m_group comes back with those fields empty.
                strSQL &= " , mu.displayName as 表示名"
                strSQL &= " , mg.groupName as グループ名"
                strSQL &= " , mg.comment1 as コメント1"
                strSQL &= " , mg.comment2 as コメント2"
                strSQL &= " , mg.del_ymd as グループ削除日"
                strSQL &= " , mu.lastLogonymd as 最終ログオン日"
                strSQL &= " , mu.del_ymd as ユーザー削除日"
                ' The first join is wrapped in parentheses, which Access SQL requires when
                ' chaining two joins.
                strSQL &= " FROM ("
                strSQL &= "    m_usergroup AS mug "
                strSQL &= "        LEFT JOIN m_user AS mu "
                strSQL &= "            ON  mug.AccountName = mu.AccountName) "
                strSQL &= "        LEFT JOIN m_group AS mg "
                strSQL &= "            ON  mug.groupName = mg.groupName"
                strSQL &= " ORDER BY "
                strSQL &= "       mug.AccountName, mg.groupName"
                .CommandText = strSQL
                objDR = .ExecuteReader
            End With

            ' データ取り出し
            If objDR.HasRows = False Then
                '存在なし
            Else
                While objDR.Read()

                    lngCNT = lngCNT + 1
                    bolDraw = False
                    objProgressBar.Value = lngCNT

                    If lngCNT = 1 Then
                        intColNum = objDR.FieldCount
                        ' With the 9 selected fields, strColName is the last column, ユーザー削除日.
                        strColName = pGetExcelColNo2ColName(intColNum)
                        ReDim iData(objDR.FieldCount - 1)
                        For i = 0 To objDR.FieldCount - 1
                            objSh.Cells(lngCNT, i + 1).Value = pIn2String(objDR.GetName(i))
                        Next i
                        lngCNT = lngCNT + 1
                    End If

                    For i = 0 To objDR.FieldCount - 1
                        iData(i) = pIn2String(objDR(i))
                    Next i

                    ' ディスクリプション変換
                    If iData(5).IndexOf("X’") = 0 Then
                        iData(5) = ""
                    End If

                    objSh.Range(objSh.Cells(lngCNT, 1), objSh.Cells(lngCNT, objDR.FieldCount)).Value = iData

                    ' 【表示設定】
                    If pIn2String(objDR("ユーザー削除日")).Length > 0 Then
                        bolDraw = True
                        ' 日付設定（最後のログオン日）
                        If pIn2String(objDR("最終ログオン日")).Length = 0 Then
                            objSh.Range(strColName & lngCNT.ToString()).Value = pIn2String(objDR("ユーザー削除日"), False, "yyyy/MM/dd")
                        Else
                            ' 日付設定（最後のログオン日）
                            objSh.Range(strColName & lngCNT.ToString()).Value = pIn2String(objDR("最終ログオン日"), False, "yyyy/MM/dd")
                        End If
                        objSh.Range("A" & lngCNT.ToString() & ":" & strColName & lngCNT.ToString()).Select()
                        Call pDrawBackColorLiteGray(objExl)
                    End If

                    If (lngCNT Mod 100) = 0 Then
                        Call System.Windows.Forms.Application.DoEvents()
                    End If

                    If mbolStop = True Then
                        Exit While
                    End If

                End While

                objSh.Cells.Select()
                objSh.Cells.EntireColumn.AutoFit()

                ' 幅の調整
                For i = 0 To intColNum - 1
                    objSh.Columns(i + 1).select()
                    objSh.Columns(i + 1).EntireColumn.AutoFit()
                    sngColumnWidth = objExl.Selection.ColumnWidth
                    ' Any column wider than 50 after AutoFit is cut to 30; this export has no
                    ' fixed-width columns.
                    If sngColumnWidth > 50 Then
                        objExl.Selection.ColumnWidth = 30
                    End If
                Next i

                objExl.Cells.Select()
                objExl.Selection.Font.Size = 10
                objSh.Range("A1:" & strColName & "1").Select()
                Call pDrawBackTitleColorLiteGreen(objExl)
                Call pSelectionCenter(objExl)
                Call pSelectionAutoFilter(objExl)

                ' 罫線
                objSh.Range("A1:" & strColName & CStr(lngCNT)).Select()
                Call pDrawBoxLine(objExl)

                ' 改行を考慮.
                objSh.Columns("E:F").Select
                With objExl.Selection
                    .VerticalAlignment = xlCenter
                    .WrapText = True
                    .Orientation = 0
                    .AddIndent = False
                    .ShrinkToFit = False
                    .ReadingOrder = xlContext
                    .MergeCells = False
                End With

                ' ウィンドの固定
                Call pFreezePanes(objExl, objSh, "D2")

                objSh.Range("A2").Select()

                ' ---------------------------
                ' 用紙設定
                ' ---------------------------
                With objSh.PageSetup
                    .LeftMargin = objExl.Application.InchesToPoints(0.22)
                    .RightMargin = objExl.Application.InchesToPoints(0.22)
                    .LeftFooter = "FileName:&F"
                    .CenterFooter = "&P / &N"
                    .Orientation = mOrientation
                    .Zoom = False
                    .FitToPagesWide = 1
                    .FitToPagesTall = False
                    .PrintTitleRows = "$1:$1"
                    .PrintTitleColumns = ""
                End With

            End If
            PutExcel2UserGroupInfo = eRetCode.ok

        Catch ex As Exception
            strMSG = "PutExcel2UserGroupInfo.で処理エラーがありました."
            strMSG = strMSG & vbCrLf & " " & ex.Message
            strMSG = strMSG & vbCrLf & "のエラーがありました."
            MessageBox.Show(Me,
                            strMSG,
                            "確認",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
        Finally
            If objDR IsNot Nothing Then objDR.Close()
        End Try

        ' Placed after the Try, so the bar is hidden whether the export succeeded or failed.
        objProgressBar.Visible = False

    End Function

End Class
