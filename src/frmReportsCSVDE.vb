' Lets the user pick an Active Directory csvde export file, import it, and write the chosen
' reports to Excel. Import and export are done by basReportsCSVDE, importCSVDEFileToFieldParser,
' GetUserLock and PutExcel. Shown opens the MDB once. CmdStart_Click imports the file, refreshes
' the user count and can chain straight into CmdExcel_Click. Control values are saved under the
' form's name on closing and read back on load, including the result labels lblPrevYmd, lblMinute
' and lblPrevGetPut. CmdExcel_Click uses lblPrevYmd and lblUserCount to decide whether an import
' has happened.
Imports System.IO


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmReportsCSVDE
    Inherits System.Windows.Forms.Form
    '****************************************************************************
    '*機能　　ユーザ情報の[csvde]の出力内容を解析する
    '*変更履歴
    '* 2011/02/04 作成
    '* 2011/02/05 VB.NET 更にSP を適応させた
    '* 2013/01/10 利用できるものは DotNet4.0... vbnetフレームワークを適用
    '* 2014/01/28 .net4.5 対応
    '* 2014/02/07 .net4.5  相変わらずの設定
    '* 2015/01/29 .net4.5  相変わらずの設定
    '*
    '****************************************************************************
    Const mKEY_CODE_SJIS = "SJIS"
    Const mKEY_CODE_UNI = "UniCodeBOM付"

    Const mMSG_年月日 = "年月日"
    Const mMSG_年月 = "年月"

    Const mKEY_YMD_NON = "00000000"

    ''' <summary>
    ''' Makes the Shown handler's MDB connection and user count run only on the first Shown event of
    ''' this form instance.
    ''' </summary>
    Private mbolShown As Boolean = False
    ''' <summary>
    ''' Stop request raised by CmdStop_Click; this form only ever sets it to True.
    ''' </summary>
    Private mbolStop As Boolean = False
    ''' <summary>
    ''' True only while the user count is read in the Shown handler after a successful connection;
    ''' it is reset to False on both paths.
    ''' </summary>
    Private mbolEvents As Boolean = False

    ''' <summary>
    ''' Excel page orientation, starting as portrait; the load handler sets it to portrait again and
    ''' ticks the matching checkbox.
    ''' </summary>
    Private mOrientation As Integer = basExcel.xlPortrait

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents objProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblMessageStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CmdStop As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents CmdOpenMDB As System.Windows.Forms.Button
    Friend WithEvents lblPrevYmd As System.Windows.Forms.Label
    Friend WithEvents CmdExcel As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtFileExcel As System.Windows.Forms.TextBox
    Friend WithEvents ChkFileYMD As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblMinute As System.Windows.Forms.Label
    Friend WithEvents CmdCheckAll As System.Windows.Forms.Button
    Friend WithEvents ChkUser As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUserGroup As System.Windows.Forms.CheckBox
    Friend WithEvents ChkGroup As System.Windows.Forms.CheckBox
    Friend WithEvents ChkGroupUser As System.Windows.Forms.CheckBox
    Friend WithEvents ChkComputer As System.Windows.Forms.CheckBox
    Friend WithEvents lblUserCount As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents objToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents CmdRefPut As System.Windows.Forms.Button
    Friend WithEvents TxtFolderPut As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CmdDeskTop As System.Windows.Forms.Button
    Friend WithEvents CmdOpenFolderPut As System.Windows.Forms.Button
    Friend WithEvents label133 As System.Windows.Forms.Label
    Friend WithEvents txtDelNum As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CmdOpenFolderIn As System.Windows.Forms.Button
    Friend WithEvents ChkDefaultGroup As System.Windows.Forms.CheckBox
    Friend WithEvents CmdEditDefaultGroup As System.Windows.Forms.Button
    Friend WithEvents ChkGourpUserPutDel As System.Windows.Forms.CheckBox
    Friend WithEvents ChkOrientationVertical As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUserLock As System.Windows.Forms.CheckBox
    Friend WithEvents lblPrevGetPut As System.Windows.Forms.Label

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Saves the form's own window settings first, then every listed control value, so the next
    ''' load can restore both.
    ''' </summary>
    Private Sub frmReportCSVDE_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Call basCommForm.pGetSaveFormSetting(basComm.eGetSave.eSave, Me, True, False, True, False, False, False, False)
        Call GetSaveFormSetting(basComm.eGetSave.eSave)
    End Sub
    ''' <summary>
    ''' The order matters: window settings are restored first, then defaults are set, then saved
    ''' values override them. Settings restored last override the defaults written just above.
    ''' </summary>
    Private Sub frmReportCSVDE_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Call basCommForm.pGetSaveFormSetting(basComm.eGetSave.eGet, Me, False, False, True, False, False, False, False)
        '******************************************************************
        Me.Text = Me.Text & " ver:" & basComm.pGetAppVersion & "- ActiveDirectory情報"
        '******************************************************************
        lblMessageStatus.Text = ""
        ' The progress bar and stop button stay hidden until a long operation needs them.
        Me.ShowInTaskbar = True
        objProgressBar.Visible = False
        CmdStop.Visible = False
        '**********************************************************
        CmbCharCode.Items.Add(mKEY_CODE_SJIS)
        CmbCharCode.Items.Add(mKEY_CODE_UTF8)
        CmbCharCode.Items.Add(mKEY_CODE_UNI)
        CmbCharCode.Text = mKEY_CODE_SJIS
        '**********************************************************
        'ExcelOrientation
        mOrientation = basExcel.xlPortrait
        ' Setting Checked raises ChkOrientation_CheckedChanged, so the caption shows portrait
        ' until a saved value changes it.
        ChkOrientationVertical.Checked = True

        '**********************************************************
        Me.AllowDrop = True
        ' These AllowDrop flags let the DragEnter/DragDrop handlers further down receive dropped
        ' paths.
        TxtFile.AllowDrop = True
        TxtFolderPut.AllowDrop = True
        '初期設定取得
        Call GetSaveFormSetting(basComm.eGetSave.eGet)
        ' Forced after the restore, so any saved state of ChkChar34 is overridden and the user
        ' cannot change it.
        ChkChar34.Checked = True
        ChkChar34.Enabled = False

    End Sub
    ''' <summary>
    ''' 画面で設定した項目と前回の結果を読む/保存する. 読むとき, 保存されていない項目は今の値のまま.
    ''' </summary>
    Private Sub GetSaveFormSetting(ByVal eMode As basComm.eGetSave)
        ' Each value is stored under the application name, this form's Name and the control's
        ' Name. Labels are included, so the previous run's date, minutes and result texts survive
        ' a restart and keep CmdExcel_Click usable after reopening.
        Dim objTexts() As Control = {TxtFile, TxtFolderPut, TxtFileExcel, CmbCharCode, txtDelNum, lblPrevYmd, lblMinute, lblPrevGetPut}
        Dim objChecks() As CheckBox = {ChkChar34, ChkFileYMD, ChkUser, ChkUserGroup, ChkGroup, ChkGroupUser, ChkComputer,
                                       ChkDefaultGroup, ChkGourpUserPutDel, ChkOrientationVertical, ChkUserLock}
        For Each objControl As Control In objTexts
            If eMode = basComm.eGetSave.eSave Then
                SaveSetting(basComm.pAPP_NAME, Me.Name, objControl.Name, objControl.Text)
            Else
                objControl.Text = GetSetting(basComm.pAPP_NAME, Me.Name, objControl.Name, objControl.Text)
            End If
        Next
        For Each objCheck As CheckBox In objChecks
            If eMode = basComm.eGetSave.eSave Then
                ' Booleans are stored as CStr text such as "True" and turned back into booleans
                ' with CBool when read.
                SaveSetting(basComm.pAPP_NAME, Me.Name, objCheck.Name, CStr(objCheck.Checked))
            Else
                objCheck.Checked = CBool(GetSetting(basComm.pAPP_NAME, Me.Name, objCheck.Name, CStr(objCheck.Checked)))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Connects to the MDB and shows the stored user count on first display. On failure the form
    ''' stays open with every command disabled except Close.
    ''' </summary>
    Private Sub frmReportsCSVDE_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Dim L_MSG As String = ""
        '********************************************************************
        If mbolShown = False Then
            mbolShown = True
            Call basCommForm.pShowMessageLabel(Me, lblMessage, True, "準備中です...")
            ' pMDBConnect reports success or failure as a return code and fills L_MSG with the
            ' text to show.
            pRetVal = basReportsCSVDE.pMDBConnect(L_MSG)
            If pRetVal = basComm.eRetCode.failed Then
                '**************************************
                MessageBox.Show(Me, L_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Call basCommForm.pShowMessageLabel(Me, lblMessage, True, "利用でません.")
                lblMessageStatus.Text = "MDBに接続できませんでした."
                lblMessageStatus.BackColor = Color.Red
                lblMessageStatus.ForeColor = Color.White
                ' Disables the command buttons, then re-enables CmdClose so leaving the form is
                ' the only action left.
                Call basCommForm.pEnabledCommandBoutton(Me, False, True, True)
                CmdClose.Enabled = True
            Else
                mbolEvents = True
                ' "#,##0" groups thousands, e.g. 12345 shows as "12,345 ". CmdExcel_Click later
                ' reads this label back as a number.
                lblUserCount.Text = GetUserCount.ToString("#,##0") & " "
                Call basCommForm.pShowMessageLabel(Me, lblMessage, False, "準備中です...")
            End If
            mbolEvents = False
            ' Lets the message label and status changes paint before focus returns to the form.
            Application.DoEvents()
            Me.Focus()
        End If
    End Sub
    Private Sub CmdClose_Click(sender As Object, e As EventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Imports the selected file, updates the user count, runs the optional lock check and offers
    ''' to export. An empty path just moves focus back to the path box.
    ''' </summary>
    Private Sub CmdStart_Click(sender As Object, e As EventArgs) Handles CmdStart.Click
        If TxtFile.Text.Length = 0 Then
            TxtFile.Focus()
            Exit Sub
        End If
        '************************************************************************
        Call basCommForm.pEnabledCommandBoutton(Me, False, True, True)
        Call basCommForm.pShowMessageLabel(Me, lblMessage, True, "解析中です...")
        ' Both labels are cleared before importing. If the import fails they stay blank, and
        ' CmdExcel_Click then refuses to export.
        lblPrevYmd.Text = ""
        lblUserCount.Text = ""
        ' Repaints the "analysing" message before the long import blocks the UI thread.
        Application.DoEvents()

        ' If the import fails, the buttons and message are restored and the method returns without
        ' showing a count.
        pRetVal = importCSVDEFileToFieldParser(TxtFile.Text)
        If pRetVal = basComm.eRetCode.failed Then
            Call basCommForm.pShowMessageLabel(Me, lblMessage, False, "解析中です...")
            Call basCommForm.pEnabledCommandBoutton(Me, True, True, True)
            TxtFile.Focus()
            Exit Sub
        End If
        lblUserCount.Text = GetUserCount.ToString("#,##0") & " "
        '******************************************************************
        Call basReportsCSVDE.pChkTableField()

        If ChkUserLock.Checked Then
            Call GetUserLock()
        End If

        Dim L_STR As String
        Dim L_Ans As DialogResult = DialogResult.No
        L_STR = "解析が終了しました." & vbCrLf & _
                "Excel出力しますか"
        L_Ans = MessageBox.Show(Me, L_STR, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
        ' No does nothing. Yes calls the Excel button handler directly, so all of its checks
        ' apply, including the need for lblPrevYmd to have been filled during the import.
        If L_Ans = DialogResult.No Then
        Else
            Call CmdExcel_Click(sender, e)
        End If
        ' Runs whichever answer was chosen, so the message is hidden and the buttons are
        ' re-enabled after an export too.
        Call basCommForm.pShowMessageLabel(Me, lblMessage, False, "解析中です...")
        Call basCommForm.pEnabledCommandBoutton(Me, True, True, True)
        TxtFile.Focus()
    End Sub
    Private Sub CmdStop_Click(sender As Object, e As EventArgs) Handles CmdStop.Click
        ' Only sets the flag. DoEvents lets pending UI messages run, and the button is disabled so
        ' the request is not sent twice.
        mbolStop = True
        Application.DoEvents()
        CmdStop.Enabled = False
        TxtFile.Focus()
    End Sub
    Private Sub CmdRef_Click(sender As Object, e As EventArgs) Handles CmdRef.Click
        Dim L_DEF As String = ""
        Dim L_DIR As String = ""
        ' With an empty path, both default name and folder stay empty and the dialog opens with
        ' its own defaults.
        If TxtFile.Text.Length = 0 Then
        Else
            L_DEF = basFile.pGetFilePathName2FileNameNet(TxtFile.Text)
            L_DIR = basFile.pGetFilePathName2PathNameNet(TxtFile.Text)
        End If
        L_DEF = basFileForm.pOpenFileDialog(L_DEF, "", L_DIR)
        ' An empty result means the dialog was cancelled, so the current path is kept.
        If L_DEF.Length = 0 Then
        Else
            TxtFile.Text = L_DEF
        End If
        TxtFile.Focus()
    End Sub
    Private Sub CmdOpenFolderIn_Click(sender As Object, e As EventArgs) Handles CmdOpenFolderIn.Click
        Dim L_STR_MSG As String = "未処理です."
        If TxtFile.Text.Length = 0 Then Exit Sub
        Dim L_DIR As String
        ' Opens the folder containing the input file. The folder is checked first, so a stale path
        ' gives a message instead of opening Explorer.
        L_DIR = basFile.pGetFilePathName2PathNameNet(TxtFile.Text)
        If basFile.pChk_Folder(L_DIR) = basComm.eRetCode.failed Then
            L_STR_MSG = "出力先フォルダが存在しません."
            MessageBox.Show(Me, L_STR_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Call basFile.pOpenExploer(L_DIR)
    End Sub
    Private Sub CmdRefPut_Click(sender As Object, e As EventArgs) Handles CmdRefPut.Click
        Dim L_DEF As String = ""
        Dim L_DIR As String = ""
        If TxtFolderPut.Text.Length = 0 Then
        Else
            L_DIR = TxtFolderPut.Text
        End If
        ' Starts the folder dialog in the current output folder when one is set; an empty result
        ' keeps the old value.
        L_DEF = basFileForm.pOpenFolderDialog("フォルダを選択して下さい.", L_DIR, False)
        If L_DEF.Length = 0 Then
        Else
            TxtFolderPut.Text = L_DEF
        End If
        TxtFolderPut.Focus()
    End Sub
    Private Sub CmdDeskTop_Click(sender As Object, e As EventArgs) Handles CmdDeskTop.Click
        ' Fills the output folder with the desktop path returned by basFile.
        TxtFolderPut.Text = basFile.pGetPath2DeskTop
        TxtFolderPut.Focus()
    End Sub
    Private Sub CmdOpenMDB_Click(sender As Object, e As EventArgs) Handles CmdOpenMDB.Click
        ' Opens Explorer on the full MDB file path that basReportsCSVDE reports.
        Call basFile.pOpenExploer(basReportsCSVDE.pGetMDBFileFull)
        Me.TxtFile.Focus()
    End Sub
    Private Sub CmdOpenFolderPut_Click(sender As Object, e As EventArgs) Handles CmdOpenFolderPut.Click
        Dim L_STR_MSG As String = "未処理です."
        If TxtFolderPut.Text.Length = 0 Then Exit Sub
        If basFile.pChk_Folder(TxtFolderPut.Text) = basComm.eRetCode.failed Then
            L_STR_MSG = "出力先フォルダが存在しません."
            MessageBox.Show(Me, L_STR_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Call basFile.pOpenExploer(TxtFolderPut.Text)
    End Sub
    ''' <summary>
    ''' Checks run in this order, and the first one that fails shows its message and focuses the
    ''' field to fix: an import has run, an output name is set, the name has no invalid characters,
    ''' at least one report type is ticked, and the user count is not zero.
    ''' </summary>
    Private Sub CmdExcel_Click(sender As Object, e As EventArgs) Handles CmdExcel.Click
        Dim L_STR_MSG As String = "未処理です."
        If lblPrevYmd.Text.Length = 0 Then
            L_STR_MSG = "未処理です."
            MessageBox.Show(Me, L_STR_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TxtFile.Focus()
            Exit Sub
        ElseIf TxtFileExcel.Text.Length = 0 Then
            L_STR_MSG = "出力ファイル名が未設定です."
            MessageBox.Show(Me, L_STR_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TxtFileExcel.Focus()
            Exit Sub
        End If
        '****************************************************
        If basFile.pChkFileName2InvalidChar(TxtFileExcel.Text, True) = basComm.eRetCode.failed Then
            TxtFileExcel.Focus()
            Exit Sub
        End If

        ' Only these five report types count. ChkDefaultGroup, ChkGourpUserPutDel and ChkUserLock
        ' alone do not make an export possible.
        If (ChkUser.Checked = False) And (ChkUserGroup.Checked = False) And (ChkGroup.Checked = False) And (ChkGroupUser.Checked = False) And (ChkComputer.Checked = False) Then
            L_STR_MSG = "出力対象が未設定です."
            MessageBox.Show(Me, L_STR_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ChkUser.Focus()
            Exit Sub
        End If
        ' The formatted count label is turned back into a number; zero means there is nothing
        ' imported to export.
        If basComm.pIn2Number(lblUserCount.Text) = 0 Then
            L_STR_MSG = "取込されていないようです."
            MessageBox.Show(Me, L_STR_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TxtFileExcel.Focus()
            Exit Sub
        End If
        '****************************************************
        Me.TopMost = True
        Me.Focus()
        Call basCommForm.pEnabledCommandBoutton(Me, False, True, True)
        Call basCommForm.pShowMessageLabel(Me, lblMessage, True, "Excel出力中です...")
        Call PutExcel()
        Call basCommForm.pShowMessageLabel(Me, lblMessage, False, "解析中です...")
        Call basCommForm.pEnabledCommandBoutton(Me, True, True, True)
        ' Hides the progress bar and clears the status text after the export, whatever it showed.
        objProgressBar.Visible = False
        lblMessageStatus.Text = ""
        Me.TopMost = False
        Me.Focus()
        TxtFile.Focus()
    End Sub

    ''' <summary>
    ''' Ticks the five report-type boxes only; the optional boxes keep their current state.
    ''' </summary>
    Private Sub CmdCheckAll_Click(sender As Object, e As EventArgs) Handles CmdCheckAll.Click

        ChkUser.Checked = True
        ChkUserGroup.Checked = True
        ChkGroup.Checked = True
        ChkGroupUser.Checked = True
        ChkComputer.Checked = True

    End Sub
    Private Sub CmdEditDefaultGroup_Click(sender As Object, e As EventArgs) Handles CmdEditDefaultGroup.Click
        ' Passes True to ChkFileDefaultGroup to start editing the default group file.
        Call ChkFileDefaultGroup(True)
    End Sub
    Private Sub ChkOrientation_CheckedChanged(sender As Object, e As EventArgs) Handles ChkOrientationVertical.CheckedChanged
        ' Only the caption changes here, to show portrait (縦) or landscape (横).
        If ChkOrientationVertical.Checked = True Then
            ChkOrientationVertical.Text = "Excel 用紙方向 : 縦"
        Else
            ChkOrientationVertical.Text = "Excel 用紙方向 : 横"
        End If
    End Sub

    ''' <summary>
    ''' Accepts a drop of exactly one path that is not a folder. More than one item is rejected
    ''' first, and a folder is rejected with the message preset in L_MSG.
    ''' </summary>
    Private Sub TxtFile_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TxtFile.DragDrop
        Dim L_DDA() As String = DirectCast(e.Data.GetData("FileDrop"), String())
        Dim L_fas As FileAttributes = FileAttributes.Normal

        Dim L_MSG As String = "フォルダは追加できません."
        Dim L_OK As Integer = 0

        Application.DoEvents()
        If L_DDA.Length > 1 Then
            L_MSG = "複数のファイルは追加できません."
            MessageBox.Show(Me, L_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Application.DoEvents()
            Exit Sub
        End If
        '**********************************************

        L_fas = System.IO.File.GetAttributes(L_DDA(0))
        ' Tests the Directory bit of the attributes with a bitwise And, since a path can carry
        ' several attribute flags at once.
        If (L_fas And FileAttributes.Directory) = FileAttributes.Directory Then

        Else
            TxtFile.Text = L_DDA(0)
            L_OK = 1
        End If
        ' The message is shown only when the single dropped path was a folder.
        If L_OK = 0 Then MessageBox.Show(Me, L_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Application.DoEvents()
    End Sub
    Private Sub TxtFile_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TxtFile.DragEnter
        ' Sets the Copy effect only when file paths are being dragged; otherwise the effect stays
        ' None and the drop is refused.
        If e.Data.GetDataPresent("FileDrop") = False Then Exit Sub
        e.Effect = DragDropEffects.Copy
    End Sub
    ''' <summary>
    ''' Mirror of TxtFile_DragDrop: accepts exactly one dropped folder and rejects files or several
    ''' items.
    ''' </summary>
    Private Sub TxtFolderPut_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TxtFolderPut.DragDrop
        Dim L_DDA() As String = DirectCast(e.Data.GetData("FileDrop"), String())
        Dim L_fas As FileAttributes = FileAttributes.Normal

        Dim L_MSG As String = "ファイルは追加できません."
        Dim L_OK As Integer = 0

        Application.DoEvents()
        If L_DDA.Length > 1 Then
            L_MSG = "複数のフォルダは追加できません."
            MessageBox.Show(Me, L_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Application.DoEvents()
            Exit Sub
        End If
        '**********************************************

        L_fas = System.IO.File.GetAttributes(L_DDA(0))
        If (L_fas And FileAttributes.Directory) = FileAttributes.Directory Then
            TxtFolderPut.Text = L_DDA(0)
            L_OK = 1
        Else

        End If
        ' The message is set again here and focus is taken back before the dialog, so the warning
        ' appears over this form.
        If L_OK = 0 Then
            Me.Focus()
            L_MSG = "ファイルは追加できません."
            MessageBox.Show(Me, L_MSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Application.DoEvents()
    End Sub
    Private Sub TxtFolderPut_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TxtFolderPut.DragEnter
        ' Same rule as TxtFile_DragEnter: only file-path drags get the Copy effect.
        If e.Data.GetDataPresent("FileDrop") = False Then Exit Sub
        e.Effect = DragDropEffects.Copy
    End Sub

End Class
