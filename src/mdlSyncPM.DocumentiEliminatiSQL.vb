' Copies documents that the POS Access database marks as cancelled, restored or converted into the
' remote tables Documenti, Documenti_Item and Documenti_Pagamenti. Each imported document is also
' recorded in LogCancellazioni. The newest LogCancellazioni date for the run type sets the lower
' bound of the next selection, so each call picks up only cancellations made after the last one
' logged. Headers and their lines come from oConn, and department names come from oConnBase.
' Client, article and payment-type matches use tables loaded once through getDataTable and
' searched in memory with DataTable.Select.
Imports OfficeOpenXml
Imports Newtonsoft
Imports Newtonsoft.Json

Partial Module mdlSyncPM

#Region "IMPORT DATI DA POSMASTER"

#Region "DOCUMENTI CANCELLATI SQL"

#End Region

#End Region
    ''' <summary>
    ''' Returns True at once when no newer cancelled header exists, and False after processing any
    ''' rows. bolTraining chooses the 'T' log type instead of 'D'. The connections are only read
    ''' through, never reassigned.
    ''' </summary>
    Private Function ImportPosMasterDocumentiEliminatiSQL(ByRef oConn As OleDb.OleDbConnection, ByRef oConnBase As OleDb.OleDbConnection, Optional ByVal bolTraining As Boolean = False) As Boolean

        ' Replaced by a fresh clsSqlDB before every insert or update below, so each statement gets
        ' its own table and field set.
        Dim mySqlDB As New clsSqlDB
        ' Counts only distinct document keys, so the progress figure can stay below dtr.Rows.Count
        ' when duplicate headers are skipped.
        Dim countDoc As Integer = 0
        ' Collects one line per document whose line total differs from its header amount. It is
        ' written to log_posmaster.txt at the end.
        Dim reportErrori As String = String.Empty
        Dim sqlQuery As String = String.Empty
        ' With no log row this default stays, so on a first run every transferred document with a
        ' non-empty Cancellato value qualifies.
        Dim data_ultimo_file_processato As String = "01/01/1900"
        ' Clients, articles and payment types are loaded whole once and matched per row in memory,
        ' not queried per document.
        Dim dt_clienti = getDataTable("SELECT * FROM Clienti", "Table", False)
        Dim dt_articoli = getDataTable("SELECT * FROM Articoli", "Table", False)
        Dim dt_modipagamento = getDataTable("SELECT * FROM Tipo_Pagamenti", "Table", False)
        Dim dt_external_file_process As New DataTable
        ' 'D' and 'T' keep separate watermarks for normal and training runs. The same letter is
        ' written back when each document is logged.
        If Not bolTraining Then
            dt_external_file_process = getDataTable("SELECT TOP 1 * FROM LogCancellazioni WHERE tipo='D' ORDER BY data_cancellazione DESC ", "Table", False)
        Else
            dt_external_file_process = getDataTable("SELECT TOP 1 * FROM LogCancellazioni WHERE tipo='T' ORDER BY data_cancellazione DESC ", "Table", False)
        End If
        ' Seconds are dropped here, and CDate later parses this dd/MM/yyyy text back under the
        ' current culture to build both filters.
        If dt_external_file_process.Rows.Count > 0 Then data_ultimo_file_processato = CDate(dt_external_file_process.Rows(0)("data_cancellazione").ToString).ToString("dd/MM/yyyy HH:mm")
        ' The filter compares text formatted as yyyy/MM/dd HH:mm, whose text order is the date
        ' order. Only documents cancelled in a later minute than the last logged one are selected.
        sqlQuery = "SELECT * FROM DocumentiTesta WHERE (DocumentiTesta.Trasferito=1) " &
            "AND (DocumentiTesta.Cancellato <> '') AND Format(DocumentiTesta.DataCancellazione,'yyyy/MM/dd HH:mm') > '" & CDate(data_ultimo_file_processato).ToString("yyyy/MM/dd HH:mm") & "'"
        ' Chronological order means that among headers sharing a date and number, the one with the
        ' lowest IdChiusura is met first and is the one imported.
        sqlQuery = sqlQuery & " ORDER BY Data, NumeroDocumento, IdChiusura"
        ' The header query runs on the Access connection oConn.
        Dim dtr As DataTable = getAccessDataTable(oConn, sqlQuery, False)
        ' All line rows for the same selection are loaded in one query and split per header later.
        ' Rows with Tipo 2, 5 or 18 and 'Sub Totale' rows never become items and never count
        ' towards the line total.
        Dim dtr_dettaglio As DataTable = getAccessDataTable(oConn, "SELECT DocumentiCorpo.* " &
                                                            " FROM DocumentiCorpo " &
                                                            " INNER JOIN DocumentiTesta On DocumentiTesta.IDChiusura=DocumentiCorpo.IDChiusura " &
                                                            " WHERE (DocumentiTesta.Trasferito = 1) " &
                                                            " AND (DocumentiTesta.Cancellato <> '') AND Format(DocumentiTesta.DataCancellazione,'yyyy/MM/dd HH:mm') > '" & CDate(data_ultimo_file_processato).ToString("yyyy/MM/dd HH:mm") & "' " &
                                                            " AND (Tipo<>2) And (Tipo <> 5) And (Tipo <> 18) " &
                                                           " AND (DescrizioneB<>'Sub Totale')", False)
        ' Used only to turn a line's IDReparto into the department description stored in
        ' GuidReparto.
        Dim dtr_reparti As DataTable = getAccessDataTable(oConnBase, "SELECT * FROM Reparti", False)

        ' Declared outside the loop, so once set these apply to every later header.
        ' datachiusuracassaPosMaster starts at DateTime's default, year 1.
        Dim idchiusuracasaPosMaster As Long = 0
        Dim datachiusuracassaPosMaster As DateTime
        ' Used as a set keyed by chiaveDocumento for the duplicate check.
        Dim collNumeroDocumento As New Collection

        If dtr.Rows.Count = 0 Then
            Return True
        Else

            ' Only the count matters. It is used to tell whether the batch holds more than one
            ' header numbered 1.
            Dim r_Scontrini_Head As DataRow() = dtr.Select("NumeroDocumento=1")
            If dtr.Rows.Count > 0 Then myForm.eventSetLog(Now & " - Importazione Documenti Ripristinati, Cancellati e Convertiti ")

            For Each r As DataRow In dtr.Rows
                Dim Quantita As Int32 = 0
                Dim NumeroDocumentoCurr As Int64 = 0
                Dim ImportoTotale As Decimal = 0
                Dim ImportoTotleRiga As Decimal = 0
                Dim Reparto As String = String.Empty
                Dim TipoCancellazione As String = String.Empty

                ' Duplicate key for a header. Date 05/03/24 14:30:15 with number 7 gives
                ' "050324143015_7". Rows whose key is already in the collection are skipped
                ' entirely.
                Dim chiaveDocumento As String = CDate(r("Data").ToString).ToString("ddMMyyHHmmss") & "_" & r("NumeroDocumento").ToString
                ' Collection.Contains tests the key. The key is added before any insert, so a
                ' header that later fails still blocks its duplicates.
                If Not collNumeroDocumento.Contains(chiaveDocumento) Then
                    collNumeroDocumento.Add(chiaveDocumento, chiaveDocumento)
                    countDoc = countDoc + 1
                    myForm.eventSetLog(" Import Documenti Ripristinati, Cancellati e Convertiti : " & countDoc & "/" & dtr.Rows.Count)
                    TipoCancellazione = r("Cancellato").ToString
                    ' Numeric filter without quotes, matching this header's IDChiusura in the
                    ' preloaded line table.
                    Dim dtr_dettaglio_nr As DataRow() = dtr_dettaglio.Select("IDChiusura=" & r("IDChiusura").ToString)

                    ' The code returned is compared below with "SCO" and "SCA" to drive the
                    ' closure and zero-amount rules.
                    Reparto = geDocumentoPosMaster(r("TipoDocumento").ToString)

                    mySqlDB = New clsSqlDB
                    mySqlDB.sqlConnection = connRemoteDB
                    mySqlDB.sqlTable = "Documenti"
                    ' id_cassa is always 1.
                    mySqlDB.sqlSetField("id_cassa", "1", clsSqlDB.sqlTipoDati.Numerico)
                    NumeroDocumentoCurr = Val(r("NumeroDocumento").ToString)
                    ' A header numbered 1 of type SCO, in a batch with several number-1 headers,
                    ' fetches a new value from getNumeroChiusuraCassa. It also takes that header's
                    ' day as the closure date. Both stay in force for the following headers.
                    If NumeroDocumentoCurr = 1 And Reparto = "SCO" And r_Scontrini_Head.Length > 1 Then
                        idchiusuracasaPosMaster = getNumeroChiusuraCassa(connRemoteDB)
                        ' ToShortDateString followed by CDate strips the time, leaving midnight of
                        ' the document day.
                        datachiusuracassaPosMaster = CDate(CDate(r("Data")).ToShortDateString)
                    End If
                    mySqlDB.sqlSetField("numero", NumeroDocumentoCurr, clsSqlDB.sqlTipoDati.Numerico)

                    mySqlDB.sqlSetField("tipoDocumento", Reparto, clsSqlDB.sqlTipoDati.Testo)


                    ' Stays 0 when Pagamento is empty or no description matches.
                    Dim tipoPagamento As Integer = 0
                    If r("Pagamento").ToString <> "" Then
                        Dim dtr_pagamento() As DataRow
                        ' Any Pagamento containing TICKET, in any case, takes the first payment
                        ' type whose description contains TICKET. Other values need an exact
                        ' match, with quotes doubled for the Select filter.
                        If r("Pagamento").ToString.ToUpper.Contains("TICKET") Then
                            dtr_pagamento = dt_modipagamento.Select("Descrizione LIKE '%TICKET%'")
                        Else
                            dtr_pagamento = dt_modipagamento.Select("Descrizione='" & r("Pagamento").ToString.ToUpper.Replace("'", "''") & "'")
                        End If

                        If dtr_pagamento.Length > 0 Then tipoPagamento = CInt(dtr_pagamento(0)("Codice"))
                    End If
                    ' Any positive BuoniPasto value overrides the matched type with code 5.
                    If Val(r("BuoniPasto").ToString) > 0 Then
                        tipoPagamento = 5
                    End If

                    mySqlDB.sqlSetField("tipoPagamento", tipoPagamento, clsSqlDB.sqlTipoDati.Numerico)
                    ' Pagato is always 1, and Corrispettivo, Imponibile, Aliquota and Iva are
                    ' always written as zero.
                    mySqlDB.sqlSetField("Pagato", "1", clsSqlDB.sqlTipoDati.Numerico)
                    mySqlDB.sqlSetField("Corrispettivo", "0", clsSqlDB.sqlTipoDati.Numerico)
                    mySqlDB.sqlSetField("Imponibile", "0", clsSqlDB.sqlTipoDati.Numerico)
                    mySqlDB.sqlSetField("Aliquota", "0", clsSqlDB.sqlTipoDati.Numerico)
                    mySqlDB.sqlSetField("Iva", "0", clsSqlDB.sqlTipoDati.Numerico)
                    mySqlDB.sqlSetField("Coperti", r("Coperti").ToString, clsSqlDB.sqlTipoDati.Numerico)

                    ' Cancellato values C, R or U, in any case, negate the amount; other values
                    ' keep its sign. For example, ImportoDocumento 12.50 with "c" gives Totale
                    ' -12.50.
                    If TipoCancellazione.ToString.ToUpper = "C" Or TipoCancellazione.ToString.ToUpper = "R" Or TipoCancellazione.ToString.ToUpper = "U" Then
                        ImportoTotale = -CDec(r("ImportoDocumento").ToString)
                    Else
                        ImportoTotale = CDec(r("ImportoDocumento").ToString)
                    End If
                    ' SCA documents get a zero total, matching the zeroed prices and amounts of
                    ' their lines.
                    If Reparto = "SCA" Then ImportoTotale = 0

                    mySqlDB.sqlSetField("Totale", ImportoTotale, clsSqlDB.sqlTipoDati.Numerico)
                    ' The closure number is set only by an earlier qualifying SCO header, so
                    ' headers before it fall back to the date form.
                    If idchiusuracasaPosMaster = 0 Then
                        ' Without a closure number, the date as yyyyMMdd. For example, 5 March
                        ' 2024 gives 20240305.
                        mySqlDB.sqlSetField("ChiusuraCassa", CDate(r("Data")).ToString("yyyyMMdd"), clsSqlDB.sqlTipoDati.Numerico)
                    Else
                        mySqlDB.sqlSetField("ChiusuraCassa", idchiusuracasaPosMaster, clsSqlDB.sqlTipoDati.Numerico)
                    End If


                    ' A year below 2001 means no closure date has been set yet, because the
                    ' default is year 1. The document's own day is used instead.
                    If datachiusuracassaPosMaster.Year < 2001 Then
                        mySqlDB.sqlSetField("ChiusuraCassaData", CDate(r("Data")).ToShortDateString, clsSqlDB.sqlTipoDati.DataOra)
                    Else
                        mySqlDB.sqlSetField("ChiusuraCassaData", datachiusuracassaPosMaster, clsSqlDB.sqlTipoDati.DataOra)
                    End If
                    ' Date and time are stored as text in the current culture's short formats.
                    mySqlDB.sqlSetField("data", CDate(r("Data")).ToShortDateString, clsSqlDB.sqlTipoDati.Testo)
                    mySqlDB.sqlSetField("ora", CDate(r("Data")).ToShortTimeString, clsSqlDB.sqlTipoDati.Testo)

                    ' A positive IDCliente is matched to a client by GuidCloud. No match, or a
                    ' zero ID, stores 0.
                    If CDbl(r("IDCliente").ToString) > 0 Then


                        Dim dtr_cliente() As DataRow = dt_clienti.Select("GuidCloud='" & r("IDCliente").ToString & "'")
                        If dtr_cliente.Length > 0 Then
                            mySqlDB.sqlSetField("id_cli", dtr_cliente(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        Else
                            mySqlDB.sqlSetField("id_cli", 0, clsSqlDB.sqlTipoDati.Numerico)
                        End If
                    Else
                        mySqlDB.sqlSetField("id_cli", 0, clsSqlDB.sqlTipoDati.Numerico)
                    End If

                    mySqlDB.sqlSetField("id_pre", "0", clsSqlDB.sqlTipoDati.Numerico)
                    mySqlDB.sqlSetField("id_tav", r("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    ' Case-sensitive substring test on the table alias.
                    If r("AliasTavolo").ToString.Contains("ASPORTO") Then
                        mySqlDB.sqlSetField("asporto", True, clsSqlDB.sqlTipoDati.Booleano)
                    Else
                        mySqlDB.sqlSetField("asporto", False, clsSqlDB.sqlTipoDati.Booleano)
                    End If

                    mySqlDB.sqlSetField("GuidRicevutaFiscale", String.Empty, clsSqlDB.sqlTipoDati.Testo)
                    mySqlDB.sqlSetField("id_usr", r("IDOperatoreChiusura").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    mySqlDB.sqlSetField("Note", r("NotaDoc").ToString, clsSqlDB.sqlTipoDati.Testo)
                    ' id_poi comes from the application setting KeyPOS.
                    mySqlDB.sqlSetField("id_poi", My.Settings.KeyPOS, clsSqlDB.sqlTipoDati.Testo)
                    mySqlDB.sqlSetField("postazione", r("postazioneDOC").ToString, clsSqlDB.sqlTipoDati.Testo)
                    ' The raw DataCancellazione text is stored here and in LogCancellazioni. That
                    ' logged value feeds the next run's date filter.
                    mySqlDB.sqlSetField("DataCancellazione", r("DataCancellazione").ToString, clsSqlDB.sqlTipoDati.Testo)
                    mySqlDB.sqlSetField("IdOperatoreCancellazione", r("IDOperatoreCancellazione").ToString, clsSqlDB.sqlTipoDati.Testo)
                    mySqlDB.sqlSetField("TipoCancellazione", TipoCancellazione, clsSqlDB.sqlTipoDati.Testo)

                    ' An insert error is only logged and the loop carries on. Lines, payments and
                    ' the log entry are written only when sqlID returns a positive ID.
                    mySqlDB.sqlInsert(False)
                    Dim idDoc As Long = mySqlDB.sqlID
                    If mySqlDB.sqlErrorNumber <> 0 Then
                        myForm.eventSetLog(Now & " - Errore " & mySqlDB.sqlErrorDescription)
                    End If

                    If idDoc > 0 Then
                        ' Raw header amounts, unsigned. ImportoDocumento and ImportoBP choose the
                        ' payment branch below, and the absolute document amount is written in
                        ' that branch.
                        Dim ImportoDocumento As Decimal = CDec(r("ImportoDocumento").ToString)
                        Dim ImportoBP As Decimal = CDec(r("BuoniPasto").ToString)
                        Dim ImportoAbbuoni As Decimal = CDec(r("Abbuoni").ToString)
                        Dim ImportoSconti As Decimal = CDec(r("Sconti").ToString)


                        ' Each selected line becomes one Documenti_Item row that points to the new
                        ' document through id_rif.
                        For i As Int32 = 0 To dtr_dettaglio_nr.Length - 1

                            Dim Quantita_r As Decimal = 0D
                            Dim Prezzo_r As Decimal = 0D
                            Dim Importo_r As Decimal = 0D
                            Dim idArt As Int64 = 0
                            mySqlDB = New clsSqlDB
                            mySqlDB.sqlConnection = connRemoteDB
                            mySqlDB.sqlTable = "Documenti_Item"
                            mySqlDB.sqlSetField("id_rif", idDoc, clsSqlDB.sqlTipoDati.Numerico)


                            ' A positive Codice is matched to an article by GuidCloud. Otherwise
                            ' idArt stays 0, which also skips the stock movement below.
                            If CDbl(dtr_dettaglio_nr(i)("Codice").ToString) > 0 Then
                                Dim dtr_articolo() As DataRow = dt_articoli.Select("GuidCloud='" & dtr_dettaglio_nr(i)("Codice").ToString & "'")
                                If dtr_articolo.Length > 0 Then
                                    idArt = CLng(dtr_articolo(0)("id_sys").ToString)
                                    mySqlDB.sqlSetField("id_art", idArt, clsSqlDB.sqlTipoDati.Numerico)
                                Else
                                    mySqlDB.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
                                End If
                            Else
                                mySqlDB.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
                            End If

                            mySqlDB.sqlSetField("id_rep", dtr_dettaglio_nr(i)("IDReparto").ToString, clsSqlDB.sqlTipoDati.Numerico)
                            ' The line's own ID is stored in GuidCloud.
                            mySqlDB.sqlSetField("GuidCloud", dtr_dettaglio_nr(i)("ID").ToString, clsSqlDB.sqlTipoDati.Numerico)
                            ' Val turns a non-numeric IDReparto into 0 before the lookup. A
                            ' missing department stores "*Reparto Assente*".
                            Dim dtr_filtro() As DataRow = dtr_reparti.Select("IDReparto=" & Val(dtr_dettaglio_nr(i)("IDReparto").ToString))
                            If dtr_filtro.Length > 0 Then
                                mySqlDB.sqlSetField("GuidReparto", dtr_filtro(0)("Descrizione").ToString, clsSqlDB.sqlTipoDati.Testo)
                            Else
                                mySqlDB.sqlSetField("GuidReparto", "*Reparto Assente*", clsSqlDB.sqlTipoDati.Testo)
                            End If
                            ' Lines described PAREGGIATORE, in any case, are stored under the
                            ' fixed name "Credito Buono Pasto".
                            If dtr_dettaglio_nr(i)("DescrizioneB").ToString.ToUpper = "PAREGGIATORE" Then
                                mySqlDB.sqlSetField("articolo", "Credito Buono Pasto", clsSqlDB.sqlTipoDati.Testo)
                            Else
                                mySqlDB.sqlSetField("articolo", dtr_dettaglio_nr(i)("DescrizioneB").ToString, clsSqlDB.sqlTipoDati.Testo)
                            End If

                            mySqlDB.sqlSetField("Descrizione", dtr_dettaglio_nr(i)("DescrizioneN").ToString, clsSqlDB.sqlTipoDati.Testo)


                            ' The quantity and price are kept only when their product equals
                            ' ImportoCalcolato exactly. Otherwise the line becomes one unit priced
                            ' at the whole amount. For example, 3 × 2.00 with ImportoCalcolato
                            ' 5.40 is stored as quantity 1, price 5.40, amount 5.40.
                            If CDec(dtr_dettaglio_nr(i)("ImportoCalcolato").ToString) = CDec(dtr_dettaglio_nr(i)("Quantita").ToString) * CDec(dtr_dettaglio_nr(i)("Prezzo").ToString) Then
                                Quantita_r = CDec(dtr_dettaglio_nr(i)("Quantita").ToString)
                                Prezzo_r = CDec(dtr_dettaglio_nr(i)("Prezzo").ToString)
                                Importo_r = CDec(dtr_dettaglio_nr(i)("ImportoCalcolato").ToString)
                            Else
                                Quantita_r = 1D
                                Prezzo_r = CDec(dtr_dettaglio_nr(i)("ImportoCalcolato").ToString)
                                Importo_r = CDec(dtr_dettaglio_nr(i)("ImportoCalcolato").ToString)
                            End If
                            ' SCA lines keep their quantity but get zero price and amount.
                            If Reparto = "SCA" Then
                                Prezzo_r = 0
                                Importo_r = 0
                            End If
                            mySqlDB.sqlSetField("quantita", Quantita_r, clsSqlDB.sqlTipoDati.Numerico)
                            ' Same sign rule as the header: C, R and U store negative price and
                            ' amount, while quantity stays positive.
                            If TipoCancellazione.ToString.ToUpper = "C" Or TipoCancellazione.ToString.ToUpper = "R" Or TipoCancellazione.ToString.ToUpper = "U" Then
                                mySqlDB.sqlSetField("prezzo", -Prezzo_r, clsSqlDB.sqlTipoDati.Numerico)
                                mySqlDB.sqlSetField("importo", -Importo_r, clsSqlDB.sqlTipoDati.Numerico)
                            Else
                                mySqlDB.sqlSetField("prezzo", Prezzo_r, clsSqlDB.sqlTipoDati.Numerico)
                                mySqlDB.sqlSetField("importo", Importo_r, clsSqlDB.sqlTipoDati.Numerico)
                            End If


                            mySqlDB.sqlSetField("iva", dtr_dettaglio_nr(i)("AliquotaRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlSetField("variante", False, clsSqlDB.sqlTipoDati.Booleano)
                            mySqlDB.sqlSetField("note", "", clsSqlDB.sqlTipoDati.Testo)
                            mySqlDB.sqlSetField("id_usr_item", dtr_dettaglio_nr(i)("OperatoreRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlSetField("OraRiga", dtr_dettaglio_nr(i)("OraRiga").ToString, clsSqlDB.sqlTipoDati.Testo)
                            mySqlDB.sqlInsert(False)
                            ' Accumulated with the same sign as Totale, so the two are comparable
                            ' after the loop.
                            If TipoCancellazione.ToString.ToUpper = "C" Or TipoCancellazione.ToString.ToUpper = "R" Or TipoCancellazione.ToString.ToUpper = "U" Then
                                ImportoTotleRiga += -Importo_r
                            Else
                                ImportoTotleRiga += Importo_r
                            End If

                            ' Only C, R or U cancellations with a matched article call
                            ' SalvaMovimentiArticoli. The call uses "C" and "CAN", the current
                            ' time, and the unsigned price and quantity.
                            If idArt > 0 Then

                                If TipoCancellazione.ToString.ToUpper = "C" Or TipoCancellazione.ToString.ToUpper = "R" Or TipoCancellazione.ToString.ToUpper = "U" Then
                                    SalvaMovimentiArticoli("C", Now, NumeroDocumentoCurr, Reparto, idArt, String.Empty, 0D, Prezzo_r, Quantita_r,
                                                   String.Empty, String.Empty, 0L, "CAN", False, "", True)
                                End If

                            End If


                        Next
                        ' Compared as text rounded to two decimals. On a mismatch the report gains
                        ' a line, and the stored Totale is overwritten with the line sum for this
                        ' id_sys. The local ImportoTotale keeps the header value for the payment
                        ' rows below.
                        If FormatNumber(ImportoTotleRiga, 2) <> FormatNumber(ImportoTotale, 2) Then
                            reportErrori &= "ID: " & r("IDChiusura").ToString & "; Doc: " & ImportoTotale & "--- Rig: " & ImportoTotleRiga & vbCrLf
                            mySqlDB = New clsSqlDB
                            mySqlDB.sqlConnection = connRemoteDB
                            mySqlDB.sqlTable = "Documenti"
                            mySqlDB.sqlSetField("Totale", ImportoTotleRiga, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlSetWhere("id_sys", idDoc, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlUpdate(False)
                        End If

                        ' The voucher part is the line sum less the document amount, both signed as
                        ' stored, so a cancelled document gives a negative voucher part.
                        If ImportoDocumento > 0 And ImportoBP > 0 Then
                            ' A positive document amount with vouchers gives three payment rows.
                            ' For example, lines summing to 20 with a document amount of 15 give a
                            ' ticket row of 5 under code 5, a row of 15 under code 1, and another
                            ' row of 5 under code 5.
                            mySqlDB = New clsSqlDB
                            mySqlDB.sqlConnection = connRemoteDB
                            mySqlDB.sqlTable = "Documenti_Pagamenti"
                            mySqlDB.sqlSetField("id_doc", idDoc, clsSqlDB.sqlTipoDati.Numerico)
                            ' The payment code is sent with the text data type, though it holds a
                            ' number.
                            mySqlDB.sqlSetField("CodicePagamento", tipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                            mySqlDB.sqlSetField("Importo", ImportoTotleRiga - ImportoTotale, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlSetField("Ticket", 1, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlSetField("TicketQnt", 1, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlInsert(False)


                            mySqlDB = New clsSqlDB
                            mySqlDB.sqlConnection = connRemoteDB
                            mySqlDB.sqlTable = "Documenti_Pagamenti"
                            mySqlDB.sqlSetField("id_doc", idDoc, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlSetField("CodicePagamento", 1, clsSqlDB.sqlTipoDati.Testo)
                            mySqlDB.sqlSetField("Importo", Math.Abs(ImportoDocumento), clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlInsert(False)

                            mySqlDB = New clsSqlDB
                            mySqlDB.sqlConnection = connRemoteDB
                            mySqlDB.sqlTable = "Documenti_Pagamenti"
                            mySqlDB.sqlSetField("id_doc", idDoc, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlSetField("CodicePagamento", tipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                            mySqlDB.sqlSetField("Importo", ImportoTotleRiga - ImportoTotale, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlInsert(False)

                        Else
                            ' Without a positive document amount, vouchers still add a ticket row
                            ' carrying the full line sum.
                            If ImportoBP > 0 Then
                                mySqlDB = New clsSqlDB
                                mySqlDB.sqlConnection = connRemoteDB
                                mySqlDB.sqlTable = "Documenti_Pagamenti"
                                mySqlDB.sqlSetField("id_doc", idDoc, clsSqlDB.sqlTipoDati.Numerico)
                                mySqlDB.sqlSetField("CodicePagamento", tipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                                mySqlDB.sqlSetField("Importo", ImportoTotleRiga, clsSqlDB.sqlTipoDati.Numerico)
                                mySqlDB.sqlSetField("Ticket", 1, clsSqlDB.sqlTipoDati.Numerico)
                                mySqlDB.sqlSetField("TicketQnt", 1, clsSqlDB.sqlTipoDati.Numerico)
                                mySqlDB.sqlInsert(False)
                            End If
                            ' Always written in this branch, again for the full line sum under
                            ' tipoPagamento.
                            mySqlDB = New clsSqlDB
                            mySqlDB.sqlConnection = connRemoteDB
                            mySqlDB.sqlTable = "Documenti_Pagamenti"
                            mySqlDB.sqlSetField("id_doc", idDoc, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlSetField("CodicePagamento", tipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                            mySqlDB.sqlSetField("Importo", ImportoTotleRiga, clsSqlDB.sqlTipoDati.Numerico)
                            mySqlDB.sqlInsert(False)


                        End If
                        ' Writes back the same type letter that was read for the starting date.
                        Dim tipoCancellazioneSalva = "D"
                        If bolTraining Then tipoCancellazioneSalva = "T"
                        mySqlDB = New clsSqlDB
                        mySqlDB.sqlConnection = connRemoteDB
                        mySqlDB.sqlTable = "LogCancellazioni"
                        ' One log row per imported document. The latest DataCancellazione becomes
                        ' the next run's lower bound. Documents whose insert returned no ID are
                        ' not logged.
                        mySqlDB.sqlSetField("data_cancellazione", r("DataCancellazione").ToString, clsSqlDB.sqlTipoDati.Testo)
                        mySqlDB.sqlSetField("tipo", tipoCancellazioneSalva, clsSqlDB.sqlTipoDati.Testo)

                        mySqlDB.sqlInsert(False)

                    End If
                End If
                ' Runs for every header, including skipped duplicates.
                myForm.eventSetIcon(iconaSync.Lavorazione)
            Next

            If dtr.Rows.Count > 0 Then myForm.eventSetLog(Now & " - Fine Importazione Tabella Documenti Ripristinati, Cancellati e Convertiti")
            If reportErrori <> String.Empty Then
                ' The file is overwritten, not appended, and only when mismatches were found.
                ' Otherwise an earlier report stays as it was.
                My.Computer.FileSystem.WriteAllText(m_Local_Dir_Temp & "log_posmaster.txt", reportErrori, False)
            End If


            ' Only the three Access result tables are disposed here.
            dtr.Dispose()
            dtr_dettaglio.Dispose()
            dtr_reparti.Dispose()
            ' Reached after any processing, whatever the individual inserts returned.
            Return False
        End If

    End Function

End Module
