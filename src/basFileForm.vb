''' <summary>
''' ファイル、フォルダの選択ダイアログ
''' </summary>
Module basFileForm
    ''' <summary>
    ''' ファイルを選ぶ. キャンセルなら "".
    ''' </summary>
    Public Function pOpenFileDialog(ByVal strDefault As String, ByVal strFilter As String, ByVal strFolder As String) As String
        ' Using disposes the dialog even when Return leaves from inside the block.
        Using objDialog As New OpenFileDialog
            objDialog.FileName = strDefault
            objDialog.InitialDirectory = strFolder
            ' An empty strFilter leaves the dialog's Filter unset.
            If strFilter.Length > 0 Then objDialog.Filter = strFilter
            ' Cancel or closing the dialog falls through to "", the same value an empty selection
            ' would give.
            If objDialog.ShowDialog() = DialogResult.OK Then Return objDialog.FileName
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' フォルダを選ぶ. キャンセルなら "".
    ''' </summary>
    Public Function pOpenFolderDialog(ByVal strDescription As String, ByVal strFolder As String, ByVal bolNewFolder As Boolean) As String
        Using objDialog As New FolderBrowserDialog
            objDialog.Description = strDescription
            ' The dialog opens with strFolder preselected.
            objDialog.SelectedPath = strFolder
            objDialog.ShowNewFolderButton = bolNewFolder
            If objDialog.ShowDialog() = DialogResult.OK Then Return objDialog.SelectedPath
        End Using
        Return ""
    End Function
End Module
