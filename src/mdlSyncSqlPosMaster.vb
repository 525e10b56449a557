' Keeps a local point-of-sale database, read through OleDb, in step with a remote database written
' through clsSqlDB on connRemoteDB. ImportSQLPosMaster is the entry point. It first pushes remote
' operators, articles and variants with an empty GuidUpdate back into the local tables. On the
' first pass it copies the master data: business, printers, price lists, rooms and tables, users,
' categories, variants, articles and customers. On every pass it copies documents not yet marked
' Trasferito, plus the deletion and reversal logs. Records are linked across the two sides by
' GuidCloud, which holds the source key. Later imports look up remote id_sys values written by
' earlier ones, so the order of calls matters. Nearly every routine runs under On Error Resume
' Next: a failing statement is skipped and the loop carries on.
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbConnection
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO

Module mdlSyncSqlPosMaster
    ''' <summary>
    ''' Every import and export routine in this module sends its progress text to eventSetLog and
    ''' its working icon to eventSetIcon on this form.
    ''' </summary>
    Dim myForm As frmSync
    ''' <summary>
    ''' Within this module, only OpenSQLConnectionPosMaster and CloseSQLConnectionPosMaster open or
    ''' close this shared connection.
    ''' </summary>
    Public oSqlConnPM As New SqlClient.SqlConnection

    Public m_login_import = 0
    Public m_log_icon As Integer = 0
    Public m_log_text As String = ""

    ''' <summary>
    ''' Opens oSqlConnPM and returns True when Open raises no error. On failure it writes the error
    ''' number and description through SetRemoteLog, clears Err and returns False. The optional flag
    ''' is not read. Open on a connection that is already open raises an error, so a second call
    ''' without a close in between also returns False.
    ''' </summary>
    Public Function OpenSQLConnectionPosMaster(Optional bolRistoQuick As Boolean = False) As Boolean
        Dim sPassword As String
        sPassword = MSQL_Password
        ' With Resume Next in force, an error from Open does not leave the function. It lands in
        ' Err, and the test below reads it from there.
        On Error Resume Next

        oSqlConnPM.ConnectionString = ""
        oSqlConnPM.Open()

        ' Err.Number is still non-zero here only if the Open just above failed, because nothing
        ' earlier in the procedure can set it.
        If Err.Number <> 0 Then
            SetRemoteLog("ERROR SQL PM3: " & Err.Number & " - " & Err.Description)
            Err.Clear()
            OpenSQLConnectionPosMaster = False
        Else
            OpenSQLConnectionPosMaster = True
        End If
    End Function

    ''' <summary>
    ''' Closes the shared connection only when it is open. Any other state, including Closed, is
    ''' left as it is, so the call can be repeated.
    ''' </summary>
    Public Sub CloseSQLConnectionPosMaster()
        On Error Resume Next
        If oSqlConnPM.State = ConnectionState.Open Then oSqlConnPM.Close()
    End Sub


    ''' <summary>
    ''' Runs one sync pass and returns True once it reaches the end. Failures inside the single
    ''' steps are logged or skipped rather than returned. When m_StopSync is set it returns False
    ''' before touching either database, and m_FirstOpen keeps its value.
    ''' </summary>
    Public Function ImportSQLPosMaster()
        ' The stop flag is read only here, at the start. A stop requested during a pass does not
        ' interrupt the steps already under way.
        If m_StopSync = True Then Return False


        '-- EXPORT DATI NEL DB
        ExportSQLPosMasterOperatori()
        ' The exports run before any import on every pass. Remote rows with an empty GuidUpdate
        ' are pushed into the local tables and then stamped, so the same edit is sent only once.
        ExportSQLPosMasterArticoli()
        ExportSQLPosMasterVarianti()

        '-- IMPORT DATI NEL DB
        If m_FirstOpen = True Then ImportSQLPosMasterAzienda(oConnPM)
        ' The first-pass imports run in this order because later ones read remote rows written by
        ' earlier ones. Variants and articles map printer codes through the remote STAMPANTI
        ' table. Articles match departments against the child rows of CATEGORIE. Documents later
        ' map customers and articles through their GuidCloud values.
        If m_FirstOpen = True Then ImportSQLPosMasterStampanti(oConnPM)
        If m_FirstOpen = True Then ImportSQLPosMasterListini(oConnPM)
        If m_FirstOpen = True Then ImportSQLPosMasterSale(oConnPM)
        If m_FirstOpen = True Then ImportSQLPosMasterUtenti(oConnPM)
        If m_FirstOpen = True Then ImportSQLPosMasterCategorie(oConnPM)
        If m_FirstOpen = True Then ImportSQLPosMasterVarianti(oConnPM)
        If m_FirstOpen = True Then ImportSQLPosMasterArticoli(oConnPM)
        If m_FirstOpen = True Then ImportSQLPosMasterClienti(oConnPM)
        ' Documents are imported on every pass. The same connection is passed twice because both
        ' the documents and the department list are read from the main database.
        ImportSQLPosMasterDocumenti(oConnPM, oConnPM)
        ' Training documents are read from their own connection, only when it is open. Departments
        ' still come from the main connection, and the flag changes only the progress text.
        If oConnPMTraining.State = ConnectionState.Open Then ImportSQLPosMasterDocumenti(oConnPMTraining, oConnPM, True)
        ' Deletion entries are tagged LOG-CAN. The next call reads the reversal log with the same
        ' routine and tags its entries LOG-STO.
        ImportSQLPosLogCancellazioni(oConnPMCancellazioni, True)
        ImportSQLPosLogCancellazioni(oConnPMStorni, False)
        ' Both the local and the remote connections are closed at the end of every pass that
        ' reaches this point.
        CloseConnectionPosMaster()
        CloseRemoteConnection()

        ' The first-pass imports are switched off only after a complete pass. A pass that stops
        ' early at m_StopSync keeps the flag, so master data is attempted again next time.
        m_FirstOpen = False
        Return True
    End Function

    ''' <summary>
    ''' Returns the next cash-closure number: the highest ChiusuraCassa in Documenti on the given
    ''' connection, plus one. ImportSQLPosMasterDocumenti calls it when the numbering of receipts
    ''' restarts within one batch.
    ''' </summary>
    Public Function getNumeroChiusuraCassa(ByRef sConn As SqlClient.SqlConnection) As Long
        Dim oCmd As New SqlClient.SqlCommand
        Dim rst As SqlClient.SqlDataReader
        Dim nValue As Long = 0

        On Error Resume Next
        oCmd.Connection = sConn
        ' MAX runs over the whole Documenti table. Documents imported without a restart store a
        ' yyyyMMdd number here. If such a value is the highest, the new closure number is that
        ' value plus one.
        oCmd.CommandText = "SELECT max(ChiusuraCassa) AS nChiusura FROM Documenti"

        rst = oCmd.ExecuteReader
        rst.Read()

        ' MAX over an empty table yields NULL, so the first closure number is 1. When the highest
        ' stored value is 41, the result is 42.
        If rst("nChiusura") Is DBNull.Value Then
            nValue = 1
        Else
            nValue = rst("nChiusura") + 1
        End If

        rst.Close()
        oCmd.Dispose()

        Return nValue
    End Function


    ''' <summary>
    ''' Builds a two-level category tree from the local groups and departments. Each group becomes a
    ''' Categorie row with id_rif 0, keyed by GuidCloud = IDGruppo. Each department linked to it
    ''' through GruppiReparti becomes a child row whose id_rif is the remote id of that group.
    ''' Groups and departments share the GuidCloud column, so lookups also test id_rif: 0 for
    ''' groups, above 0 for departments. That keeps a group and a department with the same numeric
    ''' key apart.
    ''' </summary>
    Private Function ImportSQLPosMasterCategorie(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Categorie"
        Dim nCount As Integer = 0

        On Error Resume Next

        ' The remote category list is read once, before the loop, and is not refreshed.
        ' Insert-or-update decisions see only the rows that existed when this call started.
        Dim table_cat As DataTable = getDataTable("SELECT * FROM CATEGORIE")

        ' Update mode is chosen from the remote table itself, overriding the optional argument.
        ' Any existing Categorie row makes every group and department go through the lookup below.
        If getDataTableCount("Categorie") > 0 Then bolReImport = True

        ' The query leaves out groups with an empty description. The remaining groups arrive in
        ' Ordinale order, so remote rows are inserted in display order.
        Dim table As DataTable = getAccessDataTable(oConn, "SELECT * FROM GRUPPI WHERE Descrizione<>'' ORDER BY Ordinale")
        For Each ROW As DataRow In table.Rows
            nCount += 1
            myForm.eventSetLog("Import " & sDESC & ": " & nCount & "/" & table.Rows.Count)
            '-- SCRITTURA CATEGORIA ARCHIVIO
            If ROW("descrizione").ToString <> String.Empty Then
                ' A fresh clsSqlDB is built for every record, so fields, WHERE clauses and error
                ' state from the previous record never carry over.
                oSql = New clsSqlDB
                oSql.sqlConnection = connRemoteDB
                oSql.sqlTable = "Categorie"
                ' GuidCloud keeps the source group key. The later category exports and the update
                ' lookups below find the row again through this value.
                oSql.sqlSetField("GuidCloud", ROW("IDGruppo").ToString, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("descrizione", ROW("descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("posizione", ROW("ordinale").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("id_rif", 0, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("id_rep", 0, clsSqlDB.sqlTipoDati.Numerico)
                ' The local active flag becomes the remote visibility, passed as its text form
                ' with the boolean data type.
                oSql.sqlSetField("visibile", ROW("attivo").ToString, clsSqlDB.sqlTipoDati.Booleano)
                oSql.sqlSetField("monitor_comande", 0, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("qr_code", 0, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("gestione_magazzino", 1, clsSqlDB.sqlTipoDati.Numerico)
                ' The cost-centre name is the uppercased description cut to 20 characters. A
                ' 25-character description keeps characters 1 to 20; anything up to 20 characters
                ' is copied whole.
                If ROW("descrizione").ToString.Length > 20 Then
                    oSql.sqlSetField("centro_costo", Mid(ROW("descrizione").ToString.ToUpper, 1, 20), clsSqlDB.sqlTipoDati.Testo)
                Else
                    oSql.sqlSetField("centro_costo", ROW("descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                End If
                oSql.sqlSetField("back_color", ROW("backcolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("fore_color", ROW("forecolor").ToString, clsSqlDB.sqlTipoDati.Numerico)


                ' When the remote table was empty at the start, every group is inserted without a
                ' lookup. Otherwise an existing group row is updated by GuidCloud, and a missing
                ' one is inserted.
                If bolReImport = False Then
                    oSql.sqlInsert()
                Else
                    ' The added id_rif=0 condition makes only top-level rows count as a match. A
                    ' department that shares this numeric key does not count as the existing
                    ' group.
                    Dim oRow() As DataRow = table_cat.Select("GuidCloud='" & ROW("IDGruppo").ToString & "' AND id_rif=0")

                    If oRow.Length = 0 Then
                        oSql.sqlInsert()
                    Else
                        oSql.sqlSetWhere("GuidCloud", ROW("IDGruppo").ToString, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetAndCustom("AND id_rif=0")
                        oSql.sqlUpdate()
                    End If
                End If

                If oSql.sqlErrorNumber <> 0 Then
                    myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
                End If
                ' Child departments take this value as their id_rif when they are inserted, which
                ' links them to the group just written.
                Dim nGroupID As Long = oSql.sqlID
                ' Val turns the source key into a number for the unquoted join filter below. Text
                ' that does not start with digits gives 0.
                Dim nCatID As Long = Val(ROW("IDGruppo").ToString)

                '-- SCRITTURA REPARTI DELLA CATEGORIA
                Dim table_rep As DataTable = getAccessDataTable(oConn, "SELECT Reparti.* From GruppiReparti INNER Join Reparti On GruppiReparti.IDReparto = Reparti.IDReparto WHERE GruppiReparti.IDGruppo=" & nCatID)
                ' A department listed under several groups is visited once for each group that
                ' links it.
                For Each ROW_REP As DataRow In table_rep.Rows
                    Dim nReparto As Long = Val(ROW_REP("IDReparto").ToString)

                    If ROW("descrizione").ToString <> String.Empty Then
                        oSql = New clsSqlDB
                        oSql.sqlConnection = connRemoteDB
                        oSql.sqlTable = "Categorie"
                        ' Department rows are keyed by IDReparto. The article export maps id_sca
                        ' back to this value to set the local IDReparto.
                        oSql.sqlSetField("GuidCloud", ROW_REP("IDReparto").ToString, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("descrizione", ROW_REP("descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("posizione", ROW_REP("ordinale").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("id_rep", 0, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("visibile", ROW_REP("attivo").ToString, clsSqlDB.sqlTipoDati.Booleano)
                        oSql.sqlSetField("monitor_comande", 0, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("qr_code", 0, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("gestione_magazzino", 1, clsSqlDB.sqlTipoDati.Numerico)
                        If ROW_REP("descrizione").ToString.Length > 20 Then
                            oSql.sqlSetField("centro_costo", Mid(ROW_REP("descrizione").ToString.ToUpper, 1, 20), clsSqlDB.sqlTipoDati.Testo)
                        Else
                            oSql.sqlSetField("centro_costo", ROW_REP("descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                        End If
                        If ROW_REP("backcolor").ToString <> -4144960 Then
                            oSql.sqlSetField("back_color", ROW_REP("backcolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        Else
                            oSql.sqlSetField("back_color", ROW_REP("backcolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        End If
                        If ROW_REP("backcolor").ToString <> -16777216 Then
                            oSql.sqlSetField("fore_color", ROW_REP("forecolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        Else
                            oSql.sqlSetField("fore_color", ROW_REP("forecolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        End If
                        ' Only department rows carry the two VAT identifiers from the local
                        ' department record. Group rows leave them unset.
                        oSql.sqlSetField("IdIVA", ROW_REP("IdIVA").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("IdIVA2", ROW_REP("IdIVA2").ToString, clsSqlDB.sqlTipoDati.Numerico)

                        ' id_rif is set only on insert. An update leaves the stored parent link
                        ' untouched, and the update's WHERE id_rif>0 still matches it.
                        If bolReImport = False Then
                            oSql.sqlSetField("id_rif", nGroupID, clsSqlDB.sqlTipoDati.Numerico)
                            oSql.sqlInsert()
                        Else

                            ' The lookup accepts any child row with this GuidCloud, whatever its
                            ' parent. So a department that already exists is updated in place
                            ' rather than moved under the current group.
                            Dim oRow() As DataRow = table_cat.Select("GuidCloud='" & ROW_REP("IDReparto").ToString & "' AND id_rif>0")

                            If oRow.Length = 0 Then
                                oSql.sqlSetField("id_rif", nGroupID, clsSqlDB.sqlTipoDati.Numerico)
                                oSql.sqlInsert()
                            Else
                                oSql.sqlSetWhere("GuidCloud", ROW_REP("IDReparto").ToString, clsSqlDB.sqlTipoDati.Testo)
                                oSql.sqlSetAndCustom("AND id_rif>0")
                                oSql.sqlUpdate()
                            End If

                        End If
                    End If

                    Dim id_rep As Long = oSql.sqlID

                    If oSql.sqlErrorNumber <> 0 Then
                        myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
                    End If
                Next
            End If
            ' The icon is refreshed once per group, after all of that group's departments are
            ' written.
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table.Dispose()

    End Function

    ''' <summary>
    ''' Copies local variants with a non-empty DescrizioneB into Categorie_Varianti, keyed by
    ''' GuidCloud = Codice, with tipo "A" and no article or single category. The departments a
    ''' variant belongs to are packed into Ids_Cat. Printer outputs are translated to remote printer
    ''' ids. In update mode rows are only updated by GuidCloud; this routine has no insert path for
    ''' a variant that is missing remotely.
    ''' </summary>
    Private Function ImportSQLPosMasterVarianti(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Categorie_Varianti"


        On Error Resume Next

        If getDataTableCount("Categorie_Varianti") > 0 Then bolReImport = True

        ' Both local tables and the remote printer list are loaded once. Every variant row is then
        ' resolved in memory with DataTable.Select.
        Dim table As DataTable = getAccessDataTable(oConn, "SELECT * FROM Varianti WHERE DescrizioneB<>''")
        Dim table_rep As DataTable = getAccessDataTable(oConn, "SELECT * FROM RepartiVarianti WHERE IDReparto>0")
        Dim table_stampanti As DataTable = getDataTable("SELECT * FROM STAMPANTI")

        For Each ROW As DataRow In table.Rows
            Dim sCategorie As String = String.Empty
            ' CodiceVariante is compared without quotes, so the filter matches it as a number
            ' against this variant's code.
            Dim rowsRep() As DataRow = table_rep.Select("CodiceVariante=" & ROW("Codice").ToString)

            Dim ii As Integer = 0
            ' Each department id is wrapped in brackets and followed by "; ". Departments 3 and 7
            ' give "[3]; [7]; ", and a variant with no department gives an empty string.
            If Not rowsRep Is Nothing Then
                For ii = 0 To rowsRep.Length - 1
                    sCategorie &= "[" & rowsRep(ii)("IDReparto").ToString & "]; "
                Next
            End If


            oSql = New clsSqlDB
            oSql.sqlConnection = connRemoteDB
            oSql.sqlTable = "Categorie_Varianti"
            oSql.sqlSetField("GuidCloud", ROW("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("id_cat", 0, clsSqlDB.sqlTipoDati.Numerico)
            ' Ids_Cat stores the local department ids, not remote Categorie ids. A reader must
            ' match these against the GuidCloud of child categories.
            oSql.sqlSetField("Ids_Cat", sCategorie, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("tipo", "A", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("descrizione", ROW("DescrizioneB").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("prezzo", ROW("PrezzoPiu").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("prezzo_meno", ROW("PrezzoMeno").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("prezzo_con", ROW("PrezzoCon").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("prezzo_senza", ROW("PrezzoSenza").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("posizione", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("PrimaPagina", ROW("PrimaPagina").ToString, clsSqlDB.sqlTipoDati.Booleano)
            oSql.sqlSetField("PrimaPaginaT", ROW("PrimaPaginaT").ToString, clsSqlDB.sqlTipoDati.Booleano)
            oSql.sqlSetField("Tipologia", ROW("Tipo").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("StampaInNegativo", ROW("StampaInNegativo").ToString, clsSqlDB.sqlTipoDati.Booleano)
            ' The local output code is looked up as a printer GuidCloud, and the remote id_sys is
            ' stored. Output 2, belonging to the printer whose GuidCloud is "2" and id_sys is 15,
            ' gives Uscita 15. No match gives 0.
            Dim rows As DataRow() = table_stampanti.Select("GuidCloud='" & ROW("uscita").ToString & "'")
            If rows.Length > 0 Then
                oSql.sqlSetField("Uscita", rows(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("Uscita", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If

            rows = table_stampanti.Select("GuidCloud='" & ROW("uscita2").ToString & "'")
            If rows.Length > 0 Then
                oSql.sqlSetField("Uscita2", rows(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("Uscita2", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If

            ' The insert-only branch runs when the remote table was empty at the start of the
            ' call, so no GuidCloud can already exist there.
            If bolReImport = False Then
                oSql.sqlInsert()
            Else
                oSql.sqlSetWhere("GuidCloud", ROW("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlUpdate()
            End If

            If oSql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
            End If
        Next

        ' Unlike the other imports, the icon here is refreshed once, after the whole loop.
        myForm.eventSetIcon(iconaSync.Lavorazione)
        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table.Dispose()
        table_rep.Dispose()
        table_stampanti.Dispose()
    End Function

    ''' <summary>
    ''' Copies local articles that have a department and a non-empty DescrizioneB. The department
    ''' name, colours and ordinal come in through the join with Reparti. Remote categories,
    ''' printers, articles and barcodes are loaded once as lookup snapshots. Each article gets a
    ''' category pair (parent id_cat, child id_sca), printer ids, list prices and colours. The first
    ''' barcode with quantity 1 goes into the article itself; further ones go to Articoli_Barcode,
    ''' linked by the article's remote id.
    ''' </summary>
    Private Function ImportSQLPosMasterArticoli(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Articoli"
        Dim nCount As Integer = 0
        ' Holds the remote id of the VARIE parent category once it has been found or created. It
        ' stays 0 until the first article whose department has no matching category.
        Dim nCategoriaVarie As Long = 0

        On Error Resume Next

        ' The presence of any remote article switches the whole call to per-row insert-or-update
        ' through the snapshot below.
        If getDataTableCount("Articoli") > 0 Then bolReImport = True

        ' This snapshot decides insert or update for each article. It also supplies the remote
        ' id_sys of articles that already exist, so their extra barcodes can be linked.
        Dim table_art As DataTable = getDataTable("SELECT * FROM Articoli")
        Dim table_cat As DataTable = getDataTable("SELECT * FROM CATEGORIE")
        Dim table_stampanti As DataTable = getDataTable("SELECT * FROM STAMPANTI")
        Dim table_barcode As DataTable = getDataTable("SELECT * FROM Articoli_Barcode")
        ' Every local barcode is loaded once. Each article then filters this table by its own
        ' code.
        Dim table_bar As DataTable = getAccessDataTable(oConn, "SELECT * FROM Barcode")

        ' The WHERE clause joins each article to its department. It also drops articles without a
        ' department or with an empty DescrizioneB.
        Dim table As DataTable = getAccessDataTable(oConn, "SELECT Articoli.*,  Reparti.Descrizione AS Reparto,Reparti.BackColor AS repBackColor, Reparti.ForeColor AS repForeColor, Reparti.Ordinale AS OrdinaleReparto FROM Articoli, Reparti WHERE Articoli.idreparto=Reparti.idreparto And Articoli.IdReparto>0 And Articoli.DescrizioneB<>''")
        myForm.eventSetLog(Now() & " - Importazione Tabella " & sDESC)

        For Each ROW As DataRow In table.Rows
            nCount += 1
            myForm.eventSetLog("Import " & sDESC & ": " & nCount & "/" & table.Rows.Count)

            oSql = New clsSqlDB
            oSql.sqlConnection = connRemoteDB
            oSql.sqlTable = sDESC
            ' GuidCloud keeps the local article code. Codice and CodiceFornitore both take
            ' StringaFornitore.
            oSql.sqlSetField("GuidCloud", ROW("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Codice", ROW("StringaFornitore").ToString, clsSqlDB.sqlTipoDati.Testo)
            ' Only barcodes with quantity 1 are collected. The first goes into the barcode field
            ' here; the loop further down writes the others, so every extra barcode also carries
            ' quantity 1.
            Dim rows As DataRow() = table_bar.Select("Quantita=1 AND Codice='" & ROW("codice").ToString & "'")
            If rows.Length > 0 Then
                oSql.sqlSetField("barcode", rows(0)("barcode").ToString, clsSqlDB.sqlTipoDati.Testo)
            Else
                oSql.sqlSetField("barcode", "", clsSqlDB.sqlTipoDati.Testo)
            End If
            oSql.sqlSetField("ProgressivoEdicola", "", clsSqlDB.sqlTipoDati.Testo)
            ' A negative ordinal puts the article at position 999. Otherwise the department
            ' ordinal is joined to the article ordinal. FormatNumber takes the number of decimals
            ' as its second argument, so "00" becomes 0 and no padding is added: department 3 with
            ' article 5 gives 35, and with article 12 gives 312.
            If Val(ROW("OrdinaleArticolo").ToString) < 0 Then
                oSql.sqlSetField("posizione", 999, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("posizione", ROW("OrdinaleReparto").ToString & FormatNumber(CInt(ROW("OrdinaleArticolo").ToString), "00", , , ), clsSqlDB.sqlTipoDati.Numerico)
            End If
            ' The two local first-page flags become the numeric Preferiti and PreferitiTipo
            ' fields, 1 or 0.
            If ROW("PrimaPagina") = True Then
                oSql.sqlSetField("Preferiti", 1, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("Preferiti", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If
            If ROW("PrimaPaginaT") = True Then
                oSql.sqlSetField("PreferitiTipo", 1, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("PreferitiTipo", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If
            oSql.sqlSetField("articolo", ROW("DescrizioneB").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("descrizione", ROW("DescrizioneN").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("allergeni", String.Empty, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Um", "PZ", clsSqlDB.sqlTipoDati.Testo)
            ' The department name is matched against child categories only. A match gives the
            ' parent's id as id_cat, the child's own id_sys as id_sca, and its description as
            ' categoria.
            Dim rowsx As DataRow() = table_cat.Select("id_rif>0 AND descrizione='" & ROW("reparto").ToString & "'")
            If rowsx.Length > 0 Then
                oSql.sqlSetField("id_cat", rowsx(0)("id_rif").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("id_sca", rowsx(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("categoria", rowsx(0)("Descrizione").ToString, clsSqlDB.sqlTipoDati.Testo)
            Else
                ' Unmatched departments go under a VARIE category, looked up and created only when
                ' missing, once per call. The category list is reloaded after each creation so
                ' later Selects see the new rows.
                If nCategoriaVarie = 0 Then
                    nCategoriaVarie = getCategoriaFromName("VARIE", True)
                    If nCategoriaVarie = 0 Then nCategoriaVarie = AddCategoryNew("VARIE")
                    table_cat = getDataTable("SELECT * FROM CATEGORIE")
                End If

                ' The name is searched at any level here, because the second argument is left
                ' false. A missing department is created as a child of VARIE, and the snapshot is
                ' reloaded so the next article with the same department finds it.
                Dim nCat As Long = getCategoriaFromName(ROW("reparto").ToString)
                If nCat = 0 Then
                    nCat = AddCategoryNew(ROW("reparto").ToString, nCategoriaVarie)
                    table_cat = getDataTable("SELECT * FROM CATEGORIE")
                End If
                oSql.sqlSetField("id_cat", nCategoriaVarie, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("id_sca", nCat, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("categoria", "", clsSqlDB.sqlTipoDati.Testo)
            End If
            ' These settings are the same for every imported article: stock management on,
            ' take-away off, VAT 10 for both rates and a purchase price of 0. Local VAT data is
            ' not read.
            oSql.sqlSetField("GestioneMagazzino", 1, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("TakeAway", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("iva", 10, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("ivaA", 10, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("PrezzoA", 0, clsSqlDB.sqlTipoDati.Numerico)
            ' The five local prices go to Listino1 through Listino5 as raw column values, without
            ' conversion to text.
            oSql.sqlSetField("Listino1", ROW("Prezzo1"), clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Listino2", ROW("Prezzo2"), clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Listino3", ROW("Prezzo3"), clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Listino4", ROW("Prezzo4"), clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Listino5", ROW("Prezzo5"), clsSqlDB.sqlTipoDati.Numerico)
            ' The active flag drives three fields together: visible at the till, visible to
            ' customers, and included in sync.
            If ROW("Attivo") = True Then
                oSql.sqlSetField("visibile", 1, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("visibile_cliente", 1, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Sincronizza", 1, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("visibile", 0, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("visibile_cliente", 0, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Sincronizza", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If
            oSql.sqlSetField("richiedi_quantita", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("QntScortaMinima", ROW("Scorta").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("reparto_fiscale", 1, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Note", ROW("DescrizioneB").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            ' Both printer outputs are mapped as in the variant import: the local output code is
            ' matched to a printer GuidCloud, and 0 is stored when none matches.
            rowsx = table_stampanti.Select("GuidCloud='" & ROW("uscita").ToString & "'")
            If rowsx.Length > 0 Then
                oSql.sqlSetField("StampanteReparto", rowsx(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("StampanteReparto", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If
            Dim rows2 As DataRow() = table_stampanti.Select("GuidCloud='" & ROW("uscita2").ToString & "'")
            If rows2.Length > 0 Then
                oSql.sqlSetField("StampanteReparto2", rows2(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("StampanteReparto2", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If
            oSql.sqlSetField("MenuGiorno", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("MenuGiornoPrezzoFisso", 0, clsSqlDB.sqlTipoDati.Numerico)
            ' The modification date is today without a time part, written on every insert and
            ' update.
            oSql.sqlSetField("DataModifica", Today, clsSqlDB.sqlTipoDati.DataOra)
            oSql.sqlSetField("Cantina", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Regione", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Annata", "", clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("TempoProduzione", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("id_for", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("CodiceFornitore", ROW("StringaFornitore").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("ControllaPrezzoZero", False, clsSqlDB.sqlTipoDati.Booleano)
            oSql.sqlSetField("TipoScadenza", 0, clsSqlDB.sqlTipoDati.Numerico)
            ' GuidArticolo is given once, when the article is first written; updates keep it.
            Dim oRowArt() As DataRow = table_art.Select("GuidCloud='" & ROW("Codice").ToString.Replace("'", "''") & "'")
            If oRowArt.Length = 0 Then oSql.sqlSetField("GuidArticolo", Guid.NewGuid.ToString, clsSqlDB.sqlTipoDati.Testo)
            ' With custom colour set to 1, the article keeps its own colours. Otherwise it takes
            ' the department colours that the join returned as RepBackColor and RepForeColor.
            If ROW("ColorePersonalizzato").ToString() = 1 Then
                oSql.sqlSetField("CellBackColor", ROW("BackColor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("CellForeColor", ROW("ForeColor").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                oSql.sqlSetField("CellBackColor", ROW("RepBackColor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("CellForeColor", ROW("RepForeColor").ToString, clsSqlDB.sqlTipoDati.Numerico)
            End If

            ' A plain insert is used only when the remote Articoli table was empty at the start.
            ' In that case no GuidCloud can already exist there.
            If bolReImport = False Then
                oSql.sqlInsert()
            Else
                Dim oRow() As DataRow = oRowArt

                If oRow.Length = 0 Then
                    oSql.sqlInsert()
                Else
                    oSql.sqlSetWhere("GuidCloud", ROW("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlUpdate()
                End If
            End If

            ' idArt links the extra barcodes to the article written just above; an updated
            ' article keeps its remote id_sys.
            Dim idArt As Long = If(oRowArt.Length > 0, CLng(oRowArt(0)("id_sys")), oSql.sqlID)

            ' An error is only logged. The barcode loop still runs, using idArt, which may be 0 if
            ' the write failed.
            If oSql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
            End If

            Dim ii As Integer = 0
            ' The loop starts at 1 because index 0 was already stored in the article's barcode
            ' field. A barcode already in the remote table is skipped.
            For ii = 1 To rows.Length - 1
                ' A separate clsSqlDB is used for each barcode, so the article's oSql keeps its id
                ' and error state for the lines that follow.
                Dim oSqlx As New clsSqlDB
                oSqlx.sqlConnection = connRemoteDB
                oSqlx.sqlTable = "Articoli_Barcode"
                oSqlx.sqlSetField("id_art", idArt, clsSqlDB.sqlTipoDati.Numerico)
                oSqlx.sqlSetField("barcode", rows(ii)("barcode").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                oSqlx.sqlSetField("quantita", rows(ii)("quantita").ToString.ToUpper, clsSqlDB.sqlTipoDati.Numerico)
                ' A barcode is compared uppercased and with its quotes doubled, against the
                ' snapshot taken before the loop.
                If table_barcode.Select("barcode='" & rows(ii)("barcode").ToString.ToUpper.Replace("'", "''") & "'").Length = 0 Then oSqlx.sqlInsert()
            Next
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table.Dispose()
        table_cat.Dispose()
        table_stampanti.Dispose()
        table_art.Dispose()
        table_barcode.Dispose()
    End Function

    ''' <summary>
    ''' Ensures the fixed support account exists, with id_sys 999, and then copies each local
    ''' operator with a non-empty name into Utenti. The remote id_sys is set to CodiceOperatore, so
    ''' documents and logs can use operator numbers directly. Every insert here sets id_sys
    ''' explicitly and passes True to sqlInsert, as the table import does for numeric table codes.
    ''' </summary>
    Private Function ImportSQLPosMasterUtenti(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Utenti"
        Dim nCount As Integer = 0

        ' These two loads run before On Error Resume Next is set. An error raised by either one
        ' goes back to the caller instead of being skipped.
        Dim table As DataTable = getAccessDataTable(oConn, "SELECT * FROM Operatori WHERE Operatore<>''")
        Dim table_utenti As DataTable = getDataTable("SELECT * FROM Utenti")

        On Error Resume Next

        If getDataTableCount("Utenti") > 0 Then bolReImport = True

        myForm.eventSetLog(Now() & " - Importazione Tabella " & sDESC)

        '-- AZIENDA SAT
        oSql = New clsSqlDB
        oSql.sqlConnection = connRemoteDB
        oSql.sqlTable = sDESC
        ' The support account is built in full on every call, but it is inserted only when the
        ' snapshot has no id_sys 999.
        oSql.sqlSetField("id_sys", 999, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("cognome", "ASSISTENZA", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("nome", "TECNICA", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("utente", "ADMIN", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("password", "0000", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("CodicePalmare", "0000", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Rfid", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("tipo", "A", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Moduli", "*", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("AppWebCam", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("ScontoMax", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("GestionePresenza", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("Telefono", "+39 0000 000000", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Email", "info@assistenza.example", clsSqlDB.sqlTipoDati.Testo)
        ' The support account is written once, before the operators.
        If table_utenti.Select("id_sys=999").Length = 0 Then oSql.sqlInsert(True)
        For Each ROW As DataRow In table.Rows
            nCount += 1
            myForm.eventSetLog("Import " & sDESC & ": " & nCount & "/" & table.Rows.Count)

            oSql = New clsSqlDB
            oSql.sqlConnection = connRemoteDB
            oSql.sqlTable = sDESC
            ' GuidCloud holds the operator code. The operator export matches
            ' Operatori.CodiceOperatore against it when it sends remote changes back.
            oSql.sqlSetField("GuidCloud", ROW("CodiceOperatore").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("cognome", "-", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("nome", "-", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("utente", ROW("Operatore").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            ' The local password fills both the password and the handheld code, so both log-in
            ' methods accept the same value.
            Dim sPasswordCode As String = ROW("pwd").ToString
            oSql.sqlSetField("password", sPasswordCode, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("CodicePalmare", sPasswordCode, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Rfid", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("tipo", "A", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("AppWebCam", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("ScontoMax", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("GestionePresenza", 1, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Telefono", ROW("Cellulare").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Email", ROW("Email").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("DocumentiSospesi", ROW("DocumentiSospesi").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("SpostaParziale", ROW("SpostaParziale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Fattorino", ROW("Fattorino").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("PerTerminale", ROW("PerTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("ChiusureTerminale", ROW("ChiusureTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("ScontiTerminale", ROW("ScontiTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("StorniTerminale", ROW("StorniTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("PrezziTerminale", ROW("PrezziTerminale").ToString, clsSqlDB.sqlTipoDati.Numerico)
            ' Each permission flag equal to "1" adds its name followed by a semicolon. Aut1 and
            ' Aut5 set give "AUT1;AUT5;" after ToUpper. The operator export rebuilds the flags
            ' from this string through AccessGetAut.
            Dim sModuli As String = String.Empty
            If ROW("Aut1").ToString = "1" Then sModuli &= "Aut1;"
            If ROW("Aut2").ToString = "1" Then sModuli &= "Aut2;"
            If ROW("Aut3").ToString = "1" Then sModuli &= "Aut3;"
            If ROW("Aut4").ToString = "1" Then sModuli &= "Aut4;"
            If ROW("Aut5").ToString = "1" Then sModuli &= "Aut5;"
            If ROW("Aut6").ToString = "1" Then sModuli &= "Aut6;"
            If ROW("Aut7").ToString = "1" Then sModuli &= "Aut7;"
            If ROW("Aut8").ToString = "1" Then sModuli &= "Aut8;"
            If ROW("Aut9").ToString = "1" Then sModuli &= "Aut9;"
            If ROW("Aut10").ToString = "1" Then sModuli &= "Aut10;"
            If ROW("Aut11").ToString = "1" Then sModuli &= "Aut11;"
            If ROW("Aut12").ToString = "1" Then sModuli &= "Aut12;"
            If ROW("Aut13").ToString = "1" Then sModuli &= "Aut13;"
            If ROW("Aut14").ToString = "1" Then sModuli &= "Aut14;"
            If ROW("Aut15").ToString = "1" Then sModuli &= "Aut15;"
            If ROW("Aut16").ToString = "1" Then sModuli &= "Aut16;"
            If ROW("Aut17").ToString = "1" Then sModuli &= "Aut17;"
            If ROW("Aut18").ToString = "1" Then sModuli &= "Aut18;"
            If ROW("Aut19").ToString = "1" Then sModuli &= "Aut19;"
            If ROW("Aut20").ToString = "1" Then sModuli &= "Aut20;"
            If ROW("Aut21").ToString = "1" Then sModuli &= "Aut21;"
            If ROW("Aut22").ToString = "1" Then sModuli &= "Aut22;"
            If ROW("Aut23").ToString = "1" Then sModuli &= "Aut23;"
            If ROW("Aut24").ToString = "1" Then sModuli &= "Aut24;"
            If ROW("Aut25").ToString = "1" Then sModuli &= "Aut25;"
            If ROW("Aut26").ToString = "1" Then sModuli &= "Aut26;"
            If ROW("Aut27").ToString = "1" Then sModuli &= "Aut27;"
            If ROW("Aut28").ToString = "1" Then sModuli &= "Aut28;"
            If ROW("Aut29").ToString = "1" Then sModuli &= "Aut29;"
            If ROW("Aut30").ToString = "1" Then sModuli &= "Aut30;"
            If ROW("Aut31").ToString = "1" Then sModuli &= "Aut31;"
            If ROW("Aut32").ToString = "1" Then sModuli &= "Aut32;"
            If ROW("Aut99").ToString = "1" Then sModuli &= "Aut99;"
            oSql.sqlSetField("Moduli", sModuli.ToUpper, clsSqlDB.sqlTipoDati.Testo)


            ' id_sys is added only on the insert paths. The update below matches on id_sys and
            ' leaves it out of the SET list.
            If bolReImport = False Then
                oSql.sqlSetField("id_sys", ROW("CodiceOperatore").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlInsert(True)
            Else
                ' The operator code is compared with the snapshot's id_sys. A match means the
                ' operator already exists remotely and is updated.
                Dim oRow() As DataRow = table_utenti.Select("id_sys='" & ROW("CodiceOperatore").ToString & "'")

                If oRow.Length = 0 Then
                    oSql.sqlSetField("id_sys", ROW("CodiceOperatore").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlInsert(True)
                Else
                    oSql.sqlSetWhere("id_sys", ROW("CodiceOperatore").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlUpdate()
                End If
            End If

            If oSql.sqlErrorNumber <> 0 Then myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)

            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table.Dispose()
    End Function

    ''' <summary>
    ''' Loads a delimited text file into a DataTable, or returns Nothing when the file does not
    ''' exist. The whole file is split into lines by the row separator and each line into fields by
    ''' the column separator. Columns are named COL1, COL2 and so on, using the field count of the
    ''' first line. Every line becomes a row, including an empty last line left by a trailing
    ''' separator.
    ''' </summary>
    Private Function getDataTableByCsv(ByVal sFileCsv, ByVal sSepRiga, ByVal sSepColonna) As DataTable
        On Error Resume Next
        ' A missing file is reported by returning Nothing, and callers test for that before using
        ' the result.
        If Not File.Exists(sFileCsv) Then Return Nothing

        Dim text As String = My.Computer.FileSystem.ReadAllText(sFileCsv)
        Dim dt As New DataTable()
        ' Split keeps empty pieces. A file ending in a newline therefore yields a last row whose
        ' COL1 is empty.
        Dim nRows() As String = Split(text, sSepRiga)
        Dim nCols() As String
        Dim i As Integer = 0
        Dim ii As Integer = 0

        For i = 0 To nRows.Length - 1
            nCols = Split(nRows(i), sSepColonna)

            ' The column set is fixed by the first line. "A;B;C" on the first line creates COL1 to
            ' COL3, whatever the later lines hold.
            If i = 0 Then
                For ii = 0 To nCols.Length - 1
                    dt.Columns.Add("COL" & ii + 1)
                Next
            End If
            Dim ROW As DataRow = dt.Rows.Add()

            ' A line with more fields than the first line raises an error at the first extra
            ' field. Resume Next skips that assignment, so the extra fields are dropped. A shorter
            ' line leaves its remaining columns empty.
            For ii = 0 To nCols.Length - 1
                ROW(ii) = nCols(ii)
            Next
        Next

        Return dt
    End Function


    ''' <summary>
    ''' Reads the business name, address, postcode and town, and VAT number from the settings file
    ''' of the selected source, and writes them to the remote Attività record. The row is updated
    ''' when getIDAttivita returns an id, and inserted otherwise. Every other column is reset to an
    ''' empty or zero default on each run.
    ''' </summary>
    Private Function ImportSQLPosMasterAzienda(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Attività"
        Dim F_CONF As String = String.Empty

        On Error Resume Next

        Dim nID As Long = getIDAttivita()


        ' The settings folder depends on m_ImportType. Only the two values tested here set it.
        If m_ImportType = "POSMASTER" Then
            F_CONF = "C:\PosMaster3\Settings"
        End If
        If m_ImportType = "RISTOQUICK" Then
            F_CONF = "C:\RistoQuick\Settings"
        End If

        ' The column separator "YYY" is used so that a normal line is not split: each whole line
        ' arrives in COL1 and is parsed below as key;value.
        Dim table As DataTable = getDataTableByCsv(F_CONF & "\Settings.dat", vbNewLine, "YYY")

        ' Without the settings file, nothing is written and the function returns False.
        If table Is Nothing Then Return False

        myForm.eventSetLog(Now() & " - Importazione Tabella " & sDESC)

        Dim sRagione As String = String.Empty
        Dim sIndirizzo As String = String.Empty
        Dim sCitta As String = String.Empty
        Dim sPiva As String = String.Empty
        Dim sCap As String = "00000"


        For Each ROW As DataRow In table.Rows

            ' Uppercasing lets the keys match in any case. It also means every stored value ends
            ' up in upper case.
            Dim sRiga As String = ROW(0).ToString.ToUpper

            ' Keys are found by substring on the uppercased line. Only the first line starting with
            ' LOCALE; sets the business name.
            If sRiga.StartsWith("LOCALE;") = True And sRagione = String.Empty Then
                sRagione = Replace(sRiga, "LOCALE;", "", 1, , CompareMethod.Binary)

                If sRagione.Trim = String.Empty Then sRagione = "XXXXXXXXXX"
            End If

            ' These keys are found anywhere in the line, and a later line with the same key
            ' replaces an earlier value. The name key needs StartsWith, because "LOCALE;" also
            ' occurs inside "INDIRIZZOLOCALE;".
            If sRiga.Contains("INDIRIZZOLOCALE;") = True Then
                sIndirizzo = Replace(sRiga, "INDIRIZZOLOCALE;", "", 1, , CompareMethod.Binary)

                If sIndirizzo.Trim = String.Empty Then sIndirizzo = "XXXXXXXXXX"
            End If

            ' The town value is split at "-". "12345 - TOWN" gives postcode 12345 and town TOWN. A
            ' value with no dash is used whole as the town, and the postcode keeps its default.
            If sRiga.Contains("CITTALOCALE;") = True Then
                sCitta = Replace(sRiga, "CITTALOCALE;", "", 1, , CompareMethod.Binary)
                Dim ArrCitta() As String = Split(sCitta, "-")
                If ArrCitta.Length > 1 Then
                    sCap = ArrCitta(0).ToString.Trim
                    sCitta = ArrCitta(1).ToString.Trim
                End If
                If sCap.Trim = String.Empty Then sCap = "00000"

                If sCitta.Trim = String.Empty Then sCitta = "XXXXXXXXXX"
            End If

            ' Empty values are replaced by fixed placeholders: eleven zeros for the VAT number
            ' here, and runs of X for the text fields above.
            If sRiga.Contains("PIVALOCALE;") = True Then
                sPiva = Replace(sRiga, "PIVALOCALE;", "", 1, , CompareMethod.Binary)
                If sPiva.Trim = String.Empty Then sPiva = "00000000000"
            End If
        Next

        ' The record is written even when some keys were missing. Those fields then stay empty, or
        ' keep the postcode default.
        oSql.sqlConnection = connRemoteDB
        oSql.sqlTable = "Attività"
        oSql.sqlSetField("Ragione", sRagione, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Intestatario", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("IntestazioneStampa", sRagione, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Indirizzo", sIndirizzo, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Cap", sCap, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Citta", sCitta, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Provincia", "  ", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("PartitaIva", sPiva, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("CodFiscale", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Telefono", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Fax", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Email", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("ReportEmail", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("Web", "", clsSqlDB.sqlTipoDati.Testo)

        oSql.sqlSetField("Banca", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Iban", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Pec", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("CodiceDestinatario", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("RiferimentoAmministrazione", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("RegistroFatture", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("EsigibilitaIva", "I", clsSqlDB.sqlTipoDati.Testo)

        oSql.sqlSetField("SmtpServer", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("SmtpPort", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("SmtpUserName", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("SmtpPassword", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("SmtpSSL", 0, clsSqlDB.sqlTipoDati.Numerico)

        oSql.sqlSetField("KeyWS", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("RegistroImprese", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("CapitaleSociale", "", clsSqlDB.sqlTipoDati.Testo)

        oSql.sqlSetField("CostoGiornalieroFisso", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("CostoOrarioFisso", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("CostoFoodPercentuale", 0, clsSqlDB.sqlTipoDati.Numerico)


        ' An id greater than 0 means the record already exists and is updated in place. Otherwise
        ' a new row is inserted.
        If nID > 0 Then
            oSql.sqlSetWhere("id_sys", nID, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlUpdate()
        Else
            oSql.sqlInsert()
        End If

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table.Dispose()
    End Function

    ''' <summary>
    ''' Copies each local output from Uscite into Stampanti, keyed by GuidCloud = IdUscita.
    ''' Variants, articles and the exports translate output codes through that key. Device and port
    ''' fields are left empty for later setup.
    ''' </summary>
    Private Function ImportSQLPosMasterStampanti(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Stampanti"
        Dim nCount As Integer = 0

        Dim table As DataTable = getAccessDataTable(oConn, "SELECT * FROM Uscite")

        On Error Resume Next
        If getDataTableCount("Stampanti") > 0 Then bolReImport = True

        myForm.eventSetLog(Now() & " - Importazione Tabella " & sDESC)

        For Each ROW As DataRow In table.Rows
            nCount += 1
            myForm.eventSetLog("Import " & sDESC & ": " & nCount & "/" & table.Rows.Count)

            oSql = New clsSqlDB
            oSql.sqlConnection = connRemoteDB
            oSql.sqlTable = sDESC
            ' numero is the position in the order the rows were read: 1 for the first output, 2
            ' for the second. On update it is rewritten with the current position.
            oSql.sqlSetField("numero", nCount, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("reparto", ROW("Descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("stampante", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("IdStampanteControllo", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("com", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("fontsize", 10, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("StampaRiepilogativa", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("GuidCloud", ROW("IdUscita").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Note", "", clsSqlDB.sqlTipoDati.Testo)

            ' In update mode the existing printer is matched by GuidCloud. This routine has no
            ' insert path for an output that is missing remotely.
            If bolReImport = False Then
                oSql.sqlInsert()
            Else
                oSql.sqlSetWhere("GuidCloud", ROW("IdUscita").ToString, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlUpdate()
            End If

            If oSql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
            End If

            myForm.eventSetIcon(iconaSync.Lavorazione)

        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table.Dispose()
    End Function

    ''' <summary>
    ''' Copies local price lists into Causali as rows of type LIS-VEN, keyed by GuidCloud =
    ''' IDListino.
    ''' </summary>
    Private Function ImportSQLPosMasterListini(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim nCount As Integer = 0

        Dim table As DataTable = getAccessDataTable(oConn, "SELECT * FROM Listini")

        On Error Resume Next


        ' Only LIS-VEN rows are counted, so other causal rows in the same table do not switch this
        ' import into update mode.
        If getDataTableCount("Causali", "WHERE Tipo='LIS-VEN'") > 0 Then bolReImport = True

        myForm.eventSetLog(Now() & " - Importazione Tabella Listini ")

        For Each ROW As DataRow In table.Rows
            nCount += 1
            myForm.eventSetLog("Import Listini: " & nCount & "/" & table.Rows.Count)

            oSql = New clsSqlDB
            oSql.sqlConnection = connRemoteDB
            oSql.sqlTable = "Causali"
            oSql.sqlSetField("tipo", "LIS-VEN", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("descrizione", ROW("DescrizioneN").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("posizione", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("stato", "A", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("GuidCloud", ROW("IDListino").ToString, clsSqlDB.sqlTipoDati.Testo)

            If bolReImport = False Then
                oSql.sqlInsert()
            Else
                oSql.sqlSetWhere("GuidCloud", ROW("IDListino").ToString, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlUpdate()
            End If

            If oSql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
            End If

            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella Listini")
        table.Dispose()
    End Function

    ''' <summary>
    ''' Creates rooms and their tables from two delimited files, read with ";" as the separator. In
    ''' the rooms file, field 2 is the name, field 3 must be "0" for the row to be used, and field
    ''' 12 is the take-away flag. In the map file, field 2 is the table code, field 3 its name and
    ''' field 4 its room number. Tables are laid out on a grid of 12 columns.
    ''' </summary>
    Private Function ImportSQLPosMasterSale(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Sale"
        Dim nCount As Integer = 0
        Dim sPathDir As String = String.Empty
        Dim sFileSale As String = String.Empty
        Dim sFileMappa As String = String.Empty

        Dim bolTavoli As Boolean = False

        On Error Resume Next

        Dim table_sale As DataTable = getDataTable("SELECT * FROM Sale")
        Dim table_tavoli As DataTable = getDataTable("SELECT * FROM Tavoli")


        If getDataTableCount("Sale") > 0 Then bolReImport = True
        If getDataTableCount("Tavoli") > 0 Then bolTavoli = True


        ' The base folder depends on m_ImportType, as in the settings import.
        If m_ImportType = "POSMASTER" Then
            sPathDir = "C:\PosMaster3"
        End If
        If m_ImportType = "RISTOQUICK" Then
            sPathDir = "C:\RistoQuick"
        End If

        ' The Settings folder is tried first. The rooms file then falls back to the Dati folder.
        If File.Exists(sPathDir & "\Settings\SetSale.dat") Then
            sFileSale = sPathDir & "\Settings\SetSale.dat"
        Else
            sFileSale = sPathDir & "\Dati\SetSale.dat"
        End If

        ' The table map has two fallbacks: MappaTavoli.dat in Dati, then MappaSale.dat in Dati.
        If File.Exists(sPathDir & "\Settings\MappaTavoli.dat") Then
            sFileMappa = sPathDir & "\Settings\MappaTavoli.dat"
        Else
            sFileMappa = sPathDir & "\Dati\MappaTavoli.dat"
            If Not File.Exists(sFileMappa) Then sFileMappa = sPathDir & "\Dati\MappaSale.dat"
        End If


        ' Only a missing rooms file stops the import. The map table is then filtered for each
        ' room.
        Dim table As DataTable = getDataTableByCsv(sFileSale, vbNewLine, ";")
        Dim table_map As DataTable = getDataTableByCsv(sFileMappa, vbNewLine, ";")

        If table Is Nothing Then Return False

        myForm.eventSetLog(Now() & " - Importazione Tabella " & sDESC)

        For Each ROW As DataRow In table.Rows
            ' Rows with an empty name, or with a third field other than "0", are skipped. They do
            ' not advance the room counter.
            If ROW(1).ToString <> String.Empty And ROW(2).ToString = "0" Then

                Dim sCodice As String = String.Empty
                nCount += 1
                myForm.eventSetLog("Import " & sDESC & ": " & nCount & "/" & table.Rows.Count)

                oSql = New clsSqlDB
                oSql.sqlConnection = connRemoteDB
                oSql.sqlTable = "Sale"
                ' The room code is the counter padded to two digits: 3 gives "03" and 12 gives
                ' "12".
                If nCount.ToString.Length = 1 Then
                    sCodice = "0" & nCount
                Else
                    sCodice = nCount
                End If
                oSql.sqlSetField("codice", sCodice, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("nome", ROW(1).ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                ' Tables belong to a room when their fourth field equals the room's position among
                ' the accepted rooms. The second accepted room takes the map lines whose fourth
                ' field is "2".
                Dim rowsx As DataRow() = table_map.Select("COL4='" & nCount & "'")
                If rowsx.Length = 0 Then
                    oSql.sqlSetField("numero_tavoli", 0, clsSqlDB.sqlTipoDati.Numerico)
                Else
                    oSql.sqlSetField("numero_tavoli", rowsx.Length, clsSqlDB.sqlTipoDati.Numerico)
                End If
                oSql.sqlSetField("centro_costo", ROW(1).ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("note", "", clsSqlDB.sqlTipoDati.Testo)
                ' A non-zero value in field 12 marks a take-away room. That marks its tables as
                ' take-away too and changes their default name prefix.
                Dim bolAsporto As String = Val(ROW(11).ToString)

                If bolAsporto = 0 Then
                    oSql.sqlSetField("asporto", False, clsSqlDB.sqlTipoDati.Booleano)
                Else
                    oSql.sqlSetField("asporto", True, clsSqlDB.sqlTipoDati.Booleano)
                End If
                oSql.sqlSetField("bilancia", False, clsSqlDB.sqlTipoDati.Booleano)
                oSql.sqlSetField("icona", 0, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("numero_colonne", 12, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("numero_righe", 8, clsSqlDB.sqlTipoDati.Numerico)
                ' An existing room is found by its two-digit code in the snapshot read at the
                ' start, and is updated by that code.
                If bolReImport = False Then
                    oSql.sqlInsert()
                Else
                    Dim oRow() As DataRow = table_sale.Select("codice='" & sCodice & "'")

                    If oRow.Length = 0 Then
                        oSql.sqlInsert()
                    Else
                        oSql.sqlSetWhere("codice", sCodice, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlUpdate()
                    End If
                End If


                '-- SCRITTURA TAVOLI E MAPPA TAVOLI
                Dim nID As Long = oSql.sqlID
                Dim ii As Integer = 0
                ' The grid starts at row 1. c_nr starts at 0, so the first table is placed in
                ' column 1.
                Dim c_row As Integer = 1
                Dim c_nr As Integer = 0

                ' Each table advances one column. After column 12 it moves to column 1 of the next
                ' row: tables 1 to 12 fill row 1, and table 13 is at column 1, row 2.
                For ii = 0 To rowsx.Length - 1
                    If c_nr > 11 Then
                        c_row += 1
                        c_nr = 1
                    Else
                        c_nr += 1
                    End If

                    Dim sCodTavolo As String = String.Empty
                    Dim sDescr As String = String.Empty

                    oSql = New clsSqlDB
                    oSql.sqlConnection = connRemoteDB
                    oSql.sqlTable = "tavoli"

                    ' An empty table code is stored as "-".
                    sCodTavolo = rowsx(ii)(1).ToString.ToUpper
                    If sCodTavolo = String.Empty Then sCodTavolo = "-"
                    oSql.sqlSetField("id_sal", nID, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("codice", sCodTavolo, clsSqlDB.sqlTipoDati.Testo)
                    ' A table without its own name is called "TAV. " or "ASP " followed by its
                    ' code, depending on the room's take-away flag.
                    If rowsx(ii)(2).ToString.Trim = String.Empty Then
                        If bolAsporto = 0 Then
                            sDescr = "TAV. " & rowsx(ii)(1).ToString.ToUpper
                        Else
                            sDescr = "ASP " & rowsx(ii)(1).ToString.ToUpper
                        End If
                    Else
                        sDescr = rowsx(ii)(2).ToString.ToUpper
                    End If
                    oSql.sqlSetField("nome", sDescr, clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlSetField("coperti_min", 1, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("coperti_totali", 4, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("coperti", 0, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("password", "", clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlSetField("note", "", clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlSetField("PosX", c_nr, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("PosY", c_row, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("id_icon", 0, clsSqlDB.sqlTipoDati.Numerico)

                    If bolAsporto = 0 Then
                        oSql.sqlSetField("Asporto", False, clsSqlDB.sqlTipoDati.Booleano)
                    Else
                        oSql.sqlSetField("Asporto", True, clsSqlDB.sqlTipoDati.Booleano)
                    End If

                    oSql.sqlSetField("Visibile", True, clsSqlDB.sqlTipoDati.Booleano)

                    ' A numeric table code becomes the remote id_sys, so a later run can find the
                    ' table again by that number. Non-numeric codes get an id from the remote
                    ' side.
                    If bolTavoli = False Then
                        If IsNumeric(sCodTavolo) Then
                            oSql.sqlSetField("id_sys", sCodTavolo, clsSqlDB.sqlTipoDati.Numerico)
                            oSql.sqlInsert(True)
                        Else
                            oSql.sqlInsert()
                        End If
                    Else
                        ' In update mode an existing table is matched by id_sys. The update runs
                        ' only for numeric codes, because only those were stored as id_sys.
                        Dim oRow() As DataRow = table_tavoli.Select("id_sys='" & sCodTavolo & "'")

                        If oRow.Length = 0 Then
                            If IsNumeric(sCodTavolo) Then
                                oSql.sqlSetField("id_sys", sCodTavolo, clsSqlDB.sqlTipoDati.Numerico)
                                oSql.sqlInsert(True)
                            Else
                                oSql.sqlInsert()
                            End If
                        Else
                            If IsNumeric(sCodTavolo) Then
                                oSql.sqlSetWhere("id_sys", sCodTavolo, clsSqlDB.sqlTipoDati.Numerico)
                                oSql.sqlUpdate()
                            End If
                        End If
                    End If
                Next

                ' Only the last clsSqlDB used for this room is checked for errors: its last table
                ' write, or the room itself when it has no tables.
                If oSql.sqlErrorNumber <> 0 Then
                    myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
                End If
            End If

            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table.Dispose()
        table_map.Dispose()
    End Function

    ''' <summary>
    ''' Copies local customers into Clienti, keyed by GuidCloud = IDClienti. Name, address, town,
    ''' VAT, tax code, phone and e-mail are passed through getDecriptString, each with the offset
    ''' given in its call. The source id is also kept in the note text.
    ''' </summary>
    Private Function ImportSQLPosMasterClienti(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Clienti"
        Dim nCount As Integer = 0

        On Error Resume Next
        ' In update mode each customer is updated by GuidCloud. This routine has no insert path
        ' for a customer that is missing remotely.
        If getDataTableCount("Clienti") > 0 Then bolReImport = True

        Dim table As DataTable = getAccessDataTable(oConn, "SELECT * FROM CLIENTI")

        myForm.eventSetLog(Now() & " - Importazione Tabella " & sDESC)
        For Each ROW As DataRow In table.Rows
            nCount += 1
            myForm.eventSetLog("Import " & sDESC & ": " & nCount & "/" & table.Rows.Count)

            oSql = New clsSqlDB
            oSql.sqlConnection = connRemoteDB
            oSql.sqlTable = sDESC
            oSql.sqlSetField("GuidCloud", ROW("IDClienti").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("NTessera", ROW("card").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("TipoFidelityCard", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("id_rif", "", clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("id_cat", "", clsSqlDB.sqlTipoDati.Numerico)
            ' Each field is shifted by its own offset, and the name fields are uppercased after
            ' the shift.
            oSql.sqlSetField("Cognome", getDecriptString(ROW("cognome").ToString, 5).ToUpper, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Nome", getDecriptString(ROW("nome").ToString, 4).ToUpper, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Indirizzo", getDecriptString(ROW("indirizzo").ToString, 6), clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Cap", ROW("cap").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Citta", getDecriptString(ROW("citta").ToString, 7), clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Provincia", ROW("provincia").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Riferimento", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Nazione", "IT", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("PartitaIva", getDecriptString(ROW("piva").ToString, -19), clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("CodFiscale", getDecriptString(ROW("cf").ToString, -18), clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Prefisso", "+39", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Telefono", getDecriptString(ROW("telefono").ToString, -17), clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Email", getDecriptString(ROW("email").ToString, 5), clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Password", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Sconto", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("CodiceUfficio", "", clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Newsletter", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Delivery", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("BlackList", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Note", "IMPORT POSMASTER ID:" & ROW("IDClienti").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Disattivato", 0, clsSqlDB.sqlTipoDati.Numerico)


            ' The insert-only branch runs when the remote Clienti table was empty at the start.
            If bolReImport = False Then
                oSql.sqlInsert()
            Else
                oSql.sqlSetWhere("GuidCloud", ROW("IDClienti").ToString, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlUpdate()
            End If

            If oSql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
            End If

            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table.Dispose()
    End Function

    ''' <summary>
    ''' Transfers document headers and their lines from the given connection, then marks each header
    ''' Trasferito=1 locally so it is not read again. For each new header it writes Documenti, its
    ''' lines to Documenti_Item, a stock unload for matched articles, audit entries for discounts
    ''' and forced prices, and one or more payment rows. When the lines' sum differs from the header
    ''' total, the total is overwritten with the sum and the pair is logged to a text file.
    ''' Departments come from oConnBase, so training documents share the main department list.
    ''' </summary>
    Private Function ImportSQLPosMasterDocumenti(ByRef oConn As OleDbConnection, ByRef oConnBase As OleDbConnection, Optional bolTraining As Boolean = False) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Documenti"
        Dim nProgressivo As Integer = 0
        Dim TXT_ERR As String = String.Empty
        Dim sSQL As String = String.Empty
        ' Only documents whose year is greater than this value are read: year 2022 is left out and
        ' 2023 onward is included.
        Dim nYear As Integer = 2022


        On Error Resume Next
        ' Remote snapshots used to turn local customer and article codes into remote id_sys values
        ' through GuidCloud. They only find records written by earlier imports.
        Dim table_cli As DataTable = getDataTable("SELECT * FROM Clienti")
        Dim table_art As DataTable = getDataTable("SELECT * FROM Articoli")

        ' Headers are read in date, number and closure order. This lets the restart check below
        ' meet each receipt number 1 at its place in time.
        sSQL = "SELECT * FROM DocumentiTesta WHERE (DocumentiTesta.Trasferito<>1) AND YEAR(Data)>" & nYear
        sSQL &= " ORDER BY Data, NumeroDocumento, IdChiusura"

        Dim table_doct As DataTable = getAccessDataTable(oConn, sSQL)
        ' All lines for the same headers are loaded in one query, leaving out line types 2, 5 and
        ' 18 and "Sub Totale" rows. Each header then filters this table by IDChiusura.
        Dim table_doci As DataTable = getAccessDataTable(oConn, "SELECT DocumentiCorpo.* FROM DocumentiCorpo INNER JOIN DocumentiTesta On DocumentiTesta.IDChiusura=DocumentiCorpo.IDChiusura WHERE (DocumentiTesta.Trasferito<>1) AND YEAR(DocumentiTesta.Data)>" & nYear & " AND  (Tipo<>2) And (Tipo <> 5) And (Tipo <> 18) AND (DescrizioneB<>'Sub Totale')")
        ' The department list is read from the base connection and is used only to store
        ' department descriptions on the lines.
        Dim table_rep As DataTable = getAccessDataTable(oConnBase, "SELECT * FROM Reparti")
        Dim nChiusuraCassa As Long = 0
        Dim dChiusuraCassa As Date
        ' Holds the keys of headers already handled in this call. A second header with the same
        ' date, to the second, and the same number is skipped entirely and stays untransferred.
        Dim colChiusure As New Collection
        ' More than one header numbered 1 in the batch means the receipt numbering restarted
        ' within it. Only then does the import assign new closure numbers.
        Dim rowsDOC_ONE() As DataRow = table_doct.Select("NumeroDocumento=1")

        If bolTraining = False Then
            If table_doct.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Importazione Tabella " & sDESC)
        Else
            If table_doct.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Importazione Tabella Training")
        End If
        For Each ROW As DataRow In table_doct.Rows
            Dim nCount As Integer = 0
            Dim nNumDoc As Long = 0
            Dim nTotDoc As Decimal = 0
            Dim nTotRig As Decimal = 0
            Dim sTipoDoc As String = String.Empty
            ' The key is the date formatted as day, month, two-digit year, hour, minute and
            ' second, then an underscore and the document number, so document 7 ends in "_7".
            Dim nKey As String = CDate(ROW("Data").ToString).ToString("ddMMyyHHmmss") & "_" & ROW("NumeroDocumento").ToString

            ' Collection.Contains with a string checks the key given to Add, so the membership
            ' test uses nKey itself.
            If colChiusure.Contains(nKey) = False Then
                colChiusure.Add(nKey, nKey)
                nProgressivo += 1
                myForm.eventSetLog("Import " & sDESC & ": " & nProgressivo & "/" & table_doct.Rows.Count)

                Dim rowsDOC() As DataRow = table_doci.Select("IDChiusura=" & ROW("IDChiusura").ToString)
                sTipoDoc = geDocumentoPosMaster(ROW("TipoDocumento").ToString)
                oSql = New clsSqlDB
                oSql.sqlConnection = connRemoteDB
                oSql.sqlTable = "Documenti"
                oSql.sqlSetField("id_cassa", "1", clsSqlDB.sqlTipoDati.Numerico)
                nNumDoc = Val(ROW("NumeroDocumento").ToString)


                '-- Pareggiatore Buoni Pasto
                If nNumDoc = 1 And sTipoDoc = "SCO" And rowsDOC_ONE.Length > 1 Then
                    ' At each receipt numbered 1, a new closure number is taken as the remote
                    ' maximum plus one, with the document's date as its day. It is not reset, so
                    ' it applies to every later document in the loop. If the maximum is 40, the
                    ' documents get 41 until the next receipt 1 gives 42.
                    nChiusuraCassa = getNumeroChiusuraCassa(connRemoteDB)
                    dChiusuraCassa = CDate(CDate(ROW("Data")).ToShortDateString)
                End If

                oSql.sqlSetField("numero", nNumDoc, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("tipoDocumento", sTipoDoc, clsSqlDB.sqlTipoDati.Testo)
                ' The payment text maps to a code. Any meal-voucher amount forces code 5 instead.
                Dim nPagamento = gePagamentoPosMaster(ROW("Pagamento").ToString)
                If Val(ROW("BuoniPasto").ToString) > 0 Then
                    nPagamento = 5
                End If
                oSql.sqlSetField("tipoPagamento", nPagamento, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Pagato", "1", clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Corrispettivo", "0", clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Imponibile", "0", clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Aliquota", "0", clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Iva", "0", clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Coperti", ROW("Coperti").ToString, clsSqlDB.sqlTipoDati.Numerico)
                ' Continuation documents, type SCA, are stored with total 0. Their lines below are
                ' zeroed as well.
                nTotDoc = ROW("ImportoDocumento").ToString
                If sTipoDoc = "SCA" Then nTotDoc = 0

                oSql.sqlSetField("Totale", nTotDoc, clsSqlDB.sqlTipoDati.Numerico)
                If nChiusuraCassa = 0 Then
                    ' Without a restart, the closure number is the date as yyyyMMdd. Year Y,
                    ' month 3, day 5 gives Y followed by 0305.
                    oSql.sqlSetField("ChiusuraCassa", CDate(ROW("Data")).ToString("yyyyMMdd"), clsSqlDB.sqlTipoDati.Numerico)
                Else
                    oSql.sqlSetField("ChiusuraCassa", nChiusuraCassa, clsSqlDB.sqlTipoDati.Numerico)
                End If
                ' dChiusuraCassa keeps the Date default, year 1, until a restart sets it. A year
                ' before 2001 therefore means none was set, and the document's own day is used.
                If dChiusuraCassa.Year < 2001 Then
                    oSql.sqlSetField("ChiusuraCassaData", CDate(ROW("Data")).ToShortDateString, clsSqlDB.sqlTipoDati.DataOra)
                Else
                    oSql.sqlSetField("ChiusuraCassaData", dChiusuraCassa, clsSqlDB.sqlTipoDati.DataOra)
                End If
                ' Date and time are stored as text in the short formats of the current culture.
                oSql.sqlSetField("data", CDate(ROW("Data")).ToShortDateString, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("ora", CDate(ROW("Data")).ToShortTimeString, clsSqlDB.sqlTipoDati.Testo)
                ' The customer key is compared as a number. A positive key is looked up by
                ' GuidCloud, and 0 is stored when none matches.
                If ROW("IDCliente").ToString > 0 Then
                    Dim rowsCli() As DataRow = table_cli.Select("GuidCloud='" & ROW("IDCliente").ToString & "'")
                    If rowsCli.Length > 0 Then
                        oSql.sqlSetField("id_cli", rowsCli(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
                    Else
                        oSql.sqlSetField("id_cli", 0, clsSqlDB.sqlTipoDati.Numerico)
                    End If
                Else
                    oSql.sqlSetField("id_cli", 0, clsSqlDB.sqlTipoDati.Numerico)
                End If
                oSql.sqlSetField("id_pre", "0", clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("id_tav", ROW("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)
                If ROW("AliasTavolo").ToString.Contains("ASPORTO") Then
                    oSql.sqlSetField("asporto", True, clsSqlDB.sqlTipoDati.Booleano)
                Else
                    oSql.sqlSetField("asporto", False, clsSqlDB.sqlTipoDati.Booleano)
                End If
                oSql.sqlSetField("GuidRicevutaFiscale", String.Empty, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("id_usr", ROW("IDOperatoreChiusura").ToString, clsSqlDB.sqlTipoDati.Numerico)
                oSql.sqlSetField("Note", ROW("NotaDoc").ToString, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("id_poi", My.Settings.KeyPOS, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("postazione", ROW("postazioneDOC").ToString, clsSqlDB.sqlTipoDati.Testo)
                ' Headers are always inserted. Repeats across passes are prevented only by the
                ' Trasferito flag set at the end of a successful document.
                oSql.sqlInsert()

                ' Lines, payments and the Trasferito flag are written only when this insert
                ' returned an id above 0. Otherwise the header stays pending and is read again on
                ' the next pass.
                Dim nID As Long = oSql.sqlID

                If oSql.sqlErrorNumber <> 0 Then
                    myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
                End If

                '-- SCRITTURA RIGHE
                If nID > 0 Then
                    ' Document amount and meal-voucher amount decide, after the lines, which
                    ' payment rows are written.
                    Dim nMerci As Decimal = ROW("ImportoDocumento").ToString
                    Dim nTic As Decimal = ROW("BuoniPasto").ToString
                    Dim nAbb As Decimal = ROW("Abbuoni").ToString

                    For nCount = 0 To rowsDOC.Length - 1
                        Dim nQnt As Decimal = 0
                        Dim nPrz As Decimal = 0
                        Dim nImp As Decimal = 0
                        Dim idArt As Long = 0


                        oSql = New clsSqlDB
                        oSql.sqlConnection = connRemoteDB
                        oSql.sqlTable = "Documenti_Item"
                        oSql.sqlSetField("id_rif", nID, clsSqlDB.sqlTipoDati.Numerico)


                        ' A positive local article code is looked up by GuidCloud in the article
                        ' snapshot. When it matches, idArt also drives the stock unload below.
                        If rowsDOC(nCount)("Codice").ToString > 0 Then
                            Dim rowsArt() As DataRow = table_art.Select("GuidCloud='" & rowsDOC(nCount)("Codice").ToString & "'")
                            If rowsArt.Length > 0 Then
                                idArt = rowsArt(0)("id_sys").ToString
                                oSql.sqlSetField("id_art", idArt, clsSqlDB.sqlTipoDati.Numerico)
                            Else
                                oSql.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
                            End If
                        Else
                            oSql.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
                        End If
                        oSql.sqlSetField("id_rep", rowsDOC(nCount)("IDReparto").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("GuidCloud", rowsDOC(nCount)("ID").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        ' The department description is stored on the line. When the department id
                        ' is not in the local list, "*Reparto Assente*" is stored instead.
                        Dim rowsRep() As DataRow = table_rep.Select("IDReparto=" & Val(rowsDOC(nCount)("IDReparto").ToString))
                        If rowsRep.Length > 0 Then
                            oSql.sqlSetField("GuidReparto", rowsRep(0)("Descrizione").ToString, clsSqlDB.sqlTipoDati.Testo)
                        Else
                            oSql.sqlSetField("GuidReparto", "*Reparto Assente*", clsSqlDB.sqlTipoDati.Testo)
                        End If
                        ' Balancing lines named PAREGGIATORE in the source are stored under the
                        ' meal-voucher credit label.
                        If rowsDOC(nCount)("DescrizioneB").ToString.ToUpper = "PAREGGIATORE" Then
                            oSql.sqlSetField("articolo", "Credito Buono Pasto", clsSqlDB.sqlTipoDati.Testo)
                        Else
                            oSql.sqlSetField("articolo", rowsDOC(nCount)("DescrizioneB").ToString, clsSqlDB.sqlTipoDati.Testo)
                        End If

                        ' When quantity times price equals the line amount, all three are kept: 2
                        ' × 3.50 = 7.00. Otherwise the line is stored as quantity 1 at the line
                        ' amount: 2 × 3.50 with 6.00 becomes 1 × 6.00.
                        If CDec(rowsDOC(nCount)("ImportoCalcolato").ToString) = CDec(rowsDOC(nCount)("Quantita").ToString) * CDec(rowsDOC(nCount)("Prezzo").ToString) Then
                            nQnt = CDec(rowsDOC(nCount)("Quantita").ToString)
                            nPrz = CDec(rowsDOC(nCount)("Prezzo").ToString)
                            nImp = CDec(rowsDOC(nCount)("ImportoCalcolato").ToString)
                        Else
                            nQnt = 1
                            nPrz = CDec(rowsDOC(nCount)("ImportoCalcolato").ToString)
                            nImp = CDec(rowsDOC(nCount)("ImportoCalcolato").ToString)
                        End If

                        ' Continuation documents keep their quantities but carry no price or
                        ' amount.
                        If sTipoDoc = "SCA" Then
                            nPrz = 0
                            nImp = 0
                        End If

                        oSql.sqlSetField("quantita", nQnt, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("prezzo", nPrz, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("importo", nImp, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("iva", 10, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("variante", False, clsSqlDB.sqlTipoDati.Booleano)
                        oSql.sqlSetField("note", "", clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("id_usr_item", rowsDOC(nCount)("OperatoreRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlInsert()

                        ' The running sum of line amounts is compared with the header total once
                        ' all lines are written.
                        nTotRig += nImp

                        '--SCRITTURA LOG CORREZIONI ABBUONI
                        If rowsDOC(nCount)("Abbuonato").ToString <> "0" Then SaveLogDocumenti(ROW, rowsDOC(nCount), "LOG-ABB", "ABBUONO (" & nNumDoc & ")")
                        ' A forced price is classified against the original. With an original of
                        ' 5, a price of 0 logs AZZERATO, 3 logs DIMINUITO and 6 logs AUMENTATO. An
                        ' unchanged price logs nothing.
                        If rowsDOC(nCount)("ImportoForzato") Then
                            If CDec(rowsDOC(nCount)("PrezzoOriginale")) - CDec(rowsDOC(nCount)("Prezzo")) = CDec(rowsDOC(nCount)("PrezzoOriginale")) Then
                                SaveLogDocumenti(ROW, rowsDOC(nCount), "LOG-AZZ", "AZZERATO (" & nNumDoc & ")")
                            End If
                            If CDec(rowsDOC(nCount)("PrezzoOriginale")) - CDec(rowsDOC(nCount)("Prezzo")) > 0 And CDec(rowsDOC(nCount)("Prezzo")) > 0 Then
                                SaveLogDocumenti(ROW, rowsDOC(nCount), "LOG-DIM", "DIMINUITO (" & nNumDoc & ")")
                            End If
                            If CDec(rowsDOC(nCount)("PrezzoOriginale")) - CDec(rowsDOC(nCount)("Prezzo")) < 0 And CDec(rowsDOC(nCount)("Prezzo")) > 0 Then
                                SaveLogDocumenti(ROW, rowsDOC(nCount), "LOG-AUM", "AUMENTATO (" & nNumDoc & ")")
                            End If
                        End If

                        '-- Scarico Articoli
                        If idArt > 0 Then
                            ' The stock movement is timed at import time. It references the local
                            ' document number and the document type, with movement type VEN.
                            SalvaMovimentiArticoli("S", Now(), nNumDoc, sTipoDoc, idArt, "", 0, nPrz, nQnt, "", "", 0, "VEN", False, "", True)
                        End If

                    Next

                    ' Totals are compared at two decimals. A header of 20.00 with lines summing to
                    ' 18.50 is rewritten as 18.50, and the pair is added to the error text.
                    If FormatNumber(nTotRig, 2) <> FormatNumber(nTotDoc, 2) Then
                        '-- AGGIORNO IMPORTO DOC SE DIVERSI
                        TXT_ERR &= "ID: " & ROW("IDChiusura").ToString & "; Doc: " & nTotDoc & "--- Rig: " & nTotRig & vbCrLf
                        oSql = New clsSqlDB
                        oSql.sqlConnection = connRemoteDB
                        oSql.sqlTable = "Documenti"
                        oSql.sqlSetField("Totale", nTotRig, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetWhere("id_sys", nID, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlUpdate()
                    End If


                    '-- SCRITTURA RIGHE PAGAMENTI Solo Tic
                    If nMerci > 0 And nTic > 0 Then
                        '-- TICKET
                        oSql = New clsSqlDB
                        ' With both a goods amount and meal vouchers, three payment rows are
                        ' written. Lines summing to 30 with a goods amount of 20 give a ticket row
                        ' of 10, a row of 20 under code "1", and a row of 10 under the mapped
                        ' payment code.
                        oSql.sqlConnection = connRemoteDB
                        oSql.sqlTable = "Documenti_Pagamenti"
                        oSql.sqlSetField("id_doc", nID, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("CodicePagamento", "TICKET " & FormatNumber(nTotRig - Math.Abs(nMerci)), clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("Importo", nTotRig - Math.Abs(nMerci), clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("Ticket", 1, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("TicketQnt", 1, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlInsert()

                        '-- ASPORTO
                        oSql = New clsSqlDB
                        oSql.sqlConnection = connRemoteDB
                        oSql.sqlTable = "Documenti_Pagamenti"
                        oSql.sqlSetField("id_doc", nID, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("CodicePagamento", 1, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("Importo", Math.Abs(nMerci), clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlInsert()

                        '-- Pagamento diviso
                        oSql = New clsSqlDB
                        oSql.sqlConnection = connRemoteDB
                        oSql.sqlTable = "Documenti_Pagamenti"
                        oSql.sqlSetField("id_doc", nID, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("CodicePagamento", nPagamento, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("Importo", nTotRig - Math.Abs(nMerci), clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlInsert()
                    Else

                        ' Otherwise a ticket row for the full line sum is written only when
                        ' vouchers exist. The row with the mapped payment code and the full line
                        ' sum is always written.
                        If nTic > 0 Then
                            oSql = New clsSqlDB
                            oSql.sqlConnection = connRemoteDB
                            oSql.sqlTable = "Documenti_Pagamenti"
                            oSql.sqlSetField("id_doc", nID, clsSqlDB.sqlTipoDati.Numerico)
                            oSql.sqlSetField("CodicePagamento", "TICKET " & FormatNumber(nTotRig), clsSqlDB.sqlTipoDati.Testo)
                            oSql.sqlSetField("Importo", nTotRig, clsSqlDB.sqlTipoDati.Numerico)
                            oSql.sqlSetField("Ticket", 1, clsSqlDB.sqlTipoDati.Numerico)
                            oSql.sqlSetField("TicketQnt", 1, clsSqlDB.sqlTipoDati.Numerico)
                            oSql.sqlInsert()
                        End If

                        oSql = New clsSqlDB
                        oSql.sqlConnection = connRemoteDB
                        oSql.sqlTable = "Documenti_Pagamenti"
                        oSql.sqlSetField("id_doc", nID, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("CodicePagamento", nPagamento, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("Importo", nTotRig, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlInsert()
                    End If
                    ' The header is flagged on the connection it was read from, so training and
                    ' main documents are marked in their own databases.
                    ExecuteAccessQuery("UPDATE DocumentiTesta SET Trasferito=1 WHERE IDChiusura=" & ROW("IDChiusura").ToString, oConn)
                End If
            End If
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next
        If bolTraining = False Then
            If table_doct.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        Else
            If table_doct.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Fine Importazione Tabella Training")
        End If
        ' The mismatch file is written only when mismatches occurred. Each write replaces the
        ' previous file.
        If TXT_ERR <> String.Empty Then My.Computer.FileSystem.WriteAllText(m_Local_Dir_Temp & "log_posmaster.txt", TXT_ERR, False)

        table_doct.Dispose()
        table_doci.Dispose()
        table_rep.Dispose()
    End Function

    ''' <summary>
    ''' Writes one Utenti_Log entry for a discounted or forced-price line and returns True when the
    ''' insert reports no error. It has no error handler of its own. An exception goes back to the
    ''' document import, whose Resume Next skips the call.
    ''' </summary>
    Private Function SaveLogDocumenti(ByVal oTestata As DataRow, ByVal item As DataRow, ByVal CodiceOperazione As String, ByVal RifDocumento As String)
        Dim oSql As New clsSqlDB
        Dim sTable As String = "Utenti_Log"
        Dim bolRet As Boolean = False

        oSql = New clsSqlDB
        oSql.sqlConnection = connRemoteDB
        oSql.sqlTable = sTable
        oSql.sqlSetField("id_usr", item("OperatoreRiga").ToString, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("CodiceOperazione", CodiceOperazione, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("RifDocumento", RifDocumento, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Data", CDate(oTestata("Data")).ToString("dd/MM/yyyy HH:mm:ss"), clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Tavolo", oTestata("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("Voce", item("DescrizioneB").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Importo", item("ImportoCalcolato").ToString, clsSqlDB.sqlTipoDati.Numerico)
        If CodiceOperazione = "LOG-ABB" Then oSql.sqlSetField("RifNumero", "ABBUONO (A)", clsSqlDB.sqlTipoDati.Testo)
        If CodiceOperazione = "LOG-DIM" Then oSql.sqlSetField("RifNumero", "DIMINUZIONE (A)", clsSqlDB.sqlTipoDati.Testo)
        If CodiceOperazione = "LOG-AUM" Then oSql.sqlSetField("RifNumero", "AUMENTO (A)", clsSqlDB.sqlTipoDati.Testo)
        If CodiceOperazione = "LOG-AZZ" Then oSql.sqlSetField("RifNumero", "AZZERAMENTO (A)", clsSqlDB.sqlTipoDati.Testo)
        ' Quantities below 1, including a blank or 0, are logged as 1. The before and after
        ' quantities are the same because only the price changed.
        Dim nQnt As Integer = Val(item("Quantita").ToString)
        If nQnt < 1 Then nQnt = 1
        oSql.sqlSetField("QuantitaPrima", nQnt, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("QuantitaDopo", nQnt, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("ValorePrima", item("PrezzoOriginale").ToString, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("ValoreDopo", item("Prezzo").ToString, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("RifData", CDate(oTestata("Data")).ToString("dd/MM/yyyy HH:mm:ss"), clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("postazione", oTestata("postazioneDOC").ToString, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("Note", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlInsert()

        ' The result depends only on the error state of this single insert.
        If oSql.sqlErrorNumber <> 0 Then
            bolRet = False
        Else
            bolRet = True
        End If
        Return bolRet
    End Function

    ''' <summary>
    ''' Copies the local deletion or reversal log into Utenti_log, tagging the entries LOG-CAN or
    ''' LOG-STO according to the flag. Each entry records the quantity and amount before, and 0
    ''' after. A source row is marked transferred only when its insert reports no error, so failed
    ''' rows are retried on the next pass.
    ''' </summary>
    Private Function ImportSQLPosLogCancellazioni(ByRef oConn As OleDbConnection, ByVal bolCancellazioni As Boolean) As Boolean
        Dim oSql As New clsSqlDB
        Dim sDESC As String = "Utenti_log"
        Dim nCount As Integer = 0

        On Error Resume Next

        ' Only entries not yet transferred and dated from 2022 onward are read.
        Dim table_log As DataTable = getAccessDataTable(oConn, "SELECT * FROM Log  WHERE (Log.Trasferito<>true) AND YEAR(Log.Data)>2021")
        If table_log.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Importazione Tabella " & sDESC)
        For Each ROW As DataRow In table_log.Rows
            nCount += 1
            myForm.eventSetLog("Import " & sDESC & ": " & nCount & "/" & table_log.Rows.Count)
            oSql = New clsSqlDB
            oSql.sqlConnection = connRemoteDB
            oSql.sqlTable = sDESC
            oSql.sqlSetField("id_usr", ROW("IDOperatore").ToString, clsSqlDB.sqlTipoDati.Numerico)
            ' The flag decides both the operation code and the RifDocumento text, which also holds
            ' the uppercased workstation name.
            If bolCancellazioni = True Then
                oSql.sqlSetField("CodiceOperazione", "LOG-CAN", clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("RifDocumento", "CANCELLAZIONE (" & ROW("Postazione").ToString.ToUpper & ")", clsSqlDB.sqlTipoDati.Testo)
            Else
                oSql.sqlSetField("CodiceOperazione", "LOG-STO", clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlSetField("RifDocumento", "STORNO (" & ROW("Postazione").ToString.ToUpper & ")", clsSqlDB.sqlTipoDati.Testo)
            End If
            oSql.sqlSetField("Data", ROW("Data").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Tavolo", ROW("Tavolo").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("Voce", ROW("DescrizioneN").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Importo", ROW("ImportoPerCassa").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("RifNumero", ROW("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)
            Dim nQnt As Integer = Val(ROW("Qta").ToString)
            If nQnt < 1 Then nQnt = 1
            oSql.sqlSetField("QuantitaPrima", nQnt, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("QuantitaDopo", "0", clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("ValorePrima", ROW("ImportoPerCassa").ToString, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("ValoreDopo", 0, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("RifData", ROW("Data").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Note", ROW("Motivo").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("postazione", ROW("postazione").ToString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlInsert()

            ' The source row is flagged only after a clean insert, unlike the document import,
            ' which flags a header once it has lines and payments written.
            If oSql.sqlErrorNumber <> 0 Then
                myForm.eventSetLog(Now() & " - Errore " & oSql.sqlErrorDescription)
            Else
                ExecuteAccessQuery("UPDATE Log SET Trasferito=1 WHERE ID=" & ROW("ID").ToString, oConn)
            End If

            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next
        If table_log.Rows.Count > 0 Then myForm.eventSetLog(Now() & " - Fine Importazione Tabella " & sDESC)
        table_log.Dispose()
    End Function
    ''' <summary>
    ''' Maps a local document-type code to a three-letter remote type. Unknown codes give "XXX". "5"
    ''' gives FAT, and "1030" gives SCA, which the document import stores with zero amounts.
    ''' </summary>
    Private Function geDocumentoPosMaster(ByVal nTipo As String) As String
        Dim sRet As String = "XXX"

        If nTipo = "1" Then sRet = "SCO" '-- Scontrini
        If nTipo = "2" Then sRet = "SCO" '-- Scontrini
        If nTipo = "3" Or nTipo = "5" Or nTipo = "6" Or nTipo = "12" Or nTipo = "103" Or nTipo = "105" Then sRet = "FAT" '-- Fatture
        If nTipo = "4" Or nTipo = "10" Then sRet = "TIC" '-- Tickets
        If nTipo = "15" Then sRet = "DDT" '-- Bolle di trasporto
        If nTipo = "17" Then sRet = "NCV" '-- Note di credito
        If nTipo = "1024" Then sRet = "DIV" '-- Divisioni di conto
        If nTipo = "1030" Then sRet = "SCA" '-- Continuazioni di conto
        If nTipo = "200" Then sRet = "RIC" '-- Ricevute Fiscali
        Return sRet
    End Function

    ''' <summary>
    ''' Maps a payment description, in any case, to a numeric payment type. "visa-mastercard" gives
    ''' 3, "BANCOMAT" gives 4, and anything not listed falls back to 1, the cash code.
    ''' </summary>
    Private Function gePagamentoPosMaster(ByVal sPagamento As String) As Integer
        Dim nRet As Integer = 1
        Dim sData As String = sPagamento.ToUpper

        Select Case sData
            Case "CONTANTI"
                nRet = 1
            Case "CARTA DI CREDITO", "VISA-MASTERCARD", "AMEX", "DINERS", "PAGOBANCOMAT"
                nRet = 3
            Case "BANCOMAT"
                nRet = 4
        End Select

        Return nRet
    End Function

    ''' <summary>
    ''' Shifts each character code by nStep through Asc and Chr. "A" with step 5 becomes "F", and a
    ''' negative step shifts down. An empty input returns an empty string.
    ''' </summary>
    Private Function getDecriptString(ByVal sValue As String, Optional ByVal nStep As Integer = 5) As String
        Dim nIndex As Integer = 0
        Dim sDati As String = String.Empty

        ' Characters are taken one at a time through Mid, which counts from 1, hence the index
        ' plus one.
        For nIndex = 0 To sValue.Length - 1
            Dim cDat As String = Mid(sValue, nIndex + 1, 1)
            sDati &= Chr(Asc(cDat) + nStep)
        Next
        Return sDati
    End Function

    ''' <summary>
    ''' Inserts a remote category with its name uppercased and returns the id reported by sqlID.
    ''' id_rif 0 makes a top-level category; a parent id makes a department under it. The default
    ''' position is 999.
    ''' </summary>
    Private Function AddCategoryNew(ByVal sCategoria As String, Optional ByVal id_rif As Long = 0, Optional ByVal nPosizione As Integer = 999) As Long
        Dim oSql As New clsSqlDB

        sCategoria = sCategoria.ToUpper

        oSql.sqlConnection = connRemoteDB
        oSql.sqlTable = "Categorie"
        oSql.sqlSetField("descrizione", sCategoria, clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("descrizione_en", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("descrizione_de", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("descrizione_fr", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("descrizione_es", "", clsSqlDB.sqlTipoDati.Testo)
        oSql.sqlSetField("posizione", nPosizione, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("id_rif", id_rif, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("id_rep", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("visibile", True, clsSqlDB.sqlTipoDati.Booleano)
        oSql.sqlSetField("monitor_comande", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("qr_code", 0, clsSqlDB.sqlTipoDati.Numerico)
        oSql.sqlSetField("gestione_magazzino", 1, clsSqlDB.sqlTipoDati.Numerico)
        ' The cost-centre name is cut to 20 characters, as in the category import.
        If sCategoria.Length > 20 Then
            oSql.sqlSetField("centro_costo", Mid(sCategoria, 1, 20), clsSqlDB.sqlTipoDati.Testo)
        Else
            oSql.sqlSetField("centro_costo", sCategoria, clsSqlDB.sqlTipoDati.Testo)
        End If
        oSql.sqlInsert()

        Dim nRet As Long = oSql.sqlID
        oSql = Nothing
        Return nRet

    End Function


    ''' <summary>
    ''' Looks up a category id by exact description through its own remote connection, with the name
    ''' passed as a parameter. With bolCategorie set, only top-level rows are searched. The first
    ''' row read supplies the id, and callers treat 0 as not found.
    ''' </summary>
    Private Function getCategoriaFromName(ByVal nome As String, Optional ByVal bolCategorie As Boolean = False) As Long
        Dim CONN_SQL As New SqlClient.SqlConnection
        Dim CMD As New SqlClient.SqlCommand
        Dim rst As SqlClient.SqlDataReader
        Dim nRet As String = String.Empty

        On Error Resume Next

        CONN_SQL.connectionstring = m_RemoteConnectionString
        CONN_SQL.open()
        CMD.connection = CONN_SQL
        CMD.commandtext = "Select id_sys  FROM Categorie WHERE Descrizione=@nome"
        CMD.Parameters.AddWithValue("@nome", nome)
        ' The extra condition is appended after the parameter was added. Only the text changes, so
        ' @nome still binds.
        If bolCategorie = True Then
            CMD.commandtext &= " AND id_rif=0"
        End If
        rst = CMD.executereader

        If rst.Read Then
            nRet = rst("id_sys").ToString
        End If

        CONN_SQL.close()
        CONN_SQL.dispose()
        rst.close()
        CMD.dispose()

        Return nRet
    End Function

    ''' <summary>
    ''' Records stock movements in Magazzino_Articoli and refreshes the availability of each article
    ''' touched. For unloads (S) and loads (C) it first writes one movement for each
    ''' bill-of-materials component. When a component has its own bill, it writes one for each
    ''' sub-component instead. It then writes the movement for the main article. It returns the id
    ''' of the last movement written, or 0 when the main write reports an error.
    ''' </summary>
    Private Function SalvaMovimentiArticoli(ByVal sTipo As String, ByVal sData As Date, ByVal id_rif As Long, ByVal tab_rif As String, ByVal id_art_principale As Long, ByVal sDestinatario As String, ByVal nPrezzoA As Decimal, ByVal nPrezzoV As Decimal, ByVal nQuantita As Decimal, ByVal nScadenza As String, ByVal nProgressivo As String, Optional ByVal id_grid As Long = 0, Optional sTipoMovimento As String = "", Optional ByVal bolReso As Boolean = False, Optional sNote As String = "", Optional bolScaricaDistintaBase As Boolean = True) As Long
        Dim sSQL As String = String.Empty
        Dim oSql As New clsSqlDB
        Dim id_movimento As Long = 0
        Dim nQnt As Decimal = 0
        Dim bolMainArt As Boolean = True
        Dim rst_db As New DataTable

        ' An article id of 0 means nothing to move, and no rows are written.
        If id_art_principale = 0 Then Return 0

        ' The sign follows the type: an unload of 2 becomes -2, and a load of -2 becomes 2. Other
        ' types keep the sign they are given.
        If sTipo = "S" And nQuantita > 0 Then nQuantita = -nQuantita
        If sTipo = "C" And nQuantita < 0 Then nQuantita = -nQuantita

        '-- Scarico distinta base
        If (sTipo = "S" Or sTipo = "C") And bolScaricaDistintaBase = True Then
            ' An id below -4 is read as a variant and its single linked article is taken. Within
            ' this module the only caller passes a positive idArt, so the Articoli_Legami_Scarico
            ' branch is the one used here.
            If id_art_principale < -4 Then
                sSQL = "SELECT TOP 1 Categorie_Varianti.id_dis AS id_art, Articoli.Articolo, articoli.PrezzoA,  Articoli.Listino1, Categorie_Varianti.Quantita FROM Categorie_Varianti, Articoli " & _
                        " WHERE Categorie_Varianti.id_dis=articoli.id_sys AND Categorie_Varianti.id_dis='" & Math.Abs(id_art_principale) & "'"
            Else
                sSQL = "SELECT Articoli_Legami_Scarico.id_art, Articoli.Articolo, Articoli.PrezzoA,  Articoli.Listino1, Articoli_Legami_Scarico.Quantita FROM Articoli_Legami_Scarico, Articoli " & _
                        " WHERE Articoli_Legami_Scarico.id_art=Articoli.id_sys AND id_rif='" & id_art_principale & "'"
            End If


            ' An article with no components returns an empty table, and only the main movement
            ' below is written.
            Dim rst As DataTable = getDataTable(sSQL)

            For Each ROWx As DataRow In rst.Rows
                bolMainArt = True
                '-- VERIFICO SE HA UNA DISTINTA BASE
                If ROWx("id_art") > 0 Then rst_db = getDistintaBaseTable(ROWx("id_art"))

                '-- SCARICO IL DOCUMENTO
                If rst_db.Rows.Count = 0 Then
                    ' A component without its own bill gets a single movement tagged DISTINTABASE,
                    ' with id_art_db pointing at the main article.
                    oSql = New clsSqlDB
                    oSql.sqlConnection = connRemoteDB
                    oSql.sqlTable = "Magazzino_Articoli"
                    oSql.sqlSetField("Tipo", sTipo, clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlSetField("data", sData, clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlSetField("tab_rif", tab_rif, clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlSetField("Id_rif", id_rif, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("id_art", ROWx("id_art"), clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("destinatario", "DISTINTABASE", clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlSetField("prezzoA", ROWx("PrezzoA"), clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("prezzoV", ROWx("Listino1"), clsSqlDB.sqlTipoDati.Numerico)
                    ' The component quantity scales the movement. Unloading 2 of an article using
                    ' 0.25 of a component gives -0.5.
                    nQnt = nQuantita * ROWx("Quantita")
                    oSql.sqlSetField("quantita", nQnt, clsSqlDB.sqlTipoDati.Numerico)
                    If sTipo = "S" Then
                        oSql.sqlSetField("TipoMovimento", "SCO", clsSqlDB.sqlTipoDati.Testo)
                    Else
                        oSql.sqlSetField("TipoMovimento", "CAR", clsSqlDB.sqlTipoDati.Testo)
                    End If
                    oSql.sqlSetField("id_art_db", id_art_principale, clsSqlDB.sqlTipoDati.Numerico)
                    oSql.sqlSetField("Note", sNote, clsSqlDB.sqlTipoDati.Testo)
                    oSql.sqlInsert()
                    id_movimento = oSql.sqlID
                    AggiornaQntArticoli(ROWx("id_art"))

                Else
                    ' Sub-components are expanded one level only. Their id_art_db is the
                    ' component, not the main article.
                    For Each ROW As DataRow In rst_db.Rows
                        oSql = New clsSqlDB
                        oSql.sqlConnection = connRemoteDB
                        oSql.sqlTable = "Magazzino_Articoli"
                        oSql.sqlSetField("Tipo", sTipo, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("data", sData, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("tab_rif", tab_rif, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("Id_rif", id_rif, clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("id_art", ROW("id_art"), clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("destinatario", "DISTINTABASE", clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlSetField("prezzoA", ROW("PrezzoA"), clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("prezzoV", ROW("Listino1"), clsSqlDB.sqlTipoDati.Numerico)
                        ' Both quantities multiply. Unloading 2 × 0.25 of a component that uses 4
                        ' of a sub-component gives -2.
                        nQnt = nQuantita * ROWx("Quantita") * ROW("Quantita")
                        oSql.sqlSetField("quantita", nQnt, clsSqlDB.sqlTipoDati.Numerico)
                        If sTipo = "S" Then
                            oSql.sqlSetField("TipoMovimento", "SCO", clsSqlDB.sqlTipoDati.Testo)
                        Else
                            oSql.sqlSetField("TipoMovimento", "CAR", clsSqlDB.sqlTipoDati.Testo)
                        End If
                        oSql.sqlSetField("id_art_db", ROWx("id_art"), clsSqlDB.sqlTipoDati.Numerico)
                        oSql.sqlSetField("Note", sNote, clsSqlDB.sqlTipoDati.Testo)
                        oSql.sqlInsert()
                        id_movimento = oSql.sqlID
                        AggiornaQntArticoli(ROW("id_art"))
                    Next
                End If
            Next
            rst.Dispose()
        End If


        '-- RIEPILOGO TABELLA NORMALE DELL'ARTICOLO
        If sTipo = "S" Or sTipo = "C" Or Not bolMainArt = True Then
            ' The main article's own movement is dated with the short date only, while component
            ' movements use the full date value.
            oSql = New clsSqlDB
            oSql.sqlConnection = connRemoteDB
            oSql.sqlTable = "Magazzino_Articoli"
            oSql.sqlSetField("data", sData.ToShortDateString, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Id_rif", id_rif, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("id_art", id_art_principale, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("tipo", sTipo, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("tab_rif", tab_rif, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Destinatario", sDestinatario, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("prezzoA", nPrezzoA, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("prezzoV", nPrezzoV, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("quantita", nQuantita, clsSqlDB.sqlTipoDati.Numerico)
            oSql.sqlSetField("scadenza", nScadenza, clsSqlDB.sqlTipoDati.DataOra)
            oSql.sqlSetField("progressivo", nProgressivo, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("TipoMovimento", sTipoMovimento, clsSqlDB.sqlTipoDati.Testo)
            oSql.sqlSetField("Reso", bolReso, clsSqlDB.sqlTipoDati.Booleano)
            oSql.sqlSetField("Note", sNote, clsSqlDB.sqlTipoDati.Testo)

            ' With id_grid 0 a new movement is inserted. Otherwise the existing row with that
            ' id_sys is updated.
            If id_grid = 0 Then
                oSql.sqlInsert()
            Else
                oSql.sqlSetWhere("id_sys", id_grid, clsSqlDB.sqlTipoDati.Testo)
                oSql.sqlUpdate()
            End If

            id_movimento = oSql.sqlID

            AggiornaQntArticoli(id_art_principale)

            ' Only the main movement's error state decides whether 0 is returned. The last id
            ' written is returned otherwise.
            If oSql.sqlErrorNumber <> 0 Then Return 0
        End If

        Return id_movimento
    End Function

    ''' <summary>
    ''' Recomputes an article's availability as the sum of all its stock movements and stores it in
    ''' Articoli.Disponibilita. The value is rounded to two decimals and also returned.
    ''' </summary>
    Private Function AggiornaQntArticoli(ByVal id_art As Integer) As Decimal
        Dim sSql As String = String.Empty
        Dim table As DataTable
        Dim ret As Decimal = 0
        Dim c_exe As String = String.Empty

        ' The sum covers every movement of the article, so each call rebuilds the figure from
        ' scratch instead of adding to it.
        sSql = "SELECT SUM(Quantita) AS nCount FROM magazzino_articoli WHERE id_art='" & id_art & "'"
        table = getDataTable(sSql)
        If table.Rows.Count > 0 Then
            ' An article without movements yields a NULL sum. Converting it fails, and the Catch
            ' leaves 0.
            Try
                ret = table.Rows.Item(0)("nCount")
            Catch ex As Exception
                ret = 0
            End Try

        End If
        ' Rounds to two decimals: a sum of -3.456 becomes -3.46.
        ret = FormatNumber(ret, 2, , , )

        ' A comma decimal separator is replaced by a dot before the value goes into the SQL text,
        ' so "-3,46" is written as -3.46.
        c_exe = "UPDATE Articoli SET Disponibilita='" & Replace(ret, ",", ".") & "' WHERE id_sys='" & id_art & "'"

        ExecuteQuery(c_exe)

        Return ret
    End Function

    ''' <summary>
    ''' Returns the components linked to an article through Articoli_Legami_Scarico, joined with
    ''' their name and prices. An article without components gives an empty table.
    ''' </summary>
    Private Function getDistintaBaseTable(ByVal id_art As Integer) As DataTable
        Dim sSQL As String = "SELECT Articoli_Legami_Scarico.id_art, Articoli.Articolo, Articoli.PrezzoA,  Articoli.Listino1, Articoli_Legami_Scarico.Quantita FROM Articoli_Legami_Scarico, Articoli " & _
                       " WHERE Articoli_Legami_Scarico.id_art=Articoli.id_sys AND Articoli_Legami_Scarico.id_rif= '" & id_art & "'"
        Dim table As DataTable = getDataTable(sSQL)
        Return table
    End Function
    ''' <summary>
    ''' Pushes remote articles whose GuidUpdate is empty back into the local Articoli table, matched
    ''' by Codice = GuidCloud. Department and printer ids are translated back into local keys
    ''' through the GuidCloud of the remote category and printer. A row is stamped with a new GUID
    ''' only after the local update succeeds. The function returns True in every case.
    ''' </summary>
    Private Function ExportSQLPosMasterArticoli()
        On Error Resume Next

        ' An empty GuidUpdate selects the rows still to be exported. Once stamped, they are not
        ' selected again until the value is cleared.
        Dim table As DataTable = getDataTable("SELECT * FROM Articoli WHERE GuidUpdate=''")

        Dim table_stampanti As DataTable = getDataTable("SELECT * FROM STAMPANTI")
        Dim table_macro As DataTable = getDataTable("SELECT * FROM CATEGORIE")

        For Each ROW As DataRow In table.Rows
            Dim nID_MACRO As Integer = 0
            Dim nID_STP1 As Integer = 0
            Dim nID_STP2 As Integer = 0

            ' Only child categories are searched. Their GuidCloud holds the local department id
            ' that becomes IDReparto, and a missing match leaves 0.
            Dim rowsMac() As DataRow = table_macro.Select("id_rif>0 AND id_sys='" & ROW("id_sca").ToString & "'")
            If rowsMac.Length > 0 Then nID_MACRO = rowsMac(0)("GuidCloud").ToString
            ' A remote printer id is turned back into the local output code held in GuidCloud, and
            ' 0 is used when no printer matches.
            Dim rows1() As DataRow = table_stampanti.Select("id_sys='" & ROW("StampanteReparto").ToString & "'")
            If rows1.Length > 0 Then nID_STP1 = rows1(0)("GuidCloud").ToString
            Dim rows2() As DataRow = table_stampanti.Select("id_sys='" & ROW("StampanteReparto2").ToString & "'")
            If rows2.Length > 0 Then nID_STP2 = rows2(0)("GuidCloud").ToString

            Dim sSQL_UPDATE As String = "UPDATE ARTICOLI SET " & _
                                            " DescrizioneB='" & Replace(ROW("Articolo").ToString, "'", "''") & "'," & _
                                            " DescrizioneN='" & Replace(ROW("Descrizione").ToString, "'", "''") & "', " & _
                                            " IDReparto=" & nID_MACRO & ", " & _
                                            " Prezzo1=" & AccessFormatNumber(ROW("Listino1").ToString) & "," & _
                                            " Prezzo2=" & AccessFormatNumber(ROW("Listino2").ToString) & "," & _
                                            " Prezzo3=" & AccessFormatNumber(ROW("Listino3").ToString) & "," & _
                                            " Prezzo4=" & AccessFormatNumber(ROW("Listino4").ToString) & "," & _
                                            " Prezzo5=" & AccessFormatNumber(ROW("Listino5").ToString) & "," & _
                                            " PrimaPagina=" & ROW("Preferiti").ToString & "," & _
                                            " PrimaPaginaT=" & ROW("PreferitiTipo").ToString & "," & _
                                            " Uscita=" & nID_STP1 & "," & _
                                            " Uscita2=" & nID_STP2 & "," & _
                                            " Attivo=" & ROW("Visibile").ToString & _
                                            " WHERE Codice=" & ROW("GuidCloud").ToString

            ' The local update runs on the main local connection. Its result decides whether the
            ' remote row is stamped.
            Dim bolRet As Boolean = mdlGeneral.ExecuteAccessQuery(sSQL_UPDATE, oConnPM)

            ' After a failed local update the row is not stamped, so it is tried again on the next
            ' pass.
            If bolRet = True Then
                ExecuteQuery("UPDATE ARTICOLI SET GuidUpdate='" & Guid.NewGuid.ToString & "' WHERE id_sys=" & ROW("id_sys").ToString)
                myForm.eventSetLog(Now() & " - Update Articolo ID: " & ROW("GuidCloud").ToString & " - " & ROW("Articolo").ToString.ToUpper)
            End If
        Next

        table.Dispose()
        table_stampanti.Dispose()
        table_macro.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Pushes remote variants with an empty GuidUpdate back into the local Varianti table, matched
    ''' by Codice = GuidCloud. Printer ids are translated as in the article export. Rows are stamped
    ''' after a successful local update, and the function returns True in every case.
    ''' </summary>
    Private Function ExportSQLPosMasterVarianti()
        On Error Resume Next

        Dim table As DataTable = getDataTable("SELECT * FROM Categorie_Varianti WHERE GuidUpdate=''")

        Dim table_stampanti As DataTable = getDataTable("SELECT * FROM STAMPANTI")

        For Each ROW As DataRow In table.Rows
            Dim nID_STP1 As Integer = 0
            Dim nID_STP2 As Integer = 0

            Dim rows1() As DataRow = table_stampanti.Select("id_sys='" & ROW("Uscita").ToString & "'")
            If rows1.Length > 0 Then nID_STP1 = rows1(0)("GuidCloud").ToString
            Dim rows2() As DataRow = table_stampanti.Select("id_sys='" & ROW("Uscita2").ToString & "'")
            If rows2.Length > 0 Then nID_STP2 = rows2(0)("GuidCloud").ToString

            ' The remote description fills both local descriptions, and the four prices pass
            ' through AccessFormatNumber.
            Dim sSQL_UPDATE As String = "UPDATE Varianti SET " & _
                                            " DescrizioneB='" & Replace(ROW("Descrizione").ToString, "'", "''") & "'," & _
                                            " DescrizioneN='" & Replace(ROW("Descrizione").ToString, "'", "''") & "', " & _
                                            " PrezzoPiu=" & AccessFormatNumber(ROW("Prezzo").ToString) & "," & _
                                            " PrezzoMeno=" & AccessFormatNumber(ROW("prezzo_meno").ToString) & "," & _
                                            " PrezzoCon=" & AccessFormatNumber(ROW("prezzo_con").ToString) & "," & _
                                            " PrezzoSenza=" & AccessFormatNumber(ROW("prezzo_senza").ToString) & "," & _
                                            " Tipo=" & ROW("Tipologia").ToString & "," & _
                                            " PrimaPagina=" & ROW("PrimaPagina").ToString & "," & _
                                            " PrimaPaginaT=" & ROW("PrimaPaginaT").ToString & "," & _
                                            " StampaInNegativo=" & ROW("StampaInNegativo").ToString & "," & _
                                            " Uscita=" & nID_STP1 & "," & _
                                            " Uscita2=" & nID_STP2 & _
                                            " WHERE Codice=" & ROW("GuidCloud").ToString

            ' Only a successful local update leads to the stamp. A failed row stays unstamped and
            ' is sent again next time.
            Dim bolRet As Boolean = mdlGeneral.ExecuteAccessQuery(sSQL_UPDATE, oConnPM)

            If bolRet = True Then
                ExecuteQuery("UPDATE Categorie_Varianti SET GuidUpdate='" & Guid.NewGuid.ToString & "' WHERE id_sys=" & ROW("id_sys").ToString)
                myForm.eventSetLog(Now() & " - Update Variante ID: " & ROW("GuidCloud").ToString & " - " & ROW("Descrizione").ToString)
            End If
        Next
        table.Dispose()
        table_stampanti.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Pushes remote users with an empty GuidUpdate back into the local Operatori table, matched by
    ''' CodiceOperatore = GuidCloud. Each stamped row gets a new GUID, and the function returns True
    ''' in every case.
    ''' </summary>
    Private Function ExportSQLPosMasterOperatori()
        On Error Resume Next

        Dim table As DataTable = getDataTable("SELECT * FROM Utenti WHERE GuidUpdate=''")

        For Each ROW As DataRow In table.Rows


            ' Each local permission column is rebuilt by AccessGetAut from the remote Moduli
            ' string that the user import packed, the reverse of that packing.
            Dim sSQL_UPDATE As String = "UPDATE Operatori SET " & _
                                            " Operatore='" & Replace(ROW("Utente").ToString, "'", "''") & "'," & _
                                            " Pwd='" & Replace(ROW("Password").ToString, "'", "''") & "'," & _
                                            " Aut1=" & AccessGetAut("Aut1", ROW("Moduli").ToString) & "," & _
                                            " Aut2=" & AccessGetAut("Aut2", ROW("Moduli").ToString) & "," & _
                                            " Aut3=" & AccessGetAut("Aut3", ROW("Moduli").ToString) & "," & _
                                            " Aut4=" & AccessGetAut("Aut4", ROW("Moduli").ToString) & "," & _
                                            " Aut5=" & AccessGetAut("Aut5", ROW("Moduli").ToString) & "," & _
                                            " Aut6=" & AccessGetAut("Aut6", ROW("Moduli").ToString) & "," & _
                                            " Aut7=" & AccessGetAut("Aut7", ROW("Moduli").ToString) & "," & _
                                            " Aut8=" & AccessGetAut("Aut8", ROW("Moduli").ToString) & "," & _
                                            " Aut9=" & AccessGetAut("Aut9", ROW("Moduli").ToString) & "," & _
                                            " Aut10=" & AccessGetAut("Aut10", ROW("Moduli").ToString) & "," & _
                                            " Aut11=" & AccessGetAut("Aut11", ROW("Moduli").ToString) & "," & _
                                            " Aut12=" & AccessGetAut("Aut12", ROW("Moduli").ToString) & "," & _
                                            " Aut13=" & AccessGetAut("Aut13", ROW("Moduli").ToString) & "," & _
                                            " Aut14=" & AccessGetAut("Aut14", ROW("Moduli").ToString) & "," & _
                                            " Aut15=" & AccessGetAut("Aut15", ROW("Moduli").ToString) & "," & _
                                            " Aut16=" & AccessGetAut("Aut16", ROW("Moduli").ToString) & "," & _
                                            " Aut17=" & AccessGetAut("Aut17", ROW("Moduli").ToString) & "," & _
                                            " Aut18=" & AccessGetAut("Aut18", ROW("Moduli").ToString) & "," & _
                                            " Aut19=" & AccessGetAut("Aut19", ROW("Moduli").ToString) & "," & _
                                            " Aut20=" & AccessGetAut("Aut20", ROW("Moduli").ToString) & "," & _
                                            " Aut21=" & AccessGetAut("Aut21", ROW("Moduli").ToString) & "," & _
                                            " Aut22=" & AccessGetAut("Aut22", ROW("Moduli").ToString) & "," & _
                                            " Aut23=" & AccessGetAut("Aut23", ROW("Moduli").ToString) & "," & _
                                            " Aut24=" & AccessGetAut("Aut24", ROW("Moduli").ToString) & "," & _
                                            " Aut25=" & AccessGetAut("Aut25", ROW("Moduli").ToString) & "," & _
                                            " Aut26=" & AccessGetAut("Aut26", ROW("Moduli").ToString) & "," & _
                                            " Aut27=" & AccessGetAut("Aut27", ROW("Moduli").ToString) & "," & _
                                            " Aut28=" & AccessGetAut("Aut28", ROW("Moduli").ToString) & "," & _
                                            " Aut29=" & AccessGetAut("Aut29", ROW("Moduli").ToString) & "," & _
                                            " Aut30=" & AccessGetAut("Aut30", ROW("Moduli").ToString) & "," & _
                                            " Aut31=" & AccessGetAut("Aut31", ROW("Moduli").ToString) & "," & _
                                            " Aut32=" & AccessGetAut("Aut32", ROW("Moduli").ToString) & "," & _
                                            " Aut99=" & AccessGetAut("Aut99", ROW("Moduli").ToString) & "," & _
                                            " DocumentiSospesi=" & ROW("DocumentiSospesi").ToString & "," & _
                                            " SpostaParziale=" & ROW("SpostaParziale").ToString & "," & _
                                            " Fattorino=" & ROW("Fattorino").ToString & "," & _
                                            " PerTerminale=" & ROW("PerTerminale").ToString & "," & _
                                            " ChiusureTerminale=" & ROW("ChiusureTerminale").ToString & "," & _
                                            " ScontiTerminale=" & ROW("ScontiTerminale").ToString & "," & _
                                            " StorniTerminale=" & ROW("StorniTerminale").ToString & "," & _
                                            " PrezziTerminale=" & ROW("PrezziTerminale").ToString & _
                                            " WHERE CodiceOperatore=" & ROW("GuidCloud").ToString


            ' A failed local update leaves the remote user unstamped, so it is sent again on the
            ' next pass.
            Dim bolRet As Boolean = mdlGeneral.ExecuteAccessQuery(sSQL_UPDATE, oConnPM)

            If bolRet = True Then
                ExecuteQuery("UPDATE Utenti SET GuidUpdate='" & Guid.NewGuid.ToString & "' WHERE id_sys=" & ROW("id_sys").ToString)
                myForm.eventSetLog(Now() & " - Update Operatore ID: " & ROW("GuidCloud").ToString & " - " & ROW("Utente").ToString.ToUpper)
            End If

        Next
        table.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Empties every remote table this module fills, removing only the LIS-VEN rows from Causali.
    ''' The per-table counts then return 0, and a later first pass inserts everything without
    ''' lookups.
    ''' </summary>
    Private Function SqlDeleteDB() As Boolean
        ExecuteQuery("DELETE FROM Categorie", False, Nothing)
        ExecuteQuery("DELETE FROM Categorie_Varianti", False, Nothing)
        ExecuteQuery("DELETE FROM Articoli", False, Nothing)
        ExecuteQuery("DELETE FROM Utenti", False, Nothing)
        ExecuteQuery("DELETE FROM Stampanti", False, Nothing)
        ExecuteQuery("DELETE FROM Causali WHERE Tipo='LIS-VEN'", False, Nothing)
        ExecuteQuery("DELETE FROM SALE", False, Nothing)
        ExecuteQuery("DELETE FROM TAVOLI", False, Nothing)
        ExecuteQuery("DELETE FROM CLIENTI", False, Nothing)
        ExecuteQuery("DELETE FROM Documenti", False, Nothing)
        ExecuteQuery("DELETE FROM Documenti_Item", False, Nothing)
        ExecuteQuery("DELETE FROM Documenti_Pagamenti", False, Nothing)
        ExecuteQuery("DELETE FROM Utenti_log", False, Nothing)
    End Function

End Module
