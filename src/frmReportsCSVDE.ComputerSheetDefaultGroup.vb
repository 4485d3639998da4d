' Builds an Excel worksheet listing every row of the m_computer table and shades rows for
' computers that are deleted, have never logged on, or last logged on more than a day threshold
' ago. It also keeps a default-group text file next to the executable. That file is created with
' seed entries when it is missing, and it can be read back as a list of lowercase names with all
' spaces removed. GetDefultGroupList calls ChkFileDefaultGroup(False) first, so the file exists
' before it is read. The sheet routine drives Excel through the current selection, so each
' formatting helper follows a Select call.
Imports System.Data.OleDb


Partial Public Class frmReportsCSVDE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both file routines join this name to the executable's folder with pAdd_PathFileNet.
    ''' </summary>
    Private Const mFILE_DEFAULT_GROUP As String = "DefaultGroup.txt"

    'Windows フォーム デザイナーで必要です。

    Private Function PutExcel2ComputerInfo(ByVal objExl As Microsoft.Office.Interop.Excel.Application _
                                           , ByVal objWk As Microsoft.Office.Interop.Excel.Workbook _
                                           , ByVal objSh As Microsoft.Office.Interop.Excel.Worksheet) As eRetCode
        ' Stays failed unless every step completes; an exception shows a warning and the function
        ' returns failed.
        Dim bolRet As eRetCode = eRetCode.failed
        Dim strSQL As String = ""
        Dim objCmd As New OleDbCommand
        Dim objRd As OleDbDataReader = Nothing
        Dim lngIN As Long = 0
        Dim strMessage As String = ""

        Dim vntWork() As String = Nothing
        Dim intCol As Integer = 0
        Dim intColMax As Integer
        Dim strColMax As String

        Dim lngWorkCount As Long = 0
        Dim fltSelectionColumnWidth As Single
        Dim bolDraw As Boolean = False
        Dim i As Integer = 0
        Dim lngDayNum As Integer = pIn2Number(txtDelNum.Text)
        Dim dtmNow As DateTime = Now()
        Dim intLogonDiff As Integer = 0

        Try
            ' When txtDelNum converts to 0, the module default mDAY_NUM becomes the staleness
            ' threshold in days.
            If lngDayNum = 0 Then
                lngDayNum = mDAY_NUM
            End If

            objCmd.Connection = pDBConn

            ' The row count only sizes the progress bar. Maximum is count + 2 because lngIN also
            ' advances past the header row: with 3 computers the bar values are 1, 3 and 4.
            strSQL = "SELECT "
            strSQL &= " COUNT(m.computerName) AS 件数"
            strSQL &= " FROM m_computer AS m"

            objCmd.CommandText = strSQL

            objRd = objCmd.ExecuteReader
            If Not objRd.HasRows Then
            Else
                objRd.Read()
                lngWorkCount = pIn2Number(objRd("件数"))
            End If
            objRd.Close()

            objProgressBar.Visible = True
            objProgressBar.Minimum = 0
            objProgressBar.Maximum = lngWorkCount + 2
            objProgressBar.Value = 0
            System.Windows.Forms.Application.DoEvents()

            ' Column order matters: 削除日 must stay last, because strColMax names the last column
            ' and later code writes into that column's cell.
            strSQL = "SELECT "
            strSQL &= "   m.ymd AS 年月日 "
            strSQL &= " , m.computerName AS コンピュータ名"
            strSQL &= " , m.OU"
            strSQL &= " , Format$(m.lastLogonymd,'yyyy/MM') as 最終ログオン年月"
            strSQL &= " , m.lastLogonymd as 最終ログオン日"
            strSQL &= " , m.lastLogonTimestamp as NTタイムエポック"
            strSQL &= " , m.del_ymd as 削除日"
            strSQL &= " FROM m_computer AS m"
            strSQL &= " ORDER BY "
            strSQL &= "       m.computerName"

            objCmd.CommandText = strSQL
            objRd = objCmd.ExecuteReader
            If Not objRd.HasRows Then
            Else
                While objRd.Read
                    lngIN += 1
                    objProgressBar.Value = lngIN
                    bolDraw = False
                    ' On the first record only, field names go into row 1 and lngIN moves to 2, so
                    ' data starts at row 2; vntWork is sized once here for every row.
                    If lngIN = 1 Then
                        intColMax = objRd.FieldCount
                        strColMax = pGetExcelColNo2ColName(intColMax)
                        ReDim vntWork(objRd.FieldCount - 1)

                        For intCol = 0 To objRd.FieldCount - 1
                            objSh.Cells(lngIN, intCol + 1).Value = pIn2String(objRd.GetName(intCol))
                        Next
                        lngIN += 1
                    End If
                    For intCol = 0 To objRd.FieldCount - 1
                        vntWork(intCol) = pIn2String(objRd(intCol))
                    Next intCol
                    ' The whole row is written in one Range assignment rather than cell by cell.
                    objSh.Range(objSh.Cells(lngIN, 1), objSh.Cells(lngIN, objRd.FieldCount)).Value = vntWork
                    If pIn2String(objRd("削除日")).Length > 0 Then
                        '削除日がある場合・・最終ログオン日がなければ削除日を設定する.

                        bolDraw = True
                        If pIn2String(objRd("最終ログオン日")).Length = 0 Then
                            ' For a deleted computer, the last column shows the delete date when
                            ' there is no last-logon date, otherwise the last-logon date, both
                            ' formatted yyyy/MM/dd.
                            objSh.Range(strColMax & lngIN.ToString).Value = pIn2String(objRd("削除日"), , "yyyy/MM/dd")
                        Else
                            objSh.Range(strColMax & lngIN.ToString).Value = pIn2String(objRd("最終ログオン日"), , "yyyy/MM/dd")
                        End If
                    Else
                        ' For a row that is not deleted, it is shaded when the last-logon date is
                        ' empty or lies more than lngDayNum days before now. With a threshold of
                        ' 90, a gap of 100 days shades the row and a gap of exactly 90 does not. A
                        ' value that is not a date is left unshaded.
                        If pIn2String(objRd("最終ログオン日")).Length = 0 Then
                            bolDraw = True
                        ElseIf IsDate(pIn2String(objRd("最終ログオン日"))) Then
                            intLogonDiff = DateDiff(DateInterval.Day, CDate(pIn2String(objRd("最終ログオン日"), , "yyyy/MM/dd")), dtmNow)
                            If intLogonDiff > lngDayNum Then
                                bolDraw = True
                            End If
                        End If
                    End If
                    If bolDraw Then
                        ' pDrawBackColorLiteGray colours whatever is selected, so the row from A
                        ' to the last column is selected first.
                        objSh.Range("A" & lngIN.ToString & ":" & strColMax & lngIN.ToString).Select()
                        pDrawBackColorLiteGray(objExl)
                    End If
                    ' DoEvents every 100 rows keeps the form responsive and lets mbolStop change.
                    ' Exiting early still applies the formatting below to the rows already
                    ' written.
                    If lngIN Mod 100 = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If
                    If mbolStop Then
                        Exit While
                    End If
                End While
                objSh.Cells.Select()
                objSh.Cells.EntireColumn.AutoFit()
                ' After autofit, any column wider than 50 is capped at 30.
                For i = 0 To intColMax - 1
                    objSh.Columns(i + 1).select
                    objSh.Columns(i + 1).EntireColumn.AutoFit()
                    fltSelectionColumnWidth = objExl.Selection.ColumnWidth
                    If fltSelectionColumnWidth > 50 Then
                        objExl.Selection.ColumnWidth = 30
                    End If
                Next
                objExl.Cells.Select()
                With objExl.Selection.Font
                    .Size = 10
                End With
                objSh.Range("A1:" & strColMax & "1").Select()
                pDrawBackTitleColorLiteGreen(objExl)
                pSelectionCenter(objExl)
                pSelectionAutoFilter(objExl)

                ' The border covers the header and every data row written; lngIN holds the last
                ' written row.
                objSh.Range("A1:" & strColMax & CStr(lngIN)).Select()
                pDrawBoxLine(objExl)
                ' Columns E and F, the last-logon date and the NTタイムエポック value, are set to wrap
                ' text.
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

                ' Freezing at D2 keeps the header row and the first three columns visible while
                ' scrolling.
                pFreezePanes(objExl, objSh, "D2")

                objSh.Range("A2").Select()

                ' The page setup prints one page wide with any number of pages tall and repeats
                ' row 1 on every page.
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
            bolRet = eRetCode.ok
        Catch ex As Exception
            strMessage = "PutExcel2ComputerInfo.で処理エラーがありました."
            strMessage &= vbCrLf & " " & ex.Message
            strMessage &= vbCrLf & "のエラーがありました."
            MessageBox.Show(Me, strMessage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' The reader is closed here on both the success and the error path; the progress bar
            ' is hidden afterwards either way.
            If objRd IsNot Nothing Then objRd.Close()
        End Try
        objProgressBar.Visible = False

        Return bolRet
    End Function

    ''' <summary>
    ''' If pChk_File does not report the file as ok, the file is written fresh in Shift-JIS with a
    ''' comment header and six group names. It is then opened for editing only when bolOpen is True.
    ''' Error messages are likewise shown only when bolOpen is True, so a silent call from
    ''' GetDefultGroupList just returns failed.
    ''' </summary>
    Private Function ChkFileDefaultGroup(ByVal bolOpen As Boolean) As eRetCode
        Dim bolRet As eRetCode = eRetCode.failed
        Dim strFileName As String = mFILE_DEFAULT_GROUP
        Dim strPath As String = pGetPath2Exe()
        Dim sw As System.IO.StreamWriter
        Dim WorkString As String = ""

        Try
            strFileName = pAdd_PathFileNet(strPath, strFileName)

            pRetVal = pChk_File(strFileName)

            If pRetVal = eRetCode.ok Then
            Else
                ' False overwrites any existing content rather than appending.
                sw = New System.IO.StreamWriter(strFileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                sw.WriteLine("#から始まる行はコメント")
                sw.WriteLine("#デフォルトグループを追加/削除してください.")
                sw.WriteLine("#チェックは空白を取り除き、小文字で比較します.")
                sw.WriteLine("")
                sw.WriteLine("Account Operators")
                sw.WriteLine("Administrators")
                sw.WriteLine("Domain Admins")
                sw.WriteLine("Domain Users")
                sw.WriteLine("Guests")
                sw.WriteLine("Users")
                sw.Close()
            End If
            If bolOpen = True Then
                pOpenTextFile(strFileName)
            End If
            bolRet = eRetCode.ok
        Catch ex As Exception
            If bolOpen = True Then
                WorkString = "OpenFileDefaultGroup.で処理エラーがありました."
                WorkString &= vbCrLf & " " & ex.Message
                WorkString &= vbCrLf & "のエラーがありました."
                MessageBox.Show(Me, WorkString, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
        Return bolRet
    End Function

    Private Function GetDefultGroupList(ByRef rList() As String) As eRetCode
        Dim bolRet As eRetCode = eRetCode.failed
        Dim strFileName As String = mFILE_DEFAULT_GROUP
        Dim strPath As String = pGetPath2Exe()
        Dim sr As System.IO.StreamReader
        Dim lngCount As Integer = -1
        Dim WorkString As String = ""

        Try
            ' rList starts as one empty element and keeps that shape when the function fails. The
            ' first accepted line reuses index 0 because lngCount starts at -1.
            ReDim rList(0)
            pRetVal = ChkFileDefaultGroup(False)

            strFileName = pAdd_PathFileNet(strPath, strFileName)

            pRetVal = pChk_File(strFileName)
            ' The file is checked again because the creation call above may have failed.
            If pRetVal = eRetCode.failed Then
                Exit Try
            End If

            sr = New System.IO.StreamReader(strFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Do
                WorkString = sr.ReadLine
                ' At end of file ReadLine returns Nothing, which VB compares equal to "", so the
                ' last pass skips adding and the Loop Until test ends the loop.
                If WorkString = "" Then
                Else
                    If WorkString.IndexOf("#") = 0 Then
                    Else
                        ' Full-width and ASCII spaces are both removed before lowercasing, so
                        ' "Domain Admins" becomes "domainadmins".
                        WorkString = WorkString.Replace("　", "")
                        WorkString = WorkString.Replace(" ", "")
                        lngCount += 1
                        ReDim Preserve rList(lngCount)
                        rList(lngCount) = WorkString.ToLower
                    End If
                End If
            Loop Until WorkString Is Nothing
            sr.Close()

            ' Success requires at least one non-comment, non-empty line; an exception is swallowed
            ' and leaves the result failed.
            If lngCount > -1 Then
                bolRet = eRetCode.ok
            End If
        Catch ex As Exception

        End Try

        Return bolRet
    End Function

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Dispose runs in Finally, so it still runs if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
