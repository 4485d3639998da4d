' Locates the Access database file in the application's folder, then either opens a shared OLE DB
' connection to it or makes sure its m_user table has a fixed list of columns. pChkTableField
' opens its own ADODB connection and passes an ADOX catalog to AppendField2muser.
' AppendField2muser gets the expected columns from SetMUSERColumns, marks those already present
' and appends the rest. Failures return eRetCode.failed, with a message passed back through rMsg
' or shown in a message box.
Option Strict On
Option Explicit On
Imports galveNo.basComm
Imports galveNo.basFile
Imports galveNo.basAccessDB
Module basReportsCSVDE
    ''' <summary>
    ''' One expected m_user column: bolFind is set when the table already has it, and the name,
    ''' type, size and bolNotNull describe the column to create otherwise.
    ''' </summary>
    Private Structure minfTableColumns
        Dim bolFind As Boolean
        Dim bolPKey As Boolean
        Dim bolNotNull As Boolean
        Dim strColumName As String
        Dim enumType As ADOX.DataTypeEnum
        Dim intSize As Integer
    End Structure
    Private Const mFILE_MDB As String = "galveNo.mdb"
    ''' <summary>
    ''' Filled by pMDBConnect only when the file exists and the connect call succeeds.
    ''' </summary>
    Public pDBConn As OleDb.OleDbConnection

    ''' <summary>
    ''' Returns ok only if both the existence check and the connect succeed. If the file is missing,
    ''' the connect is never tried. On either failure, rMsg carries a two-line message and the
    ''' result stays failed.
    ''' </summary>
    Public Function pMDBConnect(Optional ByRef rMsg As String = "") As eRetCode
        pMDBConnect = eRetCode.failed
        Dim blnProc As Boolean = False
        Dim strMDBFile As String = pGetMDBFileFull()
        pRetVal = pChk_File(strMDBFile)
        If pRetVal = eRetCode.failed Then
            rMsg = "指定のファイルが存在していません."
            rMsg = rMsg & ControlChars.CrLf & "管理者に連絡してください."
        Else
            blnProc = True
        End If

        If blnProc Then
            pRetVal = pOLEDBConnectDB(strMDBFile, pDBConn, "", "", False)
            If pRetVal = eRetCode.failed Then
                rMsg = "データベースに接続できませんでした."
                rMsg = rMsg & ControlChars.CrLf & "管理者に連絡してください."
            Else
                pMDBConnect = eRetCode.ok
            End If
        End If

    End Function

    Public Function pGetMDBFileFull() As String
        pGetMDBFileFull = pAdd_PathFileNet(pGetAppPath(), mFILE_MDB)
    End Function

    ''' <summary>
    ''' Any exception from opening the connection, reading the catalog or appending is shown in a
    ''' message box, and the result stays failed.
    ''' </summary>
    Public Function pChkTableField() As eRetCode
        pChkTableField = eRetCode.failed
        Dim objConn As New ADODB.Connection
        Dim objCat As New ADOX.Catalog
        Dim strMsg As String = ""
        Dim strMDBFile As String = ""
        Dim strConn As String = ""

        strMDBFile = pGetMDBFileFull()
        strConn = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & strMDBFile & ";"
        Try
            objConn.Open(strConn)
            objCat.ActiveConnection = objConn
            pRetVal = AppendField2muser(objCat)
            pChkTableField = pRetVal
            objCat = Nothing
            objConn.Close()
        Catch ex As Exception
            strMsg = "エラーがありました." & ex.Message
            MsgBox(strMsg)
        End Try
        objConn = Nothing
    End Function

    Private Function AppendField2muser(objCat As ADOX.Catalog) As eRetCode
        AppendField2muser = eRetCode.failed
        Dim objTable As ADOX.Table = Nothing
        Dim objColumn As ADOX.Column = Nothing
        Dim strMsg As String = ""
        Dim infField() As minfTableColumns = Nothing
        Dim lngCnt As Integer = 0
        Dim lngUbound As Integer = 0
        ' Starts at -1 so that after k matches it equals k - 1, which can be compared directly
        ' with the upper bound.
        Dim lngFindCnt As Integer = -1

        SetMUSERColumns(infField)

        lngUbound = UBound(infField)
        Try
            objTable = objCat.Tables("m_user")
            For Each objColumn In objTable.Columns
                For lngCnt = 0 To lngUbound
                    If objColumn.Name = infField(lngCnt).strColumName Then
                        infField(lngCnt).bolFind = True
                        lngFindCnt = lngFindCnt + 1
                        Exit For
                    End If
                Next
            Next
            ' With six expected columns lngUbound is 5. If four are found, lngFindCnt is 3, 5 > 3,
            ' and the two unmarked entries are appended; six matches give 5 and nothing is added.
            If lngUbound > lngFindCnt Then
                For lngCnt = 0 To lngUbound
                    If infField(lngCnt).bolFind = False Then
                        objColumn = New ADOX.Column
                        With objColumn
                            .Name = infField(lngCnt).strColumName
                            .Type = infField(lngCnt).enumType
                            .DefinedSize = infField(lngCnt).intSize
                            ' SetMUSERColumns never sets bolNotNull, so every column it lists is
                            ' created nullable.
                            If Not infField(lngCnt).bolNotNull Then
                                .Attributes = ADOX.ColumnAttributesEnum.adColNullable
                            Else
                                .Attributes = ADOX.ColumnAttributesEnum.adColFixed
                            End If
                        End With
                        objTable.Columns.Append(objColumn, ADOX.DataTypeEnum.adVarWChar, 0)
                    End If
                Next
            End If
            ' Reached whether or not columns were added; a missing m_user table or a failed append
            ' lands in the Catch and returns failed.
            AppendField2muser = eRetCode.ok
        Catch ex As Exception
            strMsg = "エラーがありました." & ex.Message
            MsgBox(strMsg)
        End Try
        objTable = Nothing

    End Function
    Private Sub SetMUSERColumns(ByRef rInf() As minfTableColumns)
        Dim intCnt As Integer = -1

        ' The first ReDim and the Preserve at index 0 give the first entry, and each later block
        ' grows the array by one. It ends with six entries at indices 0 to 5, each with bolFind
        ' False by default.
        ReDim rInf(0)
        intCnt += 1
        ReDim Preserve rInf(intCnt)
        With rInf(intCnt)
            .strColumName = "アカウント有効"
            .enumType = ADOX.DataTypeEnum.adWChar
            .intSize = 50
        End With
        intCnt += 1
        ReDim Preserve rInf(intCnt)
        With rInf(intCnt)
            .strColumName = "アカウント期限"
            .enumType = ADOX.DataTypeEnum.adWChar
            .intSize = 50
        End With
        intCnt += 1
        ReDim Preserve rInf(intCnt)
        With rInf(intCnt)
            .strColumName = "パスワード有効期間"
            .enumType = ADOX.DataTypeEnum.adWChar
            .intSize = 50
        End With
        intCnt += 1
        ReDim Preserve rInf(intCnt)
        With rInf(intCnt)
            .strColumName = "パスワード変更可能"
            .enumType = ADOX.DataTypeEnum.adWChar
            .intSize = 50
        End With
        intCnt += 1
        ReDim Preserve rInf(intCnt)
        With rInf(intCnt)
            .strColumName = "最終ログオン日時"
            .enumType = ADOX.DataTypeEnum.adWChar
            .intSize = 50
        End With
        intCnt += 1
        ReDim Preserve rInf(intCnt)
        With rInf(intCnt)
            .strColumName = "コメント"
            .enumType = ADOX.DataTypeEnum.adWChar
            .intSize = 100
        End With
    End Sub

End Module
