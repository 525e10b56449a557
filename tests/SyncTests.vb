''' <summary>Job 3: the periodic sync from a PosMaster or RistoQuick till.</summary>
Public Class SyncTests

    ''' <summary>
    ''' Each test starts from an emptied remote database and a freshly built, filled and configured
    ''' till folder. The defaults give a PosMaster till whose main file is POSMaster3.mdb.
    ''' </summary>
    Private Function NewTill(Optional type As String = "POSMASTER", Optional mainFile As String = "POSMaster3.mdb") As String
        ClearRemote()
        Dim till As String = MakeTill(mainFile)
        FillTill(till, mainFile)
        Configure(type, till)
        Return till
    End Function

    ''' <summary>
    ''' Returns the first column of the first row; a query with no rows fails at Rows(0).
    ''' </summary>
    Private Function Value(sql As String) As Object
        Return Remote(sql).Rows(0)(0)
    End Function

    <Fact>
    Public Sub FirstPass_ImportsTheTillIntoTheRemoteDatabase()
        Dim till As String = NewTill()
        Using f As New frmSync
            Assert.True(SyncPass(f))
            ' A log message ending in "Fine Importazione Tabella Documenti" shows that the
            ' document import ran to its end.
            Assert.Contains(f.dgLog.Rows.Cast(Of DataGridViewRow)(), Function(r) CStr(r.Cells(1).Value).EndsWith("Fine Importazione Tabella Documenti"))
        End Using
        Assert.Equal("PIZZERIA DA MARIO|ROMA|00100", String.Join("|", Remote("SELECT Ragione, Citta, Cap FROM Attività").Rows(0).ItemArray))
        Assert.Equal(2, Remote("SELECT * FROM Stampanti").Rows.Count)
        Assert.Equal(2, Remote("SELECT * FROM Causali WHERE Tipo='LIS-VEN'").Rows.Count)
        Assert.Equal("SALA,ASPORTO", String.Join(",", Remote("SELECT nome FROM Sale ORDER BY codice").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        ' Table 50 is tied to its room through Tavoli.id_sal = Sale.id_sys.
        Assert.Equal("ASPORTO", Value("SELECT s.nome FROM Tavoli t, Sale s WHERE t.id_sal=s.id_sys AND t.id_sys=50"))
        Assert.Equal("AUT1;AUT3;", Value("SELECT Moduli FROM Utenti WHERE utente='MARIO'"))
        Assert.Equal("ADMIN", Value("SELECT utente FROM Utenti WHERE id_sys=999"))
        Assert.Equal("[10]; ", Value("SELECT Ids_Cat FROM Categorie_Varianti"))
        ' Margherita: department 10 (ordinal 3), article ordinal 5; Tiramisu's department is in no group.
        Dim pizza As DataRow = Remote("SELECT a.posizione, a.Listino1, c.descrizione FROM Articoli a, Categorie c WHERE a.id_sca=c.id_sys AND a.GuidCloud='500'").Rows(0)
        ' posizione is the department ordinal times 100 plus the article ordinal, 3 × 100 + 5 =
        ' 305. Joining the row formats the price in the current culture, so 6.50 is expected as
        ' "6,50".
        Assert.Equal("305|6,50|PIZZE", String.Join("|", pizza.ItemArray))
        Assert.Equal("DOLCI", Value("SELECT c.descrizione FROM Articoli a, Categorie c WHERE a.id_sca=c.id_sys AND a.GuidCloud='502'"))
        Assert.Equal("8009999999999", Value("SELECT barcode FROM Articoli_Barcode"))
        Assert.Equal("CARD7", Value("SELECT NTessera FROM Clienti WHERE GuidCloud='7'"))
        Assert.Equal(2, Remote("SELECT * FROM Tipo_Pagamenti").Rows.Count)
        ' The pending receipt and the cancelled one, with their lines, payments and stock moves.
        Assert.Equal("14,50|-6,50", String.Join("|", Remote("SELECT Totale FROM Documenti ORDER BY numero").Rows.Cast(Of DataRow)().Select(Function(r) CDec(r(0)).ToString("0.00"))))
        Assert.Equal(3, Remote("SELECT * FROM Documenti_Item").Rows.Count)
        Assert.Equal(2, Remote("SELECT * FROM Documenti_Pagamenti").Rows.Count)
        Assert.Equal(3, Remote("SELECT * FROM Magazzino_Articoli").Rows.Count)
        ' Ordered by code, the two operator log entries are the cancellation one and the refund
        ' one.
        Assert.Equal("LOG-CAN,LOG-STO", String.Join(",", Remote("SELECT CodiceOperazione FROM Utenti_Log ORDER BY CodiceOperazione").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        Assert.Equal(1, Remote("SELECT * FROM LogCancellazioni WHERE tipo='D'").Rows.Count)
        ' The till marks what it handed over.
        Assert.Equal(1L, Stubs.Till(Path.Combine(till, "POSMaster3.mdb"), "SELECT Trasferito FROM DocumentiTesta WHERE IDChiusura=1").Rows(0)(0))
        Assert.Equal(True, Stubs.Till(Path.Combine(till, "Dati", "Log", "LogCANC.dat"), "SELECT Trasferito FROM Log").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub NextPasses_ExportRemoteEditsAndImportOnlyNewReceipts()
        Dim till As String = NewTill("RISTOQUICK", "RistoQuick.mdb")
        Dim db As String = Path.Combine(till, "RistoQuick.mdb")
        Using f As New frmSync
            Assert.True(SyncPass(f))
            ' An empty GuidUpdate flags a remote row as edited. The final check that no article
            ' still has one shows that the passes cleared it after exporting.
            Remote("UPDATE Articoli SET Articolo='MARGHERITA DOC', Listino1=8, GuidUpdate='' WHERE GuidCloud='500'")
            Remote("UPDATE Utenti SET Password='9999', GuidUpdate='' WHERE utente='MARIO'")
            Remote("UPDATE Categorie_Varianti SET Prezzo=2, GuidUpdate='' WHERE GuidCloud='100'")
            ' Receipt 3 and its Tiramisu line go in with Trasferito 0, so the second pass must
            ' import them as new.
            Stubs.Till(db, "INSERT INTO DocumentiTesta (IDChiusura, Trasferito, Data, NumeroDocumento, TipoDocumento, Pagamento, ImportoDocumento, Coperti, IDCliente, Tavolo, IDOperatoreChiusura, postazioneDOC) VALUES (3, 0, '2026-12-15 21:00:00', 3, 1, 'CARTA', 4, 1, 0, 1, 1, 'CASSA1'); " &
                       "INSERT INTO DocumentiCorpo VALUES (3, 4, 1, 502, 12, 'Tiramisu', 'Tiramisu', 1, 4, 4, 4, 10, 1, '2026-12-15 21:00:00', 0, 0)")
            ' Two receipts whose dates, joined unpadded, would give the same closure number.
            Stubs.Till(db, "INSERT INTO DocumentiTesta (IDChiusura, Trasferito, Data, NumeroDocumento, TipoDocumento, Pagamento, ImportoDocumento, Coperti, IDCliente, Tavolo, IDOperatoreChiusura) VALUES (5, 0, '2026-01-12 12:00:00', 5, 1, 'CARTA', 0, 1, 0, 1, 1); " &
                       "INSERT INTO DocumentiTesta (IDChiusura, Trasferito, Data, NumeroDocumento, TipoDocumento, Pagamento, ImportoDocumento, Coperti, IDCliente, Tavolo, IDOperatoreChiusura) VALUES (6, 0, '2026-11-02 12:00:00', 6, 1, 'CARTA', 0, 1, 0, 1, 1)")
            Assert.True(SyncPass(f))
            ' A restart runs the first-pass imports again, now as updates, and takes what the till
            ' gained since: a variant, an output and a price list.
            Stubs.Till(db, "INSERT INTO Varianti VALUES (101, 'Basilico', 'Basilico', 0.5, 0, 0, 0, 0, 0, 1, 0, 1, 0); INSERT INTO Uscite VALUES (3, 'Forno'); INSERT INTO Listini VALUES (3, 'Delivery')")
            ' Setting the flag makes the third pass, on the same form, repeat the first-pass
            ' imports.
            m_FirstOpen = True
            Assert.True(SyncPass(f))
        End Using
        ' The remote Articolo and Listino1 come back into the till's DescrizioneB and Prezzo1.
        Assert.Equal("MARGHERITA DOC|8", String.Join("|", Stubs.Till(db, "SELECT DescrizioneB, Prezzo1 FROM Articoli WHERE Codice=500").Rows(0).ItemArray))
        Assert.Equal("9999", Stubs.Till(db, "SELECT Pwd FROM Operatori WHERE CodiceOperatore=1").Rows(0)(0))
        ' PrezzoPiu comes back as a Decimal, hence 2D.
        Assert.Equal(2D, Stubs.Till(db, "SELECT PrezzoPiu FROM Varianti WHERE Codice=100").Rows(0)(0))
        Assert.Equal(0, Remote("SELECT * FROM Articoli WHERE GuidUpdate=''").Rows.Count)
        ' The two documents of the first pass, plus receipts 3, 5 and 6, give 5 rows.
        Assert.Equal(5, Remote("SELECT * FROM Documenti").Rows.Count)
        ' Without padding, 2026-01-12 gives "2026"+"1"+"12" = 2026112 and 2026-11-02 gives
        ' "2026"+"11"+"2" = 2026112. Padding month and day to two digits keeps them apart as
        ' 20260112 and 20261102.
        Assert.Equal("20260112,20261102", String.Join(",", Remote("SELECT ChiusuraCassa FROM Documenti WHERE numero>4 ORDER BY numero").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        ' Running the first-pass imports again updated rows instead of adding them, so articles,
        ' barcodes, rooms, tables and customers keep their counts.
        Assert.Equal(3, Remote("SELECT * FROM Articoli").Rows.Count)
        Assert.Equal(1, Remote("SELECT * FROM Articoli_Barcode").Rows.Count)
        Assert.Equal(5, Remote("SELECT * FROM Categorie").Rows.Count)
        Assert.Equal(2, Remote("SELECT * FROM Sale").Rows.Count)
        Assert.Equal(4, Remote("SELECT * FROM Tavoli").Rows.Count)
        Assert.Equal(1, Remote("SELECT * FROM Clienti").Rows.Count)
        ' Ordered by GuidCloud, the new variant 101 follows 100.
        Assert.Equal("MOZZARELLA,BASILICO", String.Join(",", Remote("SELECT Descrizione FROM Categorie_Varianti ORDER BY GuidCloud").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        ' The new output 3 and the new price list 3 each add one row.
        Assert.Equal(3, Remote("SELECT * FROM Stampanti").Rows.Count)
        Assert.Equal(3, Remote("SELECT * FROM Causali WHERE Tipo='LIS-VEN'").Rows.Count)
    End Sub

    <Fact>
    Public Sub UnreachableRemoteServer_IsLogged()
        NewTill()
        ' Port 1 on the loopback address, so opening the remote database fails.
        MSQL_RemoteServer = "127.0.0.1,1"
        ' Integer.MaxValue milliseconds is about 24.8 days.
        m_SyncTimerMilliseconds = Integer.MaxValue
        Using f As New frmSync
            RunWorker(f, "sincInitPosMaster", "Errore comunicazione database Remote SQL!")
            Assert.Equal("Errore comunicazione database Remote SQL!", f.dgLog.Rows(0).Cells(1).Value)
            ' A failed pass must leave the last-sync label untouched.
            Assert.DoesNotContain("Ultima sincronizzazione", f.lblTimeUpdate.Text)
        End Using
    End Sub

End Class
