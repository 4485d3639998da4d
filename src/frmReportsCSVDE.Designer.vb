Partial Class frmReportsCSVDE
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReportsCSVDE))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtFile = New System.Windows.Forms.TextBox()
        Me.CmdRef = New System.Windows.Forms.Button()
        Me.CmdClose = New System.Windows.Forms.Button()
        Me.CmbCharCode = New System.Windows.Forms.ComboBox()
        Me.ChkChar34 = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.objProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblMessageStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.CmdStop = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblPrevYmd = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtFileExcel = New System.Windows.Forms.TextBox()
        Me.ChkFileYMD = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblMinute = New System.Windows.Forms.Label()
        Me.CmdExcel = New System.Windows.Forms.Button()
        Me.CmdOpenMDB = New System.Windows.Forms.Button()
        Me.CmdStart = New System.Windows.Forms.Button()
        Me.CmdCheckAll = New System.Windows.Forms.Button()
        Me.ChkUser = New System.Windows.Forms.CheckBox()
        Me.ChkUserGroup = New System.Windows.Forms.CheckBox()
        Me.ChkGroup = New System.Windows.Forms.CheckBox()
        Me.ChkGroupUser = New System.Windows.Forms.CheckBox()
        Me.ChkComputer = New System.Windows.Forms.CheckBox()
        Me.lblUserCount = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TxtFolderPut = New System.Windows.Forms.TextBox()
        Me.CmdRefPut = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CmdDeskTop = New System.Windows.Forms.Button()
        Me.CmdOpenFolderPut = New System.Windows.Forms.Button()
        Me.label133 = New System.Windows.Forms.Label()
        Me.txtDelNum = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CmdOpenFolderIn = New System.Windows.Forms.Button()
        Me.ChkDefaultGroup = New System.Windows.Forms.CheckBox()
        Me.CmdEditDefaultGroup = New System.Windows.Forms.Button()
        Me.ChkGourpUserPutDel = New System.Windows.Forms.CheckBox()
        Me.ChkOrientationVertical = New System.Windows.Forms.CheckBox()
        Me.ChkUserLock = New System.Windows.Forms.CheckBox()
        Me.lblPrevGetPut = New System.Windows.Forms.Label()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CSVDEファイル名"
        '
        'TxtFile
        '
        Me.TxtFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TxtFile.ForeColor = System.Drawing.Color.White
        Me.TxtFile.Location = New System.Drawing.Point(25, 70)
        Me.TxtFile.Name = "TxtFile"
        Me.TxtFile.ReadOnly = True
        Me.TxtFile.Size = New System.Drawing.Size(404, 20)
        Me.TxtFile.TabIndex = 1
        Me.TxtFile.TabStop = False
        Me.objToolTip.SetToolTip(Me.TxtFile, "ドラッグ&ドロップでファイルを設定")
        '
        'CmdRef
        '
        Me.CmdRef.Location = New System.Drawing.Point(437, 68)
        Me.CmdRef.Name = "CmdRef"
        Me.CmdRef.Size = New System.Drawing.Size(44, 23)
        Me.CmdRef.TabIndex = 2
        Me.CmdRef.TabStop = False
        Me.CmdRef.Text = "参照"
        Me.CmdRef.UseVisualStyleBackColor = True
        '
        'CmdClose
        '
        Me.CmdClose.BackColor = System.Drawing.Color.Silver
        Me.CmdClose.Location = New System.Drawing.Point(426, 3)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(55, 47)
        Me.CmdClose.TabIndex = 3
        Me.CmdClose.TabStop = False
        Me.CmdClose.Text = "閉じる"
        Me.CmdClose.UseVisualStyleBackColor = False
        '
        'CmbCharCode
        '
        Me.CmbCharCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCharCode.Enabled = False
        Me.CmbCharCode.FormattingEnabled = True
        Me.CmbCharCode.Location = New System.Drawing.Point(114, 96)
        Me.CmbCharCode.Name = "CmbCharCode"
        Me.CmbCharCode.Size = New System.Drawing.Size(61, 21)
        Me.CmbCharCode.TabIndex = 6
        Me.CmbCharCode.TabStop = False
        '
        'ChkChar34
        '
        Me.ChkChar34.AutoSize = True
        Me.ChkChar34.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ChkChar34.Location = New System.Drawing.Point(181, 101)
        Me.ChkChar34.Name = "ChkChar34"
        Me.ChkChar34.Size = New System.Drawing.Size(94, 15)
        Me.ChkChar34.TabIndex = 5
        Me.ChkChar34.TabStop = False
        Me.ChkChar34.Tag = "Enabled=True"
        Me.ChkChar34.Text = "文字列は、""""で"
        Me.ChkChar34.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(46, 100)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "文字コード"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objProgressBar, Me.lblMessageStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 344)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(487, 22)
        Me.StatusStrip1.TabIndex = 8
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'objProgressBar
        '
        Me.objProgressBar.Name = "objProgressBar"
        Me.objProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'lblMessageStatus
        '
        Me.lblMessageStatus.BackColor = System.Drawing.Color.Navy
        Me.lblMessageStatus.ForeColor = System.Drawing.Color.White
        Me.lblMessageStatus.Name = "lblMessageStatus"
        Me.lblMessageStatus.Size = New System.Drawing.Size(12, 17)
        Me.lblMessageStatus.Text = "-"
        '
        'CmdStop
        '
        Me.CmdStop.BackColor = System.Drawing.Color.Red
        Me.CmdStop.ForeColor = System.Drawing.Color.White
        Me.CmdStop.Location = New System.Drawing.Point(214, 3)
        Me.CmdStop.Name = "CmdStop"
        Me.CmdStop.Size = New System.Drawing.Size(81, 47)
        Me.CmdStop.TabIndex = 9
        Me.CmdStop.Text = "出力中止"
        Me.CmdStop.UseVisualStyleBackColor = False
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Yellow
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(137, 53)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(240, 30)
        Me.lblMessage.TabIndex = 83
        Me.lblMessage.Text = "Message"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPrevYmd
        '
        Me.lblPrevYmd.BackColor = System.Drawing.Color.Navy
        Me.lblPrevYmd.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPrevYmd.ForeColor = System.Drawing.Color.White
        Me.lblPrevYmd.Location = New System.Drawing.Point(114, 120)
        Me.lblPrevYmd.Name = "lblPrevYmd"
        Me.lblPrevYmd.Size = New System.Drawing.Size(149, 21)
        Me.lblPrevYmd.TabIndex = 85
        Me.lblPrevYmd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 189)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(98, 13)
        Me.Label5.TabIndex = 91
        Me.Label5.Text = "レポートファイル名"
        '
        'TxtFileExcel
        '
        Me.TxtFileExcel.Location = New System.Drawing.Point(114, 186)
        Me.TxtFileExcel.Name = "TxtFileExcel"
        Me.TxtFileExcel.Size = New System.Drawing.Size(207, 20)
        Me.TxtFileExcel.TabIndex = 92
        Me.TxtFileExcel.TabStop = False
        '
        'ChkFileYMD
        '
        Me.ChkFileYMD.AutoSize = True
        Me.ChkFileYMD.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ChkFileYMD.Location = New System.Drawing.Point(333, 188)
        Me.ChkFileYMD.Name = "ChkFileYMD"
        Me.ChkFileYMD.Size = New System.Drawing.Size(136, 16)
        Me.ChkFileYMD.TabIndex = 93
        Me.ChkFileYMD.TabStop = False
        Me.ChkFileYMD.Text = "ファイル名に日付を付与"
        Me.ChkFileYMD.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(25, 124)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 94
        Me.Label3.Text = "前回取込日時"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 289)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 13)
        Me.Label4.TabIndex = 95
        Me.Label4.Text = "前回出力時間(分)"
        '
        'lblMinute
        '
        Me.lblMinute.BackColor = System.Drawing.Color.Navy
        Me.lblMinute.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMinute.ForeColor = System.Drawing.Color.White
        Me.lblMinute.Location = New System.Drawing.Point(125, 285)
        Me.lblMinute.Name = "lblMinute"
        Me.lblMinute.Size = New System.Drawing.Size(61, 21)
        Me.lblMinute.TabIndex = 96
        Me.lblMinute.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CmdExcel
        '
        Me.CmdExcel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdExcel.Image = My.Resources.Resources.EXCEL_0
        Me.CmdExcel.Location = New System.Drawing.Point(302, 3)
        Me.CmdExcel.Name = "CmdExcel"
        Me.CmdExcel.Size = New System.Drawing.Size(55, 47)
        Me.CmdExcel.TabIndex = 86
        Me.CmdExcel.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdExcel, "Excel出力")
        Me.CmdExcel.UseVisualStyleBackColor = False
        '
        'CmdOpenMDB
        '
        Me.CmdOpenMDB.Image = My.Resources.Resources.MSACCESS_0
        Me.CmdOpenMDB.Location = New System.Drawing.Point(365, 3)
        Me.CmdOpenMDB.Name = "CmdOpenMDB"
        Me.CmdOpenMDB.Size = New System.Drawing.Size(55, 47)
        Me.CmdOpenMDB.TabIndex = 84
        Me.CmdOpenMDB.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdOpenMDB, "データ保存先Accessの起動")
        Me.CmdOpenMDB.UseVisualStyleBackColor = True
        '
        'CmdStart
        '
        Me.CmdStart.BackColor = System.Drawing.SystemColors.Control
        Me.CmdStart.Image = My.Resources.Resources.dsuiext_26
        Me.CmdStart.Location = New System.Drawing.Point(26, 3)
        Me.CmdStart.Name = "CmdStart"
        Me.CmdStart.Size = New System.Drawing.Size(55, 47)
        Me.CmdStart.TabIndex = 4
        Me.CmdStart.TabStop = False
        Me.objToolTip.SetToolTip(Me.CmdStart, "ファイル情報の取込")
        Me.CmdStart.UseVisualStyleBackColor = False
        '
        'CmdCheckAll
        '
        Me.CmdCheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCheckAll.Location = New System.Drawing.Point(17, 219)
        Me.CmdCheckAll.Name = "CmdCheckAll"
        Me.CmdCheckAll.Size = New System.Drawing.Size(93, 23)
        Me.CmdCheckAll.TabIndex = 98
        Me.CmdCheckAll.TabStop = False
        Me.CmdCheckAll.Text = "出力レポート"
        Me.objToolTip.SetToolTip(Me.CmdCheckAll, "全て選択にします")
        Me.CmdCheckAll.UseVisualStyleBackColor = True
        '
        'ChkUser
        '
        Me.ChkUser.AutoSize = True
        Me.ChkUser.Location = New System.Drawing.Point(128, 219)
        Me.ChkUser.Name = "ChkUser"
        Me.ChkUser.Size = New System.Drawing.Size(83, 17)
        Me.ChkUser.TabIndex = 99
        Me.ChkUser.TabStop = False
        Me.ChkUser.Text = "①ユーザー"
        Me.ChkUser.UseVisualStyleBackColor = True
        '
        'ChkUserGroup
        '
        Me.ChkUserGroup.AutoSize = True
        Me.ChkUserGroup.Location = New System.Drawing.Point(230, 219)
        Me.ChkUserGroup.Name = "ChkUserGroup"
        Me.ChkUserGroup.Size = New System.Drawing.Size(125, 17)
        Me.ChkUserGroup.TabIndex = 100
        Me.ChkUserGroup.TabStop = False
        Me.ChkUserGroup.Text = "②ユーザーグループ"
        Me.ChkUserGroup.UseVisualStyleBackColor = True
        '
        'ChkGroup
        '
        Me.ChkGroup.AutoSize = True
        Me.ChkGroup.Location = New System.Drawing.Point(128, 239)
        Me.ChkGroup.Name = "ChkGroup"
        Me.ChkGroup.Size = New System.Drawing.Size(81, 17)
        Me.ChkGroup.TabIndex = 101
        Me.ChkGroup.TabStop = False
        Me.ChkGroup.Text = "③グループ"
        Me.ChkGroup.UseVisualStyleBackColor = True
        '
        'ChkGroupUser
        '
        Me.ChkGroupUser.AutoSize = True
        Me.ChkGroupUser.Location = New System.Drawing.Point(230, 239)
        Me.ChkGroupUser.Name = "ChkGroupUser"
        Me.ChkGroupUser.Size = New System.Drawing.Size(125, 17)
        Me.ChkGroupUser.TabIndex = 102
        Me.ChkGroupUser.TabStop = False
        Me.ChkGroupUser.Text = "④グループユーザー"
        Me.ChkGroupUser.UseVisualStyleBackColor = True
        '
        'ChkComputer
        '
        Me.ChkComputer.AutoSize = True
        Me.ChkComputer.Location = New System.Drawing.Point(374, 239)
        Me.ChkComputer.Name = "ChkComputer"
        Me.ChkComputer.Size = New System.Drawing.Size(97, 17)
        Me.ChkComputer.TabIndex = 103
        Me.ChkComputer.TabStop = False
        Me.ChkComputer.Text = "⑤コンピュータ"
        Me.ChkComputer.UseVisualStyleBackColor = True
        '
        'lblUserCount
        '
        Me.lblUserCount.BackColor = System.Drawing.Color.Navy
        Me.lblUserCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUserCount.ForeColor = System.Drawing.Color.White
        Me.lblUserCount.Location = New System.Drawing.Point(390, 120)
        Me.lblUserCount.Name = "lblUserCount"
        Me.lblUserCount.Size = New System.Drawing.Size(77, 21)
        Me.lblUserCount.TabIndex = 104
        Me.lblUserCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(310, 124)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 13)
        Me.Label6.TabIndex = 105
        Me.Label6.Text = "ユーザー件数"
        '
        'TxtFolderPut
        '
        Me.TxtFolderPut.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TxtFolderPut.ForeColor = System.Drawing.Color.White
        Me.TxtFolderPut.Location = New System.Drawing.Point(25, 160)
        Me.TxtFolderPut.Name = "TxtFolderPut"
        Me.TxtFolderPut.ReadOnly = True
        Me.TxtFolderPut.Size = New System.Drawing.Size(362, 20)
        Me.TxtFolderPut.TabIndex = 107
        Me.TxtFolderPut.TabStop = False
        Me.objToolTip.SetToolTip(Me.TxtFolderPut, "ドラッグ&ドロップでフォルダを設定")
        '
        'CmdRefPut
        '
        Me.CmdRefPut.Location = New System.Drawing.Point(390, 159)
        Me.CmdRefPut.Name = "CmdRefPut"
        Me.CmdRefPut.Size = New System.Drawing.Size(44, 23)
        Me.CmdRefPut.TabIndex = 108
        Me.CmdRefPut.TabStop = False
        Me.CmdRefPut.Text = "参照"
        Me.CmdRefPut.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 144)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(71, 13)
        Me.Label7.TabIndex = 106
        Me.Label7.Text = "出力フォルダ"
        '
        'CmdDeskTop
        '
        Me.CmdDeskTop.Location = New System.Drawing.Point(437, 159)
        Me.CmdDeskTop.Name = "CmdDeskTop"
        Me.CmdDeskTop.Size = New System.Drawing.Size(44, 23)
        Me.CmdDeskTop.TabIndex = 109
        Me.CmdDeskTop.TabStop = False
        Me.CmdDeskTop.Text = "Desk" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.CmdDeskTop.UseVisualStyleBackColor = True
        '
        'CmdOpenFolderPut
        '
        Me.CmdOpenFolderPut.Location = New System.Drawing.Point(390, 213)
        Me.CmdOpenFolderPut.Name = "CmdOpenFolderPut"
        Me.CmdOpenFolderPut.Size = New System.Drawing.Size(91, 23)
        Me.CmdOpenFolderPut.TabIndex = 110
        Me.CmdOpenFolderPut.TabStop = False
        Me.CmdOpenFolderPut.Text = "フォルダを開く"
        Me.CmdOpenFolderPut.UseVisualStyleBackColor = True
        '
        'label133
        '
        Me.label133.AutoSize = True
        Me.label133.Location = New System.Drawing.Point(14, 261)
        Me.label133.Name = "label133"
        Me.label133.Size = New System.Drawing.Size(109, 13)
        Me.label133.TabIndex = 111
        Me.label133.Text = "未使用ID判断日数"
        '
        'txtDelNum
        '
        Me.txtDelNum.Location = New System.Drawing.Point(126, 258)
        Me.txtDelNum.MaxLength = 3
        Me.txtDelNum.Name = "txtDelNum"
        Me.txtDelNum.Size = New System.Drawing.Size(40, 20)
        Me.txtDelNum.TabIndex = 112
        Me.txtDelNum.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(169, 262)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(20, 13)
        Me.Label8.TabIndex = 113
        Me.Label8.Text = "日"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Green
        Me.Label9.Location = New System.Drawing.Point(195, 262)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(140, 13)
        Me.Label9.TabIndex = 114
        Me.Label9.Text = "※　背景色をグレーにする"
        '
        'CmdOpenFolderIn
        '
        Me.CmdOpenFolderIn.Location = New System.Drawing.Point(390, 94)
        Me.CmdOpenFolderIn.Name = "CmdOpenFolderIn"
        Me.CmdOpenFolderIn.Size = New System.Drawing.Size(91, 23)
        Me.CmdOpenFolderIn.TabIndex = 115
        Me.CmdOpenFolderIn.TabStop = False
        Me.CmdOpenFolderIn.Text = "フォルダを開く"
        Me.CmdOpenFolderIn.UseVisualStyleBackColor = True
        '
        'ChkDefaultGroup
        '
        Me.ChkDefaultGroup.AutoSize = True
        Me.ChkDefaultGroup.Location = New System.Drawing.Point(230, 299)
        Me.ChkDefaultGroup.Name = "ChkDefaultGroup"
        Me.ChkDefaultGroup.Size = New System.Drawing.Size(185, 17)
        Me.ChkDefaultGroup.TabIndex = 116
        Me.ChkDefaultGroup.TabStop = False
        Me.ChkDefaultGroup.Text = "デフォルトグループは出力しない"
        Me.ChkDefaultGroup.UseVisualStyleBackColor = True
        '
        'CmdEditDefaultGroup
        '
        Me.CmdEditDefaultGroup.Location = New System.Drawing.Point(437, 281)
        Me.CmdEditDefaultGroup.Name = "CmdEditDefaultGroup"
        Me.CmdEditDefaultGroup.Size = New System.Drawing.Size(44, 23)
        Me.CmdEditDefaultGroup.TabIndex = 117
        Me.CmdEditDefaultGroup.TabStop = False
        Me.CmdEditDefaultGroup.Text = "編集"
        Me.CmdEditDefaultGroup.UseVisualStyleBackColor = True
        '
        'ChkGourpUserPutDel
        '
        Me.ChkGourpUserPutDel.AutoSize = True
        Me.ChkGourpUserPutDel.Location = New System.Drawing.Point(230, 278)
        Me.ChkGourpUserPutDel.Name = "ChkGourpUserPutDel"
        Me.ChkGourpUserPutDel.Size = New System.Drawing.Size(206, 17)
        Me.ChkGourpUserPutDel.TabIndex = 118
        Me.ChkGourpUserPutDel.TabStop = False
        Me.ChkGourpUserPutDel.Text = "削除グループは出力しない(④のみ)"
        Me.ChkGourpUserPutDel.UseVisualStyleBackColor = True
        '
        'ChkOrientationVertical
        '
        Me.ChkOrientationVertical.AutoSize = True
        Me.ChkOrientationVertical.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ChkOrientationVertical.Location = New System.Drawing.Point(114, 144)
        Me.ChkOrientationVertical.Name = "ChkOrientationVertical"
        Me.ChkOrientationVertical.Size = New System.Drawing.Size(126, 16)
        Me.ChkOrientationVertical.TabIndex = 119
        Me.ChkOrientationVertical.Text = "Excel 用紙方向 : 横"
        Me.ChkOrientationVertical.UseVisualStyleBackColor = True
        '
        'ChkUserLock
        '
        Me.ChkUserLock.AutoSize = True
        Me.ChkUserLock.Location = New System.Drawing.Point(230, 322)
        Me.ChkUserLock.Name = "ChkUserLock"
        Me.ChkUserLock.Size = New System.Drawing.Size(158, 17)
        Me.ChkUserLock.TabIndex = 120
        Me.ChkUserLock.TabStop = False
        Me.ChkUserLock.Text = "ユーザーロック状態を取得"
        Me.ChkUserLock.UseVisualStyleBackColor = True
        '
        'lblPrevGetPut
        '
        Me.lblPrevGetPut.BackColor = System.Drawing.Color.Navy
        Me.lblPrevGetPut.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPrevGetPut.ForeColor = System.Drawing.Color.White
        Me.lblPrevGetPut.Location = New System.Drawing.Point(404, 319)
        Me.lblPrevGetPut.Name = "lblPrevGetPut"
        Me.lblPrevGetPut.Size = New System.Drawing.Size(77, 21)
        Me.lblPrevGetPut.TabIndex = 121
        Me.lblPrevGetPut.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmReportsCSVDE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(487, 366)
        Me.Controls.Add(Me.lblPrevGetPut)
        Me.Controls.Add(Me.ChkUserLock)
        Me.Controls.Add(Me.ChkGourpUserPutDel)
        Me.Controls.Add(Me.CmdEditDefaultGroup)
        Me.Controls.Add(Me.ChkDefaultGroup)
        Me.Controls.Add(Me.CmdOpenFolderIn)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtDelNum)
        Me.Controls.Add(Me.label133)
        Me.Controls.Add(Me.CmdOpenFolderPut)
        Me.Controls.Add(Me.CmdDeskTop)
        Me.Controls.Add(Me.CmdRefPut)
        Me.Controls.Add(Me.TxtFolderPut)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblUserCount)
        Me.Controls.Add(Me.ChkComputer)
        Me.Controls.Add(Me.ChkGroupUser)
        Me.Controls.Add(Me.ChkGroup)
        Me.Controls.Add(Me.ChkUserGroup)
        Me.Controls.Add(Me.ChkUser)
        Me.Controls.Add(Me.CmdCheckAll)
        Me.Controls.Add(Me.lblMinute)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ChkFileYMD)
        Me.Controls.Add(Me.TxtFileExcel)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CmdExcel)
        Me.Controls.Add(Me.lblPrevYmd)
        Me.Controls.Add(Me.CmdOpenMDB)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.CmdStop)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmbCharCode)
        Me.Controls.Add(Me.ChkChar34)
        Me.Controls.Add(Me.CmdStart)
        Me.Controls.Add(Me.CmdClose)
        Me.Controls.Add(Me.CmdRef)
        Me.Controls.Add(Me.TxtFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ChkOrientationVertical)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmReportsCSVDE"
        Me.Text = "Report CSVDE"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtFile As TextBox
    Friend WithEvents CmdRef As Button
    Friend WithEvents CmdClose As Button
    Friend WithEvents CmdStart As Button
    Friend WithEvents CmbCharCode As ComboBox
    Friend WithEvents ChkChar34 As CheckBox
End Class
