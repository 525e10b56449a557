' Copies customer and payment-type records from a source database, reached through an OLE DB
' connection, into the Clienti and Tipo_Pagamenti tables on connRemoteDB. Each import function
' reads the whole source table and takes one snapshot of the destination table. It then builds a
' new clsSqlDB command for each source row. A row is inserted when the destination was empty or
' has no match in the snapshot, and is updated otherwise. Progress, per-row errors and the working
' icon are reported through myForm as each row is handled.
Partial Module mdlSyncPM

#Region "Import Moduls"

    Private Function ImportPosMasterClienti(ByRef oConn As OleDb.OleDbConnection, Optional bolReImport As Boolean = False) As Boolean

        Dim objDb As New clsSqlDB
        Dim sqlTable As String = "Clienti"
        Dim i As Integer = 0

        ' With Resume Next, a failing statement is skipped and execution goes on, so the loop
        ' continues past bad rows and the function still reaches the final True.
        On Error Resume Next
        ImportPosMasterClienti = False 'Default Value

        ' If the destination already has rows, the caller's bolReImport is overridden, so passing
        ' False cannot force plain inserts into a filled table.
        If getDataTableCount("Clienti", "") > 0 Then bolReImport = True
        ' The snapshot is read once, before the loop, so rows inserted during this run are not
        ' seen by later lookups: two source rows with the same IDClienti would both be inserted.
        Dim dt_dest As DataTable = getDataTable("SELECT * FROM Clienti", "Table", False)
        Dim dt As DataTable = getAccessDataTable(oConn, "SELECT * FROM CLIENTI", False)

        myForm.eventSetLog(Now() & " - Importazione Tabella " & sqlTable)

        For Each dr As DataRow In dt.Rows
            i += 1

            myForm.eventSetLog("Import " & sqlTable & ": " & i & "/" & dt.Rows.Count)

            objDb = New clsSqlDB
            objDb.sqlConnection = connRemoteDB
            objDb.sqlTable = sqlTable
            ' GuidCloud stores the source IDClienti as text and is the key used to find an
            ' existing row on re-import.
            objDb.sqlSetField("GuidCloud", dr("IDClienti").ToString, clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("NTessera", dr("card").ToString, clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("TipoFidelityCard", 0, clsSqlDB.sqlTipoDati.Numerico)
            objDb.sqlSetField("id_rif", "", clsSqlDB.sqlTipoDati.Numerico)
            objDb.sqlSetField("id_cat", "", clsSqlDB.sqlTipoDati.Numerico)
            ' Cognome and Nome are decoded and uppercased; the other decoded fields keep their
            ' case. Each field passes its own integer to getDecriptString.
            objDb.sqlSetField("Cognome", getDecriptString(dr("cognome").ToString, 5).ToUpper, clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Nome", getDecriptString(dr("nome").ToString, 4).ToUpper, clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Indirizzo", getDecriptString(dr("indirizzo").ToString, 6), clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Cap", dr("cap").ToString, clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Citta", getDecriptString(dr("citta").ToString, 7), clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Provincia", dr("provincia").ToString, clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Riferimento", "", clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Nazione", "IT", clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("PartitaIva", getDecriptString(dr("piva").ToString, -19), clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("CodFiscale", getDecriptString(dr("cf").ToString, -18), clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Prefisso", "+39", clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Telefono", getDecriptString(dr("telefono").ToString, -17), clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Email", getDecriptString(dr("email").ToString, 5), clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Password", "", clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Sconto", 0, clsSqlDB.sqlTipoDati.Numerico)
            objDb.sqlSetField("CodiceUfficio", "", clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Newsletter", 0, clsSqlDB.sqlTipoDati.Numerico)
            objDb.sqlSetField("Delivery", 0, clsSqlDB.sqlTipoDati.Numerico)
            objDb.sqlSetField("BlackList", 0, clsSqlDB.sqlTipoDati.Numerico)
            ' The note keeps the source ID readable alongside the GuidCloud key.
            objDb.sqlSetField("Note", "IMPORT POSMASTER ID:" & dr("IDClienti").ToString, clsSqlDB.sqlTipoDati.Testo)
            objDb.sqlSetField("Disattivato", 0, clsSqlDB.sqlTipoDati.Numerico)

            If bolReImport = False Then
                objDb.sqlInsert(False)
            Else
                ' The filter is built by quoting the ID, so IDClienti 42 gives GuidCloud='42' and
                ' matches the text value written above.
                Dim drc() As DataRow = dt_dest.Select("GuidCloud='" & dr("IDClienti").ToString & "'")
                If drc.Length = 0 Then
                    objDb.sqlInsert(False)
                Else
                    objDb.sqlSetWhere("GuidCloud", dr("IDClienti").ToString, clsSqlDB.sqlTipoDati.Testo)
                    objDb.sqlUpdate(False)
                End If
            End If

            ' Failures reported by clsSqlDB are only logged; the row is skipped and the loop
            ' carries on.
            If objDb.sqlErrorNumber <> 0 Then myForm.eventSetLog(Now() & " - Errore " & objDb.sqlErrorDescription)
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sqlTable)

        dt.Dispose()
        dt_dest.Dispose()
        ImportPosMasterClienti = True
    End Function

    Private Function ImportPosMasterPagamenti(ByRef oConn As OleDb.OleDbConnection, Optional bolReImport As Boolean = False) As Boolean

        Dim objDb As New clsSqlDB
        Dim sqlTable As String = "Tipo_Pagamenti"
        Dim i As Integer = 0

        ' This read happens before On Error Resume Next, so an error opening the source table
        ' reaches the caller instead of being skipped.
        Dim dt As DataTable = getAccessDataTable(oConn, "SELECT * FROM Pagamenti", False)

        On Error Resume Next
        ImportPosMasterPagamenti = False 'Default Value

        ' As for customers, a non-empty destination switches to match-then-update mode whatever
        ' the caller passed.
        If getDataTableCount("Tipo_Pagamenti", "") > 0 Then bolReImport = True
        Dim dt_dest As DataTable = getDataTable("SELECT * FROM Tipo_Pagamenti", "Table", False)

        myForm.eventSetLog(Now() & " - Importazione Tabella " & sqlTable)

        For Each dr As DataRow In dt.Rows
            ' Rows with a blank description are skipped and do not advance i, so i counts only the
            ' imported payment types.
            If dr("Descrizione").ToString <> "" Then
                i += 1

                ' The total is dt.Rows.Count, which includes skipped rows: with source
                ' descriptions "", "CASH", "CARD" the last message reads 2/3.
                myForm.eventSetLog("Import " & sqlTable & ": " & i & "/" & dt.Rows.Count)

                objDb = New clsSqlDB
                objDb.sqlConnection = connRemoteDB
                objDb.sqlTable = sqlTable
                objDb.sqlSetField("Tipo", "P", clsSqlDB.sqlTipoDati.Testo)
                objDb.sqlSetField("Codice", dr("IDPagamento").ToString, clsSqlDB.sqlTipoDati.Testo)
                ' IDPagamento feeds Codice as text and CodiceRT and GuidCloud as numbers, so every
                ' key field carries the same source ID.
                objDb.sqlSetField("CodiceRT", dr("IDPagamento").ToString, clsSqlDB.sqlTipoDati.Numerico)
                objDb.sqlSetField("Descrizione", dr("Descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                objDb.sqlSetField("importo", 0, clsSqlDB.sqlTipoDati.Numerico)
                objDb.sqlSetField("CorrispettivoNonRiscosso", 0, clsSqlDB.sqlTipoDati.Numerico)
                objDb.sqlSetField("PagamentoSospeso", dr("Sospeso"), clsSqlDB.sqlTipoDati.Booleano)
                objDb.sqlSetField("Stato", "A", clsSqlDB.sqlTipoDati.Testo)
                objDb.sqlSetField("GuidCloud", dr("IDPagamento").ToString, clsSqlDB.sqlTipoDati.Numerico)
                ' Posizione follows i. In the example above, CASH gets 1 and CARD gets 2.
                objDb.sqlSetField("Posizione", i, clsSqlDB.sqlTipoDati.Numerico)
                objDb.sqlSetField("Driver", "", clsSqlDB.sqlTipoDati.Testo)
                objDb.sqlSetField("DriverTerminalId", "", clsSqlDB.sqlTipoDati.Testo)
                objDb.sqlSetField("DriverPosIp", "", clsSqlDB.sqlTipoDati.Testo)
                objDb.sqlSetField("DriverPosPort", "0", clsSqlDB.sqlTipoDati.Numerico)
                objDb.sqlSetField("DriverUser", "", clsSqlDB.sqlTipoDati.Testo)
                objDb.sqlSetField("DriverPassword", "", clsSqlDB.sqlTipoDati.Testo)

                ' id_sys is written only on insert. Updates locate the row by id_sys and leave it
                ' unchanged.
                If bolReImport = False Then
                    objDb.sqlSetField("id_sys", dr("IDPagamento").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    objDb.sqlInsert(True)
                Else
                    ' id_sys is the match key here, unlike GuidCloud for customers. IDPagamento 3
                    ' gives the filter id_sys='3'.
                    Dim drc() As DataRow = dt_dest.Select("id_sys='" & dr("IDPagamento").ToString & "'")
                    If drc.Length = 0 Then
                        objDb.sqlSetField("id_sys", dr("IDPagamento").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        objDb.sqlInsert(True)
                    Else
                        objDb.sqlSetWhere("id_sys", dr("IDPagamento").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        objDb.sqlUpdate(False)
                    End If
                End If

                If objDb.sqlErrorNumber <> 0 Then myForm.eventSetLog(Now() & " - Errore " & objDb.sqlErrorDescription)
                myForm.eventSetIcon(iconaSync.Lavorazione)
            End If
        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sqlTable)

        dt.Dispose()
        ' Returns True once the loop finishes, even if some rows logged errors.
        ImportPosMasterPagamenti = True
    End Function

#End Region

End Module
