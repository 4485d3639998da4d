''' <summary>
''' Excel 出力の共通処理. 対象は objExl.Selection (呼び出し前に Select しておく).
''' </summary>
Module basExcel
    ' 用紙の向き (PageSetup.Orientation)
    Public Const xlPortrait As Integer = 1
    ''' <summary>
    ''' Callers assign these values to PageSetup.Orientation.
    ''' </summary>
    Public Const xlLandscape As Integer = 2
    ' 配置・文字の方向
    Public Const xlCenter As Integer = -4108
    Public Const xlContext As Integer = -5002
    ' 罫線
    Private Const mxlContinuous As Integer = 1
    ''' <summary>
    ''' These are used only by pDrawBoxLine.
    ''' </summary>
    Private Const mxlThin As Integer = 2

    ''' <summary>
    ''' 列番号 → 列名 (1 → A, 26 → Z, 27 → AA)
    ''' </summary>
    Public Function pGetExcelColNo2ColName(ByVal intColNo As Integer) As String
        Dim strColName As String = ""
        Dim intNo As Integer = intColNo

        ' A zero or negative column number skips the loop and returns "".
        Do While intNo > 0
            intNo -= 1
            ' Subtracting 1 first makes the digits run A–Z with no zero digit. Trace for 28: 27
            ' Mod 26 = 1 gives "B" and 27 \ 26 = 1; then 0 gives "A", so the result is "AB".
            strColName = Chr(Asc("A") + intNo Mod 26) & strColName
            intNo \= 26
        Loop

        Return strColName
    End Function

    ''' <summary>
    ''' 背景色:薄いグレー
    ''' </summary>
    Public Sub pDrawBackColorLiteGray(objExl As Microsoft.Office.Interop.Excel.Application)
        ' Each of these helpers acts on whatever is currently selected, so the caller must Select
        ' the target range first.
        objExl.Selection.Interior.Color = RGB(217, 217, 217)
    End Sub

    ''' <summary>
    ''' 背景色:薄いシアン
    ''' </summary>
    Public Sub pDrawBackColorLiteCyan(objExl As Microsoft.Office.Interop.Excel.Application)
        objExl.Selection.Interior.Color = RGB(204, 255, 255)
    End Sub

    ''' <summary>
    ''' 背景色:タイトル行の薄い緑
    ''' </summary>
    Public Sub pDrawBackTitleColorLiteGreen(objExl As Microsoft.Office.Interop.Excel.Application)
        objExl.Selection.Interior.Color = RGB(204, 255, 204)
    End Sub

    ''' <summary>
    ''' 中央揃え
    ''' </summary>
    Public Sub pSelectionCenter(objExl As Microsoft.Office.Interop.Excel.Application)
        objExl.Selection.HorizontalAlignment = xlCenter
    End Sub

    ''' <summary>
    ''' オートフィルタ
    ''' </summary>
    Public Sub pSelectionAutoFilter(objExl As Microsoft.Office.Interop.Excel.Application)
        objExl.Selection.AutoFilter()
    End Sub

    ''' <summary>
    ''' 罫線:全セルに細い実線
    ''' </summary>
    Public Sub pDrawBoxLine(objExl As Microsoft.Office.Interop.Excel.Application)
        ' Borders without an index covers the outer edges and the inner lines of the selection.
        With objExl.Selection.Borders
            .LineStyle = mxlContinuous
            .Weight = mxlThin
        End With
    End Sub

    ''' <summary>
    ''' ウィンドウ枠の固定 (strCell の左上で固定)
    ''' </summary>
    Public Sub pFreezePanes(objExl As Microsoft.Office.Interop.Excel.Application,
                            objSh As Microsoft.Office.Interop.Excel.Worksheet,
                            strCell As String)
        ' Range.Select works only on the active sheet, which is why the sheet is activated first.
        ' The panes freeze above and to the left of strCell, so "D2" keeps row 1 and columns A–C
        ' in view.
        objSh.Activate()
        objSh.Range(strCell).Select()
        objExl.ActiveWindow.FreezePanes = True
    End Sub
End Module
