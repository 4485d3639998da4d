''' <summary>
''' 共通の定義と変換
''' </summary>
Module basComm
    ''' <summary>
    ''' Helpers in these modules report their result with these two values rather than throwing, and
    ''' callers test for ok or failed.
    ''' </summary>
    Public Enum eRetCode
        failed = -1
        ok = 0
    End Enum

    ''' <summary>
    ''' Selects the direction in pGetSaveFormSetting: eGet reads stored settings and eSave writes
    ''' them.
    ''' </summary>
    Public Enum eGetSave
        eGet
        eSave
    End Enum

    ' 設定の保存先 (SaveSetting/GetSetting) のアプリケーション名
    Public Const pAPP_NAME As String = "galveNo"

    ' 最後の処理結果
    Public pRetVal As eRetCode

    ''' <summary>
    ''' 数値に変換する. "1,234 " のような表示文字列も読む. 数値でないもの, Nothing, DBNull は 0.
    ''' </summary>
    Public Function pIn2Number(ByVal objValue As Object) As Decimal
        Dim decRet As Decimal = 0
        ' Nothing and DBNull are handled first because CStr throws on DBNull.
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return 0
        ' Invariant culture makes "1,234" parse as 1234 whatever the machine's regional settings
        ' are. Text that does not parse, such as "abc", falls through to 0.
        If Decimal.TryParse(CStr(objValue).Trim, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, decRet) Then
            Return decRet
        End If
        Return 0
    End Function

    ''' <summary>
    ''' 文字列に変換する. Nothing, DBNull は "". 書式を指定し日付であれば, その書式の日付.
    ''' </summary>
    Public Function pIn2String(ByVal objValue As Object, Optional ByVal bolTrim As Boolean = False, Optional ByVal strFormat As String = "") As String
        Dim strRet As String = ""
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return ""
        ' A format applies only when IsDate accepts the value. Other values go through plain CStr
        ' even when a format is given.
        If strFormat.Length > 0 AndAlso IsDate(objValue) Then
            strRet = Format(CDate(objValue), strFormat)
        Else
            strRet = CStr(objValue)
        End If
        If bolTrim Then strRet = strRet.Trim
        Return strRet
    End Function

    Public Function pGetAppVersion() As String
        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' 文字列配列の最後に追加する
    ''' </summary>
    Public Sub pAddArrange2Moji(ByVal strAdd As String, ByRef rArray() As String)
        ' A Nothing array becomes one element. Otherwise the array grows by one: a length of 3
        ' grows to 4, and strAdd lands at index 3.
        If rArray Is Nothing Then
            ReDim rArray(0)
        Else
            ReDim Preserve rArray(rArray.Length)
        End If
        rArray(UBound(rArray)) = strAdd
    End Sub

    ''' <summary>
    ''' galveNo.exe のフォルダ
    ''' </summary>
    Public Function pGetAppPath() As String
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function
End Module
