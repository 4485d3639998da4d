Imports OfficeOpenXml
Imports Xunit

''' <summary>
''' The Excel report: CmdExcel → PutExcel and the five sheets.
''' </summary>
Public Class ExcelTests

    ''' <summary>
    ''' ARGB fills the sheets give to rows. GRAY marks deleted entries, and on the computer sheet
    ''' unused ones too. CYAN marks users with no logon or an overdue one.
    ''' </summary>
    Private Const GRAY As String = "FFD9D9D9"
    Private Const CYAN As String = "FFCCFFFF"

    ''' <summary>Imports a file in which one user, group and computer were removed since the first one.</summary>
    Friend Shared Sub ImportTwoDays(ByVal d As UiDriver)
        ' Imports the two files in order, so the second import marks what only the first holds as
        ' deleted: user gone, group Old and computer PCGONE. The third number given to User and
        ' Computer is the logon age in days, and -1 gives no logon, as the sheet tests read them.
        For Each strFile As String In {
            Csvde.Write("day1.csv", False, User("gone", "消えた", 5, "Old"), Group("Old", "old group", ""), Computer("PCGONE", 5)),
            Csvde.Write("day2.csv", False,
                User("active", "現役", 3, "営業", "Domain Users"), User("never", "未ログオン", -1, "Old"), User("stale", "古い", 40, "営業"),
                Group("営業", "Sales", "X’0a"), Group("Domain Users", "", ""),
                Computer("PC01", 2), Computer("PC02", -1), Computer("PC03", 60))}
            d.Form.TxtFile.Text = strFile
            d.Click(d.Form.CmdStart)
        Next
    End Sub

    ''' <summary>
    ''' Fills the output folder and name, checks all five sheets and clicks the Excel button. The
    ''' returned path is report.xlsx whatever strName is, which matches the names "report" and
    ''' "report.xlsx" when the date box is unchecked.
    ''' </summary>
    Friend Shared Function Export(ByVal d As UiDriver, Optional ByVal strName As String = "report") As String
        d.Form.TxtFolderPut.Text = UiDriver.WorkDir
        d.Form.TxtFileExcel.Text = strName
        d.Click(d.Form.CmdCheckAll)
        d.Click(d.Form.CmdExcel)
        Return IO.Path.Combine(UiDriver.WorkDir, "report.xlsx")
    End Function

    ''' <summary>
    ''' Reads the texts of one column from row 1, the header, down to the last used row, so each
    ''' expected array starts with the header caption.
    ''' </summary>
    Private Shared Function Column(ByVal objSheet As ExcelWorksheet, ByVal intCol As Integer) As String()
        Return Enumerable.Range(1, objSheet.Dimension.End.Row).Select(Function(r) objSheet.Cells(r, intCol).Text).ToArray()
    End Function

    <Fact>
    Public Sub ExportWritesOneBookOfFiveSheets()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                ImportTwoDays(d)
                ' A text file already sits at the target name. The package below can open the
                ' result only because the export replaced it with a real book.
                IO.File.WriteAllText(IO.Path.Combine(UiDriver.WorkDir, "report.xlsx"), "an old book")
                Dim strBook As String = Export(d, "report.xlsx")
                ' The export ends on the prompt asking whether to open Excel.
                Assert.Equal("Excelを開きますか.", d.Messages.Last())
                Using objPkg As New ExcelPackage(New IO.FileInfo(strBook))
                    Assert.Equal({"①ユーザー情報", "②ユーザーグループ情報", "③グループ情報", "④グループユーザー情報", "⑤コンピュータ情報"},
                                 objPkg.Workbook.Worksheets.Select(Function(s) s.Name))
                    Dim objUser = objPkg.Workbook.Worksheets(1)
                    ' The second caption holds a line feed between its two words, which the cell
                    ' keeps as a break.
                    Assert.Equal({"年月日", "アカウント" & vbLf & "ロック", "ID", "表示名"}, Enumerable.Range(1, 4).Select(Function(c) objUser.Cells(1, c).Text))
                    Assert.Equal("削除日", objUser.Cells(1, 17).Text)
                    ' Rows come sorted by ID, and the deleted user gone is still listed.
                    Assert.Equal({"ID", "active", "gone", "never", "stale"}, Column(objUser, 3))
                    Assert.Equal({"グループ名", "Domain Users", "Old", "営業"}, Column(objPkg.Workbook.Worksheets(3), 2))
                    Assert.Equal({"コンピュータ名", "PC01", "PC02", "PC03", "PCGONE"}, Column(objPkg.Workbook.Worksheets(5), 2))
                    ' The filter spans the header from A to Q, the same last column as 削除日.
                    Assert.Equal("A1:Q1", objUser.AutoFilterAddress.Address)
                    Assert.Equal(10, objUser.Cells(2, 3).Style.Font.Size)
                    Assert.Equal(1, objUser.PrinterSettings.FitToWidth)
                    ' Row 1 repeats on every printed page. The address starts with the sheet name,
                    ' so only its end is compared.
                    Assert.EndsWith("!$1:$1", objUser.PrinterSettings.RepeatRows.Address)
                    ' Portrait follows the orientation box, which a fresh run has checked.
                    Assert.Equal(eOrientation.Portrait, objUser.PrinterSettings.Orientation)
                End Using
                ' Only one book exists afterwards. A name given with .xlsx gains no second
                ' extension, and the old file was overwritten rather than kept beside the new one.
                Assert.Equal({"report.xlsx"}, IO.Directory.GetFiles(UiDriver.WorkDir, "*.xlsx").Select(Function(f) IO.Path.GetFileName(f)))

                d.Form.ChkFileYMD.Checked = True
                ' With the date box checked, the book is named report, an underscore and today's
                ' yyyyMMdd.
                Export(d)
                Assert.True(IO.File.Exists(IO.Path.Combine(UiDriver.WorkDir, "report_" & Format(Now, "yyyyMMdd") & ".xlsx")))
            End Sub)
    End Sub

    <Fact>
    Public Sub SheetsShadeDeletedAndUnusedRowsAndFilterGroups()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                ImportTwoDays(d)
                ' Groups listed in DefaultGroup.txt are dropped from sheet ④; the list's place in
                ' the application folder is checked below.
                d.Form.ChkDefaultGroup.Checked = True
                d.Form.ChkGourpUserPutDel.Checked = True
                ' Unchecking the orientation box turns the printout to landscape.
                d.Form.ChkOrientationVertical.Checked = False
                Using objPkg As New ExcelPackage(New IO.FileInfo(Export(d)))
                    Dim objUser = objPkg.Workbook.Worksheets("①ユーザー情報")
                    ' rows: active, gone (deleted), never (no logon), stale (40 days > 31)
                    Assert.Equal({"状態", "", "削除済み", "ログオン日なし", "ログオン日超過"}, Column(objUser, 16))
                    ' Row fills from row 2 onwards. Active has none: its Rgb is Nothing, read as
                    ' empty. Gone is gray as deleted, and never and stale are cyan.
                    Assert.Equal({"", GRAY, CYAN, CYAN}, Enumerable.Range(2, 4).Select(Function(r) If(objUser.Cells(r, 1).Style.Fill.BackgroundColor.Rgb, "")))
                    ' Column Q on gone's row holds the date five days back, the same number passed
                    ' to User for gone in the first file.
                    Assert.Equal(Format(Today.AddDays(-5), "yyyy/MM/dd"), objUser.Cells(3, 17).Text)
                    Assert.Equal("-", objUser.Cells(3, 2).Text)
                    Assert.Equal(eOrientation.Landscape, objUser.PrinterSettings.Orientation)
                    ' Freezing at D2 keeps row 1 and columns A to C in view while scrolling.
                    Assert.Contains("topLeftCell=""D2""", objUser.WorksheetXml.OuterXml) ' frozen at D2
                    ' The header gets a light green fill and centred text, the last data row gets
                    ' a thin bottom border, and the 状態 column wraps its text.
                    Assert.Equal("FFCCFFCC", objUser.Cells(1, 5).Style.Fill.BackgroundColor.Rgb)
                    Assert.Equal(Style.ExcelHorizontalAlignment.Center, objUser.Cells(1, 5).Style.HorizontalAlignment)
                    Assert.Equal(Style.ExcelBorderStyle.Thin, objUser.Cells(5, 17).Style.Border.Bottom.Style)
                    Assert.True(objUser.Cells(3, 16).Style.WrapText)

                    Dim objComputer = objPkg.Workbook.Worksheets("⑤コンピュータ情報")
                    ' PC01 recent, PC02 no logon, PC03 60 days, PCGONE deleted
                    Assert.Equal({"", GRAY, GRAY, GRAY}, Enumerable.Range(2, 4).Select(Function(r) If(objComputer.Cells(r, 1).Style.Fill.BackgroundColor.Rgb, "")))
                    ' PCGONE's column G holds the date five days back, matching the 5 it was
                    ' written with.
                    Assert.Equal(Format(Today.AddDays(-5), "yyyy/MM/dd"), objComputer.Cells(5, 7).Text)

                    ' The コメント2 column comes out empty for all three groups, including 営業, which
                    ' was written with a non-empty third value.
                    Assert.Equal({"コメント2", "", "", ""}, Column(objPkg.Workbook.Worksheets("③グループ情報"), 4))
                    ' ④ leaves out Domain Users (DefaultGroup.txt) and the deleted group Old
                    Assert.Equal({"グループ名", "営業", "営業"}, Column(objPkg.Workbook.Worksheets("④グループユーザー情報"), 2))
                    ' This test never writes the list, yet it sits in the application folder after
                    ' the export.
                    Assert.True(IO.File.Exists(IO.Path.Combine(UiDriver.AppDir, "DefaultGroup.txt")))

                    Dim objUserGroup = objPkg.Workbook.Worksheets("②ユーザーグループ情報")
                    ' active is listed once for each of its two groups; every other user has a
                    ' single row.
                    Assert.Equal({"ID", "active", "active", "gone", "never", "stale"}, Column(objUserGroup, 2))
                    ' Row 4 belongs to gone, gray as on the user sheet.
                    Assert.Equal(GRAY, objUserGroup.Cells(4, 1).Style.Fill.BackgroundColor.Rgb)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub AnsweringYesOpensTheBook()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                ImportTwoDays(d)
                ' A Yes answer to the closing prompt opens the book, which UiDriver.Opened then
                ' reports.
                d.Answer = Windows.Forms.DialogResult.Yes
                Dim strBook As String = Export(d)
                Assert.Equal({strBook}, UiDriver.Opened())
                Assert.True(IsNumeric(d.Form.lblMinute.Text))
            End Sub)
    End Sub

    <Fact>
    Public Sub EachCheckShowsItsMessageAndWritesNothing()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                Dim strMissing As String = IO.Path.Combine(UiDriver.WorkDir, "missing")
                ' Clicks the Excel button and asserts that no book was written anywhere under the
                ' work folder. It returns the last message, so every failing check must stop
                ' before anything is written.
                Dim Attempt As Func(Of String) =
                    Function()
                        d.Click(d.Form.CmdExcel)
                        Assert.Empty(IO.Directory.GetFiles(UiDriver.WorkDir, "*.xlsx", IO.SearchOption.AllDirectories))
                        Return d.Messages.Last()
                    End Function
                ' Each step below clears the previous problem before making the next, so each
                ' Attempt meets one new failing condition.
                d.Form.TxtFolderPut.Text = UiDriver.WorkDir
                d.Form.TxtFileExcel.Text = "report"
                d.Click(d.Form.CmdCheckAll)
                ' Before any import, the first check to fail gives 未処理です.
                Assert.Equal("未処理です.", Attempt())

                ' A file holding only a group imports, yet the Excel check still reports that
                ' nothing has been imported.
                d.Form.TxtFile.Text = Csvde.Write("groups.csv", False, Group("g", "", ""))
                d.Click(d.Form.CmdStart)
                Assert.Equal("取込されていないようです.", Attempt())

                ImportTwoDays(d)
                d.Form.TxtFileExcel.Text = ""
                Assert.Equal("出力ファイル名が未設定です.", Attempt())
                d.Form.TxtFileExcel.Text = "re:port"
                ' A colon is refused. The message goes on to list the characters, so only
                ' containment is checked.
                Assert.Contains("ファイル名に次の文字は使えません.", Attempt())
                d.Form.TxtFileExcel.Text = "report"
                ' Unchecking all five sheet boxes leaves nothing to write.
                For Each objCheck In {d.Form.ChkUser, d.Form.ChkUserGroup, d.Form.ChkGroup, d.Form.ChkGroupUser, d.Form.ChkComputer}
                    objCheck.Checked = False
                Next
                Assert.Equal("出力対象が未設定です.", Attempt())
                d.Form.ChkGroup.Checked = True
                d.Form.TxtFolderPut.Text = ""
                ' The empty-folder check adds exactly one message, not one per sheet.
                Dim lngCount As Integer = d.Messages.Count
                Assert.Equal("出力先フォルダが未設定です.", Attempt())
                Assert.Equal(lngCount + 1, d.Messages.Count)
                ' A path that names no folder gives its own message, distinct from the empty one.
                d.Form.TxtFolderPut.Text = strMissing
                Assert.Equal("出力先フォルダが存在しません.", Attempt())
            End Sub)
    End Sub
End Class
