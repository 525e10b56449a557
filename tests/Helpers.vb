Imports System.Data.SqlClient
Imports System.Reflection
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Answers the program's modal dialogs from a WinForms timer on the thread that shows
''' them, one step at a time, and keeps the text of every message box it closes.</summary>
Public Class Answerer
    Private ReadOnly steps As New Queue(Of Func(Of Form, Boolean))
    Private WithEvents tmr As New Timer With {.Interval = 150}
    Public Shared ReadOnly Messages As New List(Of String)
    Private Shared current As Answerer

    ''' <summary>Takes over from the answerer before it, whose steps are dropped.</summary>
    Public Sub New(ParamArray todo() As Func(Of Form, Boolean))
        If current IsNot Nothing Then current.tmr.Stop()
        current = Me
        For Each s In todo.Where(Function(t) t IsNot Nothing)
            steps.Enqueue(s)
        Next
        tmr.Start()
    End Sub

    Public ReadOnly Property Done As Boolean
        Get
            Return steps.Count = 0
        End Get
    End Property

    Private Sub tmr_Tick(sender As Object, e As EventArgs) Handles tmr.Tick
        If steps.Count = 0 Then tmr.Stop() : Return
        Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault()
        If top IsNot Nothing AndAlso steps.Peek()(top) Then steps.Dequeue()
    End Sub

    ''' <summary>A step that closes the open message box with the button of that text.</summary>
    Public Shared Function Box(buttonText As String) As Func(Of Form, Boolean)
        Return Function(f)
                   If Not f.GetType().Name = "MessageBoxForm" Then Return False
                   Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                   Console.WriteLine("message: " & Messages.Last())
                   f.BeginInvoke(New Action(Sub() Click(f.Controls.OfType(Of Button)().First(Function(b) b.Text = buttonText))))
                   Return True
               End Function
    End Function

    ''' <summary>A step that acts on the open form of that type (after the tick, as the action may
    ''' open a dialog of its own).</summary>
    Public Shared Function OnForm(Of T As Form)(act As Action(Of T)) As Func(Of Form, Boolean)
        Return Function(f)
                   If Not TypeOf f Is T Then Return False
                   f.BeginInvoke(New Action(Sub() act(CType(f, T))))
                   Return True
               End Function
    End Function

    Public Shared Sub Press(f As Form, keys As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {New KeyEventArgs(keys)})
    End Sub

    Public Shared Sub Click(c As Object)
        c.GetType().GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Runs the message loop until every step is done (or the time runs out).</summary>
    Public Sub WaitDone(Optional seconds As Integer = 20)
        Dim until As Date = Now.AddSeconds(seconds)
        While Not Done AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub
End Class

''' <summary>The stand-ins that stubs/start.sh runs: the SQL Server stand-in and the till files.</summary>
Friend Module Stubs

    Public ReadOnly Property Settings As Global.EldeLor.My.MySettings
        Get
            Return Global.EldeLor.My.MySettings.Default
        End Get
    End Property

    Public ReadOnly SqlServer As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("TDS_PORT"), "14330")
    Public Const RemoteDB As String = "ZenlenorLive"
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    Public Function RemoteConnectionString(Optional catalog As String = RemoteDB) As String
        Return "Data Source=" & SqlServer & ";Initial Catalog=" & catalog & ";User ID=syncuser;Password=test"
    End Function

    Public Function Remote(sql As String, Optional catalog As String = RemoteDB) As DataTable
        Using c As New SqlConnection(RemoteConnectionString(catalog))
            Dim t As New DataTable
            Using a As New SqlDataAdapter(sql, c)
                a.Fill(t)
            End Using
            Return t
        End Using
    End Function

    Public Sub ClearRemote(Optional catalog As String = RemoteDB)
        For Each t As DataRow In Remote("SELECT table_name FROM information_schema.tables WHERE table_schema='public' AND table_name<>'tds_colnames'", catalog).Rows
            Remote("DELETE FROM " & t(0).ToString(), catalog)
        Next
    End Sub

    ''' <summary>An empty till folder: POSMaster3.mdb (or RistoQuick.mdb) and the logs in Dati\Log,
    ''' made from stubs/PosMaster/PosMaster.sql.</summary>
    Public Function MakeTill(Optional mainFile As String = "POSMaster3.mdb") As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "till-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Dati", "Log"))
        Directory.CreateDirectory(Path.Combine(dir, "Settings"))
        For Each f As String In {mainFile, Path.Combine("Dati", "Log", "LogCANC.dat"), Path.Combine("Dati", "Log", "LogSTOR.dat")}
            Till(Path.Combine(dir, f), File.ReadAllText(Path.Combine(Root, "stubs", "PosMaster", "PosMaster.sql")))
        Next
        Return dir
    End Function

    ''' <summary>Fills a till folder with tests/Data: tables, logs and the Settings files.</summary>
    Public Sub FillTill(dir As String, Optional mainFile As String = "POSMaster3.mdb")
        Dim data As String = Path.Combine(Root, "tests", "Data")
        Till(Path.Combine(dir, mainFile), File.ReadAllText(Path.Combine(data, "till-data.sql")))
        For Each f As String In {"LogCANC.dat", "LogSTOR.dat"}
            Till(Path.Combine(dir, "Dati", "Log", f), File.ReadAllText(Path.Combine(data, "till-log.sql")))
        Next
        For Each f As String In {"Settings.dat", "SetSale.dat", "MappaTavoli.dat"}
            File.Copy(Path.Combine(data, f), Path.Combine(dir, "Settings", f))
        Next
    End Sub

    ''' <summary>One pass of the sync worker (frmSync.sincInitPosMaster): the till and the remote
    ''' database are opened, then ImportPosMaster runs with myForm set.</summary>
    Public Function SyncPass(form As frmSync) As Boolean
        myForm = form
        If Not OpenConnectionPosMaster(m_ImportType.ToUpper) OrElse Not OpenRemoteConnection(False) Then Return False
        Return ImportPosMaster(m_ImportType.ToUpper())
    End Function

    ''' <summary>Runs one of frmSync's worker loops (sincInitPosMaster, sincInitReport) on a
    ''' background thread, as its timer does, until a log line starts with one of the texts.</summary>
    Public Sub RunWorker(form As frmSync, worker As String, ParamArray logStarts() As String)
        form.Show()
        myForm = form
        Dim t As New Threading.Thread(Sub() GetType(frmSync).GetMethod(worker, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)) With {.IsBackground = True}
        t.Start()
        Dim until As Date = Now.AddSeconds(60)
        While Now < until AndAlso Not form.dgLog.Rows.Cast(Of DataGridViewRow)().Any(Function(r) logStarts.Any(Function(l) CStr(r.Cells(1).Value).StartsWith(l)))
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Public Function Till(file As String, sql As String) As DataTable
        Using c As New SqliteConnection("Data Source=" & file)
            c.Open()
            Dim t As New DataTable
            Using a As New SqliteDataAdapter(sql, c)
                a.Fill(t)
            End Using
            Return t
        End Using
    End Function

    ''' <summary>Points the program at the stand-ins, as a saved configuration does.</summary>
    Public Sub Configure(importType As String, tillFolder As String)
        Settings.ImportType = importType
        Settings.KeyPOS = "POS1"
        Settings.MSQLServer = tillFolder
        Settings.MSQLRemoteServer = SqlServer
        Settings.MSQLRemoteDB = RemoteDB
        Settings.MSQLRemoteUser = "syncuser"
        Settings.MSQLRemotePassword = "test"
        Settings.OperatoriServer = SqlServer
        Settings.SmtpServer = "127.0.0.1"
        m_Local_Dir_Temp = Path.GetTempPath()
        m_ImportType = importType
        m_KeyPos = "POS1"
        MSQL_Server = tillFolder
        MSQL_FileTraining = ""
        MSQL_RemoteServer = SqlServer
        MSQL_RemoteDatabase = RemoteDB
        MSQL_RemoteUser = "syncuser"
        MSQL_RemotePassword = "test"
        m_RemoteConnectionString = ""
        m_FirstOpen = True
        m_StopSync = False
        CloseConnectionPosMaster()
    End Sub

End Module
