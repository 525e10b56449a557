''' <summary>Job 3 for the tills on a local SQL Server (PosBy, PosMasterSQL), reached through the
''' OLE DB provider SQLNCLI11 and the SQL Server stand-in's PosBy catalog.</summary>
Public Class SqlTillTests

    ''' <summary>watermark: the last cancellation already logged remotely, if any; cancelled: more
    ''' cancelled documents for the till.</summary>
    Private Sub PassWith(type As String, marker As String, Optional watermark As String = Nothing, Optional cancelled As String = Nothing)
        ClearRemote()
        ClearRemote("PosBy")
        Remote(File.ReadAllText(Path.Combine(Root, "tests", "Data", "till-data.sql")), "PosBy")
        If cancelled IsNot Nothing Then Remote(cancelled, "PosBy")
        Dim till As String = MakeTill(Path.Combine("Dati", "unused.mdb"))
        File.WriteAllText(Path.Combine(till, marker), "")
        FillTill(till, Path.Combine("Dati", "unused.mdb"))
        For Each f As String In {"SetSale.dat", "MappaTavoli.dat"}
            File.Copy(Path.Combine(till, "Settings", f), Path.Combine(till, "Dati", If(f = "MappaTavoli.dat", "MappaSale.dat", f)))
        Next
        Configure(type, till)
        MSQL_LocalServer = SqlServer
        MSQL_LocalDatabase = "PosBy"
        MSQL_LocalUser = "sa"
        MSQL_LocalPassword = "test"
        If watermark IsNot Nothing Then
            UpdateRemoteDB()
            Remote("INSERT INTO LogCancellazioni (data_cancellazione, tipo) VALUES ('" & watermark & "', 'D')")
        End If
        Using f As New frmSync
            Assert.True(SyncPass(f))
        End Using
        Assert.Equal(3, Remote("SELECT * FROM Articoli").Rows.Count)
        Assert.Equal("SALA,ASPORTO", String.Join(",", Remote("SELECT nome FROM Sale ORDER BY codice").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        Assert.Equal("14,50|-6,50", String.Join("|", Remote("SELECT Totale FROM Documenti WHERE numero<5 ORDER BY numero").Rows.Cast(Of DataRow)().Select(Function(r) CDec(r(0)).ToString("0.00"))))
        Assert.Equal(1, Remote("SELECT * FROM LogCancellazioni WHERE data_cancellazione>'2026-12-01'").Rows.Count)
        Assert.Equal(1, Remote("SELECT Trasferito FROM DocumentiTesta WHERE IDChiusura=1", "PosBy").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PosBy_OnePass()
        PassWith("POSBY", "Posby.bag")
    End Sub

    <Fact>
    Public Sub PosMasterSQL_OnePass()
        ' The cancellations of 30 November and 15 December come after one logged late in November;
        ' two of them are of documents whose dates, joined unpadded, give one closure number.
        Dim cancelled As String = "INSERT INTO DocumentiTesta (IDChiusura, Trasferito, Data, NumeroDocumento, TipoDocumento, Pagamento, BuoniPasto, ImportoDocumento, ImportoNONPagato, Abbuoni, Sconti, Servizio, Coperti, IDCliente, Tavolo, AliasTavolo, IDOperatoreChiusura, NotaDoc, postazioneDOC, Cancellato, DataCancellazione, IDOperatoreCancellazione) " &
            "VALUES ({0}, 1, '{1}', {0}, 1, 'CONTANTI', 0, 0, 0, 0, 0, 0, 1, 0, 1, '', 1, '', 'CASSA1', 'C', '2026-11-30 10:0{0}:00', 1)"
        PassWith("POSMASTERSQL", "POSMaster3.bag", "2026-11-28 10:00:00", String.Format(cancelled, 5, "2026-01-12 12:00:00") & ";" & String.Format(cancelled, 6, "2026-11-02 12:00:00"))
        Assert.Equal("20260112,20261102", String.Join(",", Remote("SELECT ChiusuraCassa FROM Documenti WHERE numero>4 ORDER BY numero").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
    End Sub

End Class
