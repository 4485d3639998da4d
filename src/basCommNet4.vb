' Pauses while keeping the UI responsive, and URL-decodes strings without throwing.
Imports System.Net.WebUtility
Module basCommNet4
    Public Sub pSleepDoEvents(ByVal mSec As Long)

        Dim i As Long

        ' Waits in 10 ms steps, so mSec=25 runs three steps (about 30 ms); zero or less waits not
        ' at all.
        For i = 0 To mSec - 1 Step 10
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' URLデコード
    ''' </summary>
    Public Function pURLDecode(strIn As String) As String

        Dim strRet = strIn

        ' On any decode error, the input is returned unchanged.
        Try
            strRet = UrlDecode(strIn)
        Catch ex As Exception

        End Try

        Return strRet
    End Function
End Module
