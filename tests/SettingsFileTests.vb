Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Settings across runs, choosing the input file and the output folder, and opening files and folders.
''' </summary>
Public Class SettingsFileTests

    ''' <summary>
    ''' Clicks the first button among the dialog's direct controls whose caption equals strText.
    ''' First throws when there is none, which fails the test.
    ''' </summary>
    Private Shared Sub ClickButton(ByVal objDialog As Form, ByVal strText As String)
        objDialog.Controls.OfType(Of Button).First(Function(b) b.Text = strText).PerformClick()
    End Sub

    <Fact>
    Public Sub SettingsAreKeptFromOneRunToTheNext()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                With d.Form
                    ' These are the defaults of a fresh run: Shift-JIS input, portrait, and
                    ' ChkChar34 checked but locked.
                    Assert.Equal("SJIS", .CmbCharCode.Text)
                    Assert.True(.ChkOrientationVertical.Checked)
                    Assert.Equal("Excel 用紙方向 : 縦", .ChkOrientationVertical.Text)
                    Assert.True(.ChkChar34.Checked)
                    Assert.False(.ChkChar34.Enabled)

                    ' Every value set here must come back after Restart, including the trailing
                    ' space of lblPrevGetPut and the window position.
                    .TxtFile.Text = "/data/in.csv"
                    .TxtFolderPut.Text = "/data/out"
                    .TxtFileExcel.Text = "monthly"
                    .txtDelNum.Text = "45"
                    .lblPrevYmd.Text = "2026/12/01 10:00:00"
                    .lblMinute.Text = "1.50"
                    .lblPrevGetPut.Text = "3 "
                    For Each objCheck In {.ChkFileYMD, .ChkUser, .ChkGroupUser, .ChkDefaultGroup, .ChkGourpUserPutDel, .ChkUserLock}
                        objCheck.Checked = True
                    Next
                    .ChkOrientationVertical.Checked = False
                    .Location = New Drawing.Point(130, 90)
                End With
                ' The values below are read after Restart, so they are the ones carried over from
                ' the previous run.
                d.Restart()
                With d.Form
                    Assert.Equal({"/data/in.csv", "/data/out", "monthly", "45", "2026/12/01 10:00:00", "1.50", "3 ", "SJIS"},
                                 {.TxtFile.Text, .TxtFolderPut.Text, .TxtFileExcel.Text, .txtDelNum.Text, .lblPrevYmd.Text, .lblMinute.Text, .lblPrevGetPut.Text, .CmbCharCode.Text})
                    ' UserGroup, Group and Computer were never touched and come back unchecked.
                    ' Orientation comes back unchecked, with the landscape caption.
                    Assert.Equal({True, True, False, False, True, False, True, True, False, True},
                                 {.ChkFileYMD.Checked, .ChkUser.Checked, .ChkUserGroup.Checked, .ChkGroup.Checked, .ChkGroupUser.Checked,
                                  .ChkComputer.Checked, .ChkDefaultGroup.Checked, .ChkGourpUserPutDel.Checked, .ChkOrientationVertical.Checked, .ChkUserLock.Checked})
                    Assert.Equal("Excel 用紙方向 : 横", .ChkOrientationVertical.Text)
                    ' ChkChar34 is never set by the test and stays checked and disabled.
                    Assert.True(.ChkChar34.Checked AndAlso Not .ChkChar34.Enabled)
                    Assert.Equal(New Drawing.Point(130, 90), .Location)
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub InputFileIsChosenByDialogOrDropAndItsFolderOpens()
        UiDriver.Reset()
        Dim strIn As String = Csvde.Write("in.csv", False)
        Dim strOther As String = Csvde.Write("other.csv", False)
        UiDriver.Run(
            Sub(d)
                ' The file dialog is driven through its controls. The path goes into the last
                ' control whose type is exactly ComboBox, subclasses left out, and then Open is
                ' clicked.
                d.OnDialog = Sub(f)
                                 f.Controls.OfType(Of ComboBox).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = strIn
                                 ClickButton(f, "Open")
                             End Sub
                d.Click(d.Form.CmdRef)
                Assert.Equal(strIn, d.Form.TxtFile.Text)
                ' Cancel leaves the earlier choice in place.
                d.OnDialog = Sub(f) ClickButton(f, "Cancel")
                d.Click(d.Form.CmdRef)
                Assert.Equal(strIn, d.Form.TxtFile.Text)

                d.Drop(d.Form.TxtFile, strOther)
                Assert.Equal(strOther, d.Form.TxtFile.Text)
                ' Dropping two files, or a folder, shows a message and leaves the box as it was.
                ' These two are the only messages of the whole run so far.
                d.Drop(d.Form.TxtFile, strIn, strOther)
                d.Drop(d.Form.TxtFile, UiDriver.WorkDir)
                Assert.Equal({"複数のファイルは追加できません.", "フォルダは追加できません."}, d.Messages)
                Assert.Equal(strOther, d.Form.TxtFile.Text)

                ' Opens the folder of the input file, here the work folder where Csvde.Write put
                ' it.
                d.Click(d.Form.CmdOpenFolderIn)
                Assert.Equal({UiDriver.WorkDir}, UiDriver.Opened())
                ' When the input file's folder is missing, the button shows the same text as the
                ' output-folder check.
                d.Form.TxtFile.Text = "/nowhere/in.csv"
                d.Click(d.Form.CmdOpenFolderIn)
                Assert.Equal("出力先フォルダが存在しません.", d.Messages.Last())
            End Sub)
    End Sub

    <Fact>
    Public Sub OutputFolderIsChosenByDialogDeskOrDropAndOpens()
        UiDriver.Reset()
        Dim strFile As String = Csvde.Write("in.csv", False)
        Dim strSub As String = IO.Directory.CreateDirectory(IO.Path.Combine(UiDriver.WorkDir, "sub")).FullName
        UiDriver.Run(
            Sub(d)
                ' the folder dialog: choose "Personal" (the home folder)
                d.OnDialog = Sub(f)
                                 Dim objTree As TreeView = f.Controls.OfType(Of TreeView).First()
                                 ' Personal is looked up among the children of the tree's first
                                 ' node, and OK then puts the home folder into the box.
                                 objTree.SelectedNode = objTree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Personal")
                                 ClickButton(f, "OK")
                             End Sub
                d.Click(d.Form.CmdRefPut)
                Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), d.Form.TxtFolderPut.Text)
                d.Click(d.Form.CmdDeskTop)
                Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), d.Form.TxtFolderPut.Text)

                ' The output box takes the reverse rule: one folder is accepted, while a file or
                ' two folders each give a message and leave the box unchanged.
                d.Drop(d.Form.TxtFolderPut, strSub)
                Assert.Equal(strSub, d.Form.TxtFolderPut.Text)
                d.Drop(d.Form.TxtFolderPut, strFile)
                d.Drop(d.Form.TxtFolderPut, strSub, UiDriver.WorkDir)
                Assert.Equal({"ファイルは追加できません.", "複数のフォルダは追加できません."}, d.Messages)
                Assert.Equal(strSub, d.Form.TxtFolderPut.Text)

                d.Click(d.Form.CmdOpenFolderPut)
                Assert.Equal({strSub}, UiDriver.Opened())
                ' Once the folder is deleted, the open button shows a message instead of opening
                ' anything.
                IO.Directory.Delete(strSub)
                d.Click(d.Form.CmdOpenFolderPut)
                Assert.Equal("出力先フォルダが存在しません.", d.Messages.Last())
            End Sub)
    End Sub

    <Fact>
    Public Sub AccessButtonOpensTheDatabase()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                d.Click(d.Form.CmdOpenMDB)
                ' The Access button opens the database file that UiDriver.Mdb names.
                Assert.Equal({UiDriver.Mdb}, UiDriver.Opened())
            End Sub)
    End Sub

    <Fact>
    Public Sub EditMakesTheDefaultGroupListOnceAndOpensIt()
        UiDriver.Reset()
        Dim strList As String = IO.Path.Combine(UiDriver.AppDir, "DefaultGroup.txt")
        UiDriver.Run(
            Sub(d)
                ' The first click writes the list in Shift-JIS and opens it. The list is a comment
                ' header, then six built-in group names from the fifth line on.
                d.Click(d.Form.CmdEditDefaultGroup)
                Assert.Equal({strList}, UiDriver.Opened())
                Dim strLines() As String = IO.File.ReadAllLines(strList, Text.Encoding.GetEncoding("Shift-JIS"))
                Assert.Equal("#から始まる行はコメント", strLines(0))
                Assert.Equal({"Account Operators", "Administrators", "Domain Admins", "Domain Users", "Guests", "Users"}, strLines.Skip(4))
                ' Text the user wrote must survive a second click, so the file is only made when
                ' it does not exist yet.
                IO.File.WriteAllText(strList, "My Group")
                d.Click(d.Form.CmdEditDefaultGroup)
                Assert.Equal("My Group", IO.File.ReadAllText(strList))
                ' Both clicks opened the same file.
                Assert.Equal({strList, strList}, UiDriver.Opened(2))
            End Sub)
    End Sub

    <Fact>
    Public Sub ReportButtonChecksAllAndOrientationCaptionFollows()
        UiDriver.Reset()
        UiDriver.Run(
            Sub(d)
                ' The report button checks all five sheet boxes at once.
                d.Click(d.Form.CmdCheckAll)
                Assert.All({d.Form.ChkUser, d.Form.ChkUserGroup, d.Form.ChkGroup, d.Form.ChkGroupUser, d.Form.ChkComputer}, Sub(c) Assert.True(c.Checked))
                ' The orientation caption follows the box both ways: 横 when unchecked, 縦 when
                ' checked.
                d.Form.ChkOrientationVertical.Checked = False
                Assert.Equal("Excel 用紙方向 : 横", d.Form.ChkOrientationVertical.Text)
                d.Form.ChkOrientationVertical.Checked = True
                Assert.Equal("Excel 用紙方向 : 縦", d.Form.ChkOrientationVertical.Text)
            End Sub)
    End Sub
End Class
