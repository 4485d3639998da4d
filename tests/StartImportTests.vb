Imports Xunit

''' <summary>
''' Start, import of csvde files, GetWhereYMD and 閉じる.
''' </summary>
Public Class StartImportTests

    ''' <summary>
    ''' Points the input box at strFile, clicks Start and returns the message count afterwards; the
    ''' callers here ignore that count.
    ''' </summary>
    Private Shared Function Import(ByVal d As UiDriver, ByVal strFile As String) As Integer
        d.Form.TxtFile.Text = strFile
        d.Click(d.Form.CmdStart)
        Return d.Messages.Count
    End Function

    <Fact>
    Public Sub StartShowsVersionTitleAndUserCount()
        UiDriver.Reset()
        ' Two users go straight into the database, so on start the count label must read 2 with
        ' its trailing space, next to the title built from pGetAppVersion.
        UiDriver.Execute("INSERT INTO m_user (AccountName) VALUES ('a'); INSERT INTO m_user (AccountName) VALUES ('b')")
        UiDriver.Run(
            Sub(d)
                Assert.Equal("Report CSVDE ver:" & galveNo.basComm.pGetAppVersion() & "- ActiveDirectory情報", d.Form.Text)
                Assert.Equal("2 ", d.Form.lblUserCount.Text)
                Assert.True(d.Form.CmdStart.Enabled)
                Assert.Empty(d.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub StartWithoutDatabaseDisablesAllButClose()
        ' Without the database file, the start shows one message naming the missing file and the
        ' status line reports the failed connection. Start, Excel and Ref are disabled while Close
        ' stays enabled.
        UiDriver.Reset(bolDatabase:=False)
        UiDriver.Run(
            Sub(d)
                Assert.Contains("指定のファイルが存在していません.", d.Messages.Single())
                Assert.Equal("MDBに接続できませんでした.", d.Form.lblMessageStatus.Text)
                Assert.False(d.Form.CmdStart.Enabled)
                Assert.False(d.Form.CmdExcel.Enabled)
                Assert.False(d.Form.CmdRef.Enabled)
                Assert.True(d.Form.CmdClose.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub ImportMergesFilesAndTracksDeletions()
        UiDriver.Reset()
        ' u1's attributes after member carry their own names; its department holds a domain before ":"
        Dim strU1 As String() = User("u1", "山田 太郎", 3, "営業", "経理")
        ' Columns 14 to 23 get their own header name plus 1, so in the asserts below each value
        ' shows which column it came from.
        For intCol As Integer = 14 To 23
            strU1(intCol) = Csvde.Columns(intCol) & "1"
        Next
        ' For department 本社:営業部, the part before the colon, 本社, ends up in
        ' m_user.userPrincipalName.
        strU1(19) = "本社:営業部"
        Dim strFirst = Csvde.Write("first.csv", False,
            strU1, User("u2", "鈴木", 10, "営業"), User("u3", "佐藤", -1),
            Group("営業", "Sales, Tokyo", "X’00"), Group("経理", "Accounts", ""),
            Computer("PC01", 2), Computer("PC02", 50))
        Dim strSecond = Csvde.Write("second.tsv", True,
            User("u1", "山田 花子", 3, "営業"), User("u3", "佐藤", -1), Group("営業", "Sales, Tokyo", "X’00"), Computer("PC01", 2))
        Dim strThird = Csvde.Write("third.csv", False,
            User("u1", "山田 花子", 3, "営業"), User("u2", "鈴木", 10, "営業"), User("u3", "佐藤", -1), Group("営業", "Sales, Tokyo", "X’00"))
        UiDriver.Run(
            Sub(d)
                ' The first import holds three users, two groups and two computers.
                Import(d, strFirst)
                Assert.Contains("Excel出力しますか", d.Messages.Last())
                Assert.Equal("3 ", d.Form.lblUserCount.Text)
                Assert.True(IsDate(d.Form.lblPrevYmd.Text))
                ' displayNamesp is the display name without its space: 山田 太郎 becomes 山田太郎.
                Assert.Equal({"u1|山田 太郎|山田太郎|Sales", "u2|鈴木|鈴木|Sales", "u3|佐藤|佐藤|Sales"},
                             UiDriver.Rows("SELECT AccountName, displayName, displayNamesp, OU FROM m_user ORDER BY AccountName").Select(Function(r) String.Join("|", r)))
                ' A logon age of 3 gives a lastLogonymd three days before today.
                Assert.Equal(Format(Today.AddDays(-3), "yyyy/MM/dd"), UiDriver.Rows("SELECT lastLogonymd FROM m_user WHERE AccountName = 'u1'")(0)(0))
                ' the header row only names the columns, and each attribute lands in its own column
                Assert.Equal(7, UiDriver.Rows("SELECT * FROM TEMP_CSVDE").Count)
                Assert.Equal("title1|givenName1|本社:営業部|company1|mDBOverQuotaLimit1|extensionAttribute11", String.Join("|",
                    UiDriver.Rows("SELECT title, givenName, department, company, mDBOverQuotaLimit, extensionAttribute1 FROM TEMP_CSVDE WHERE sAMAccountName = 'u1'")(0)))
                Assert.Equal("title1|本社:営業部|company1|本社|extensionAttribute11", String.Join("|",
                    UiDriver.Rows("SELECT title, department, company, userPrincipalName, extensionAttribute1 FROM m_user WHERE AccountName = 'u1'")(0)))
                ' u3, written with no group, gets one row with the group なし.
                Assert.Equal({"u1|営業", "u1|経理", "u2|営業", "u3|なし"},
                             UiDriver.Rows("SELECT AccountName, groupName FROM m_usergroup ORDER BY AccountName, groupName").Select(Function(r) String.Join("|", r)))
                Assert.Equal({"営業|Sales, Tokyo|X’00", "経理|Accounts|"},
                             UiDriver.Rows("SELECT groupName, comment1, comment2 FROM m_group ORDER BY groupName").Select(Function(r) String.Join("|", r)))
                Assert.Equal({"PC01|PCs", "PC02|PCs"}, UiDriver.Rows("SELECT computerName, OU FROM m_computer ORDER BY computerName").Select(Function(r) String.Join("|", r)))
                ' pChkTableField adds m_user's six columns once
                Dim lngColumns As Integer = UiDriver.Rows("SELECT name FROM pragma_table_info('m_user')").Count
                ' There are 22 columns after the first import, and the second import must not add
                ' more.
                Assert.Equal(22, lngColumns)

                ' The .tsv file lacks u2, 経理 and PC02. Those, and u1's 経理 membership, get a
                ' del_ymd, while u1 takes its new display name.
                Import(d, strSecond)
                Assert.Equal(lngColumns, UiDriver.Rows("SELECT name FROM pragma_table_info('m_user')").Count)
                Assert.Equal({"u1|山田 花子|", "u2|鈴木|deleted", "u3|佐藤|"},
                             UiDriver.Rows("SELECT AccountName, displayName, IIF(del_ymd Is Null, '', 'deleted') FROM m_user ORDER BY AccountName").Select(Function(r) String.Join("|", r)))
                ' del_ymd holds a date, not just any non-null mark.
                Assert.True(IsDate(UiDriver.Rows("SELECT del_ymd FROM m_user WHERE AccountName = 'u2'")(0)(0)))
                Assert.Equal({"u1|営業|", "u1|経理|deleted", "u2|営業|deleted", "u3|なし|"},
                             UiDriver.Rows("SELECT AccountName, groupName, IIF(del_ymd Is Null, '', 'deleted') FROM m_usergroup ORDER BY AccountName, groupName").Select(Function(r) String.Join("|", r)))
                Assert.Equal({"営業|", "経理|deleted"}, UiDriver.Rows("SELECT groupName, IIF(del_ymd Is Null, '', 'deleted') FROM m_group ORDER BY groupName").Select(Function(r) String.Join("|", r)))
                Assert.Equal({"PC01|", "PC02|deleted"}, UiDriver.Rows("SELECT computerName, IIF(del_ymd Is Null, '', 'deleted') FROM m_computer ORDER BY computerName").Select(Function(r) String.Join("|", r)))

                ' a UTF-8 file read as UTF8
                IO.File.WriteAllText(strThird, IO.File.ReadAllText(strThird, Text.Encoding.GetEncoding("Shift_JIS")))
                ' The file has just been rewritten as UTF-8 and is read with UTF8 chosen. u2 is
                ' back, so its del_ymd is cleared.
                d.Form.CmbCharCode.Text = "UTF8"
                Import(d, strThird)
                Assert.Equal({"u1|山田 花子|", "u2|鈴木|", "u3|佐藤|"}, UiDriver.Rows("SELECT AccountName, displayName, IIF(del_ymd Is Null, '', 'deleted') FROM m_user ORDER BY AccountName").Select(Function(r) String.Join("|", r)))
                ' Every import in this run ended on the prompt offering Excel output.
                Assert.All(d.Messages, Sub(m) Assert.Contains("Excel出力しますか", m))
            End Sub)
    End Sub

    <Fact>
    Public Sub ImportRefusesNoFileAWrongFormatAndStops()
        UiDriver.Reset()
        Dim strWrong = IO.Path.Combine(UiDriver.WorkDir, "wrong.csv")
        ' Both the header and the row lack their first column, which fails the format check.
        IO.File.WriteAllLines(strWrong, {String.Join(",", Csvde.Columns.Skip(1)), String.Join(",", User("u1", "x", 1).Skip(1))})
        ' 3000 users make the import long enough for Stop to be pressed while it runs.
        Dim strLong = Csvde.Write("long.csv", False, Enumerable.Range(1, 3000).Select(Function(i) User("u" & i, "x", 1, "g")).ToArray())
        UiDriver.Run(
            Sub(d)
                ' no input file: nothing happens but the focus
                d.Click(d.Form.CmdStart)
                ' With an empty input box, Start shows nothing and leaves the previous-run label
                ' empty.
                Assert.Empty(d.Messages)
                Assert.Equal("", d.Form.lblPrevYmd.Text)

                Import(d, strWrong)
                Assert.Contains("取込ファイルの形式が正しくありません.", d.Messages(0))
                Assert.Empty(UiDriver.Rows("SELECT * FROM m_user"))

                ' On each tick the driver presses Stop as soon as it is shown and enabled during
                ' the import.
                d.OnTick = Sub() If d.Form.CmdStop.Visible AndAlso d.Form.CmdStop.Enabled Then d.Form.CmdStop.PerformClick()
                Import(d, strLong)
                Assert.Equal("解析処理を中止しました.", d.Messages.Last())
                ' A stopped import leaves m_user empty and Start enabled again.
                Assert.Empty(UiDriver.Rows("SELECT * FROM m_user"))
                Assert.True(d.Form.CmdStart.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub GetWhereYMDReturnsNewestOneOrTwo()
        UiDriver.Reset()
        ' Four groups with three distinct ymd values, one of them on two rows.
        UiDriver.Execute("INSERT INTO m_group (ymd, groupName) VALUES ('20240105', 'a'), ('20240301', 'b'), ('20240105', 'c'), ('20231231', 'd')")
        UiDriver.Run(
            Sub(d)
                ' Results are quoted and comma-joined: the newest value alone, or the newest two,
                ' with the value on two rows listed once.
                Assert.Equal("'20240301'", d.Form.GetWhereYMD("最新のみ"))
                Assert.Equal("'20240301','20240105'", d.Form.GetWhereYMD("最新と前回"))
            End Sub)
    End Sub

    <Fact>
    Public Sub CloseButtonClosesTheWindow()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                d.Click(d.Form.CmdClose)
                ' Either outcome passes: the form may be disposed or only hidden.
                Assert.True(d.Form.IsDisposed OrElse Not d.Form.Visible)
            End Sub)
    End Sub
End Class
