''' <summary>Job 6's "Update Local DB" and job 4, the operators from the central database.</summary>
Public Class UpdateTests

    <Fact>
    Public Sub UpdateLocalDB_PushesPendingRemoteEditsIntoTheTill()
        ClearRemote()
        Dim till As String = MakeTill()
        FillTill(till)
        Configure("POSMASTER", till)
        Using f As New frmSync
            ' This first pass only fills the remote database from the till, and its result is not
            ' checked.
            SyncPass(f)
        End Using
        ' The empty GuidUpdate marks both edits as pending for the till.
        Remote("UPDATE Articoli SET Articolo='MARGHERITA DOC', Listino1=8, GuidUpdate='' WHERE GuidCloud='500'")
        Remote("UPDATE Utenti SET DocumentiSospesi=0, GuidUpdate='' WHERE utente='MARIO'")
        myForm = Nothing
        m_RemoteConnectionString = ""
        Using f As New frmSync
            ' The answerer is set up before Show. On the frmSync it clicks the "Update Local DB"
            ' item, then answers "Yes" to the question box.
            Dim a As New Answerer(Answerer.OnForm(Of frmSync)(Sub(x) Answerer.Click(x.mnuUpdatDB)), Answerer.Box("Yes"))
            f.Show()
            a.WaitDone()
            ' Pending window messages are handled before the form is disposed.
            Application.DoEvents()
        End Using
        Dim db As String = Path.Combine(till, "POSMaster3.mdb")
        Assert.Equal("MARGHERITA DOC|8", String.Join("|", Stubs.Till(db, "SELECT DescrizioneB, Prezzo1 FROM Articoli WHERE Codice=500").Rows(0).ItemArray))
        ' DocumentiSospesi comes back from the till as a Long, hence 0L.
        Assert.Equal(0L, Stubs.Till(db, "SELECT DocumentiSospesi FROM Operatori WHERE CodiceOperatore=1").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub ImportOperatori_FirstPassTakesTheCentralOperators()
        ClearRemote()
        ' The central operators catalog is emptied and then holds one operator, Luigi.
        ClearRemote("ZenlenorLiveOperatori")
        Remote("INSERT INTO Utenti (GuidCloud, Utente, Password, Moduli, DocumentiSospesi, SpostaParziale, Fattorino, PerTerminale, ChiusureTerminale, ScontiTerminale, StorniTerminale, PrezziTerminale) " &
               "VALUES ('1', 'Luigi', '4321', 'AUT2;NOAUT1;', 0, 1, 0, 0, 0, 0, 0, 0)", "ZenlenorLiveOperatori")
        Dim till As String = MakeTill()
        FillTill(till)
        Configure("POSMASTER", till)
        Settings.ImportOperatori = True
        Try
            Using f As New frmSync
                Assert.True(SyncPass(f))
            End Using
        Finally
            ' The flag goes back off even on failure, so later tests do not import operators.
            Settings.ImportOperatori = False
        End Try
        Dim op As DataRow = Stubs.Till(Path.Combine(till, "POSMaster3.mdb"), "SELECT Operatore, Pwd, Aut1, Aut2, SpostaParziale FROM Operatori WHERE CodiceOperatore=1").Rows(0)
        ' AUT2 in Moduli gives Aut2 = 1, NOAUT1 gives Aut1 = 0, and SpostaParziale 1 carries over,
        ' giving "Luigi|4321|0|1|1".
        Assert.Equal("Luigi|4321|0|1|1", String.Join("|", op.ItemArray))
    End Sub

End Class
