Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives frmReportsCSVDE as a user would, on a UI thread of its own. Message boxes and dialogs that open
''' meanwhile are answered by a timer; the texts of the message boxes are kept in Messages.
''' </summary>
Friend Class UiDriver
    Implements IDisposable

    Public Shared ReadOnly AppDir As String = galveNo.basComm.pGetAppPath()
    Public Shared ReadOnly Mdb As String = IO.Path.Combine(AppDir, "galveNo.mdb")
    ''' <summary>
    ''' The shared constructor passes this path to child processes through GALVENO_OPEN_LOG; Opened
    ''' reads the file and Reset deletes it.
    ''' </summary>
    Public Shared ReadOnly OpenLog As String = IO.Path.Combine(IO.Path.GetTempPath(), "galveNo-tests-open.log")
    ''' <summary>
    ''' Reset deletes and recreates this folder, and Csvde.Write puts its files here, so each test
    ''' starts with an empty folder.
    ''' </summary>
    Public Shared ReadOnly WorkDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "galveNo-tests")

    Public Form As galveNo.frmReportsCSVDE
    ''' <summary>
    ''' Holds the text of each message box the timer answered, in the order they were answered.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Given to message boxes that have a Yes button. Boxes without one get OK.
    ''' </summary>
    Public Answer As DialogResult = DialogResult.No
    ''' <summary>
    ''' Called once for each visible dialog that is not a message box. Without it, such dialogs are
    ''' cancelled.
    ''' </summary>
    Public OnDialog As Action(Of Form)
    Public OnTick As Action
    ''' <summary>
    ''' Holds the forms already handled, so a dialog still open on a later tick is neither answered
    ''' nor recorded twice.
    ''' </summary>
    Private ReadOnly objAnswered As New HashSet(Of Form)
    ''' <summary>
    ''' This is the Windows Forms timer, so Tick runs on the UI thread. It also runs inside a modal
    ''' dialog's message loop, which is how it reaches dialogs opened by a blocking ShowDialog.
    ''' </summary>
    Private WithEvents objTimer As New Timer With {.Interval = 50}

    Shared Sub New()
        Dim strStubs As String = IO.Path.GetFullPath(IO.Path.Combine(AppDir, "..", "..", "..", "..", "stubs"))
        ' The stubs folder goes ahead of the existing PATH, so its programs are found first by any
        ' process the form starts, since child processes inherit this environment.
        Environment.SetEnvironmentVariable("PATH", strStubs & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("GALVENO_OPEN_LOG", OpenLog)
    End Sub

    ''' <summary>A new database (or none), no saved settings, no DefaultGroup.txt, an empty open log and work folder.</summary>
    Public Shared Sub Reset(Optional ByVal bolDatabase As Boolean = True)
        ' Closes the program's shared connection first, so the database file is not held open when
        ' it is deleted.
        galveNo.basReportsCSVDE.pDBConn?.Close()
        ' File.Delete does nothing when a file is already absent.
        For Each strFile As String In {Mdb, OpenLog, IO.Path.Combine(AppDir, "DefaultGroup.txt")}
            IO.File.Delete(strFile)
        Next
        If IO.Directory.Exists(WorkDir) Then IO.Directory.Delete(WorkDir, True)
        IO.Directory.CreateDirectory(WorkDir)
        ' An ArgumentException here is swallowed, so having no saved settings already counts as
        ' the wanted state.
        Try
            DeleteSetting(galveNo.basComm.pAPP_NAME)
        Catch ex As ArgumentException
        End Try
        ' With bolDatabase False no database file is left at all.
        If bolDatabase Then
            ' Creates the file before Execute opens a connection on it, then passes the whole
            ' galveNo.sql text to Execute as one command.
            IO.File.WriteAllBytes(Mdb, {})
            Execute(IO.File.ReadAllText(IO.Path.Combine(AppDir, "galveNo.sql")))
        End If
    End Sub

    ''' <summary>Runs the body on its own thread with the form shown, then closes the form.</summary>
    Public Shared Sub Run(ByVal objBody As Action(Of UiDriver))
        ' Carries an exception out of the UI thread, so it can be rethrown on the test's thread.
        Dim objError As Exception = Nothing
        Dim objThread As New Threading.Thread(
            Sub()
                Try
                    ' Using disposes the driver, stopping the timer and closing the form, even
                    ' when the body throws.
                    Using objDriver As New UiDriver
                        objBody(objDriver)
                    End Using
                Catch ex As Exception
                    objError = ex
                End Try
            End Sub)
        ' Windows Forms and drag-and-drop need a single-threaded apartment, and it must be set
        ' before Start.
        objThread.SetApartmentState(Threading.ApartmentState.STA)
        ' Background, so a thread abandoned after the timeout does not keep the test process
        ' alive.
        objThread.IsBackground = True
        objThread.Start()
        If Not objThread.Join(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("The form did not finish: a dialog was left open.")
        ' Rethrows with the original stack trace, so a failed assertion is reported where it
        ' happened in the body.
        If objError IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(objError).Throw()
    End Sub

    ''' <summary>
    ''' Only Run creates a driver, so it lives on that STA thread. The timer starts before the form
    ''' is shown, so dialogs opened while the form loads are answered too.
    ''' </summary>
    Private Sub New()
        objTimer.Start()
        Restart()
    End Sub

    ''' <summary>Closes the form (if open) and starts a new one, as a user starting the program again.</summary>
    Public Sub Restart()
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Form.Close()
        Form = New galveNo.frmReportsCSVDE
        Form.Show()
        ' Pumps pending messages, so handlers queued by showing the form run before the body
        ' continues.
        Application.DoEvents()
    End Sub

    Public Sub Click(ByVal objButton As Button)
        objButton.PerformClick()
        ' PerformClick raises Click synchronously. DoEvents then processes any messages the
        ' handler queued.
        Application.DoEvents()
    End Sub

    ''' <summary>Drops paths on a control, as from a file manager.</summary>
    Public Sub Drop(ByVal objTarget As Control, ByVal ParamArray strPaths() As String)
        ' The paths are wrapped as a FileDrop data object, with no keys held, at point 0,0, and
        ' with Copy both allowed and preset as the effect.
        Dim objArgs As New DragEventArgs(New DataObject(DataFormats.FileDrop, strPaths), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        ' OnDragEnter and OnDragDrop are protected, so reflection calls them to fire the control's
        ' handlers without a real mouse drag.
        Dim objMethod = GetType(Control).GetMethod("OnDragEnter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        objMethod.Invoke(objTarget, {objArgs})
        ' The effect starts as Copy, so it is None only when a DragEnter handler rejected the
        ' data. In that case no DragDrop follows, as with a real drop.
        If objArgs.Effect = DragDropEffects.None Then Exit Sub
        GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objTarget, {objArgs})
    End Sub

    Private Sub objTimer_Tick(sender As Object, e As EventArgs) Handles objTimer.Tick
        If OnTick IsNot Nothing Then OnTick()
        ' The forms are copied to an array first, because answering a dialog can close it or open
        ' another while the loop runs.
        For Each objForm As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If objForm Is Form OrElse Not objForm.Visible OrElse objAnswered.Contains(objForm) Then Continue For
            ' A form with a private instance field named msgbox_text is treated as a message box,
            ' and the field's value is recorded.
            Dim objText = objForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If objText IsNot Nothing Then
                objAnswered.Add(objForm)
                Messages.Add(CStr(objText.GetValue(objForm)))
                ' Setting DialogResult closes a modal form and returns that value from ShowDialog.
                ' For example, a box with Yes and No, with Answer left at its default, returns No.
                objForm.DialogResult = If(objForm.Controls.OfType(Of Button).Any(Function(b) b.Text = "Yes"), Answer, DialogResult.OK)
            ElseIf OnDialog IsNot Nothing Then
                ' The form is marked as handled before OnDialog runs, so OnDialog must close it
                ' itself; it is not offered again.
                objAnswered.Add(objForm)
                OnDialog(objForm)
            Else
                objAnswered.Add(objForm)
                objForm.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopped first, so no tick runs against a form that is closing.
        objTimer.Stop()
        ' The body may already have closed the form, so Close runs only while it is still
        ' undisposed.
        If Not Form.IsDisposed Then Form.Close()
        Form.Dispose()
        galveNo.basReportsCSVDE.pDBConn?.Close()
    End Sub

    ''' <summary>The paths handed to the opener (stubs/xdg-open), waiting a little for it to write them.</summary>
    Public Shared Function Opened(Optional ByVal intCount As Integer = 1) As String()
        ' Polls every 100 ms, up to 100 times (about ten seconds), until the log has at least
        ' intCount lines.
        For intTry As Integer = 1 To 100
            If IO.File.Exists(OpenLog) AndAlso IO.File.ReadAllLines(OpenLog).Length >= intCount Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' Waits 200 ms more for late writes, then returns every line, or an empty array if no log
        ' was written.
        Threading.Thread.Sleep(200)
        Return If(IO.File.Exists(OpenLog), IO.File.ReadAllLines(OpenLog), {})
    End Function

    ' ---- the database, read and written beside the program ----

    Public Shared Sub Execute(ByVal strSql As String)
        ' Each call opens its own connection, separate from the form's, and closes it at End
        ' Using.
        Using objConn As New System.Data.OleDb.OleDbConnection("Data Source=" & Mdb)
            objConn.Open()
            Dim objCmd As New System.Data.OleDb.OleDbCommand With {.Connection = objConn, .CommandText = strSql}
            objCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows of a query, each as its values in text ("" for Null).</summary>
    Public Shared Function Rows(ByVal strSql As String) As List(Of String())
        Dim lstRows As New List(Of String())
        Using objConn As New System.Data.OleDb.OleDbConnection("Data Source=" & Mdb)
            objConn.Open()
            Dim objCmd As New System.Data.OleDb.OleDbCommand With {.Connection = objConn, .CommandText = strSql}
            Dim objReader = objCmd.ExecuteReader()
            While objReader.Read()
                ' Null becomes "", so a Null and an empty text read the same in the result.
                lstRows.Add(Enumerable.Range(0, objReader.FieldCount).Select(Function(i) If(IsDBNull(objReader(i)), "", CStr(objReader(i)))).ToArray())
            End While
            objReader.Close()
        End Using
        Return lstRows
    End Function
