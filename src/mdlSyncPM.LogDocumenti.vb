' Records audit entries in the remote Utenti_Log table and imports local POS log rows into it. It
' also maps POS codes to document and payment codes, shifts the characters of a string, and
' creates or looks up categories in the remote Categorie table. Most writes follow one pattern:
' build a fresh clsSqlDB on connRemoteDB, set each column with sqlSetField and a type flag, call
' sqlInsert, then read sqlErrorNumber. The Access import reads through the OleDbConnection it is
' given and writes back to that same source. Progress and errors are reported through myForm.
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Security.AccessControl
Imports VB = Microsoft.VisualBasic

Imports System.Data.SqlClient

Partial Module mdlSyncPM


    ''' <summary>
    ''' Builds one Utenti_Log row from the header row oTestata and the line row item, and returns
    ''' True when sqlErrorNumber is zero after the insert. The operator comes from the line's
    ''' OperatoreRiga, while table, time and station come from the header.
    ''' </summary>
    Public Function SaveLogDocumenti(oTestata As DataRow, item As DataRow, CodiceOperazione As String, RifDocumento As String)
        ' CodiceOperazione = LOG-AUM, LOG-ABB, LOG-DIM, LOG-AZZ, LOG-SCO
        ' RifDocumento = AUMENTO (CONTO 1), ABBUONO (CONTO 1), DIMINUZIONE(CONTO 1)

        Dim mySql As New clsSqlDB
        Dim sTable As String
        Dim bolRet As Boolean = False


        ' UTENTI_LOG
        sTable = "Utenti_Log"
        bolRet = False

        mySql = New clsSqlDB
        mySql.sqlConnection = connRemoteDB
        mySql.sqlTable = sTable

        mySql.sqlSetField("id_usr", item("OperatoreRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("CodiceOperazione", CodiceOperazione, clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("RifDocumento", RifDocumento, clsSqlDB.sqlTipoDati.Testo)
        ' Data is sent as text in a fixed day-first pattern; RifData below repeats the same header
        ' value, so both columns carry the same moment.
        mySql.sqlSetField("Data", CDate(oTestata("Data")).ToString("dd/MM/yyyy HH:mm:ss"), clsSqlDB.sqlTipoDati.Testo)

        mySql.sqlSetField("Tavolo", oTestata("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)
        ' For discounts, Quantita is shown as a percentage and is appended only when above 1. For
        ' example, DescrizioneB "coperto" with Quantita 10 gives "COPERTO 10%", while Quantita 1
        ' gives just "COPERTO".
        If CodiceOperazione = "LOG-SCO" Then
            If Val(item("Quantita").ToString) > 1 Then
                mySql.sqlSetField("Voce", item("DescrizioneB").ToString.ToUpper & " " & item("Quantita").ToString & "%", clsSqlDB.sqlTipoDati.Testo)
            Else
                mySql.sqlSetField("Voce", item("DescrizioneB").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            End If
        Else
            mySql.sqlSetField("Voce", item("DescrizioneB").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
        End If
        mySql.sqlSetField("Importo", item("ImportoCalcolato").ToString, clsSqlDB.sqlTipoDati.Numerico)
        ' Each of the five known codes sets its own RifNumero label; any other code leaves
        ' RifNumero unset.
        If CodiceOperazione = "LOG-ABB" Then mySql.sqlSetField("RifNumero", "ABBUONO (A)", clsSqlDB.sqlTipoDati.Testo)
        If CodiceOperazione = "LOG-DIM" Then mySql.sqlSetField("RifNumero", "DIMINUZIONE (A)", clsSqlDB.sqlTipoDati.Testo)
        If CodiceOperazione = "LOG-AUM" Then mySql.sqlSetField("RifNumero", "AUMENTO (A)", clsSqlDB.sqlTipoDati.Testo)
        If CodiceOperazione = "LOG-AZZ" Then mySql.sqlSetField("RifNumero", "AZZERAMENTO (A)", clsSqlDB.sqlTipoDati.Testo)
        If CodiceOperazione = "LOG-SCO" Then mySql.sqlSetField("RifNumero", "SCONTO (A)", clsSqlDB.sqlTipoDati.Testo)
        ' Val reads the leading numeric part, so a blank, zero or negative quantity becomes 1.
        ' Discounts always log 1, because their Quantita was used as a percentage above. Example:
        ' Quantita "3" logs 3 for LOG-AUM but 1 for LOG-SCO. Before and after quantities are equal
        ' because only the value changes.
        Dim nQta As Integer = Val(item("Quantita").ToString)
        If nQta < 1 Then nQta = 1
        If CodiceOperazione = "LOG-SCO" Then nQta = 1
        mySql.sqlSetField("QuantitaPrima", nQta, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("QuantitaDopo", nQta, clsSqlDB.sqlTipoDati.Numerico)

        ' For discounts, both values are the computed amount, so no price difference is recorded.
        ' For the other codes the pair is the original price and the current price, e.g.
        ' PrezzoOriginale 12 and Prezzo 10 for a reduction.
        If CodiceOperazione = "LOG-SCO" Then
            mySql.sqlSetField("ValorePrima", item("ImportoCalcolato").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("ValoreDopo", item("ImportoCalcolato").ToString, clsSqlDB.sqlTipoDati.Numerico)
        Else
            mySql.sqlSetField("ValorePrima", item("PrezzoOriginale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("ValoreDopo", item("Prezzo").ToString, clsSqlDB.sqlTipoDati.Numerico)
        End If

        mySql.sqlSetField("RifData", CDate(oTestata("Data")).ToString("dd/MM/yyyy HH:mm:ss"), clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("postazione", oTestata("postazioneDOC").ToString, clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("Note", "", clsSqlDB.sqlTipoDati.Testo)

        ' Success is judged only by sqlErrorNumber; any nonzero value makes the function return
        ' False.
        mySql.sqlInsert(False)
        If mySql.sqlErrorNumber <> 0 Then
            bolRet = False
        Else
            bolRet = True
        End If

        Return bolRet
    End Function

    ''' <summary>
    ''' Same row layout as SaveLogDocumenti but for the header's service charge. Here item supplies
    ''' only the operator, the quantity is fixed at 1, and the value goes from 0 to Servizio, which
    ''' is also the Importo. Returns True when the insert reports no error.
    ''' </summary>
    Public Function SaveLogServizioDocumenti(oTestata As DataRow, item As DataRow, CodiceOperazione As String, RifDocumento As String)
        ' CodiceOperazione = LOG-SER
        ' RifDocumento = SERVIZIO (CONTO 1)

        Dim mySql As New clsSqlDB
        Dim sTable As String
        Dim bolRet As Boolean = False


        ' UTENTI_LOG
        sTable = "Utenti_Log"
        bolRet = False

        mySql = New clsSqlDB
        mySql.sqlConnection = connRemoteDB
        mySql.sqlTable = sTable

        mySql.sqlSetField("id_usr", item("OperatoreRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("CodiceOperazione", CodiceOperazione, clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("RifDocumento", RifDocumento, clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("Data", CDate(oTestata("Data")).ToString("dd/MM/yyyy HH:mm:ss"), clsSqlDB.sqlTipoDati.Testo)

        mySql.sqlSetField("Tavolo", oTestata("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("Voce", "SERVIZIO", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("Importo", oTestata("Servizio").ToString, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("RifNumero", "SERVIZIO (A)", clsSqlDB.sqlTipoDati.Testo)
        ' Val(1) evaluates to 1.
        Dim nQta As Integer = Val(1)
        mySql.sqlSetField("QuantitaPrima", nQta, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("QuantitaDopo", nQta, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("ValorePrima", 0, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("ValoreDopo", oTestata("Servizio").ToString, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("RifData", CDate(oTestata("Data")).ToString("dd/MM/yyyy HH:mm:ss"), clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("postazione", oTestata("postazioneDOC").ToString, clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("Note", "", clsSqlDB.sqlTipoDati.Testo)

        mySql.sqlInsert(False)
        If mySql.sqlErrorNumber <> 0 Then
            bolRet = False
        Else
            bolRet = True
        End If

        Return bolRet
    End Function

    ''' <summary>
    ''' Copies each untransferred Access Log row into the remote Utenti_log. bolCancellazioni
    ''' selects whether it is logged as a cancellation (LOG-CAN) or a reversal (LOG-STO). A source
    ''' row is marked Trasferito only after its insert succeeds, so a failed row is picked up again
    ''' on the next run. The function returns True once the loop ends, even if some inserts failed;
    ''' those failures appear only in the log messages.
    ''' </summary>
    Private Function ImportPosLogCancellazioni(ByRef oConn As OleDbConnection, bolCancellazioni As Boolean) As Boolean
        Dim sTable As String
        Dim mySql As New clsSqlDB
        Dim oTestata As DataRow
        Dim nConta As Integer


        sTable = "Utenti_log"
        ImportPosLogCancellazioni = False
        Dim odt As DataTable

        ' ###################################################################
        ' LOG CANCELLAZIONI
        ' ###################################################################

        nConta = 0
        ' Trasferito<>true skips rows already sent, and the year condition keeps only rows dated
        ' 2022 or later.
        odt = getAccessDataTable(oConn, "SELECT * FROM Log  WHERE (Log.Trasferito<>true) AND YEAR(Log.Data)>2021", False)

        ' Start and end messages appear only when there are rows to import. Per-row progress reads
        ' like "Import Utenti_log: 3/10".
        If odt.Rows.Count > 0 Then myForm.eventSetLog(Now & " - Importazione Tabella " & sTable)

        For Each oTestata In odt.Rows
            nConta = nConta + 1
            myForm.eventSetLog("Import " & sTable & ": " & nConta & "/" & odt.Rows.Count)

            mySql = New clsSqlDB
            mySql.sqlConnection = connRemoteDB
            mySql.sqlTable = sTable

            mySql.sqlSetField("id_usr", oTestata("IDOperatore").ToString, clsSqlDB.sqlTipoDati.Numerico)
            ' The station name is upper-cased inside the label, e.g. Postazione "cassa1" gives
            ' "CANCELLAZIONE (CASSA1)".
            If bolCancellazioni = True Then
                mySql.sqlSetField("CodiceOperazione", "LOG-CAN", clsSqlDB.sqlTipoDati.Testo)
                mySql.sqlSetField("RifDocumento", "CANCELLAZIONE (" & oTestata("Postazione").ToString.ToUpper & ")", clsSqlDB.sqlTipoDati.Testo)
            Else
                mySql.sqlSetField("CodiceOperazione", "LOG-STO", clsSqlDB.sqlTipoDati.Testo)
                mySql.sqlSetField("RifDocumento", "STORNO (" & oTestata("Postazione").ToString.ToUpper & ")", clsSqlDB.sqlTipoDati.Testo)
            End If
            ' The same fixed pattern as in SaveLogDocumenti, whatever the machine's culture.
            mySql.sqlSetField("Data", CDate(oTestata("Data")).ToString("dd/MM/yyyy HH:mm:ss"), clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("Tavolo", oTestata("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("Voce", oTestata("DescrizioneN").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("Importo", oTestata("ImportoPerCassa").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("RifNumero", oTestata("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)

            ' Quantity is raised to at least 1. The after-quantity and after-value are both 0
            ' because the whole line is removed, while the before-value is the cash amount.
            Dim nQta As Integer = Val(oTestata("Qta").ToString)
            If nQta < 1 Then nQta = 1

            mySql.sqlSetField("QuantitaPrima", nQta, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("QuantitaDopo", "0", clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("ValorePrima", oTestata("ImportoPerCassa").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("ValoreDopo", 0, clsSqlDB.sqlTipoDati.Numerico)
            mySql.sqlSetField("RifData", CDate(oTestata("Data")).ToString("dd/MM/yyyy HH:mm:ss"), clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("Note", oTestata("Motivo").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            mySql.sqlSetField("postazione", oTestata("postazione").ToString, clsSqlDB.sqlTipoDati.Testo)

            ' PreConto
            If CInt(oTestata("LastP").ToString) <> 0 Then
                Dim dTmp As DateTime = DateTime.FromOADate(CDbl(oTestata("LastP")))
                mySql.sqlSetField("DataPreconto", dTmp, clsSqlDB.sqlTipoDati.Testo)
            End If

            mySql.sqlInsert(False)
            If mySql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now & " - Errore " & mySql.sqlErrorDescription)
            Else
                ' Marking the row happens only on a successful insert. This keeps the rule that a
                ' transferred row has already reached the remote table.
                ExecuteAccessQuery("UPDATE Log SET Trasferito=1 WHERE ID=" & oTestata("ID").ToString, oConn, False)
            End If

            ' The sync icon is refreshed after every row, whether the insert succeeded or failed.
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        If odt.Rows.Count > 0 Then myForm.eventSetLog(Now & " - Fine Importazione Tabella " & sTable)

        odt.Dispose()
        ImportPosLogCancellazioni = True

    End Function


    ''' <summary>
    ''' Maps a POS document type, passed as text, to a three-letter document code, with "XXX" for
    ''' anything unlisted. The tests are independent and never overlap, so their order does not
    ''' matter. Matching is exact text: "105" gives "FAT", "7" gives "XXX", and "03" does not match
    ''' "3".
    ''' </summary>
    Private Function geDocumentoPosMaster(nTipo As String) As String
        Dim sRet As String = "XXX"


        If nTipo = "1" Then sRet = "SCO"
        If nTipo = "2" Then sRet = "SCO"
        If nTipo = "3" Or nTipo = "5" Or nTipo = "6" Or nTipo = "12" Or nTipo = "103" Or nTipo = "105" Then sRet = "FAT"
        If nTipo = "4" Then sRet = "TIC"
        If nTipo = "10" Then sRet = "ESE"
        If nTipo = "15" Then sRet = "DDT"
        If nTipo = "17" Then sRet = "NCV"

        If nTipo = "1024" Then sRet = "DIV"
        If nTipo = "1030" Then sRet = "SCA"

        If nTipo = "200" Then sRet = "RIC"
        Return sRet

    End Function

    ''' <summary>
    ''' Maps a payment name, case-insensitively, to a payment code. Cash gives 1, the card names
    ''' give 3 and BANCOMAT gives 4. Any other name falls back to 1, the same as cash, e.g.
    ''' "Visa-Mastercard" gives 3 and "Assegno" gives 1.
    ''' </summary>
    Private Function gePagamentoPosMaster(sPagamento As String) As Integer
        Dim nRet As Integer = 1

        Select Case sPagamento.ToUpper
            Case "CONTANTI"
                nRet = 1
            Case "CARTA DI CREDITO"
                nRet = 3
            Case "VISA-MASTERCARD"
                nRet = 3
            Case "AMEX"
                nRet = 3
            Case "DINERS"
                nRet = 3
            Case "PAGOBANCOMAT"
                nRet = 3
            Case "BANCOMAT"
                nRet = 4

        End Select

        Return nRet
    End Function

    ''' <summary>
    ''' Adds nStep to the character code of each character using Asc and Chr. For example, "AB" with
    ''' the default step of 5 returns "FG". An empty input skips the loop and returns an empty
    ''' string.
    ''' </summary>
    Private Function getDecriptString(sValue As String, Optional nStep As Integer = 5) As String
        Dim nChar As Integer = 0
        Dim sChar As String
        Dim sRet As String = String.Empty

        For nChar = 0 To sValue.Length - 1
            sChar = Mid(sValue, nChar + 1, 1)
            sRet = sRet & Chr(Asc(sChar) + nStep)
        Next
        Return sRet
    End Function

    ''' <summary>
    ''' Inserts a category under its upper-cased name, with blank translations, visible and with
    ''' stock management on, and returns the sqlID reported after the insert. id_rif defaults to 0,
    ''' the value getCategoriaFromName filters on when bolCategorie is True.
    ''' </summary>
    Public Function AddCategoryNew(sCategoria As String, Optional id_rif As Long = 0, Optional nPosizione As Integer = 999) As Long
        Dim mySql As New clsSqlDB

        Dim cID As Long

        sCategoria = sCategoria.ToUpper


        mySql.sqlConnection = connRemoteDB
        mySql.sqlTable = "Categorie"

        mySql.sqlSetField("descrizione", sCategoria, clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("descrizione_en", "", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("descrizione_de", "", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("descrizione_fr", "", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("descrizione_es", "", clsSqlDB.sqlTipoDati.Testo)
        mySql.sqlSetField("posizione", nPosizione, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("id_rif", id_rif, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("id_rep", 0, clsSqlDB.sqlTipoDati.Numerico)

        mySql.sqlSetField("visibile", True, clsSqlDB.sqlTipoDati.Booleano)
        mySql.sqlSetField("monitor_comande", 0, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("qr_code", 0, clsSqlDB.sqlTipoDati.Numerico)
        mySql.sqlSetField("gestione_magazzino", 1, clsSqlDB.sqlTipoDati.Numerico)

        ' centro_costo keeps only the first 20 characters, so a 25-character name is cut to 20,
        ' while shorter names pass unchanged.
        If sCategoria.Length > 20 Then
            mySql.sqlSetField("centro_costo", Mid(sCategoria, 1, 20), clsSqlDB.sqlTipoDati.Testo)
        Else
            mySql.sqlSetField("centro_costo", sCategoria, clsSqlDB.sqlTipoDati.Testo)
        End If

        mySql.sqlInsert(False)
        cID = mySql.sqlID

        mySql = Nothing
        Return cID

    End Function

    ''' <summary>
    ''' Opens its own SqlConnection from m_RemoteConnectionString and looks up the id_sys of a
    ''' category by exact Descrizione, returning 0 when nothing matches. On Error Resume Next lets
    ''' any failing step fall through to the next one, so an error also ends with 0. A Nothing name
    ''' is sent as an empty string.
    ''' </summary>
    Public Function getCategoriaFromName(nome As String, Optional bolCategorie As Boolean = False) As Long

        Dim sqlConn As New SqlConnection
        Dim sqlCmd As New SqlCommand
        Dim sqlReadFrom As SqlDataReader

        getCategoriaFromName = 0

        On Error Resume Next


        sqlConn.ConnectionString = m_RemoteConnectionString
        sqlConn.Open()

        sqlCmd.Connection = sqlConn
        sqlCmd.CommandText = "Select id_sys  FROM Categorie WHERE Descrizione=@nome"
        sqlCmd.Parameters.AddWithValue("@nome", If(nome, ""))

        ' The extra condition is appended after the parameter is added. @nome is bound by name, so
        ' it still applies to the longer text.
        If bolCategorie = True Then
            sqlCmd.CommandText = sqlCmd.CommandText & " AND id_rif=0"
        End If

        sqlReadFrom = sqlCmd.ExecuteReader

        ' Only the first row read is used, so when several categories share a name, one of them is
        ' returned.
        If sqlReadFrom.Read Then
            getCategoriaFromName = CLng(sqlReadFrom("id_sys").ToString)
        End If

        sqlConn.Close()
        sqlConn.Dispose()


        sqlReadFrom.Close()
        sqlCmd.Dispose()


    End Function

End Module
