''' <summary>
''' フォーム共通の処理
''' </summary>
Module basCommForm
    ''' <summary>
    ''' メッセージラベルを表示/非表示にする
    ''' </summary>
    Public Sub pShowMessageLabel(ByVal frm As Form, ByVal lbl As Label, ByVal bolShow As Boolean, ByVal strMsg As String)
        ' Refresh repaints at once, so the label appears even while a long loop keeps the message
        ' loop from running.
        lbl.Text = strMsg
        lbl.Visible = bolShow
        frm.Refresh()
    End Sub

    ''' <summary>
    ''' フォームのコマンドボタンを使用可/不可にする. bolButton でボタンを, bolChild で入れ子のコントロールも対象にする.
    ''' </summary>
    Public Sub pEnabledCommandBoutton(ByVal objParent As Control, ByVal bolEnabled As Boolean, ByVal bolButton As Boolean, ByVal bolChild As Boolean)
        ' Each level looks only at its direct children. Buttons inside panels or group boxes
        ' change only when bolChild lets the recursion reach them.
        For Each objControl As Control In objParent.Controls
            If bolButton AndAlso TypeOf objControl Is Button Then objControl.Enabled = bolEnabled
            If bolChild AndAlso objControl.HasChildren Then pEnabledCommandBoutton(objControl, bolEnabled, bolButton, bolChild)
        Next
    End Sub

    ''' <summary>
    ''' フォームの設定(位置)を読む/保存する. bolNormalOnly は通常表示のときだけ保存する, bolLocation は位置を対象にする.
    ''' 他のフラグはこのプログラムの呼び出しでは使わない.
    ''' </summary>
    Public Sub pGetSaveFormSetting(ByVal eMode As eGetSave, ByVal frm As Form, ByVal bolNormalOnly As Boolean, ByVal bolOption2 As Boolean,
                                   ByVal bolLocation As Boolean, ByVal bolOption4 As Boolean, ByVal bolOption5 As Boolean,
                                   ByVal bolOption6 As Boolean, ByVal bolOption7 As Boolean)
        ' With bolLocation False nothing is read or saved, whatever the other flags are.
        ' bolOption2 and bolOption4 to bolOption7 are never read.
        If Not bolLocation Then Exit Sub
        If eMode = eGetSave.eSave Then
            ' With bolNormalOnly, a minimized or maximized window does not overwrite the last
            ' normal position.
            If bolNormalOnly AndAlso frm.WindowState <> FormWindowState.Normal Then Exit Sub
            SaveSetting(pAPP_NAME, frm.Name, "Left", CStr(frm.Left))
            SaveSetting(pAPP_NAME, frm.Name, "Top", CStr(frm.Top))
        ElseIf GetSetting(pAPP_NAME, frm.Name, "Left", "").Length > 0 Then
            ' StartPosition must be Manual, or the form's start-position setting replaces Location
            ' when the form is shown.
            frm.StartPosition = FormStartPosition.Manual
            frm.Location = New Point(CInt(GetSetting(pAPP_NAME, frm.Name, "Left", "0")), CInt(GetSetting(pAPP_NAME, frm.Name, "Top", "0")))
        End If
    End Sub
End Module
