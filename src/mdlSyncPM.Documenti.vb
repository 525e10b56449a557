' Copies closed sales documents from a local Access database into the remote database, one header
' with its lines and payments at a time. ImportPosMasterDocumenti first loads lookup tables for
' customers, articles, payment types and departments. It then walks the unsent headers in date and
' number order and inserts a Documenti row. Each matching line goes to Documenti_Item, with stock
' movements and audit logs where they apply, and the payment rows go to Documenti_Pagamenti. The
' header is then flagged as sent locally, so it is not read again on later runs. Totals that do
' not match are collected and written to a text file at the end.
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Math
Imports System.IO
Imports System.IO.Compression
Imports OfficeOpenXml
Imports Newtonsoft.Json

Partial Module mdlSyncPM

#Region "Variabili public"
    ''' <summary>
    ''' Icon state passed to myForm.eventSetIcon after each header row is handled, whether or not it
    ''' was imported.
    ''' </summary>
    Public Enum iconaSync
        Lavorazione = 2
    End Enum
#End Region

#Region "FUNZIONI"

    ''' <summary>
    ''' oConn is the Access source for headers and lines, and oConnBase supplies the department
    ''' table. All writes go to connRemoteDB. bolTraining changes only the wording of the start and
    ''' end log lines, not what is read or written.
    ''' </summary>
    Private Function ImportPosMasterDocumenti(ByRef oConn As OleDbConnection, ByRef oConnBase As OleDbConnection, Optional ByVal bolTraining As Boolean = False) As Boolean
        Dim oDB As New clsSqlDB
        Dim strTable As String = "Documenti"
        Dim lngTot As Integer = 0
        Dim strNoteErrore As String = String.Empty
        Dim strFilter As String = String.Empty
        ' The query keeps only rows whose year is strictly greater than this value, so with 2021
        ' the first year imported is 2022.
        Dim lngYear As Integer = 2021
        ' From here on, any runtime error skips the failing statement and carries on with the next
        ' one. A failed conversion therefore leaves its variable at the value it already had
        ' instead of stopping the import.
        On Error Resume Next
        ' These three tables are read once and searched in memory with DataTable.Select for every
        ' header and line, which avoids one query per row.
        Dim oDtClienti As DataTable = getDataTable("SELECT * FROM Clienti", "Table", False)
        Dim oDtArticoli As DataTable = getDataTable("SELECT * FROM Articoli", "Table", False)
        Dim oDtTipPagamento As DataTable = getDataTable("SELECT * FROM Tipo_Pagamenti", "Table", False)

        '--------------------
        '--- DocumentiTesta
        '--------------------
        strFilter = "SELECT * FROM DocumentiTesta WHERE (DocumentiTesta.Trasferito<>1) AND YEAR(Data)>" & lngYear
        ' Sorting by date and then by document number means the rows with NumeroDocumento 1 come
        ' at the start of each day. The cash-closing number is picked up there and then reused by
        ' the rows that follow.
        strFilter += " ORDER BY Data, NumeroDocumento, IdChiusura"
        Dim oDtTesta As DataTable = getAccessDataTable(oConn, strFilter, False)
        ' Lines are read with the same header filter and joined on IDChiusura, leaving out line
        ' types 2, 5 and 18 and the 'Sub Totale' rows. The header loop finds its own lines by
        ' selecting on IDChiusura.
        Dim oDtCorpo As DataTable = getAccessDataTable(oConn, "SELECT DocumentiCorpo.* FROM DocumentiCorpo INNER JOIN DocumentiTesta On DocumentiTesta.IDChiusura=DocumentiCorpo.IDChiusura " _
                                                          & "WHERE (DocumentiTesta.Trasferito<>1) AND YEAR(DocumentiTesta.Data)>" & lngYear & " AND  (Tipo<>2) And (Tipo <> 5) And (Tipo <> 18) AND (DescrizioneB<>'Sub Totale')", False)
        ' Department names come from the base connection, not from the document database.
        Dim oDtReparti As DataTable = getAccessDataTable(oConnBase, "SELECT * FROM Reparti", False)
        Dim lngNumeroChiusuraCassa As Long = 0
        Dim dtChiusuraCassaData As Date
        ' Keys already imported in this run, used as both item and key of the Collection so that
        ' Contains can test them.
        Dim collCodici As New Collection
        Dim strCodice As String
        ' The number of headers numbered 1 decides whether the remote cash-closing number is
        ' fetched; it must be more than one.
        Dim oRowsChiusure As DataRow() = oDtTesta.Select("NumeroDocumento=1")

        ' The log line is written only when there is at least one header to import.
        If bolTraining = False Then
            If oDtTesta.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Importazione Tabella " & strTable)
        Else
            If oDtTesta.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Importazione Tabella Training")
        End If
        For Each oRowTesta As DataRow In oDtTesta.Rows
            Dim NumeroDocumento As Long = 0
            Dim ImportoDocumento As Decimal = 0
            Dim ImportoCalcolato As Decimal = 0
            Dim strTipoDocumento As String = String.Empty
            'Mi salvo il codice per effettuare l'importazione una sola volta
            strCodice = CDate(oRowTesta("Data").ToString).ToString("ddMMyyHHmmss") & "_" & oRowTesta("NumeroDocumento").ToString
            ' The key is the date as ddMMyyHHmmss plus the document number. For example, 5 March
            ' 2022 14:30:05 with number 12 gives "050322143005_12". A second header with the same
            ' key is skipped and is not flagged as sent.
            If collCodici.Contains(strCodice) = False Then
                collCodici.Add(strCodice, strCodice)
                lngTot += 1
                myForm.eventSetLog("Import " & strTable & ": " & lngTot & "/" & oDtTesta.Rows.Count)
                Dim oRowsRighe() As DataRow
                ' IDChiusura is joined into the filter as it stands, with no quotes, so it must be
                ' numeric.
                oRowsRighe = oDtCorpo.Select("IDChiusura=" & oRowTesta("IDChiusura").ToString)
                ' The local type is mapped to a code; "SCO" and "SCA" are the only codes this
                ' method treats differently.
                strTipoDocumento = geDocumentoPosMaster(oRowTesta("TipoDocumento").ToString)
                'Save Testata
                oDB = New clsSqlDB
                oDB.sqlConnection = connRemoteDB
                oDB.sqlTable = "Documenti"
                oDB.sqlSetField("id_cassa", "1", clsSqlDB.sqlTipoDati.Numerico)
                NumeroDocumento = Val(oRowTesta("NumeroDocumento").ToString)
                ' lngNumeroChiusuraCassa and dtChiusuraCassaData are declared outside the loop.
                ' Once set, they stay in force for every later header until another SCO document
                ' numbered 1 replaces them.
                If NumeroDocumento = 1 And strTipoDocumento = "SCO" And oRowsChiusure.Length > 1 Then
                    lngNumeroChiusuraCassa = getNumeroChiusuraCassa(connRemoteDB)
                    dtChiusuraCassaData = CDate(CDate(oRowTesta("Data")).ToShortDateString)
                End If
                oDB.sqlSetField("numero", NumeroDocumento, clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("tipoDocumento", strTipoDocumento, clsSqlDB.sqlTipoDati.Testo)
                Dim lngTipoPagamento As Integer = 0
                Dim lngID_Saved As Long
                ' A payment text containing TICKET takes the first type whose description contains
                ' TICKET. Any other text must equal a description exactly once upper-cased, with
                ' single quotes doubled for the Select filter. With no match, the code stays 0.
                If oRowTesta("Pagamento").ToString <> "" Then
                    Dim oRowsTipPagamento As DataRow()
                    If oRowTesta("Pagamento").ToString.Contains("TICKET") Then
                        oRowsTipPagamento = oDtTipPagamento.Select("Descrizione LIKE '%TICKET%'")
                    Else
                        oRowsTipPagamento = oDtTipPagamento.Select("Descrizione='" & oRowTesta("Pagamento").ToString.ToUpper.Replace("'", "''") & "'")
                    End If
                    If oRowsTipPagamento.Length > 0 Then
                        lngTipoPagamento = oRowsTipPagamento(0)("Codice")
                    End If
                End If
                ' Any meal-voucher amount overrides the looked-up payment type with code 5.
                If Val(oRowTesta("BuoniPasto").ToString) > 0 Then lngTipoPagamento = 5
                oDB.sqlSetField("tipoPagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("Pagato", "1", clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("Corrispettivo", "0", clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("Imponibile", "0", clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("Aliquota", "0", clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("Iva", "0", clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("Coperti", oRowTesta("Coperti").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("ImportoNONPagato", CDec(oRowTesta("ImportoNONPagato").ToString), clsSqlDB.sqlTipoDati.Numerico)
                ' For SCA documents the stored total is forced to 0, and every line price and
                ' amount below is zeroed too, so the totals check further down still matches.
                ImportoDocumento = CDec(oRowTesta("ImportoDocumento").ToString)
                If strTipoDocumento = "SCA" Then
                    ImportoDocumento = 0
                End If
                oDB.sqlSetField("Totale", ImportoDocumento, clsSqlDB.sqlTipoDati.Numerico)
                If lngNumeroChiusuraCassa = 0 Then
                    ' The date as yyyyMMdd, e.g. 5 March 2022 gives 20220305 and 15 December 2022
                    ' gives 20221215.
                    oDB.sqlSetField("ChiusuraCassa", CDate(oRowTesta("Data")).ToString("yyyyMMdd"), clsSqlDB.sqlTipoDati.Numerico)
                Else
                    oDB.sqlSetField("ChiusuraCassa", lngNumeroChiusuraCassa, clsSqlDB.sqlTipoDati.Numerico)
                End If
                ' An unset Date has year 1, so until a closing row has been met the closing date
                ' falls back to the document's own date.
                If dtChiusuraCassaData.Year < 2001 Then
                    oDB.sqlSetField("ChiusuraCassaData", CDate(oRowTesta("Data")).ToShortDateString, clsSqlDB.sqlTipoDati.DataOra)
                Else
                    oDB.sqlSetField("ChiusuraCassaData", dtChiusuraCassaData, clsSqlDB.sqlTipoDati.DataOra)
                End If
                oDB.sqlSetField("data", CDate(oRowTesta("Data")).ToShortDateString, clsSqlDB.sqlTipoDati.Testo)
                oDB.sqlSetField("ora", CDate(oRowTesta("Data")).ToShortTimeString, clsSqlDB.sqlTipoDati.Testo)
                ' The customer is linked by matching IDCliente against GuidCloud. When there is no
                ' match, id_cli is stored as 0 rather than left out.
                If oRowTesta("IDCliente").ToString > 0 Then
                    Dim oRowsClienti As DataRow()
                    oRowsClienti = oDtClienti.Select("GuidCloud='" & oRowTesta("IDCliente").ToString & "'")
                    If oRowsClienti.Length > 0 Then
                        oDB.sqlSetField("id_cli", oRowsClienti(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    Else
                        oDB.sqlSetField("id_cli", 0, clsSqlDB.sqlTipoDati.Numerico)
                    End If
                Else
                    oDB.sqlSetField("id_cli", 0, clsSqlDB.sqlTipoDati.Numerico)
                End If
                oDB.sqlSetField("id_pre", "0", clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("id_tav", oRowTesta("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)
                ' A take-away sale is recognised only by the text ASPORTO inside the table alias.
                If oRowTesta("AliasTavolo").ToString.Contains("ASPORTO") Then
                    oDB.sqlSetField("asporto", True, clsSqlDB.sqlTipoDati.Booleano)
                Else
                    oDB.sqlSetField("asporto", False, clsSqlDB.sqlTipoDati.Booleano)
                End If
                oDB.sqlSetField("GuidRicevutaFiscale", String.Empty, clsSqlDB.sqlTipoDati.Testo)
                oDB.sqlSetField("id_usr", oRowTesta("IDOperatoreChiusura").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oDB.sqlSetField("Note", oRowTesta("NotaDoc").ToString, clsSqlDB.sqlTipoDati.Testo)
                oDB.sqlSetField("id_poi", My.Settings.KeyPOS, clsSqlDB.sqlTipoDati.Testo)
                oDB.sqlSetField("postazione", oRowTesta("postazioneDOC").ToString, clsSqlDB.sqlTipoDati.Testo)
                ' sqlID is read right after the insert. Lines, payments and the sent flag are
                ' written only if it came back above zero, so a header whose insert fails stays
                ' unsent for the next run.
                oDB.sqlInsert(False)
                lngID_Saved = oDB.sqlID
                If oDB.sqlErrorNumber <> 0 Then myForm.eventSetLog(Now() & " - Errore " & oDB.sqlErrorDescription)
                'Save Righe
                If lngID_Saved > 0 Then
                    ' These amounts are read from the header before the line loop. ImportoDaPagare
                    ' keeps the original total even for SCA, where ImportoDocumento was zeroed.
                    Dim ImportoDaPagare As Decimal = CDec(oRowTesta("ImportoDocumento").ToString)
                    Dim ImportoBuoniPasto As Decimal = CDec(oRowTesta("BuoniPasto").ToString)
                    Dim ImportoAbbuoni As Decimal = CDec(oRowTesta("Abbuoni").ToString)
                    Dim ImportoSconti As Decimal = CDec(oRowTesta("Sconti").ToString)
                    Dim ImportoServizio As Decimal = CDec(oRowTesta("Servizio").ToString)
                    ' Each line gets a fresh clsSqlDB, so fields set for one line never carry over
                    ' into the next.
                    For i = 0 To oRowsRighe.Length - 1
                        Dim dblQuantita As Decimal = 0
                        Dim dblPrezzo As Decimal = 0
                        Dim dblImporto As Decimal = 0
                        Dim lngID_Art As Long = 0
                        oDB = New clsSqlDB
                        oDB.sqlConnection = connRemoteDB
                        oDB.sqlTable = "Documenti_Item"
                        oDB.sqlSetField("id_rif", lngID_Saved, clsSqlDB.sqlTipoDati.Numerico)
                        ' As with customers, the article is matched on GuidCloud. id_art is 0 when
                        ' the code is not positive or no article matches, and in that case no
                        ' stock movement is written.
                        If oRowsRighe(i)("Codice").ToString > 0 Then
                            Dim oRowsArticoli As DataRow()
                            oRowsArticoli = oDtArticoli.Select("GuidCloud='" & oRowsRighe(i)("Codice").ToString & "'")
                            If oRowsArticoli.Length > 0 Then
                                lngID_Art = oRowsArticoli(0)("id_sys").ToString
                                oDB.sqlSetField("id_art", lngID_Art, clsSqlDB.sqlTipoDati.Numerico)
                            Else
                                oDB.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
                            End If
                        Else
                            oDB.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
                        End If
                        oDB.sqlSetField("id_rep", oRowsRighe(i)("IDReparto").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("GuidCloud", oRowsRighe(i)("ID").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        Dim oRowsReparto As DataRow()
                        ' The department lookup uses Val, so a blank IDReparto searches for
                        ' department 0.
                        oRowsReparto = oDtReparti.Select("IDReparto=" & Val(oRowsRighe(i)("IDReparto").ToString))
                        If oRowsReparto.Length > 0 Then
                            oDB.sqlSetField("GuidReparto", oRowsReparto(0)("Descrizione").ToString, clsSqlDB.sqlTipoDati.Testo)
                        Else
                            oDB.sqlSetField("GuidReparto", "*Reparto Assente*", clsSqlDB.sqlTipoDati.Testo)
                        End If
                        ' A line described as PAREGGIATORE is stored with the article name
                        ' "Credito Buono Pasto".
                        If oRowsRighe(i)("DescrizioneB").ToString.ToUpper = "PAREGGIATORE" Then
                            oDB.sqlSetField("articolo", "Credito Buono Pasto", clsSqlDB.sqlTipoDati.Testo)
                        Else
                            oDB.sqlSetField("articolo", oRowsRighe(i)("DescrizioneB").ToString, clsSqlDB.sqlTipoDati.Testo)
                        End If
                        oDB.sqlSetField("Descrizione", oRowsRighe(i)("DescrizioneN").ToString, clsSqlDB.sqlTipoDati.Testo)
                        ' When the computed amount equals quantity times price, the three values
                        ' are kept. Otherwise the line becomes quantity 1 at the computed amount.
                        ' For example, 2 × 3.50 with 7.00 is kept, while 2 × 3.50 with 6.30 is
                        ' stored as 1 × 6.30.
                        If CDec(oRowsRighe(i)("ImportoCalcolato").ToString) = CDec(oRowsRighe(i)("Quantita").ToString) * CDec(oRowsRighe(i)("Prezzo").ToString) Then
                            dblQuantita = CDec(oRowsRighe(i)("Quantita").ToString)
                            dblPrezzo = CDec(oRowsRighe(i)("Prezzo").ToString)
                            dblImporto = CDec(oRowsRighe(i)("ImportoCalcolato").ToString)
                        Else
                            dblQuantita = 1
                            dblPrezzo = CDec(oRowsRighe(i)("ImportoCalcolato").ToString)
                            dblImporto = CDec(oRowsRighe(i)("ImportoCalcolato").ToString)
                        End If
                        ' The zeroing is applied after the quantity and price choice, so SCA lines
                        ' keep their quantity but carry no value.
                        If strTipoDocumento = "SCA" Then
                            dblPrezzo = 0
                            dblImporto = 0
                        End If
                        oDB.sqlSetField("quantita", dblQuantita, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("prezzo", dblPrezzo, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("importo", dblImporto, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("iva", oRowsRighe(i)("AliquotaRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("variante", False, clsSqlDB.sqlTipoDati.Booleano)
                        oDB.sqlSetField("note", "", clsSqlDB.sqlTipoDati.Testo)
                        oDB.sqlSetField("id_usr_item", oRowsRighe(i)("OperatoreRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("OraRiga", oRowsRighe(i)("OraRiga").ToString, clsSqlDB.sqlTipoDati.Testo)
                        oDB.sqlInsert(False)
                        'Aumento il valore usato per la quadratura
                        ImportoCalcolato += dblImporto
                        'Verifico se il rigo è stato abbuonato
                        If oRowsRighe(i)("Abbuonato").ToString <> "0" Then
                            ' Any value other than "0" in Abbuonato counts as a written-off line.
                            SaveLogDocumenti(oRowTesta, oRowsRighe(i), "LOG-ABB", "ABBUONO (" & NumeroDocumento & ")")
                        End If
                        'Operazioni sui log
                        If CBool(oRowsRighe(i)("ImportoForzato")) = True Then
                            ' These checks apply only to lines with a forced price. With an
                            ' original price of 5, a price of 0 logs LOG-AZZ, 3 logs LOG-DIM and 6
                            ' logs LOG-AUM. A forced price below zero logs nothing.
                            If CDec(oRowsRighe(i)("PrezzoOriginale")) - CDec(oRowsRighe(i)("Prezzo")) = CDec(oRowsRighe(i)("PrezzoOriginale")) Then
                                'Azzerato
                                SaveLogDocumenti(oRowTesta, oRowsRighe(i), "LOG-AZZ", "AZZERATO (" & NumeroDocumento & ")")
                            End If
                            If CDec(oRowsRighe(i)("PrezzoOriginale")) - CDec(oRowsRighe(i)("Prezzo")) > 0 And CDec(oRowsRighe(i)("Prezzo")) > 0 Then
                                'Diminuito
                                SaveLogDocumenti(oRowTesta, oRowsRighe(i), "LOG-DIM", "DIMINUITO (" & NumeroDocumento & ")")
                            End If
                            If CDec(oRowsRighe(i)("PrezzoOriginale")) - CDec(oRowsRighe(i)("Prezzo")) < 0 And CDec(oRowsRighe(i)("Prezzo")) > 0 Then
                                'Aumentato
                                SaveLogDocumenti(oRowTesta, oRowsRighe(i), "LOG-AUM", "AUMENTATO (" & NumeroDocumento & ")")
                            End If
                        End If
                        'Aggiungo sconti nei log se è stato inserito lo sconto dal commesso
                        If (oRowsRighe(i)("Codice").ToString = "15004" Or oRowsRighe(i)("Codice").ToString = "55004") And oRowsRighe(i)("DescrizioneB").ToString.ToUpper.Contains("SCONTO") Then
                            ' Discount lines are logged only when the code is one of the listed
                            ' four and the description also contains SCONTO.
                            SaveLogDocumenti(oRowTesta, oRowsRighe(i), "LOG-SCO", "SCONTO (" & NumeroDocumento & ")")
                        End If
                        If (oRowsRighe(i)("Codice").ToString = "15003" Or oRowsRighe(i)("Codice").ToString = "55003") And oRowsRighe(i)("DescrizioneB").ToString.ToUpper.Contains("SCONTO") Then
                            SaveLogDocumenti(oRowTesta, oRowsRighe(i), "LOG-SCO", "SCONTO (" & NumeroDocumento & ")")
                        End If
                        ' The movement records the line's final quantity and price, so SCA lines
                        ' move stock at price 0.
                        If lngID_Art > 0 Then
                            SalvaMovimentiArticoli("S", Now, NumeroDocumento, strTipoDocumento, lngID_Art, "", 0, dblPrezzo, dblQuantita, "", "", 0, "VEN", False, "", True)
                        End If
                    Next
                    ' The service log is tied to the header and to the last line selected for it.
                    If ImportoServizio > 0 Then
                        SaveLogServizioDocumenti(oRowTesta, oRowsRighe(oRowsRighe.Length - 1), "LOG-SRV", "SERVIZIO (" & NumeroDocumento & ")")
                    End If
                    'Verifico se ci sono differenze e nel caso le aggiusto
                    If FormatNumber(ImportoCalcolato, 2) <> FormatNumber(ImportoDocumento, 2) Then
                        ' Both sides are compared as strings formatted to two decimals. When they
                        ' differ, the header is noted for the text file and the stored Totale is
                        ' overwritten with the sum of the lines.
                        strNoteErrore += "ID: " & oRowTesta("IDChiusura").ToString & "; Doc: " & ImportoDocumento & "--- Rig: " & ImportoCalcolato & vbCrLf
                        oDB = New clsSqlDB
                        oDB.sqlConnection = connRemoteDB
                        oDB.sqlTable = "Documenti"
                        oDB.sqlSetField("Totale", ImportoCalcolato, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetWhere("id_sys", lngID_Saved, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlUpdate(False)
                    End If
                    ' When both a total due and meal vouchers are present, three payment rows are
                    ' written. For example, with lines summing to 20 and 8 due, the rows are 12
                    ' flagged as ticket, 8 under code 1, and 12 under the header's payment type.
                    ' Abs treats a negative total due the same way as a positive one.
                    If ImportoDaPagare > 0 And ImportoBuoniPasto > 0 Then
                        oDB = New clsSqlDB
                        oDB.sqlConnection = connRemoteDB
                        oDB.sqlTable = "Documenti_Pagamenti"
                        oDB.sqlSetField("id_doc", lngID_Saved, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("CodicePagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                        oDB.sqlSetField("Importo", ImportoCalcolato - Math.Abs(ImportoDaPagare), clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("Ticket", 1, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("TicketQnt", 1, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlInsert(False)
                        oDB = New clsSqlDB
                        oDB.sqlConnection = connRemoteDB
                        oDB.sqlTable = "Documenti_Pagamenti"
                        oDB.sqlSetField("id_doc", lngID_Saved, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("CodicePagamento", 1, clsSqlDB.sqlTipoDati.Testo)
                        oDB.sqlSetField("Importo", Math.Abs(ImportoDaPagare), clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlInsert(False)
                        oDB = New clsSqlDB
                        oDB.sqlConnection = connRemoteDB
                        oDB.sqlTable = "Documenti_Pagamenti"
                        oDB.sqlSetField("id_doc", lngID_Saved, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("CodicePagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                        oDB.sqlSetField("Importo", ImportoCalcolato - Math.Abs(ImportoDaPagare), clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlInsert(False)
                    Else
                        ' Otherwise a voucher-only sale gets one ticket row for the full line
                        ' total. Every sale then gets one row for that total under its payment
                        ' type.
                        If ImportoBuoniPasto > 0 Then
                            oDB = New clsSqlDB
                            oDB.sqlConnection = connRemoteDB
                            oDB.sqlTable = "Documenti_Pagamenti"
                            oDB.sqlSetField("id_doc", lngID_Saved, clsSqlDB.sqlTipoDati.Numerico)
                            oDB.sqlSetField("CodicePagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                            oDB.sqlSetField("Importo", ImportoCalcolato, clsSqlDB.sqlTipoDati.Numerico)
                            oDB.sqlSetField("Ticket", 1, clsSqlDB.sqlTipoDati.Numerico)
                            oDB.sqlSetField("TicketQnt", 1, clsSqlDB.sqlTipoDati.Numerico)
                            oDB.sqlInsert(False)
                        End If
                        'Save Pagamenti
                        oDB = New clsSqlDB
                        ' This row is written in the else branch whether or not vouchers were
                        ' present, so a voucher sale here ends up with two rows of the same
                        ' amount.
                        oDB.sqlConnection = connRemoteDB
                        oDB.sqlTable = "Documenti_Pagamenti"
                        oDB.sqlSetField("id_doc", lngID_Saved, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlSetField("CodicePagamento", lngTipoPagamento, clsSqlDB.sqlTipoDati.Testo)
                        oDB.sqlSetField("Importo", ImportoCalcolato, clsSqlDB.sqlTipoDati.Numerico)
                        oDB.sqlInsert(False)
                    End If
                    'Update doc trasferito
                    ExecuteAccessQuery("UPDATE DocumentiTesta SET Trasferito=1 WHERE IDChiusura=" & oRowTesta("IDChiusura").ToString, oConn, False)
                End If
            End If
            ' This runs for every header row, including the ones skipped as repeats.
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next
        If bolTraining = False Then
            If oDtTesta.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & strTable)
        Else
            If oDtTesta.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Fine Importazione Tabella Training")
        End If
        'Se ci sono discrepanze salvo il file di testo
        If strNoteErrore <> String.Empty Then
            ' The file is overwritten, not appended to, so it holds only the mismatches from the
            ' latest run, and it is written only when some were found.
            My.Computer.FileSystem.WriteAllText(m_Local_Dir_Temp & "log_posmaster.txt", strNoteErrore, False)
        End If
        ' The in-memory lookup tables for customers, articles and payment types are not disposed
        ' here.
        oDtTesta.Dispose()
        oDtCorpo.Dispose()
        oDtReparti.Dispose()
    End Function

#End Region

End Module
