' Copies articles and operators from a local OleDb database into the remote tables Articoli,
' Articoli_Barcode, CATEGORIE and Utenti, and turns a delimited text file into a DataTable. Each
' import loads remote rows into DataTables once, before its loop. It then walks the local rows,
' builds a fresh clsSqlDB per row on connRemoteDB, and chooses insert or update by matching
' GuidCloud for articles or id_sys for users. A remote table that already has rows switches the
' import to reimport mode, whatever the caller passed. Progress and errors go to myForm's log and
' icon events, and On Error Resume Next makes a failing statement be skipped while the loop goes
' on.
Imports System.Data.OleDb

Partial Module mdlSyncPM

    ''' <summary>
    ''' Writes each local article, joined with its Reparti row, into remote Articoli, plus its extra
    ''' barcodes into Articoli_Barcode. Remote articles, printers and barcodes are read as snapshots
    ''' before the loop, and only the category table is reloaded during it, so lookups see nothing
    ''' inserted into the other tables by this run.
    ''' </summary>
    Private Function ImportPosMasterArticoli(ByRef oConn As OleDbConnection, Optional ByVal bolReImport As Boolean = False) As Boolean

        Dim mySql As New clsSqlDB
        Dim sTable As String = "Articoli"
        Dim idx As Integer = 0

        Dim idCategoriaVarie As Long = 0
        Dim idCategoriaNewReparto As Long = 0

        On Error Resume Next

        ' Reimport is forced as soon as remote Articoli reports any row, so a caller's False only
        ' matters on an empty table. Every article then goes through the GuidCloud match below.
        If getDataTableCount("Articoli", "") > 0 Then bolReImport = True

        ' Remote rows with stato 'X' are left out of the snapshot, so an article matching only
        ' such a row counts as absent and takes the insert path.
        Dim dtRemoteArticoli As DataTable = getDataTable("SELECT * FROM Articoli WHERE stato <> 'X' ", "Table", False)
        Dim dtRemoteCategorie As DataTable = getDataTable("SELECT * FROM CATEGORIE", "Table", False)
        Dim dtRemotePrinters As DataTable = getDataTable("SELECT * FROM STAMPANTI", "Table", False)

        ' The whole local barcode table is read once and filtered per article in memory.
        Dim dtBarcode As DataTable = getAccessDataTable(oConn, "SELECT * FROM Barcode", False)
        Dim dtRemoteBarcode As DataTable = getDataTable("SELECT * FROM Articoli_Barcode", "Table", False)

        ' The inner join through the WHERE clause drops articles whose IdReparto has no Reparti
        ' row. The same happens to IdReparto 0 or below and to an empty DescrizioneB. The Reparto,
        ' repBackColor, repForeColor and OrdinaleReparto aliases feed the category lookup, the
        ' default cell colours and the position prefix.
        Dim dtArticoli As DataTable = getAccessDataTable(oConn, "SELECT Articoli.*,  Reparti.Descrizione AS Reparto,Reparti.BackColor AS repBackColor, Reparti.ForeColor AS repForeColor, Reparti.Ordinale AS OrdinaleReparto FROM Articoli, Reparti WHERE Articoli.idreparto=Reparti.idreparto And Articoli.IdReparto>0 And Articoli.DescrizioneB<>''", False)

        myForm.eventSetLog(Now & " - Importazione Tabella " & sTable)

        For Each dR As DataRow In dtArticoli.Rows

            idx += 1
            myForm.eventSetLog("Import " & sTable & ": " & idx & "/" & dtArticoli.Rows.Count)

            ' Each article starts from a new clsSqlDB holding only the fields set below. The
            ' instance created at declaration is replaced on the first pass.
            mySql = New clsSqlDB
            mySql.sqlConnection = connRemoteDB
            mySql.sqlTable = sTable


            ' The local Codice becomes GuidCloud, the key used to find the remote article for
            ' GuidArticolo, the update WHERE and the remote id_sys.
            mySql.sqlSetField("GuidCloud", dR.Item("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)

            ' StringaFornitore is written twice, here as Codice and later as CodiceFornitore.
            mySql.sqlSetField("Codice", dR.Item("StringaFornitore").ToString, clsSqlDB.sqlTipoDati.Testo)

            'Barcode
            Dim dRS() As DataRow = dtBarcode.Select("Quantita=1 AND Codice='" & dR.Item("codice").ToString & "'")

            ' dRS holds the local barcodes with Quantita=1 for this code, in table order. Only the
            ' first fills the barcode field, and the rest are added to Articoli_Barcode after the
            ' article is saved.
            If dRS.Length > 0 Then
                mySql.sqlSetField("barcode", dRS(0).Item("barcode").ToString, clsSqlDB.sqlTipoDati.Testo)
            Else
                mySql.sqlSetField("barcode", "", clsSqlDB.sqlTipoDati.Testo)

            End If
            'ProgressivoEdicola
            mySql.sqlSetField("ProgressivoEdicola", "", clsSqlDB.sqlTipoDati.Testo)

            'posizione
            If Val(dR.Item("OrdinaleArticolo").ToString) < 0 Then
                ' A negative OrdinaleArticolo puts the article at 999, whatever its department.
                mySql.sqlSetField("posizione", 999, clsSqlDB.sqlTipoDati.Numerico)
            Else
                ' The position is text concatenation, not arithmetic. OrdinaleReparto 3 with
                ' OrdinaleArticolo 7 gives "307", with 12 gives "312", and with 0 gives "300". An
                ' ordinal of 100 gives four digits, "3100".
                mySql.sqlSetField("posizione", dR.Item("OrdinaleReparto").ToString & Format(CInt(dR.Item("OrdinaleArticolo").ToString), "00"), clsSqlDB.sqlTipoDati.Numerico)
            End If
            'Preferiti
            If dR.Item("PrimaPagina") = True Then
                mySql.sqlSetField("Preferiti", 1, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySql.sqlSetField("Preferiti", 0, clsSqlDB.sqlTipoDati.Numerico)

            End If
            'PreferitiTipo
            If dR.Item("PrimaPaginaT") = True Then
                mySql.sqlSetField("PreferitiTipo", 1, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySql.sqlSetField("PreferitiTipo", 0, clsSqlDB.sqlTipoDati.Numerico)

            End If

            'articolo
            mySql.sqlSetField("articolo", dR.Item("DescrizioneB").ToString, clsSqlDB.sqlTipoDati.Testo)
            ' DescrizioneB feeds articolo here and, upper-cased, Note further down, while
            ' DescrizioneN becomes descrizione.
            mySql.sqlSetField("descrizione", dR.Item("DescrizioneN").ToString, clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("allergeni", String.Empty, clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("Um", "PZ", clsSqlDB.sqlTipoDati.Testo)

            'id_cat, id_sca categoria
            Dim DrR() As DataRow = dtRemoteCategorie.Select("id_rif>0 AND descrizione='" & dR.Item("reparto").ToString.Replace("'", "''") & "'")

            ' A remote category matches when id_rif is above 0 and its description equals the
            ' department name, with quotes doubled for the filter. Its id_rif goes to id_cat, its
            ' id_sys to id_sca and its description to categoria.
            If DrR.Length > 0 Then
                mySql.sqlSetField("id_cat", DrR(0).Item("id_rif").ToString, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("id_sca", DrR(0).Item("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("categoria", DrR(0).Item("Descrizione").ToString, clsSqlDB.sqlTipoDati.Testo)
            Else

                ' VARIE is looked up, and created only when missing, once per call. The table is
                ' reloaded so later Select calls see the new category.
                If idCategoriaVarie = 0 Then
                    idCategoriaVarie = getCategoriaFromName("VARIE", True)
                    If idCategoriaVarie = 0 Then idCategoriaVarie = AddCategoryNew("VARIE", 0, 999)
                    dtRemoteCategorie = getDataTable("SELECT * FROM CATEGORIE", "Table", False)
                End If
                ' The department's own category is looked up by name and, if missing, created with
                ' the VARIE id and 999. The table is then reloaded, so a later article from the
                ' same department can be caught by the Select above when the new row meets its
                ' filter.
                idCategoriaNewReparto = getCategoriaFromName(dR.Item("reparto").ToString, False)
                If idCategoriaNewReparto = 0 Then
                    idCategoriaNewReparto = AddCategoryNew(dR.Item("reparto").ToString, idCategoriaVarie, 999)
                    dtRemoteCategorie = getDataTable("SELECT * FROM CATEGORIE", "Table", False)
                End If
                'Imposto varie
                mySql.sqlSetField("id_cat", idCategoriaVarie, clsSqlDB.sqlTipoDati.Numerico)
                ' On this path the article hangs under VARIE as id_cat with the department as
                ' id_sca. Unlike the matched branch, categoria stays empty.
                mySql.sqlSetField("id_sca", idCategoriaNewReparto, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("categoria", String.Empty, clsSqlDB.sqlTipoDati.Testo)
            End If
            ' Fixed for every article: stock managed, TakeAway 0, iva and ivaA both 10, and later
            ' reparto_fiscale 1.
            mySql.sqlSetField("GestioneMagazzino", 1, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("TakeAway", 0, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("iva", 10, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("ivaA", 10, clsSqlDB.sqlTipoDati.Numerico)

            'Listino 1
            mySql.sqlSetField("Listino1", dR.Item("Prezzo1"), clsSqlDB.sqlTipoDati.Numerico)
            'Listino 2
            mySql.sqlSetField("Listino2", dR.Item("Prezzo2"), clsSqlDB.sqlTipoDati.Numerico)
            'Listino 3
            mySql.sqlSetField("Listino3", dR.Item("Prezzo3"), clsSqlDB.sqlTipoDati.Numerico)
            'Listino 4
            mySql.sqlSetField("Listino4", dR.Item("Prezzo4"), clsSqlDB.sqlTipoDati.Numerico)
            'Listino 5
            mySql.sqlSetField("Listino5", dR.Item("Prezzo5"), clsSqlDB.sqlTipoDati.Numerico)

            'visibile
            If dR.Item("Attivo") = True Then
                ' The one Attivo flag drives visibile, visibile_cliente and Sincronizza together,
                ' all 1 or all 0.
                mySql.sqlSetField("visibile", 1, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("visibile_cliente", 1, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("Sincronizza", 1, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySql.sqlSetField("visibile", 0, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("visibile_cliente", 0, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("Sincronizza", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If

            'richiedi_quantita
            mySql.sqlSetField("richiedi_quantita", 0, clsSqlDB.sqlTipoDati.Numerico)
            'QntScortaMinima
            mySql.sqlSetField("QntScortaMinima", dR.Item("Scorta").ToString, clsSqlDB.sqlTipoDati.Numerico)
            'reparto_fiscale
            mySql.sqlSetField("reparto_fiscale", 1, clsSqlDB.sqlTipoDati.Numerico)
            'Note
            mySql.sqlSetField("Note", dR.Item("DescrizioneB").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)

            'StampanteReparto
            Dim DrP() As DataRow = dtRemotePrinters.Select("GuidCloud='" & dR.Item("uscita").ToString & "'")
            ' The printer is found by matching its GuidCloud to the local uscita, and its id_sys
            ' is stored. No match stores 0. The second printer repeats this with uscita2.
            If DrP.Length > 0 Then
                mySql.sqlSetField("StampanteReparto", DrP(0).Item("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySql.sqlSetField("StampanteReparto", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If
            Dim DrP2() As DataRow = dtRemotePrinters.Select("GuidCloud='" & dR.Item("uscita2").ToString & "'")
            If DrP2.Length > 0 Then
                mySql.sqlSetField("StampanteReparto2", DrP2(0).Item("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySql.sqlSetField("StampanteReparto2", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If

            'MenuGiorno
            mySql.sqlSetField("MenuGiorno", 0, clsSqlDB.sqlTipoDati.Numerico)
            'MenuGiornoPrezzoFisso
            mySql.sqlSetField("MenuGiornoPrezzoFisso", 0, clsSqlDB.sqlTipoDati.Numerico)
            'DataModifica
            mySql.sqlSetField("DataModifica", Today, clsSqlDB.sqlTipoDati.DataOra)
            'Cantina
            mySql.sqlSetField("Cantina", "", clsSqlDB.sqlTipoDati.Testo)
            'Regione
            mySql.sqlSetField("Regione", "", clsSqlDB.sqlTipoDati.Testo)
            'Annata
            mySql.sqlSetField("Annata", "", clsSqlDB.sqlTipoDati.Numerico)
            'TempoProduzione
            mySql.sqlSetField("TempoProduzione", 0, clsSqlDB.sqlTipoDati.Numerico)
            'id_for
            mySql.sqlSetField("id_for", 0, clsSqlDB.sqlTipoDati.Numerico)
            'CodiceFornitore
            mySql.sqlSetField("CodiceFornitore", dR.Item("StringaFornitore").ToString, clsSqlDB.sqlTipoDati.Testo)
            'ControllaPrezzoZero
            mySql.sqlSetField("ControllaPrezzoZero", False, clsSqlDB.sqlTipoDati.Booleano)
            'TipoScadenza
            mySql.sqlSetField("TipoScadenza", 0, clsSqlDB.sqlTipoDati.Numerico)
            'GuidArticolo, given once when the article is first written and kept by later updates
            Dim dRart() As DataRow = dtRemoteArticoli.Select("GuidCloud='" & dR.Item("Codice").ToString.Replace("'", "''") & "'")
            If dRart.Length = 0 Then mySql.sqlSetField("GuidArticolo", Guid.NewGuid.ToString, clsSqlDB.sqlTipoDati.Testo)
            ' The text of ColorePersonalizzato is compared with 1 through VB conversion, so "1"
            ' picks the article's own colours and anything else the department colours from the
            ' join.
            If dR.Item("ColorePersonalizzato").ToString = 1 Then
                mySql.sqlSetField("CellBackColor", dR.Item("BackColor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("CellForeColor", dR.Item("ForeColor").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySql.sqlSetField("CellBackColor", dR.Item("RepBackColor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                mySql.sqlSetField("CellForeColor", dR.Item("RepForeColor").ToString, clsSqlDB.sqlTipoDati.Numerico)
            End If

            ' With no remote articles at the start every article is inserted. In reimport mode a
            ' new GuidCloud is inserted with PrezzoA 0, and a known one is updated by GuidCloud.
            ' The update leaves PrezzoA and GuidArticolo as they were.
            If bolReImport = False Then
                mySql.sqlInsert(False)
            Else
                If dRart.Length = 0 Then
                    mySql.sqlSetField("PrezzoA", 0, clsSqlDB.sqlTipoDati.Numerico)
                    mySql.sqlInsert(False)
                Else
                    mySql.sqlSetWhere("GuidCloud", dR.Item("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)
                    mySql.sqlUpdate(False)
                End If
            End If


            ' Read before the error check, so extra barcodes are written even when the insert or
            ' update reported an error. An updated article keeps its remote id_sys.
            Dim idArt As Long = If(dRart.Length > 0, CLng(dRart(0).Item("id_sys")), mySql.sqlID)

            ' An error is only logged, and the loop goes on to the barcodes and the next article.
            If mySql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now & " - Errore " & mySql.sqlErrorDescription)
            End If

            ' Starts at 1 because the first matching barcode already went into the barcode field.
            ' With zero or one match no extra rows are written, and every extra row carries
            ' quantity 1 because of the filter. A barcode already in the remote table is skipped.
            For I As Integer = 1 To dRS.Length - 1
                Dim mysqlB As New clsSqlDB
                mysqlB.sqlConnection = connRemoteDB
                mysqlB.sqlTable = "Articoli_Barcode"
                ' idArt comes from the remote snapshot for known articles and from sqlID after a
                ' fresh insert.
                mysqlB.sqlSetField("id_art", idArt, clsSqlDB.sqlTipoDati.Numerico)
                mysqlB.sqlSetField("barcode", dRS(I).Item("barcode").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                mysqlB.sqlSetField("quantita", dRS(I).Item("quantita").ToString.ToUpper, clsSqlDB.sqlTipoDati.Numerico)
                ' The duplicate check uses the barcode snapshot taken before the loop, upper-cased
                ' and with quotes doubled.
                If dtRemoteBarcode.Select("barcode='" & dRS(I).Item("barcode").ToString.ToUpper.Replace("'", "''") & "'").Length = 0 Then mysqlB.sqlInsert(False)
            Next

            ' The working icon is refreshed after each article.
            myForm.eventSetIcon(iconaSync.Lavorazione)

        Next

        myForm.eventSetLog(Now & " - Fine Importazione Tabella " & sTable)

        ' Releases the snapshot tables once every article has been processed.
        dtArticoli.Dispose()
        dtRemoteCategorie.Dispose()
        dtRemotePrinters.Dispose()
        dtRemoteArticoli.Dispose()
        dtRemoteBarcode.Dispose()

    End Function

    ''' <summary>
    ''' Writes a fixed support administrator with id_sys 999, then each local operator with
    ''' CodiceOperatore as id_sys. The remote snapshot is taken before the administrator insert, so
    ''' the duplicate checks in the loop do not see that insert.
    ''' </summary>
    Private Function ImportPosMasterUtenti(ByRef oConn As OleDbConnection, Optional ByVal bolReImport As Boolean = False) As Boolean

        Dim mySql As New clsSqlDB
        Dim sTable As String = "Utenti"
        Dim idx As Integer = 0

        Dim dtOperatori As DataTable = getAccessDataTable(oConn, "SELECT * FROM Operatori", False)
        Dim dtRemoteUtenti As DataTable = getDataTable("SELECT * FROM Utenti", "Table", False)


        On Error Resume Next

        'REIMPORT MASTER
        If getDataTableCount("Utenti", "") > 0 Then
            ' The mode is fixed before the administrator is written, so on an empty remote table
            ' the operators are all inserted with their own id_sys.
            bolReImport = True
        End If

        myForm.eventSetLog(Now & " - Importazione Tabella " & sTable)

        mySql = New clsSqlDB
        mySql.sqlConnection = connRemoteDB
        mySql.sqlTable = sTable

        ' The reserved id_sys 999 is checked against the snapshot before inserting, so the
        ' administrator is written only while no user with that id exists.
        mySql.sqlSetField("id_sys", 999, clsSqlDB.sqlTipoDati.Numerico)

        mySql.sqlSetField("cognome", "SUPPORTO", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("nome", "TECNICO", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("utente", "ADMIN", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("password", "2310", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("CodicePalmare", "2310", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("Rfid", "", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("tipo", "A", clsSqlDB.sqlTipoDati.Testo)

        ' The administrator gets "*" for Moduli, while operators get the list built from their Aut
        ' columns.
        mySql.sqlSetField("Moduli", "*", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("AppWebCam", "", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("ScontoMax", 0, clsSqlDB.sqlTipoDati.Numerico)

        mySql.sqlSetField("GestionePresenza", 0, clsSqlDB.sqlTipoDati.Numerico)

        mySql.sqlSetField("Telefono", "+39 000 0000000", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("Email", "info@supporto.example", clsSqlDB.sqlTipoDati.Testo)

        ' The support administrator is written once, before the operators.
        If dtRemoteUtenti.Select("id_sys=999").Length = 0 Then mySql.sqlInsert(True)

        For Each dR As DataRow In dtOperatori.Rows

            idx += 1
            myForm.eventSetLog("Import " & sTable & ": " & idx & "/" & dtOperatori.Rows.Count)

            mySql = New clsSqlDB
            mySql.sqlConnection = connRemoteDB
            mySql.sqlTable = sTable

            mySql.sqlSetField("GuidCloud", dR.Item("CodiceOperatore").ToString, clsSqlDB.sqlTipoDati.Testo)

            ' Operators have no names in the local table, so cognome and nome get "-", and utente
            ' is the upper-cased Operatore.
            mySql.sqlSetField("cognome", "-", clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("nome", "-", clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("utente", dR.Item("Operatore").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)

            ' The local pwd fills both password and CodicePalmare.
            Dim pwd As String = dR.Item("pwd").ToString

            mySql.sqlSetField("password", pwd, clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("CodicePalmare", pwd, clsSqlDB.sqlTipoDati.Testo)

            ' The comparison ignores case. Only the POSBY type copies Chiave, Note and IDProfilo
            ' into Rfid, AppWebCam and GestionePresenza. Any other type blanks the first two and
            ' sets GestionePresenza to 1.
            If m_ImportType.ToUpper = "POSBY" Then
                mySql.sqlSetField("Rfid", dR.Item("Chiave").ToString, clsSqlDB.sqlTipoDati.Testo)
                mySql.sqlSetField("AppWebCam", dR.Item("Note").ToString, clsSqlDB.sqlTipoDati.Testo)
                mySql.sqlSetField("GestionePresenza", dR.Item("IDProfilo").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySql.sqlSetField("Rfid", "", clsSqlDB.sqlTipoDati.Testo)
                mySql.sqlSetField("AppWebCam", "", clsSqlDB.sqlTipoDati.Testo)
                mySql.sqlSetField("GestionePresenza", 1, clsSqlDB.sqlTipoDati.Numerico)
            End If

            mySql.sqlSetField("tipo", "A", clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("ScontoMax", 0, clsSqlDB.sqlTipoDati.Numerico)

            mySql.sqlSetField("Telefono", dR.Item("Cellulare").ToString, clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("Email", dR.Item("Email").ToString, clsSqlDB.sqlTipoDati.Testo)

            ' These local flags are passed as text and stored as numeric fields.
            mySql.sqlSetField("DocumentiSospesi", dR.Item("DocumentiSospesi").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("SpostaParziale", dR.Item("SpostaParziale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("Fattorino", dR.Item("Fattorino").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("PerTerminale", dR.Item("PerTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("ChiusureTerminale", dR.Item("ChiusureTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("ScontiTerminale", dR.Item("ScontiTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("StorniTerminale", dR.Item("StorniTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("PrezziTerminale", dR.Item("PrezziTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)

            ' Each listed AutN column equal to "1" appends "AutN;" in column order, and the result
            ' is upper-cased. Aut1 and Aut5 set give "AUT1;AUT5;", and no flags give an empty
            ' string. Only Aut1 to Aut32 and Aut99 are read.
            Dim Modulo As String = String.Empty

            If dR.Item("Aut1").ToString = "1" Then Modulo &= "Aut1;"
            If dR.Item("Aut2").ToString = "1" Then Modulo &= "Aut2;"
            If dR.Item("Aut3").ToString = "1" Then Modulo &= "Aut3;"
            If dR.Item("Aut4").ToString = "1" Then Modulo &= "Aut4;"
            If dR.Item("Aut5").ToString = "1" Then Modulo &= "Aut5;"
            If dR.Item("Aut6").ToString = "1" Then Modulo &= "Aut6;"
            If dR.Item("Aut7").ToString = "1" Then Modulo &= "Aut7;"
            If dR.Item("Aut8").ToString = "1" Then Modulo &= "Aut8;"
            If dR.Item("Aut9").ToString = "1" Then Modulo &= "Aut9;"
            If dR.Item("Aut10").ToString = "1" Then Modulo &= "Aut10;"
            If dR.Item("Aut11").ToString = "1" Then Modulo &= "Aut11;"
            If dR.Item("Aut12").ToString = "1" Then Modulo &= "Aut12;"
            If dR.Item("Aut13").ToString = "1" Then Modulo &= "Aut13;"
            If dR.Item("Aut14").ToString = "1" Then Modulo &= "Aut14;"
            If dR.Item("Aut15").ToString = "1" Then Modulo &= "Aut15;"
            If dR.Item("Aut16").ToString = "1" Then Modulo &= "Aut16;"
            If dR.Item("Aut17").ToString = "1" Then Modulo &= "Aut17;"
            If dR.Item("Aut18").ToString = "1" Then Modulo &= "Aut18;"
            If dR.Item("Aut19").ToString = "1" Then Modulo &= "Aut19;"
            If dR.Item("Aut20").ToString = "1" Then Modulo &= "Aut20;"
            If dR.Item("Aut21").ToString = "1" Then Modulo &= "Aut21;"
            If dR.Item("Aut22").ToString = "1" Then Modulo &= "Aut22;"
            If dR.Item("Aut23").ToString = "1" Then Modulo &= "Aut23;"
            If dR.Item("Aut24").ToString = "1" Then Modulo &= "Aut24;"
            If dR.Item("Aut25").ToString = "1" Then Modulo &= "Aut25;"
            If dR.Item("Aut26").ToString = "1" Then Modulo &= "Aut26;"
            If dR.Item("Aut27").ToString = "1" Then Modulo &= "Aut27;"
            If dR.Item("Aut28").ToString = "1" Then Modulo &= "Aut28;"
            If dR.Item("Aut29").ToString = "1" Then Modulo &= "Aut29;"
            If dR.Item("Aut30").ToString = "1" Then Modulo &= "Aut30;"
            If dR.Item("Aut31").ToString = "1" Then Modulo &= "Aut31;"
            If dR.Item("Aut32").ToString = "1" Then Modulo &= "Aut32;"
            If dR.Item("Aut99").ToString = "1" Then Modulo &= "Aut99;"

            mySql.sqlSetField("Moduli", Modulo.ToUpper, clsSqlDB.sqlTipoDati.Testo)

            If bolReImport = False Then
                ' On a first import the operator code is the explicit key.
                mySql.sqlSetField("id_sys", dR.Item("CodiceOperatore").ToString, clsSqlDB.sqlTipoDati.Numerico)

                mySql.sqlInsert(True)
            Else

                ' A remote user with the same id_sys is updated. Otherwise id_sys is set explicitly
                ' so the operator code is kept as the key.
                Dim dRutenti() As DataRow = dtRemoteUtenti.Select("id_sys='" & dR.Item("CodiceOperatore").ToString & "'")

                If dRutenti.Length = 0 Then
                    mySql.sqlSetField("id_sys", dR.Item("CodiceOperatore").ToString, clsSqlDB.sqlTipoDati.Numerico)

                    mySql.sqlInsert(True)
                Else
                    ' A known operator is updated by id_sys, and its id_sys itself is not
                    ' rewritten.
                    mySql.sqlSetWhere("id_sys", dR.Item("CodiceOperatore").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    mySql.sqlUpdate(False)
                End If

            End If

            ' A failed write is logged and the next operator is still processed.
            If mySql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now & " - Errore " & mySql.sqlErrorDescription)
            End If

            myForm.eventSetIcon(iconaSync.Lavorazione)

        Next

        myForm.eventSetLog(Now & " - Fine Importazione Tabella " & sTable)

        ' Releases the local operators table once the loop is done.
        dtOperatori.Dispose()

    End Function

    ''' <summary>
    ''' Builds a DataTable of text columns from a delimited file, or returns Nothing if the file
    ''' does not exist. That is not an empty table, so callers must check for Nothing.
    ''' </summary>
    Private Function getDataTableByCsv(sFileCsv As Object, sSepRiga As Object, sSepColonna As Object) As DataTable

        On Error Resume Next

        If System.IO.File.Exists(sFileCsv) = False Then Return Nothing

        ' The whole file is read into memory before splitting.
        Dim strTxt As String = My.Computer.FileSystem.ReadAllText(sFileCsv)

        Dim dt As New DataTable

        ' VB Split treats the separator as a whole string, so a two-character line break works as
        ' one row separator. A trailing separator yields a last row with an empty COL1.
        Dim mRow() As String = Split(strTxt, sSepRiga)

        Dim x As Integer = 0
        Dim y As Integer = 0

        For x = 0 To mRow.Length - 1

            Dim mCol() As String = Split(mRow(x), sSepColonna)

            ' Only the first row fixes the columns, named COL1 to COLn. With "a;b" then "c;d;e",
            ' the table has COL1 and COL2, and the third value of the second row fails and is
            ' skipped under On Error Resume Next.
            If x = 0 Then
                For y = 0 To mCol.Length - 1
                    dt.Columns.Add("COL" & y + 1)
                Next
            End If

            ' Rows.Add() with no values appends the row at once. Columns a shorter row does not
            ' reach stay DBNull.
            Dim dR As DataRow = dt.Rows.Add()

            For y = 0 To mCol.Length - 1
                dR.Item(y) = mCol(y)
            Next
        Next

        Return dt

    End Function

End Module
