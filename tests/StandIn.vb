Imports System.Threading
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: a fresh stand-in database and ServerDetail.txt for each test, and the form driven
''' on a UI thread of its own, as the program runs it.
''' </summary>
Public Module StandIn
    Public Messages As New List(Of String)

    Public Sub ResetDatabase(ByVal lUserType As String)
        If SharedClass.db.State = ConnectionState.Open Then SharedClass.db.Close()
        Using lConnection As New NpgsqlConnection("Host=localhost;Username=mirivik;Password=mirivik;Database=postgres;Pooling=false")
            lConnection.Open()
            For Each lSql As String In {"drop database if exists miriviktest with (force)", "create database miriviktest template mirivik_template"}
                Using lCommand As New NpgsqlCommand(lSql, lConnection)
                    lCommand.ExecuteNonQuery()
                End Using
            Next
        End Using
        File.WriteAllLines(Path.Combine(Application.StartupPath, "ServerDetail.txt"), {"Server=localhost", "Database=miriviktest", "User=mirivik", "Password=mirivik", "UserType=" & lUserType, "Interval=5"})
        If Directory.Exists(Path.Combine(Application.StartupPath, "ErrLog")) Then Directory.Delete(Path.Combine(Application.StartupPath, "ErrLog"), True)
        ' What the stand-ins received goes; the FTP server's folders stay.
        For Each lFolder As String In Directory.GetDirectories(Path.Combine(Application.StartupPath, "partnerdata")).Where(Function(d) Path.GetFileName(d) <> "ftp")
            Directory.Delete(lFolder, True)
        Next
        For Each lFile As String In Directory.GetFiles(Path.Combine(Application.StartupPath, "partnerdata", "ftp"), "*", SearchOption.AllDirectories)
            File.Delete(lFile)
        Next
        Messages.Clear()
    End Sub

    ''' <summary>Runs SQL on the test database directly, past the program's stand-in.</summary>
    Public Function Query(ByVal lSql As String) As DataTable
        Using lConnection As New NpgsqlConnection("Host=localhost;Username=mirivik;Password=mirivik;Database=miriviktest;Pooling=false")
            lConnection.Open()
            Using lCommand As New NpgsqlCommand(lSql, lConnection)
                Dim lTable As New DataTable
                lTable.Load(lCommand.ExecuteReader())
                Return lTable
            End Using
        End Using
    End Function

    ''' <summary>The records the partner stand-in stored for a partner's endpoint.</summary>
    Public Function Received(ByVal lPartner As String, ByVal lEndpoint As String) As List(Of Newtonsoft.Json.Linq.JObject)
        Dim lPath As String = Path.Combine(Application.StartupPath, "partnerdata", lPartner, lEndpoint & ".jsonl")
        If Not File.Exists(lPath) Then Return New List(Of Newtonsoft.Json.Linq.JObject)
        Return File.ReadAllLines(lPath).Select(Function(l) Newtonsoft.Json.JsonConvert.DeserializeObject(Of Newtonsoft.Json.Linq.JObject)(l, New Newtonsoft.Json.JsonSerializerSettings With {.FloatParseHandling = Newtonsoft.Json.FloatParseHandling.Decimal, .DateParseHandling = Newtonsoft.Json.DateParseHandling.None})).ToList()
    End Function

    ''' <summary>The JSON files the FTP server holds in a folder.</summary>
    Public Function FtpFiles(ByVal lFolder As String) As List(Of Newtonsoft.Json.Linq.JObject)
        Return Directory.GetFiles(Path.Combine(Application.StartupPath, "partnerdata", "ftp", lFolder)).Select(Function(f) Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(f))).ToList()
    End Function

    Public Function ErrLog(ByVal lFileName As String) As String
        Dim lPath As String = Path.Combine(Application.StartupPath, "ErrLog", lFileName)
        Return If(File.Exists(lPath), File.ReadAllText(lPath), Nothing)
    End Function

    Private ReadOnly mUiWork As New Concurrent.BlockingCollection(Of Action)

    ''' <summary>
    ''' Starts the tests' one UI thread (an STA thread with WinForms' synchronization context, as the
    ''' program's) when a test first calls on StandIn, before it touches a control: Mono posts every
    ''' worker's completion to the thread that first made that context. The thread reads the queue
    ''' through a local, since it may not touch StandIn until this initializer ends.
    ''' </summary>
    Sub New()
        Dim lUiWork = mUiWork, lReady As New ManualResetEvent(False)
        Dim lUiThread As New Thread(Sub()
                                        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                        lReady.Set()
                                        For Each lWork As Action In lUiWork.GetConsumingEnumerable()
                                            lWork()
                                        Next
                                    End Sub) With {.IsBackground = True}
        lUiThread.SetApartmentState(ApartmentState.STA)
        lUiThread.Start()
        lReady.WaitOne()
    End Sub

    ''' <summary>
    ''' Shows a new form on the tests' one UI thread, runs the test's steps on it and disposes it; a
    ''' message box is recorded in Messages and closed.
    ''' </summary>
    Public Sub WithForm(ByVal lSteps As Action(Of frmExportData))
        Dim lError As Exception = Nothing
        Dim lDone As New ManualResetEvent(False)
        mUiWork.Add(Sub()
                        Dim lCloser As New System.Windows.Forms.Timer With {.Interval = 100}
                        AddHandler lCloser.Tick, AddressOf CloseMessageBoxes
                        lCloser.Start()
                        Dim lForm As New frmExportData
                        Try
                            lForm.Show()
                            Pump(Function() False, 0.5)
                            lSteps(lForm)
                        Catch ex As Exception
                            lError = ex
                        Finally
                            lCloser.Stop()
                            lForm.NotifyIconAPI.Visible = False
                            lForm.Dispose()
                            lDone.Set()
                        End Try
                    End Sub)
        lDone.WaitOne()
        If lError IsNot Nothing Then Throw New Exception(lError.Message, lError)
    End Sub

    Public Sub Pump(ByVal lUntil As Func(Of Boolean), Optional ByVal lSeconds As Double = 60)
        Dim lEnd As DateTime = Now.AddSeconds(lSeconds)
        While Not lUntil() AndAlso Now < lEnd
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Waits for the timer's first run, which enables Sync, then presses Sync and waits for that
    ''' run to finish.
    ''' </summary>
    Public Sub Sync(ByVal lForm As frmExportData)
        Pump(Function() lForm.btnSync.Enabled AndAlso Not lForm.BackgroundWorker1.IsBusy, 300)
        Press(lForm, lForm.btnSync)
    End Sub

    ''' <summary>
    ''' Clicks the button (as PerformClick does, though the window sits in the tray) and waits for
    ''' the run it starts.
    ''' </summary>
    Public Sub Press(ByVal lForm As frmExportData, ByVal lButton As Button)
        lButton.GetType.GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lButton, {EventArgs.Empty})
        Pump(Function() Not lForm.BackgroundWorker1.IsBusy, 300)
        Pump(Function() False, 0.3)
    End Sub

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each lForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If lForm.GetType.Name.Contains("MessageBox") Then
                Dim lText = lForm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Messages.Add(If(lText IsNot Nothing, lText.GetValue(lForm), lForm.Text))
                lForm.Close()
            End If
        Next
    End Sub
End Module
