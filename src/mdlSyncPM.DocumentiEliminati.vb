' Copies cancelled, converted and restored sales documents from a PosMaster Access database into
' the Documenti, Documenti_Item and Documenti_Pagamenti tables reached through connRemoteDB. One
' function reads header rows, body rows and departments through the two OleDb connections. It
' walks the headers and skips any whose cancellation time is not later than the newest
' LogCancellazioni entry of the same kind. Each header it takes becomes one document with signed
' totals, its lines and payment rows, plus a new LogCancellazioni entry that moves that cut-off
' forward for the next run. Headers whose totals disagree with their line sums are collected and
' written to a text file at the end.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports OfficeOpenXml


Partial Module mdlSyncPM

#Region "DOCUMENTI"

    ''' <summary>
    ''' Returns True on every path, including when there is nothing to import, so the result says
    ''' nothing about success; failed inserts are only reported through myForm.eventSetLog.
    ''' bolTraining selects log kind 'T' instead of 'D', both when reading the cut-off and when
    ''' writing new entries, so training and normal runs keep separate cut-offs.
    ''' </summary>
    Private Function ImportPosMasterDocumentiEliminati(ByRef oConn As System.Data.OleDb.OleDbConnection, ByRef oConnBase As System.Data.OleDb.OleDbConnection, Optional bolTraining As Boolean = False) As Boolean
        Dim sqlDB As New clsSqlDB
        Dim intRecord As Integer = 0
        Dim strSql_PM As String = String.Empty

        ' Defaults to "01/01/1900" so that, with no earlier log entry, every cancelled header
        ' passes the date filter.
        Dim strDataLogCancellazione As String

        Dim dtb_cliente_tipo As Data.DataTable

        Dim dtb_articoli As Data.DataTable

        Dim dtb_tipopagamenti As Data.DataTable

        Dim dtb_UltimaCancellazione As Data.DataTable
        Dim strLog As String = String.Empty


        Dim id_doc As Long
        Dim Rec_POSMASTER As Data.DataTable
        Dim Rec_DB_ITEM_CORPO As Data.DataTable
        Dim Rec_Reparti As Data.DataTable
        Dim strTipoDocumento As String = String.Empty
        Dim strTipoCancelazione As String = String.Empty
        ' Declared outside the loop, so once a closure row sets it, every later document in the
        ' same run reuses that closure number.
        Dim lngNumeroChiusura As Long = 0


        strDataLogCancellazione = "01/01/1900"

        ' Lookup tables are loaded once and searched in memory: Clienti and Articoli by GuidCloud
        ' to get id_sys, Tipo_Pagamenti by Descrizione to get Codice.
        dtb_cliente_tipo = getDataTable("SELECT * FROM Clienti", "Table", False)

        dtb_articoli = getDataTable("SELECT * FROM Articoli", "Table", False)

        dtb_tipopagamenti = getDataTable("SELECT * FROM Tipo_Pagamenti", "Table", False)


        dtb_UltimaCancellazione = New Data.DataTable
        If bolTraining = False Then
            ' TOP 1 with a descending sort keeps only the most recent cancellation time of the
            ' chosen kind.
            dtb_UltimaCancellazione = getDataTable("SELECT TOP 1 * FROM LogCancellazioni WHERE tipo='D' ORDER BY data_cancellazione DESC ", "Table", False)
        Else
            dtb_UltimaCancellazione = getDataTable("SELECT TOP 1 * FROM LogCancellazioni WHERE tipo='T' ORDER BY data_cancellazione DESC ", "Table", False)


        End If


        If dtb_UltimaCancellazione.Rows.Count > 0 Then
            ' Reformatted to minute precision to match FormatDataCancellazione, so seconds are
            ' lost on both sides. For example, a last entry at 05/03/2024 13:45:59 becomes
            ' "05/03/2024 13:45". A header cancelled at 13:45:30 gives the same value, is not
            ' greater, and is skipped; one at 13:46:00 passes. Both strings are parsed back with
            ' CDate, so the current culture must read dd/MM/yyyy.
            strDataLogCancellazione = CDate(dtb_UltimaCancellazione.Rows(0)("data_cancellazione").ToString).ToString("dd/MM/yyyy HH:mm")
        End If


        'Estraggo le chiusure del nuovo PosMaster , solo quelle cancellate , convertite , ripristinate                  
        strSql_PM = "SELECT *, Format(DataCancellazione, 'dd/MM/yyyy HH:mm') AS FormatDataCancellazione FROM DocumentiTesta WHERE (DocumentiTesta.Trasferito=1) AND (DocumentiTesta.Cancellato <> '')"
        ' Sort order decides which duplicate row is kept and the order in which documents and log
        ' entries are written.
        strSql_PM = strSql_PM & " ORDER BY Data, NumeroDocumento, IdChiusura"
        ' Only headers already marked Trasferito=1 with a non-empty Cancellato code are read;
        ' FormatDataCancellazione is built by the Access Format function for the comparison below.
        Rec_POSMASTER = getAccessDataTable(oConn, strSql_PM, False)


        'Estraggo i corpi , anche in questo caso solo quelli cancellati
        Rec_DB_ITEM_CORPO = getAccessDataTable(oConn, "SELECT DocumentiCorpo.*  FROM DocumentiCorpo  INNER JOIN DocumentiTesta On DocumentiTesta.IDChiusura=DocumentiCorpo.IDChiusura  WHERE (DocumentiTesta.Trasferito = 1)  AND (DocumentiTesta.Cancellato <> '') AND (Tipo<>2) And (Tipo <> 5) And (Tipo <> 18)  AND (DescrizioneB<>'Sub Totale')", False)

        ' Bodies above are loaded once for all cancelled headers, without Tipo 2, 5, 18 and 'Sub
        ' Totale' lines, and are split per header later with Select on IDChiusura. Departments
        ' come from the second connection, oConnBase, and are matched by IDReparto.
        Rec_Reparti = getAccessDataTable(oConnBase, "SELECT * FROM Reparti", False)


        ' With no cancelled headers, the function returns before writing any log line or log file.
        If Rec_POSMASTER.Rows.Count = 0 Then
            Return True
        End If


        Dim intDocRiga As Integer = 0
        Dim dtpChiusuraCassaData As Date

        Dim collDocumentiImportati As New Collection

        Dim RecCassa_PosMaster() As DataRow


        ' Holds every header numbered 1; it is used only to check whether more than one exists
        ' when deciding closure numbering.
        RecCassa_PosMaster = Rec_POSMASTER.Select("NumeroDocumento=1")

        'SE ci sono righe da importare 
        If Rec_POSMASTER.Rows.Count > 0 Then
            myForm.eventSetLog(Now & " - Importazione Documenti Ripristinati, Cancellati e Convertiti ")
        End If

        For Each DocTest_PosMaster As DataRow In Rec_POSMASTER.Rows

            ' Only cancellations later than the stored cut-off are imported; older ones were
            ' handled by earlier runs.
            If CDate(DocTest_PosMaster("FormatDataCancellazione")) > CDate(strDataLogCancellazione) Then

                Dim lngDocNum As Long = 0

                Dim CorpoDocCassa() As DataRow

                Dim Quantita As Decimal
                Dim TotaleRiga As Decimal = 0


                Dim strID As String = String.Empty

                ' Deduplication key is the document timestamp plus the document number. For
                ' example, 05/03/2024 13:45:10 with number 12 gives "050324134510_12". Only the
                ' first row per key in this run is imported.
                strID = CDate(DocTest_PosMaster("Data").ToString).ToString("ddMMyyHHmmss") & "_" & DocTest_PosMaster("NumeroDocumento").ToString
                ' The key is added before the insert is attempted, so a header whose insert fails
                ' still blocks later rows with the same key in this run.
                If (Not collDocumentiImportati.Contains(strID)) Then

                    collDocumentiImportati.Add(strID, strID)

                    intRecord = intRecord + 1
                    ' The counter counts only imported documents, while the denominator counts
                    ' every header, so the progress can end below the total.
                    myForm.eventSetLog(" Import Documenti Ripristinati, Cancellati e Convertiti : " & intRecord & "/" & Rec_POSMASTER.Rows.Count)


                    strTipoCancelazione = DocTest_PosMaster("Cancellato").ToString


                    'tali ID_Chiusura , sono stati cancellati, li recupero e li inserisco in .Documenti e in .DocumentiITem questo perchè Pos Base, ha eliminato tutto e non li esporta più ,


                    CorpoDocCassa = Rec_DB_ITEM_CORPO.Select("IDChiusura=" & DocTest_PosMaster("IDChiusura").ToString)

                    ' geDocumentoPosMaster turns the source TipoDocumento into the code stored in
                    ' tipoDocumento; the values "SCO" and "SCA" are tested below.
                    strTipoDocumento = geDocumentoPosMaster(DocTest_PosMaster("TipoDocumento").ToString)

                    'Inserisco il record cancellato che non esiste più

                    sqlDB = New clsSqlDB
                    ' A fresh clsSqlDB is built for each write. It is pointed at connRemoteDB and
                    ' a table, filled with sqlSetField, then run with sqlInsert or sqlUpdate.
                    sqlDB.sqlConnection = connRemoteDB
                    sqlDB.sqlTable = "Documenti"
                    sqlDB.sqlSetField("id_cassa", "1", clsSqlDB.sqlTipoDati.Numerico)
                    ' Val yields 0 for a non-numeric document number.
                    lngDocNum = Val(DocTest_PosMaster("NumeroDocumento").ToString)

                    ' A document numbered 1 of type SCO, when more than one header is numbered 1,
                    ' fetches a closure number with getNumeroChiusuraCassa and records its day.
                    If lngDocNum = 1 And strTipoDocumento = "SCO" And RecCassa_PosMaster.Length > 1 Then    ' totale
                        lngNumeroChiusura = getNumeroChiusuraCassa(connRemoteDB)
                        ' Passing through ToShortDateString and back into a Date drops the time,
                        ' so only the day is kept.
                        dtpChiusuraCassaData = CDate(DocTest_PosMaster("Data")).ToShortDateString()
                    End If
                    sqlDB.sqlSetField("numero", lngDocNum, clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("tipoDocumento", strTipoDocumento, clsSqlDB.sqlTipoDati.Testo)

                    ' Payment code starts at 0. Any Pagamento containing "TICKET" matches the
                    ' first Tipo_Pagamenti row whose description contains TICKET. Otherwise the
                    ' upper-cased text must equal Descrizione exactly, with quotes doubled for the
                    ' Select filter. No match keeps 0.
                    Dim lngTipoPagamento As Integer = 0 'Contanti
                    If DocTest_PosMaster("Pagamento").ToString <> "" Then
                        Dim RecTipoPagamento() As DataRow
                        If DocTest_PosMaster("Pagamento").ToString.Contains("TICKET") Then
                            RecTipoPagamento = dtb_tipopagamenti.Select("Descrizione LIKE '%TICKET%'")
                        Else

                            RecTipoPagamento = dtb_tipopagamenti.Select("Descrizione='" & DocTest_PosMaster("Pagamento").ToString.ToUpper.Replace("'", "''") & "'")
                        End If
                        If RecTipoPagamento.Length > 0 Then
                            lngTipoPagamento = RecTipoPagamento(0)("Codice")
                        End If
                    End If
                    ' A positive BuoniPasto amount overrides whatever code was found above and
                    ' forces code 5.
                    If Val(DocTest_PosMaster("BuoniPasto").ToString) > 0 Then '   BP 
                        lngTipoPagamento = 5
                    End If

                    sqlDB.sqlSetField("tipoPagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("Pagato", "1", clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("Corrispettivo", "0", clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("Imponibile", "0", clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("Aliquota", "0", clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("Iva", "0", clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("Coperti", DocTest_PosMaster("Coperti").ToString, clsSqlDB.sqlTipoDati.Numerico)


                    ' Cancelled codes C, R and U are compared after ToUpper, so lowercase codes
                    ' match too. For example, ImportoDocumento 25.50 with Cancellato "r" stores
                    ' Totale -25.50, and any other code keeps +25.50.
                    If strTipoCancelazione.ToUpper = "C" Or strTipoCancelazione.ToUpper = "R" Or strTipoCancelazione.ToUpper = "U" Then
                        'Come si svolge
                        'Allora se l'operazione è stata la chiusura conta e poi c'è stata una Reso : il totale sarà quindi negativo < importo
                        'Se invece dopo la chiusura ci fosse stato uno storno avremeo avuto un Undo dato che la passat era stata una chiusura conta
                        'Se c'è stata una sola chiusura conta allora il totale del documento sarà negativo
                        'Se c'è stata una chiusura conta poi resa e alla fine uno storno il totale del documento sarà 0 , perchè la resa e il cancellato non entrano nel calcolo del documento 

                        TotaleRiga = CDec(DocTest_PosMaster("ImportoDocumento").ToString) * -1
                    Else
                        TotaleRiga = CDec(DocTest_PosMaster("ImportoDocumento").ToString)
                    End If
                    ' SCA documents get a zero total whatever the sign rule gave.
                    If strTipoDocumento = "SCA" Then TotaleRiga = 0

                    sqlDB.sqlSetField("Totale", TotaleRiga, clsSqlDB.sqlTipoDati.Numerico)

                    'verifica chiusura
                    If lngNumeroChiusura = 0 Then
                        ' The date as yyyyMMdd. For example, 5 March 2024 gives 20240305.
                        sqlDB.sqlSetField("ChiusuraCassa", CDate(DocTest_PosMaster("Data")).ToString("yyyyMMdd"), clsSqlDB.sqlTipoDati.Numerico)
                    Else
                        ' Without a closure number, ChiusuraCassa gets the document day as
                        ' yyyyMMdd; otherwise it gets the number fetched earlier in this run.
                        sqlDB.sqlSetField("ChiusuraCassa", lngNumeroChiusura, clsSqlDB.sqlTipoDati.Numerico)
                    End If
                    ' An unassigned Date is year 1, so until a closure row sets
                    ' dtpChiusuraCassaData each document uses its own day.
                    If dtpChiusuraCassaData.Year < 2001 Then
                        sqlDB.sqlSetField("ChiusuraCassaData", CDate(DocTest_PosMaster("Data")).ToShortDateString, clsSqlDB.sqlTipoDati.DataOra)
                    Else
                        sqlDB.sqlSetField("ChiusuraCassaData", dtpChiusuraCassaData, clsSqlDB.sqlTipoDati.DataOra)
                    End If


                    ' Date and time are stored as text in the current culture's short formats.
                    sqlDB.sqlSetField("data", CDate(DocTest_PosMaster("Data")).ToShortDateString, clsSqlDB.sqlTipoDati.Testo)
                    sqlDB.sqlSetField("ora", CDate(DocTest_PosMaster("Data")).ToShortTimeString, clsSqlDB.sqlTipoDati.Testo)

                    'cliente 
                    If DocTest_PosMaster("IDCliente").ToString > 0 Then
                        Dim RecCliente() As DataRow
                        ' A positive IDCliente is looked up in Clienti by GuidCloud; no match,
                        ' like a zero id, stores 0.
                        RecCliente = dtb_cliente_tipo.Select("GuidCloud='" & DocTest_PosMaster("IDCliente").ToString & "'")
                        If RecCliente.Length > 0 Then
                            sqlDB.sqlSetField("id_cli", RecCliente(0).Item("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        Else
                            sqlDB.sqlSetField("id_cli", "0", clsSqlDB.sqlTipoDati.Numerico)
                        End If
                    Else
                        sqlDB.sqlSetField("id_cli", "0", clsSqlDB.sqlTipoDati.Numerico)
                    End If


                    sqlDB.sqlSetField("id_pre", "0", clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("id_tav", DocTest_PosMaster("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)


                    ' The match on "ASPORTO" is case-sensitive.
                    If DocTest_PosMaster("AliasTavolo").ToString.Contains("ASPORTO") Then
                        sqlDB.sqlSetField("asporto", True, clsSqlDB.sqlTipoDati.Booleano)
                    Else
                        sqlDB.sqlSetField("asporto", False, clsSqlDB.sqlTipoDati.Booleano)
                    End If


                    sqlDB.sqlSetField("GuidRicevutaFiscale", String.Empty, clsSqlDB.sqlTipoDati.Testo)
                    sqlDB.sqlSetField("id_usr", DocTest_PosMaster("IDOperatoreChiusura").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    sqlDB.sqlSetField("Note", DocTest_PosMaster("NotaDoc").ToString, clsSqlDB.sqlTipoDati.Testo)
                    ' id_poi comes from the application setting KeyPOS, not from the source row.
                    sqlDB.sqlSetField("id_poi", My.Settings.KeyPOS, clsSqlDB.sqlTipoDati.Testo)
                    sqlDB.sqlSetField("postazione", DocTest_PosMaster("postazioneDOC").ToString, clsSqlDB.sqlTipoDati.Testo)
                    ' The raw DataCancellazione text is stored here, and the same text is later
                    ' written to LogCancellazioni.
                    sqlDB.sqlSetField("DataCancellazione", DocTest_PosMaster("DataCancellazione").ToString, clsSqlDB.sqlTipoDati.Testo)
                    sqlDB.sqlSetField("IdOperatoreCancellazione", DocTest_PosMaster("IDOperatoreCancellazione").ToString, clsSqlDB.sqlTipoDati.Testo)
                    sqlDB.sqlSetField("TipoCancellazione", strTipoCancelazione, clsSqlDB.sqlTipoDati.Testo)

                    sqlDB.sqlInsert(False)
                    ' sqlID is read as the new document id; lines, payments and the log entry are
                    ' written only when it is positive.
                    id_doc = sqlDB.sqlID

                    If sqlDB.sqlErrorNumber <> 0 Then
                        myForm.eventSetLog(Now & " - Errore " & sqlDB.sqlErrorDescription)
                    End If

                    If id_doc > 0 Then

                        'Inserisco gli item

                        Dim dblBuoniPasto As Decimal
                        Dim dblABUONO As Decimal
                        Dim dblSconto As Decimal
                        Dim aggTotaleRiga As Decimal = 0


                        ' These are the unsigned header amounts: dblBuoniPasto takes
                        ' ImportoDocumento and dblABUONO takes BuoniPasto, so they differ in sign
                        ' from TotaleRiga for cancelled documents.
                        dblBuoniPasto = DocTest_PosMaster("ImportoDocumento").ToString
                        dblABUONO = DocTest_PosMaster("BuoniPasto").ToString
                        dblSconto = DocTest_PosMaster("Abbuoni").ToString
                        dblSconto = DocTest_PosMaster("Sconti").ToString

                        ' A header with no body rows leaves aggTotaleRiga at 0.
                        For intDocRiga = 0 To CorpoDocCassa.Length - 1
                            Quantita = 0
                            Dim CorpoDoc_PREZZO As Decimal = 0
                            Dim CorpoDoc_IMPORTO As Decimal = 0


                            Dim lngArticolo As Long = 0


                            sqlDB = New clsSqlDB
                            sqlDB.sqlConnection = connRemoteDB
                            sqlDB.sqlTable = "Documenti_Item"
                            sqlDB.sqlSetField("id_rif", id_doc, clsSqlDB.sqlTipoDati.Numerico)

                            ' A positive Codice is mapped to a local article through
                            ' Articoli.GuidCloud; lngArticolo stays 0 when unmapped, which also
                            ' blocks the stock movement below.
                            If CorpoDocCassa(intDocRiga)("Codice").ToString > 0 Then
                                Dim recConvArt() As DataRow
                                recConvArt = dtb_articoli.Select("GuidCloud='" & CorpoDocCassa(intDocRiga)("Codice").ToString & "'")
                                If recConvArt.Length > 0 Then
                                    lngArticolo = CLng(recConvArt(0).Item("id_sys").ToString)
                                    sqlDB.sqlSetField("id_art", lngArticolo, clsSqlDB.sqlTipoDati.Numerico)
                                Else
                                    sqlDB.sqlSetField("id_art", "0", clsSqlDB.sqlTipoDati.Numerico)
                                End If
                            Else
                                sqlDB.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
                            End If


                            sqlDB.sqlSetField("id_rep", CorpoDocCassa(intDocRiga)("IDReparto").ToString, clsSqlDB.sqlTipoDati.Numerico)
                            ' The source line ID is kept in GuidCloud.
                            sqlDB.sqlSetField("GuidCloud", CorpoDocCassa(intDocRiga)("ID").ToString, clsSqlDB.sqlTipoDati.Numerico)

                            Dim RecReparto() As DataRow
                            ' Val keeps the filter numeric even when IDReparto is blank; an
                            ' unknown department stores the text "*Reparto Assente*".
                            RecReparto = Rec_Reparti.Select("IDReparto=" & Val(CorpoDocCassa(intDocRiga)("IDReparto").ToString))
                            If RecReparto.Length > 0 Then
                                sqlDB.sqlSetField("GuidReparto", RecReparto(0)("Descrizione").ToString, clsSqlDB.sqlTipoDati.Testo)
                            Else
                                sqlDB.sqlSetField("GuidReparto", "*Reparto Assente*", clsSqlDB.sqlTipoDati.Testo)
                            End If


                            ' Lines described PAREGGIATORE are stored with the text "Credito Buono
                            ' Pasto".
                            If CorpoDocCassa(intDocRiga)("DescrizioneB").ToString.ToUpper = "PAREGGIATORE" Then
                                sqlDB.sqlSetField("articolo", "Credito Buono Pasto", clsSqlDB.sqlTipoDati.Testo)
                            Else
                                sqlDB.sqlSetField("articolo", CorpoDocCassa(intDocRiga)("DescrizioneB").ToString, clsSqlDB.sqlTipoDati.Testo)
                            End If

                            ' Quantity and price are kept only when they reproduce the computed
                            ' amount. For example, 2 x 3.50 with ImportoCalcolato 7.00 stays as 2
                            ' at 3.50; with ImportoCalcolato 5.00 it becomes 1 at 5.00.
                            If CDec(CorpoDocCassa(intDocRiga)("ImportoCalcolato").ToString) = CDec(CorpoDocCassa(intDocRiga)("Quantita").ToString) * CDec(CorpoDocCassa(intDocRiga)("Prezzo").ToString) Then
                                Quantita = CDec(CorpoDocCassa(intDocRiga)("Quantita").ToString)
                                CorpoDoc_PREZZO = CDec(CorpoDocCassa(intDocRiga)("Prezzo").ToString)
                                CorpoDoc_IMPORTO = CDec(CorpoDocCassa(intDocRiga)("ImportoCalcolato").ToString)
                            Else    ' forzo q à 1  ( ho un parziale )
                                Quantita = 1
                                CorpoDoc_PREZZO = CDec(CorpoDocCassa(intDocRiga)("ImportoCalcolato").ToString)
                                CorpoDoc_IMPORTO = CDec(CorpoDocCassa(intDocRiga)("ImportoCalcolato").ToString)
                            End If

                            If strTipoDocumento = "SCA" Then
                                CorpoDoc_PREZZO = 0     ' sconto
                                CorpoDoc_IMPORTO = 0  ' sconto
                            End If

                            ' Quantity is never negated; only price and amount carry the
                            ' cancellation sign.
                            sqlDB.sqlSetField("quantita", Quantita, clsSqlDB.sqlTipoDati.Numerico)
                            If strTipoCancelazione.ToUpper = "C" Or strTipoCancelazione.ToUpper = "R" Or strTipoCancelazione.ToUpper = "U" Then

                                sqlDB.sqlSetField("prezzo", CorpoDoc_PREZZO * -1, clsSqlDB.sqlTipoDati.Numerico)
                                sqlDB.sqlSetField("importo", CorpoDoc_IMPORTO * -1, clsSqlDB.sqlTipoDati.Numerico)
                            Else
                                sqlDB.sqlSetField("prezzo", CorpoDoc_PREZZO, clsSqlDB.sqlTipoDati.Numerico)
                                sqlDB.sqlSetField("importo", CorpoDoc_IMPORTO, clsSqlDB.sqlTipoDati.Numerico)
                            End If


                            sqlDB.sqlSetField("iva", CorpoDocCassa(intDocRiga)("AliquotaRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlSetField("variante", False, clsSqlDB.sqlTipoDati.Booleano)
                            sqlDB.sqlSetField("note", "", clsSqlDB.sqlTipoDati.Testo)

                            sqlDB.sqlSetField("id_usr_item", CorpoDocCassa(intDocRiga)("OperatoreRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlInsert(False)

                            If strTipoCancelazione.ToUpper = "C" Or strTipoCancelazione.ToUpper = "R" Or strTipoCancelazione.ToUpper = "U" Then
                                ' The running sum uses the same sign as the stored amounts, so it
                                ' can be compared with TotaleRiga.
                                aggTotaleRiga = aggTotaleRiga + (CorpoDoc_IMPORTO * -1)
                            Else
                                aggTotaleRiga = aggTotaleRiga + CorpoDoc_IMPORTO
                            End If

                            'Causali da gestire, R=Reso , U=Storno , C=chiusura conto
                            If lngArticolo > 0 AndAlso (strTipoCancelazione.ToUpper = "C" Or strTipoCancelazione.ToUpper = "R" Or strTipoCancelazione.ToUpper = "U") Then
                                ' Stock movements are written only for mapped articles of C, R or
                                ' U documents, passing the unsigned price and quantity with the
                                ' code "CAN".
                                SalvaMovimentiArticoli("C", Now, lngDocNum, strTipoDocumento, lngArticolo, "", Decimal.Zero, CorpoDoc_PREZZO, Quantita, String.Empty, String.Empty, 0, "CAN", False, "", True)
                            End If
                        Next

                        ' The totals are compared as text rounded to two decimals. For example,
                        ' TotaleRiga -10 against lines summing to -12 logs "Doc: -10--- Rig: -12"
                        ' and rewrites the document Totale to -12.
                        If FormatNumber(aggTotaleRiga, 2) <> FormatNumber(TotaleRiga, 2) Then
                            strLog = strLog & "ID: " & DocTest_PosMaster("IDChiusura").ToString & "; Doc: " & TotaleRiga & "--- Rig: " & aggTotaleRiga & vbNewLine
                            sqlDB = New clsSqlDB
                            sqlDB.sqlConnection = connRemoteDB
                            sqlDB.sqlTable = "Documenti"
                            sqlDB.sqlSetField("Totale", aggTotaleRiga, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlSetWhere("id_sys", id_doc, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlUpdate(False)
                        End If

                        ' The voucher part is the line sum less the document amount, both signed as
                        ' stored, so a cancelled document gives a negative voucher part.
                        If dblBuoniPasto > 0 And dblABUONO > 0 Then

                            sqlDB = New clsSqlDB
                            sqlDB.sqlConnection = connRemoteDB
                            sqlDB.sqlTable = "Documenti_Pagamenti"
                            sqlDB.sqlSetField("id_doc", id_doc, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlSetField("CodicePagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                            sqlDB.sqlSetField("Importo", aggTotaleRiga - TotaleRiga, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlSetField("Ticket", 1, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlSetField("TicketQnt", 1, clsSqlDB.sqlTipoDati.Numerico)

                            sqlDB.sqlInsert(False)

                            sqlDB = New clsSqlDB
                            sqlDB.sqlConnection = connRemoteDB
                            sqlDB.sqlTable = "Documenti_Pagamenti"
                            sqlDB.sqlSetField("id_doc", id_doc, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlSetField("CodicePagamento", 1, clsSqlDB.sqlTipoDati.Testo)
                            sqlDB.sqlSetField("Importo", Math.Abs(dblBuoniPasto), clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlInsert(False)

                            sqlDB = New clsSqlDB
                            sqlDB.sqlConnection = connRemoteDB
                            sqlDB.sqlTable = "Documenti_Pagamenti"
                            sqlDB.sqlSetField("id_doc", id_doc, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlSetField("CodicePagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                            sqlDB.sqlSetField("Importo", aggTotaleRiga - TotaleRiga, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlInsert(False)

                        Else
                            ' When only BuoniPasto is positive, a ticket row for the whole line
                            ' sum is added before the plain row below.
                            If dblABUONO > 0 Then 'se ho solo Buono pasto suddivido

                                sqlDB = New clsSqlDB
                                sqlDB.sqlConnection = connRemoteDB
                                sqlDB.sqlTable = "Documenti_Pagamenti"
                                sqlDB.sqlSetField("id_doc", id_doc, clsSqlDB.sqlTipoDati.Numerico)
                                sqlDB.sqlSetField("CodicePagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                                sqlDB.sqlSetField("Importo", aggTotaleRiga, clsSqlDB.sqlTipoDati.Numerico)
                                sqlDB.sqlSetField("Ticket", 1, clsSqlDB.sqlTipoDati.Numerico)
                                sqlDB.sqlSetField("TicketQnt", 1, clsSqlDB.sqlTipoDati.Numerico)
                                sqlDB.sqlInsert(False)

                            End If
                            ' The plain payment row for the whole line sum is written whenever the
                            ' three-row branch above is not taken, with or without vouchers.
                            sqlDB = New clsSqlDB
                            sqlDB.sqlConnection = connRemoteDB
                            sqlDB.sqlTable = "Documenti_Pagamenti"
                            sqlDB.sqlSetField("id_doc", id_doc, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlSetField("CodicePagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                            sqlDB.sqlSetField("Importo", aggTotaleRiga, clsSqlDB.sqlTipoDati.Numerico)
                            sqlDB.sqlInsert(False)
                        End If


                        ' The kind written here matches the kind read for the cut-off, 'D' or 'T'.
                        Dim strTipoAggiornamento As String = "D"

                        If bolTraining Then strTipoAggiornamento = "T"


                        ' One entry per imported document; the next run reads the newest
                        ' data_cancellazione from these entries as its cut-off.
                        sqlDB = New clsSqlDB
                        sqlDB.sqlConnection = connRemoteDB
                        sqlDB.sqlTable = "LogCancellazioni"
                        sqlDB.sqlSetField("data_cancellazione", DocTest_PosMaster("DataCancellazione").ToString, clsSqlDB.sqlTipoDati.Testo)
                        sqlDB.sqlSetField("tipo", strTipoAggiornamento, clsSqlDB.sqlTipoDati.Testo)
                        sqlDB.sqlInsert(False)

                    End If


                End If
                ' The icon is refreshed for every header past the date filter, duplicates
                ' included.
                myForm.eventSetIcon(iconaSync.Lavorazione)
            End If
        Next

        If Rec_POSMASTER.Rows.Count > 0 Then myForm.eventSetLog(Now & " - Fine Importazione Tabella Documenti Ripristinati, Cancellati e Convertiti")

        ' The mismatch log replaces any earlier log_posmaster.txt and is written only when at
        ' least one mismatch was found.
        If strLog & "" <> String.Empty Then My.Computer.FileSystem.WriteAllText(m_Local_Dir_Temp & "log_posmaster.txt", strLog, False)

        ' Only the three Access tables are released here.
        Rec_POSMASTER.Dispose()
        Rec_DB_ITEM_CORPO.Dispose()
        Rec_Reparti.Dispose()

        Return True

    End Function

#End Region


End Module
