' Copies data from a point-of-sale database into the remote database through clsSqlDB, keeping
' shared connections in module fields. OpenConnectionPosMaster opens up to four OleDb sources: the
' main database, a training database, and cancellation and reversal log files. ImportPosMaster
' then reads from them in a fixed order, closes both the source and remote connections, and clears
' m_FirstOpen. Because of that, callers must call OpenConnectionPosMaster again before every
' ImportPosMaster. Master data is imported only on the first run, while documents and logs are
' imported on every run. Each import reports progress through myForm, so myForm must be assigned
' before any import runs.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Partial Module mdlSyncPM

    ''' <summary>
    ''' Receives every progress line and icon change raised by the import routines in this module.
    ''' </summary>
    Public myForm As frmSync
    ''' <summary>
    ''' Main source connection, passed to every import routine and also used as the target argument
    ''' when training documents are imported.
    ''' </summary>
    Public oConnPM As OleDbConnection = New OleDbConnection               'connessione database PosMater
    ''' <summary>
    ''' Opened only when the training file exists; ImportPosMaster imports training documents only
    ''' while this connection is open.
    ''' </summary>
    Public oConnPMTraining As OleDbConnection = New OleDbConnection               'connessione database PosMater
    ''' <summary>
    ''' Opened with an empty database password, unlike the main and training sources which use
    ''' MSQL_Password.
    ''' </summary>
    Public oConnPMCancellazioni As OleDbConnection = New OleDbConnection               'connessione database PosMater
    Public oConnPMStorni As OleDbConnection = New OleDbConnection               'connessione database PosMater
    Public oSQLConnPM As OleDbConnection = New OleDbConnection
    Public oSQLConnPMTraining As OleDbConnection = New OleDbConnection
    Public oSQLConnPMCancellazioni As OleDbConnection = New OleDbConnection
    Public oSQLConnPMStorni As OleDbConnection = New OleDbConnection
    Public m_login_import As Object = 0
    Public m_log_icon As Integer = 0
    Public m_log_text As String = ""

    'importa file da posmaster
    Public Function OpenConnectionPosMaster(Optional sTypeApp As String = "POSMASTER") As Boolean

        ' Each connection is opened on its own, only when its file exists and it is not already
        ' open; a missing file leaves that connection closed and raises no error. Because of On
        ' Error Resume Next, one failure does not stop the later connections from being tried. Err
        ' is checked once at the end, so only the most recent error is logged.
        Dim strConnPMTraining As String
        Dim strConnPMCancellazioni As String
        Dim strConnPMStorni As String
        Dim strDB As String = MSQL_Server & "\POSMaster3.mdb"
        Dim strDBPMTraining As String = MSQL_FileTraining
        Dim strPasswordDB As String = MSQL_Password
        Dim strDBPMCancellazioni As String = MSQL_Server & "\Dati\Log\LogCANC.dat"
        Dim strDBPMStorni As String = MSQL_Server & "\Dati\Log\LogSTOR.dat"

        ' The type comparison ignores case, and each matching value swaps the file name under
        ' MSQL_Server; any other value keeps the default database file.
        If (sTypeApp.ToUpper = "RISTOQUICK") Then strDB = MSQL_Server & "\RistoQuick.mdb"
        If (sTypeApp.ToUpper = "POSBY") Then strDB = MSQL_Server & "\Posby.bag"
        If (sTypeApp.ToUpper = "POSMASTERSQL") Then strDB = MSQL_Server & "\POSMaster3.bag"

        On Error Resume Next

        Dim strConnection As String = String.Empty
        Dim strConnectionSQL As String = "Provider=SQLNCLI11; Server=" & MSQL_LocalServer & ";Database=" & MSQL_LocalDatabase & ";UID=" & MSQL_LocalUser & ";PWD=" & MSQL_LocalPassword & ";"

        ' The file check applies to the two SQL types as well, even though they connect to SQL
        ' Server: if the file is missing, oConnPM stays closed.
        If (IO.File.Exists(strDB) = True) Then
            strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDB & ";Jet OLEDB:Database Password=" & strPasswordDB & ";Mode=Share Deny None"
            If (sTypeApp.ToUpper = "POSBY") Then strConnection = strConnectionSQL
            If (sTypeApp.ToUpper = "POSMASTERSQL") Then strConnection = strConnectionSQL

            ' Setting ConnectionString on an open OleDbConnection throws, so an open connection is
            ' reused as it is.
            If (oConnPM.State <> ConnectionState.Open) Then
                oConnPM.ConnectionString = strConnection
                oConnPM.Open()
            End If
        End If

        If (IO.File.Exists(strDBPMTraining) = True) Then
            If (oConnPMTraining.State <> ConnectionState.Open) Then
                strConnPMTraining = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBPMTraining & ";Jet OLEDB:Database Password=" & strPasswordDB & ";Mode=Share Deny None"
                oConnPMTraining.ConnectionString = strConnPMTraining
                oConnPMTraining.Open()
            End If
        End If

        If (IO.File.Exists(strDBPMCancellazioni) = True) Then
            If (oConnPMCancellazioni.State <> ConnectionState.Open) Then
                strConnPMCancellazioni = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBPMCancellazioni & ";Jet OLEDB:Database Password=" & String.Empty & ";Mode=Share Deny None"
                oConnPMCancellazioni.ConnectionString = strConnPMCancellazioni
                oConnPMCancellazioni.Open()
            End If
        End If

        If (IO.File.Exists(strDBPMStorni) = True) Then
            If (oConnPMStorni.State <> ConnectionState.Open) Then
                strConnPMStorni = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBPMStorni & ";Jet OLEDB:Database Password=" & String.Empty & ";Mode=Share Deny None"
                oConnPMStorni.ConnectionString = strConnPMStorni
                oConnPMStorni.Open()
            End If
        End If

        ' Connections opened before the failure stay open; the False result tells the caller that
        ' at least one step raised an error.
        If (Err.Number <> 0) Then
            SetRemoteLog("ERROR PM3: " & Err.Number & " - " & Err.Description)
            Err.Clear()
            Return False
        End If

        Return True

    End Function

    Public Sub CloseConnectionPosMaster()

        'chiudo connessione a posmaster
        On Error Resume Next
        ' Only the four source connections are closed; the remote connection is closed separately
        ' by CloseRemoteConnection.
        If (oConnPM.State = ConnectionState.Open) Then oConnPM.Close()
        If (oConnPMTraining.State = ConnectionState.Open) Then oConnPMTraining.Close()
        If (oConnPMCancellazioni.State = ConnectionState.Open) Then oConnPMCancellazioni.Close()
        If (oConnPMStorni.State = ConnectionState.Open) Then oConnPMStorni.Close()

    End Sub

    Public Function getAccessDataTable(oConnection As OleDbConnection, strSQL As String, Optional bolErrorMessage As Boolean = False) As DataTable

        ' Always returns a DataTable. When the query or Fill fails, the result is the empty,
        ' column-less table created here, so callers looping over Rows simply do nothing.
        Dim tbAdapter As New OleDbDataAdapter
        Dim tbDataSet As New DataSet
        Dim tbTable As New DataTable

        Try
            tbAdapter = New OleDbDataAdapter(strSQL, oConnection)
            ' Fill creates a table named "Tabella" in the new dataset, which is why Tables(0) is
            ' the query result.
            tbAdapter.Fill(tbDataSet, "Tabella")
            tbTable = tbDataSet.Tables(0)
        Catch ex As Exception
            ' By default the failure is silent; a message box appears only when the caller asks
            ' for it.
            If bolErrorMessage = True Then MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

        tbDataSet.Dispose()
        tbAdapter.Dispose()

        Return tbTable

    End Function

    Public Function ImportPosMaster(m_ImportType As String) As Object

        ' A stop request returns before any work and before any close, so connections stay open
        ' and m_FirstOpen keeps its value.
        If (m_StopSync = True) Then Return False

        If (m_FirstOpen = True) Then UpdateRemoteDB()

        ' When ImportOperatori is set, operators are exported only on the first run; otherwise
        ' ExportPosMasterOperatori runs on every call.
        If (My.Settings.ImportOperatori = True) Then
            If (m_FirstOpen = True) Then ExportPosMasterOperatoriTelvalin(m_ImportType, oConnPM)
        Else : ExportPosMasterOperatori(m_ImportType)
        End If

        ExportPosMasterArticoli(m_ImportType)
        ' The first-run block below imports printers before variants, because
        ' ImportPosMasterVarianti resolves its Uscita fields by reading the remote STAMPANTI
        ' table.
        ExportPosMasterVarianti(m_ImportType)

        'aggiorno dati Azienda
        If (m_FirstOpen = True) Then ImportPosMasterAzienda(oConnPM, False)
        'aggiorno Stampanti utilizzate
        If (m_FirstOpen = True) Then ImportPosMasterStampanti(oConnPM, False)
        'aggiorno Listini
        If (m_FirstOpen = True) Then ImportPosMasterListini(oConnPM, False)
        'aggiorno Sale
        If (m_FirstOpen = True) Then ImportPosMasterSale(oConnPM, False)
        'aggiorno Utenti
        If (m_FirstOpen = True) Then ImportPosMasterUtenti(oConnPM, False)
        'aggiorno Categorie
        If (m_FirstOpen = True) Then ImportPosMasterCategorie(oConnPM, False)
        'aggiorna varianti
        If (m_FirstOpen = True) Then ImportPosMasterVarianti(oConnPM, False)
        'aggiorno Articoli
        If (m_FirstOpen = True) Then ImportPosMasterArticoli(oConnPM, False)
        'aggiorno Clienti
        If (m_FirstOpen = True) Then ImportPosMasterClienti(oConnPM, False)
        'aggiorno Pagamenti
        If (m_FirstOpen = True) Then ImportPosMasterPagamenti(oConnPM, False)
        'aggiorna documenti
        ImportPosMasterDocumenti(oConnPM, oConnPM, False)

        ' Training documents are read from the training source but passed oConnPM as the second
        ' connection, with the flag set to True.
        If (oConnPMTraining.State = ConnectionState.Open) Then ImportPosMasterDocumenti(oConnPMTraining, oConnPM, True)
        'aggiorna documenti eliminati
        If (m_ImportType.ToUpper <> "POSMASTERSQL") Then
            ImportPosMasterDocumentiEliminati(oConnPM, oConnPM, False)
        Else
            ImportPosMasterDocumentiEliminatiSQL(oConnPM, oConnPM, False)
        End If
        ' The training source uses the same choice as the main source: the SQL-specific
        ' deleted-document import for the POSMASTERSQL type, and the generic one otherwise.
        If (oConnPMTraining.State = ConnectionState.Open) Then
            If (m_ImportType.ToUpper <> "POSMASTERSQL") Then
                ImportPosMasterDocumentiEliminati(oConnPMTraining, oConnPM, True)
            Else
                ImportPosMasterDocumentiEliminatiSQL(oConnPMTraining, oConnPM, True)
            End If
        End If

        ' Both log sources go through the same routine; the flag is True for the cancellation log
        ' and False for the reversal log.
        ImportPosLogCancellazioni(oConnPMCancellazioni, True)
        ImportPosLogCancellazioni(oConnPMStorni, False)

        ' Closing here and clearing m_FirstOpen means the next call skips the master-data block
        ' and needs the connections reopened first.
        CloseConnectionPosMaster()
        CloseRemoteConnection()
        m_FirstOpen = False

        Return True

    End Function

    ''' <summary>
    ''' Returns the next cash-closure number as the highest ChiusuraCassa in Documenti plus one; for
    ''' example, a maximum of 41 gives 42. The connection must already be open.
    ''' </summary>
    Public Function getNumeroChiusuraCassa(ByRef sConn As SqlClient.SqlConnection) As Long

        Dim cmd As SqlCommand = New SqlCommand
        Dim myReader As SqlDataReader

        Dim iRet As Long = 0

        On Error Resume Next

        cmd.Connection = sConn

        cmd.CommandText = "SELECT max(ChiusuraCassa) AS nChiusura FROM Documenti"
        myReader = cmd.ExecuteReader
        ' A failed query leaves no reader: 0 lets the caller keep its date-based closure number.
        If myReader Is Nothing Then Return 0
        myReader.Read()

        ' MAX over an empty table still returns one row, holding NULL, so an empty Documenti
        ' yields 1.
        If (myReader("nChiusura") Is DBNull.Value = True) Then
            iRet = 1
        Else : iRet = myReader("nChiusura") + 1
        End If

        myReader.Close()
        cmd.Dispose()

        Return iRet

    End Function

    Private Function ImportPosMasterCategorie(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        'importa categorie da postmaster
        Dim iID As Long
        ' Source groups become top-level categories with id_rif=0. Each group's departments become
        ' child categories whose id_rif is the parent's remote ID. GuidCloud stores the source
        ' IDGruppo or IDReparto.
        Dim dTableName As String = "Categorie"
        Dim iCount As Integer = 0

        On Error Resume Next
        ' Snapshot of the remote categories taken once, before the loop; rows inserted during this
        ' run are not visible to the lookups below.
        Dim dtExportSql As DataTable = getDataTable("SELECT * FROM CATEGORIE")
        ' Any existing remote category switches the routine to update-or-insert mode, whatever the
        ' caller passed.
        If (getDataTableCount("Categorie") > 0) Then bolReImport = True

        Dim dtSource As DataTable = getAccessDataTable(oConn, "SELECT * FROM GRUPPI WHERE Descrizione<>'' ORDER BY Ordinale")

        For Each r As DataRow In dtSource.Rows

            iCount += 1
            ' Progress text has the form "Import Categorie: 3/12", counting rows of the filtered
            ' source.
            myForm.eventSetLog("Import " & dTableName & ": " & iCount & "/" & dtSource.Rows.Count)

            If (r("descrizione").ToString <> String.Empty) Then
                Dim mySq As clsSqlDB = New clsSqlDB
                mySq.sqlConnection = connRemoteDB
                mySq.sqlTable = "Categorie"
                mySq.sqlSetField("GuidCloud", r("IDGruppo").ToString, clsSqlDB.sqlTipoDati.Testo)
                mySq.sqlSetField("descrizione", r("descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                mySq.sqlSetField("posizione", r("ordinale").ToString, clsSqlDB.sqlTipoDati.Numerico)
                mySq.sqlSetField("id_rif", 0, clsSqlDB.sqlTipoDati.Numerico)
                mySq.sqlSetField("id_rep", 0, clsSqlDB.sqlTipoDati.Numerico)
                mySq.sqlSetField("visibile", r("attivo").ToString, clsSqlDB.sqlTipoDati.Booleano)
                mySq.sqlSetField("monitor_comande", 0, clsSqlDB.sqlTipoDati.Numerico)
                mySq.sqlSetField("qr_code", 0, clsSqlDB.sqlTipoDati.Numerico)
                mySq.sqlSetField("gestione_magazzino", 1, clsSqlDB.sqlTipoDati.Numerico)
                ' centro_costo keeps only the first 20 characters of the uppercased description; a
                ' 25-character name loses its last 5.
                If (r("descrizione").ToString.Length > 20) Then
                    mySq.sqlSetField("centro_costo", Mid(r("descrizione").ToString.ToUpper, 1, 20), clsSqlDB.sqlTipoDati.Testo)
                Else : mySq.sqlSetField("centro_costo", r("descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                End If
                mySq.sqlSetField("back_color", r("backcolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                mySq.sqlSetField("fore_color", r("forecolor").ToString, clsSqlDB.sqlTipoDati.Numerico)

                ' In update mode a group is matched on GuidCloud together with id_rif=0, so a
                ' department row that happens to have the same numeric code is not matched.
                If (bolReImport = False) Then
                    mySq.sqlInsert(False)
                Else
                    Dim dr() = dtExportSql.Select("GuidCloud='" & r("IDGruppo").ToString & "' AND id_rif=0")
                    If (dr.Length = 0) Then
                        mySq.sqlInsert
                    Else
                        mySq.sqlSetWhere("GuidCloud", r("IDGruppo").ToString, clsSqlDB.sqlTipoDati.Testo)
                        mySq.sqlSetAndCustom("AND id_rif=0")
                        mySq.sqlUpdate
                    End If
                End If
                If (mySq.sqlErrorNumber <> 0) Then
                    myForm.eventSetLog(Now & " - Errore " & mySq.sqlErrorDescription)
                End If
                ' Taken after the insert or update; child categories inserted below use it as
                ' their id_rif parent link.
                Dim iRefID As Long = mySq.sqlID

                Dim iIDReparto As Long
                ' Val returns 0 for a non-numeric ID, which makes the join below look for
                ' IDGruppo=0.
                iIDReparto = Val(r("IDGruppo").ToString)

                ' Departments are reached through the GruppiReparti link table, so a department
                ' linked to several groups is processed once under each group.
                Dim dtReparti As DataTable = getAccessDataTable(oConn, "SELECT Reparti.* From GruppiReparti INNER Join Reparti On GruppiReparti.IDReparto = Reparti.IDReparto " & "WHERE GruppiReparti.IDGruppo=" & iIDReparto, False)

                For Each rep As DataRow In dtReparti.Rows
                    Dim iIDRepartoSub As Long = Val(rep("IDReparto").ToString)
                    If (rep("descrizione").ToString <> String.Empty) Then

                        mySq = New clsSqlDB
                        mySq.sqlConnection = connRemoteDB
                        mySq.sqlTable = "Categorie"
                        mySq.sqlSetField("GuidCloud", rep("IDReparto").ToString, clsSqlDB.sqlTipoDati.Testo)
                        mySq.sqlSetField("descrizione", rep("descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                        mySq.sqlSetField("posizione", rep("ordinale").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        mySq.sqlSetField("id_rep", 0, clsSqlDB.sqlTipoDati.Numerico)
                        mySq.sqlSetField("visibile", rep("attivo").ToString, clsSqlDB.sqlTipoDati.Booleano)
                        mySq.sqlSetField("monitor_comande", 0, clsSqlDB.sqlTipoDati.Numerico)
                        mySq.sqlSetField("qr_code", 0, clsSqlDB.sqlTipoDati.Numerico)
                        mySq.sqlSetField("gestione_magazzino", 1, clsSqlDB.sqlTipoDati.Numerico)
                        If (rep("descrizione").ToString.Length > 20) Then
                            mySq.sqlSetField("centro_costo", Mid(rep("descrizione").ToString.ToUpper, 1, 20), clsSqlDB.sqlTipoDati.Testo)
                        Else : mySq.sqlSetField("centro_costo", rep("descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                        End If

                        If (rep("backcolor").ToString <> -4144960) Then
                            mySq.sqlSetField("back_color", rep("backcolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        Else
                            mySq.sqlSetField("back_color", rep("backcolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        End If

                        If (rep("backcolor").ToString <> -16777216) Then
                            mySq.sqlSetField("fore_color", rep("forecolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        Else : mySq.sqlSetField("fore_color", rep("forecolor").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        End If

                        ' VAT codes are copied only for department rows; group rows never set
                        ' IdIVA or IdIVA2.
                        mySq.sqlSetField("IdIVA", rep("IdIVA").ToString, clsSqlDB.sqlTipoDati.Numerico)
                        mySq.sqlSetField("IdIVA2", rep("IdIVA2").ToString, clsSqlDB.sqlTipoDati.Numerico)

                        ' id_rif is set only on insert; an update leaves the existing parent link
                        ' of a child category unchanged.
                        If (bolReImport = False) Then
                            mySq.sqlSetField("id_rif", iRefID, clsSqlDB.sqlTipoDati.Numerico)
                            mySq.sqlInsert(False)
                        Else
                            Dim dr() = dtExportSql.Select("GuidCloud='" & rep("IDReparto").ToString & "' AND id_rif>0")
                            If (dr.Length = 0) Then
                                mySq.sqlSetField("id_rif", iRefID, clsSqlDB.sqlTipoDati.Numerico)
                                mySq.sqlInsert
                            Else
                                mySq.sqlSetWhere("GuidCloud", rep("IDReparto").ToString, clsSqlDB.sqlTipoDati.Testo)
                                mySq.sqlSetAndCustom("AND id_rif>0")
                                mySq.sqlUpdate
                            End If

                        End If

                    End If

                    iID = mySq.sqlID

                    If (mySq.sqlErrorNumber <> 0) Then
                        myForm.eventSetLog(Now & " - Errore " & mySq.sqlErrorDescription)
                    End If
                Next

            End If

            'Aggiorna messaggio di connessione
            myForm.eventSetIcon(iconaSync.Lavorazione)

        Next

        myForm.eventSetLog(Now & " - Fine Importazione Tabella " & dTableName)

        dtSource.Dispose()

    End Function

    Private Function ImportPosMasterVarianti(ByRef oConn As OleDbConnection, Optional bolReImport As Boolean = False) As Boolean

        'importa varianti da postmaster
        Dim dTableName As String = "Categorie_Varianti"
        Dim mySq As clsSqlDB = New clsSqlDB

        On Error Resume Next

        ' As with categories, any existing remote row switches to update-or-insert mode.
        If (getDataTableCount("Categorie_Varianti") > 0) Then bolReImport = True

        ' Variants with an empty DescrizioneB are skipped entirely.
        Dim dtSource As DataTable = getAccessDataTable(oConn, "SELECT * FROM Varianti WHERE DescrizioneB<>''")
        Dim dtSourceRepVar As DataTable = getAccessDataTable(oConn, "SELECT * FROM RepartiVarianti WHERE IDReparto>0")
        ' Remote printers, used below to turn each source output code into the remote id_sys.
        Dim dtDestination As DataTable = getDataTable("SELECT * FROM STAMPANTI")
        Dim dtExportSql As DataTable = getDataTable("SELECT * FROM Categorie_Varianti")

        For Each r As DataRow In dtSource.Rows

            Dim sReparti As String = String.Empty

            ' The code is compared without quotes, so the match is numeric. For example, links to
            ' departments 4 and 7 build "[4]; [7]; ", and a variant with no links gets an empty
            ' string.
            Dim dr1() = dtSourceRepVar.Select("CodiceVariante=" & r("Codice").ToString)
            Dim cont As Integer = 0
            If (dr1 IsNot Nothing) Then
                For cont = 0 To dr1.Length - 1
                    sReparti = sReparti & "[" & dr1(cont)("IDReparto").ToString & "]; "
                Next
            End If


            mySq = New clsSqlDB
            mySq.sqlConnection = connRemoteDB
            mySq.sqlTable = "Categorie_Varianti"

            mySq.sqlSetField("GuidCloud", r("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)
            ' Every imported variant is stored with category 0, article 0, type "A" and position
            ' 0; the department links go only into Ids_Cat.
            mySq.sqlSetField("id_cat", 0, clsSqlDB.sqlTipoDati.Numerico)
            mySq.sqlSetField("Ids_Cat", sReparti, clsSqlDB.sqlTipoDati.Testo)
            mySq.sqlSetField("id_art", 0, clsSqlDB.sqlTipoDati.Numerico)
            mySq.sqlSetField("tipo", "A", clsSqlDB.sqlTipoDati.Testo)
            mySq.sqlSetField("descrizione", r("DescrizioneB").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            mySq.sqlSetField("prezzo", r("PrezzoPiu").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySq.sqlSetField("prezzo_meno", r("PrezzoMeno").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySq.sqlSetField("prezzo_con", r("PrezzoCon").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySq.sqlSetField("prezzo_senza", r("PrezzoSenza").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySq.sqlSetField("posizione", 0, clsSqlDB.sqlTipoDati.Numerico)
            mySq.sqlSetField("PrimaPagina", r("PrimaPagina").ToString, clsSqlDB.sqlTipoDati.Booleano)
            mySq.sqlSetField("PrimaPaginaT", r("PrimaPaginaT").ToString, clsSqlDB.sqlTipoDati.Booleano)
            mySq.sqlSetField("Tipologia", r("Tipo").ToString, clsSqlDB.sqlTipoDati.Numerico)
            mySq.sqlSetField("StampaInNegativo", r("StampaInNegativo").ToString, clsSqlDB.sqlTipoDati.Booleano)

            ' The remote printer is found by GuidCloud equal to the source output code, and its
            ' id_sys is stored; when no printer matches, 0 is stored. Uscita2 is resolved the same
            ' way.
            Dim dr() = dtDestination.Select("GuidCloud='" & r("uscita").ToString & "'")
            If (dr.Length > 0) Then
                mySq.sqlSetField("Uscita", dr(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySq.sqlSetField("Uscita", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If

            dr = dtDestination.Select("GuidCloud='" & r("uscita2").ToString & "'")
            If (dr.Length > 0) Then
                mySq.sqlSetField("Uscita2", dr(0)("id_sys").ToString, clsSqlDB.sqlTipoDati.Numerico)
            Else
                mySq.sqlSetField("Uscita2", 0, clsSqlDB.sqlTipoDati.Numerico)
            End If


            ' In update mode the variant is matched on GuidCloud, which holds the source variant
            ' code; a variant not yet in the remote table is inserted.
            If (bolReImport = False) OrElse dtExportSql.Select("GuidCloud='" & r("Codice").ToString & "'").Length = 0 Then
                mySq.sqlInsert(False)
            Else
                mySq.sqlSetWhere("GuidCloud", r("Codice").ToString, clsSqlDB.sqlTipoDati.Testo)
                mySq.sqlUpdate
            End If
            ' A failed insert or update is logged and the loop moves on to the next variant.
            If (mySq.sqlErrorNumber <> 0) Then
                myForm.eventSetLog(Now & " - Errore " & mySq.sqlErrorDescription)
            End If

        Next

        'Aggiorna messaggio di connessione
        myForm.eventSetIcon(iconaSync.Lavorazione)
        myForm.eventSetLog(Now & " - Fine Importazione Tabella " & dTableName)

        ' All four tables are disposed only after the loop, since every row reads the department
        ' and printer lookups.
        dtSource.Dispose()
        dtSourceRepVar.Dispose()
        dtDestination.Dispose()
        dtExportSql.Dispose()

    End Function

End Module
