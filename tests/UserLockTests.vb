Imports OfficeOpenXml
Imports Xunit

''' <summary>
''' Users' lock state: GetUserLock asks `net user NAME /domain` (stubs/net) during the import.
''' </summary>
Public Class UserLockTests

    ''' <summary>
    ''' Writes the directory file that stubs/net reads. It has rows for Yamada and suzuki but none
    ''' for tanaka. Then it imports three users and returns their lock columns from m_user, ordered
    ''' by account name.
    ''' </summary>
    Private Shared Function ImportThreeUsers(ByVal d As UiDriver, ByVal bolLock As Boolean) As List(Of String())
        Dim strDirectory As String = IO.Path.Combine(UiDriver.WorkDir, "directory.tsv")
        ' The directory spells Yamada with a capital, while the import uses yamada. The expected
        ' rows show the two still match.
        IO.File.WriteAllLines(strDirectory, {
            "AccountName" & vbTab & "アカウント有効" & vbTab & "アカウント期限" & vbTab & "パスワード有効期間" & vbTab & "パスワード変更可能" & vbTab & "最終ログオン日時" & vbTab & "コメント",
            "Yamada" & vbTab & "Yes" & vbTab & "無期限" & vbTab & "2001/02/03 4:05:06" & vbTab & "2024/01/02 9:00:00" & vbTab & "2026/12/01 8:30:00" & vbTab & "営業部",
            "suzuki" & vbTab & "No" & vbTab & "2002/03/31 0:00:00" & vbTab & "2099/12/31 0:00:00" & vbTab & "2024/01/02 9:00:00" & vbTab & "なし" & vbTab & ""})
        ' Set on the test process, so the net command started during the import inherits it.
        Environment.SetEnvironmentVariable("GALVENO_NET_DIRECTORY", strDirectory)
        d.Form.ChkUserLock.Checked = bolLock
        d.Form.TxtFile.Text = Csvde.Write("users.csv", False, User("yamada", "山田", 1), User("suzuki", "鈴木", 1), User("tanaka", "田中", 1))
        d.Click(d.Form.CmdStart)
        Return UiDriver.Rows("SELECT AccountName, アカウント有効, アカウント期限, パスワード有効期間, パスワード変更可能, 最終ログオン日時, コメント FROM m_user ORDER BY AccountName")
    End Function

    <Fact>
    Public Sub ImportWithTheBoxReadsTheLockState()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                Dim lstRows = ImportThreeUsers(d, True)
                ' Tanaka has no directory row, so every column after the account name stays empty.
                Assert.Equal({"suzuki|No|2002/03/31 0:00:00|2099/12/31 0:00:00|2024/01/02 9:00:00|なし|",
                              "tanaka||||||",
                              "yamada|Yes|無期限|2001/02/03 4:05:06|2024/01/02 9:00:00|2026/12/01 8:30:00|営業部"},
                             lstRows.Select(Function(r) String.Join("|", r)))
                Assert.Equal("2 ", d.Form.lblPrevGetPut.Text)
                ' The last message box the import shows is its question about Excel output.
                Assert.Contains("Excel出力しますか", d.Messages.Last())

                ' ① shows '-' for an enabled account, 'Lock' otherwise, and the passed dates
                Using objPkg As New ExcelPackage(New IO.FileInfo(ExcelTests.Export(d)))
                    Dim objUser = objPkg.Workbook.Worksheets("①ユーザー情報")
                    Assert.Equal({"ID", "suzuki", "tanaka", "yamada"}, Enumerable.Range(1, 4).Select(Function(r) objUser.Cells(r, 3).Text))
                    ' Tanaka gets Lock as well, so an empty enabled state counts as locked.
                    Assert.Equal({"Lock", "Lock", "-"}, Enumerable.Range(2, 3).Select(Function(r) objUser.Cells(r, 2).Text))
                    Assert.Equal({"アカウント期限超過", "", "パスワード変更期限超過"}, Enumerable.Range(2, 3).Select(Function(r) objUser.Cells(r, 16).Text))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub ImportWithoutTheBoxAsksNothing()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                ' Without the box, every column after AccountName stays empty for all three users.
                Assert.All(ImportThreeUsers(d, False), Sub(r) Assert.Equal("", String.Join("", r.Skip(1))))
                Assert.Equal("", d.Form.lblPrevGetPut.Text)
            End Sub)
    End Sub
End Class
