''' <summary>The remote SQL Server through the stand-in: the configuration dialog's connection
''' test and its empty-DB button.</summary>
Public Class RemoteTests

    ''' <summary>
    ''' Opens the dialog and sends Alt+F12 through OnKeyDown before filling the remote server and
    ''' database and clicking the connection test. It returns the shared Messages list itself.
    ''' </summary>
    Private Function TestConnection(server As String) As List(Of String)
        Configure("POSMASTER", "/tmp/till")
        Answerer.Messages.Clear()
        Dim last As Func(Of Form, Boolean) = Answerer.OnForm(Of frmMSQLConfig)(Sub(f) Answerer.Click(f.btnAnnulla))
        Dim a As New Answerer(Answerer.OnForm(Of frmMSQLConfig)(Sub(f)
                                                                    Answerer.Press(f, Keys.Alt Or Keys.F12)
                                                                    f.txtRemoteServer.Text = server
                                                                    f.txtRemoteDatabase.Text = RemoteDB
                                                                    Answerer.Click(f.btnTestConnessione)
                                                                End Sub),
                              Answerer.Box("OK"), If(server = SqlServer, last, Answerer.Box("OK")), If(server = SqlServer, Nothing, last))
        Using f As New frmMSQLConfig
            f.ShowDialog()
        End Using
        ' After the modal loop ends, WaitDone keeps pumping messages until the queue is empty or
        ' 20 seconds pass.
        a.WaitDone()
        Return Answerer.Messages
    End Function

    <Fact>
    Public Sub TestConnection_SaysOkAgainstTheServer()
        Assert.Equal({"Connessione Server OK"}, TestConnection(SqlServer))
    End Sub

    <Fact>
    Public Sub TestConnection_SaysKoWhereNothingListens()
        ' Nothing listens on port 1, so two boxes appear and the last must report KO.
        Dim messages As List(Of String) = TestConnection("127.0.0.1,1")
        Assert.Equal("Connessione Server KO", messages.Last())
        Assert.Equal(2, messages.Count)
    End Sub

    <Fact>
    Public Sub SqlDB_OneObjectInsertsRowAfterRow()
        ' One clsSqlDB object is reused. After each insert its sqlID must name the row just
        ' written, which the SELECT checks by reading the reparto back.
        Configure("POSMASTER", "/tmp/till")
        ' ClearRemote deletes the rows of every public table except tds_colnames, so the test
        ' starts from empty tables.
        ClearRemote()
        OpenRemoteConnection()
        Dim db As New clsSqlDB With {.sqlConnection = connRemoteDB, .sqlTable = "Stampanti"}
        For Each reparto As String In {"BAR", "CUCINA"}
            db.sqlSetField("reparto", reparto)
            Assert.True(db.sqlInsert())
            Assert.Equal(reparto, Remote("SELECT reparto FROM Stampanti WHERE id_sys=" & db.sqlID).Rows(0)(0))
        Next
    End Sub

    <Fact>
    Public Sub EmptyDB_AsksThenEmptiesTheRemoteTables()
        Configure("POSMASTER", "/tmp/till")
        Remote("INSERT INTO Articoli (Articolo) VALUES ('PIZZA'); INSERT INTO Documenti (numero) VALUES (1); INSERT INTO Causali (Tipo) VALUES ('LIS-VEN'); INSERT INTO Causali (Tipo) VALUES ('ALTRO')")
        ' Alt+F10 must make the empty-DB button visible. After Yes and OK, the Articoli and
        ' Documenti rows must be gone and the first Causali row left must be ALTRO.
        Dim a As New Answerer(Answerer.OnForm(Of frmMSQLConfig)(Sub(f)
                                                                    Answerer.Press(f, Keys.Alt Or Keys.F10)
                                                                    Assert.True(f.btnSvuotaDB.Visible)
                                                                    Answerer.Click(f.btnSvuotaDB)
                                                                End Sub),
                              Answerer.Box("Yes"), Answerer.Box("OK"), Answerer.OnForm(Of frmMSQLConfig)(Sub(f) Answerer.Click(f.btnAnnulla)))
        Answerer.Messages.Clear()
        Using f As New frmMSQLConfig
            f.ShowDialog()
        End Using
        Assert.Equal(0, Remote("SELECT * FROM Articoli").Rows.Count)
        Assert.Equal(0, Remote("SELECT * FROM Documenti").Rows.Count)
        Assert.Equal("ALTRO", Remote("SELECT Tipo FROM Causali").Rows(0)(0))
    End Sub

End Class