End Class

''' <summary>
''' csvde export files: the header row holds the 24 attributes the import looks for.
''' </summary>
Friend Module Csvde
    ''' <summary>
    ''' Row returns its 24 values in this same order, so the two must change together.
    ''' </summary>
    Public ReadOnly Columns() As String = {"DN", "objectClass", "whenCreated", "whenChanged", "name", "cn", "description",
        "displayName", "sAMAccountName", "lastLogonTimestamp", "info", "mail", "memberOf", "member", "userParameters",
        "msNPAllowDialin", "title", "userCertificate", "givenName", "department", "company", "mDBStorageQuota",
        "mDBOverQuotaLimit", "extensionAttribute1"}

    ''' <summary>A user in OU Sales; lngDays is how many days ago it last logged on (-1: never).</summary>
    Public Function User(ByVal strName As String, ByVal strDisplay As String, ByVal lngDays As Integer, ByVal ParamArray strGroups() As String) As String()
        ' Each group becomes a DN under OU Groups, joined by semicolons; for example "A","B" gives
        ' "CN=A,OU=Groups,…;CN=B,OU=Groups,…". With no groups memberOf is empty.
        Return Row("CN=" & strName & ",OU=Sales,DC=example,DC=local", "user", strName, strDisplay, lngDays,
                   String.Join(";", strGroups.Select(Function(g) "CN=" & g & ",OU=Groups,DC=example,DC=local")), "", "")
    End Function

    Public Function Group(ByVal strName As String, ByVal strDescription As String, ByVal strInfo As String) As String()
        ' Groups pass -1, so they get no logon time.
        Return Row("CN=" & strName & ",OU=Groups,DC=example,DC=local", "group", strName, "", -1, "", strDescription, strInfo)
    End Function

    Public Function Computer(ByVal strName As String, ByVal lngDays As Integer) As String()
        Return Row("CN=" & strName & ",OU=PCs,DC=example,DC=local", "computer", strName, "", lngDays, "", "", "")
    End Function

    Private Function Row(ByVal strDN As String, ByVal strClass As String, ByVal strName As String, ByVal strDisplay As String,
                         ByVal lngDays As Integer, ByVal strMemberOf As String, ByVal strDescription As String, ByVal strInfo As String) As String()
        ' Counts 100-nanosecond ticks from the FILETIME epoch to midnight today minus lngDays, so
        ' 1 gives yesterday's midnight. A negative value leaves the field empty.
        Dim strLogon As String = If(lngDays < 0, "", (Today.AddDays(-lngDays) - New Date(1601, 1, 1)).Ticks.ToString())
        ' The name fills name, cn and sAMAccountName and also forms the mail address. Every column
        ' after memberOf is empty.
        Return {strDN, strClass, "20240101000000.0Z", "20240102000000.0Z", strName, strName, strDescription, strDisplay, strName,
                strLogon, strInfo, strName & "@example.local", strMemberOf, "", "", "", "", "", "", "", "", "", "", ""}
    End Function

    ''' <summary>Writes a file in the work folder, comma-separated with quotes or tab-separated, in Shift-JIS as csvde writes it.</summary>
    Public Function Write(ByVal strFileName As String, ByVal bolTab As Boolean, ByVal ParamArray objRows()() As String) As String
        Dim strPath As String = IO.Path.Combine(UiDriver.WorkDir, strFileName)
        Dim lstLines As New List(Of String) From {String.Join(If(bolTab, vbTab, ","), Columns)}
        For Each strRow As String() In objRows
            ' In the comma form every field is wrapped in quotes, empty ones included; for example
            ' {a,b} becomes "a","b".
            lstLines.Add(If(bolTab, String.Join(vbTab, strRow), """" & String.Join(""",""", strRow) & """"))
        Next
        IO.File.WriteAllLines(strPath, lstLines, Text.Encoding.GetEncoding("Shift_JIS"))
        Return strPath
    End Function
End Module
