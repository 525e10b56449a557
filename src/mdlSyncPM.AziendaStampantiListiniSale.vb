' Copies a till's setup into the remote database reached through connRemoteDB: the business
' details, the print outputs, the price lists, and the rooms with their tables. The business
' record and the rooms are read from text files under the MSQL_Server folder. The outputs and
' price lists come from tables of the Access database passed as oConn. Each importer builds one
' clsSqlDB per target row, sets every column, then inserts or updates it. For the repeated rows,
' that choice is made against a snapshot of the remote table read before the loop. On Error Resume
' Next lets execution continue past any failing statement, errors only reach the log through
' myForm, and each function returns Nothing, which a Boolean reads as False.
Imports System.Windows.Forms
Imports Newtonsoft.Json

Imports System
Imports System.Data.OleDb
Imports System.Data
Imports System.IO
Partial Module mdlSyncPM

#Region "Importazione"

    ''' <summary>
    ''' Builds the single Attività record from key;value lines of Settings.dat and writes it. It
    ''' updates the row whose id_sys is getIDAttivita() when that is positive and inserts otherwise;
    ''' fields the file does not supply are written as blanks or zeros.
    ''' </summary>
    Private Function ImportPosMasterAzienda(ByRef oConn As OleDb.OleDbConnection, Optional bolReImport As Boolean = False) As Boolean


        Dim db As New clsSqlDB
        Dim strNomeTabella As String = "Attività"
        Dim strTemp As String


        Dim m_Dir As String = String.Empty
        'Gestione Errore
        On Error Resume Next

        Dim lIdSys As Long = getIDAttivita()


        ' Settings.dat is in the Settings folder of the till's install folder.
        m_Dir = MSQL_Server & "\Settings"


        ' Rows are split on CRLF with "YYY" as the column separator, so each line is expected to
        ' land whole in column 0, e.g. "LOCALE;BAR CENTRALE".
        Dim dtATT As DataTable = getDataTableByCsv(m_Dir & "\Settings.dat", vbCrLf, "YYY")


        ' Without the file nothing is written, and not even the start of the import is logged.
        If dtATT Is Nothing Then Return Nothing

        myForm.eventSetLog(Now & " - Importazione Tabella " & strNomeTabella)

        Dim sLocale As String = String.Empty
        Dim sIndirizzoLocale As String = String.Empty
        Dim sCittaLocale As String = String.Empty
        Dim sPIvaLocale As String = String.Empty
        ' The CAP keeps this default unless a CITTALOCALE value contains a dash.
        Dim sCAPLocale As String = "00000"

        For Each mRow As DataRow In dtATT.Rows

            ' The line is upper-cased before matching, so keys match in any case and every stored
            ' value is upper case.
            strTemp = mRow(0).ToString.ToUpper
            ' Only the first line starting with "LOCALE;" sets the name, so INDIRIZZOLOCALE; and the
            ' other keys never do. For the other keys, the last matching line wins.
            If (strTemp.StartsWith("LOCALE;")) And sLocale = String.Empty Then
                sLocale = Replace(strTemp, "LOCALE;", "")
                ' An empty value is stored as a run of X, or of zeros for CAP and VAT number, so
                ' these columns are never written blank.
                If sLocale.Trim = String.Empty Then sLocale = "XXXXXXXXXX"
            End If

            If (strTemp.Contains("INDIRIZZOLOCALE;")) Then
                sIndirizzoLocale = Replace(strTemp, "INDIRIZZOLOCALE;", "")
                If sIndirizzoLocale.Trim = String.Empty Then sIndirizzoLocale = "XXXXXXXXXX"
            End If

            If (strTemp.Contains("CITTALOCALE;")) Then
                sCittaLocale = Replace(strTemp, "CITTALOCALE;", "")
                ' A value like "20100 - MILANO" gives CAP 20100 and city MILANO. With more dashes
                ' only the first two parts are used, and with none the whole value stays the city.
                Dim arrCap As String() = Split(sCittaLocale, "-")
                If arrCap.Length > 1 Then
                    sCAPLocale = arrCap(0).Trim
                    sCittaLocale = arrCap(1).Trim

                End If
                If sCAPLocale.Trim = String.Empty Then sCAPLocale = "00000"
                If sCittaLocale.Trim = String.Empty Then sCittaLocale = "XXXXXXXXXX"
            End If

            If (strTemp.Contains("PIVALOCALE;")) Then
                sPIvaLocale = Replace(strTemp, "PIVALOCALE;", "")
                If sPIvaLocale.Trim = String.Empty Then sPIvaLocale = "00000000000"
            End If
        Next


        db.sqlConnection = connRemoteDB

        db.sqlTable = "Attività"

        db.sqlSetField("Ragione", sLocale, clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Intestatario", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("IntestazioneStampa", sLocale, clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Indirizzo", sIndirizzoLocale, clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Cap", sCAPLocale, clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Citta", sCittaLocale, clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Provincia", "  ", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("PartitaIva", sPIvaLocale, clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("CodFiscale", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Telefono", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Fax", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Email", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("ReportEmail", 0, clsSqlDB.sqlTipoDati.Numerico)
        db.sqlSetField("Web", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Banca", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Iban", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("Pec", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("CodiceDestinatario", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("RiferimentoAmministrazione", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("RegistroFatture", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("EsigibilitaIva", "I", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("SmtpServer", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("SmtpPort", 0, clsSqlDB.sqlTipoDati.Numerico)
        db.sqlSetField("SmtpUserName", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("SmtpPassword", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("SmtpSSL", 0, clsSqlDB.sqlTipoDati.Numerico)
        db.sqlSetField("KeyWS", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("RegistroImprese", "", clsSqlDB.sqlTipoDati.Testo)
        db.sqlSetField("CapitaleSociale", "", clsSqlDB.sqlTipoDati.Testo)

        db.sqlSetField("CostoGiornalieroFisso", 0, clsSqlDB.sqlTipoDati.Numerico)
        db.sqlSetField("CostoOrarioFisso", 0, clsSqlDB.sqlTipoDati.Numerico)
        db.sqlSetField("CostoFoodPercentuale", 0, clsSqlDB.sqlTipoDati.Numerico)

        ' A positive getIDAttivita() means a record already exists. It is overwritten in full, so
        ' values set there by other means are replaced by the blanks and zeros above.
        If lIdSys > 0 Then
            db.sqlSetWhere("id_sys", lIdSys, clsSqlDB.sqlTipoDati.Numerico)
            db.sqlUpdate(False)
        Else
            db.sqlInsert(False)
        End If
        ' A failed write is logged, not raised, and the end-of-import line is still written after
        ' it.
        If db.sqlErrorNumber <> 0 Then myForm.eventSetLog(Now & " - Errore " & db.sqlErrorDescription)

        myForm.eventSetLog(Now & " - Fine Importazione Tabella " & strNomeTabella)

        dtATT.Dispose()

        ' Nothing converts to False, so the result is the same whether the write succeeded or not.
        Return Nothing

    End Function
    ''' <summary>
    ''' Copies each row of the Access table Uscite into Stampanti. Outputs are numbered 1, 2, 3… in
    ''' read order, and IdUscita is kept in GuidCloud as the match key for later runs.
    ''' </summary>
    Private Function ImportPosMasterStampanti(ByRef oConn As OleDb.OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim db As New clsSqlDB
        Dim strNomeTabella As String = "Stampanti"
        Dim iCounter As Integer = 0
        ' Both tables are read before On Error Resume Next takes effect, so a failure in these two
        ' reads is not suppressed.
        Dim dtTempSTP As DataTable = getAccessDataTable(oConn, "SELECT * FROM Uscite", False)
        ' This snapshot is read once, so rows inserted during the loop are never found in it by
        ' the GuidCloud lookup.
        Dim dtRemoteSTP As DataTable = getDataTable("SELECT * FROM Stampanti", "Table", False)
        'Gestione Errore
        On Error Resume Next


        ' Once Stampanti holds any row, an output already there is updated, matched on GuidCloud,
        ' and a new one is inserted.
        If getDataTableCount("Stampanti", "") > 0 Then bolReImport = True

        myForm.eventSetLog(Now & " - Importazione Tabella " & strNomeTabella)
        For Each mRow As DataRow In dtTempSTP.Rows
            iCounter += 1
            myForm.eventSetLog("Import " & strNomeTabella & ": " & iCounter & "/" & dtTempSTP.Rows.Count)

            db = New clsSqlDB
            db.sqlConnection = connRemoteDB
            db.sqlTable = strNomeTabella

            ' numero follows the source row order, so an update can give an output a new number if
            ' the order of Uscite changed.
            db.sqlSetField("numero", iCounter, clsSqlDB.sqlTipoDati.Numerico)
            db.sqlSetField("reparto", mRow("Descrizione").ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
            db.sqlSetField("stampante", "", clsSqlDB.sqlTipoDati.Testo)
            db.sqlSetField("IdStampanteControllo", 0, clsSqlDB.sqlTipoDati.Numerico)

            db.sqlSetField("com", "", clsSqlDB.sqlTipoDati.Testo)
            db.sqlSetField("fontsize", 10, clsSqlDB.sqlTipoDati.Testo)
            db.sqlSetField("StampaRiepilogativa", 0, clsSqlDB.sqlTipoDati.Numerico)

            db.sqlSetField("GuidCloud", mRow("IdUscita").ToString, clsSqlDB.sqlTipoDati.Testo)

            db.sqlSetField("Note", "", clsSqlDB.sqlTipoDati.Testo)

            ' With Stampanti empty every row is inserted. Otherwise an IdUscita present in the
            ' snapshot updates that row and one absent from it is inserted.
            If bolReImport = False OrElse dtRemoteSTP.Select("GuidCloud='" & mRow("IdUscita").ToString & "'").Length = 0 Then
                db.sqlInsert(False)
            Else
                db.sqlSetWhere("GuidCloud", mRow("IdUscita").ToString, clsSqlDB.sqlTipoDati.Testo)
                db.sqlUpdate(False)
            End If

            If db.sqlErrorNumber <> 0 Then myForm.eventSetLog(Now & " - Errore " & db.sqlErrorDescription)
            ' The icon is set once per row to show the import is still working.
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now & " - Fine Importazione Tabella " & strNomeTabella)

        dtTempSTP.Dispose()
        dtRemoteSTP.Dispose()

        Return Nothing

    End Function
    ''' <summary>
    ''' Copies each Access Listini row into Causali as an active LIS-VEN entry with position 0.
    ''' DescrizioneN becomes the description and IDListino the GuidCloud key, with the same
    ''' insert-or-update rule as the outputs.
    ''' </summary>
    Private Function ImportPosMasterListini(ByRef oConn As OleDb.OleDbConnection, Optional bolReImport As Boolean = False) As Boolean
        Dim db As New clsSqlDB
        Dim iCounter As Integer = 0
        Dim dtTemp As DataTable = getAccessDataTable(oConn, "SELECT * FROM Listini", False)
        ' The snapshot holds only LIS-VEN rows, so a GuidCloud present under another Causali type
        ' does not count as a match.
        Dim dtRemote As DataTable = getDataTable("SELECT * FROM Causali WHERE Tipo='LIS-VEN'", "Table", False)
        'Gestione Errore
        On Error Resume Next

        ' Price lists are stored as Causali rows of Tipo 'LIS-VEN'. Once there is any row of that
        ' type, a list already there is updated by GuidCloud and a new one is inserted.
        If getDataTableCount("Causali", "WHERE Tipo='LIS-VEN'") > 0 Then bolReImport = True

        myForm.eventSetLog(Now & " - Importazione Tabella Listini ")
        For Each mRow As DataRow In dtTemp.Rows
            iCounter += 1
            myForm.eventSetLog("Import Listini: " & iCounter & "/" & dtTemp.Rows.Count)

            db = New clsSqlDB
            db.sqlConnection = connRemoteDB
            db.sqlTable = "Causali"

            db.sqlSetField("tipo", "LIS-VEN", clsSqlDB.sqlTipoDati.Testo)
            db.sqlSetField("descrizione", mRow("DescrizioneN").ToString, clsSqlDB.sqlTipoDati.Testo)
            db.sqlSetField("posizione", 0, clsSqlDB.sqlTipoDati.Numerico)
            db.sqlSetField("stato", "A", clsSqlDB.sqlTipoDati.Testo)
            db.sqlSetField("GuidCloud", mRow("IDListino").ToString, clsSqlDB.sqlTipoDati.Testo)

            ' The match is checked within LIS-VEN, but the update itself filters on GuidCloud
            ' alone, not on tipo.
            If bolReImport = False OrElse dtRemote.Select("GuidCloud='" & mRow("IDListino").ToString & "'").Length = 0 Then
                db.sqlInsert(False)
            Else
                db.sqlSetWhere("GuidCloud", mRow("IDListino").ToString, clsSqlDB.sqlTipoDati.Testo)
                db.sqlUpdate(False)
            End If

            If db.sqlErrorNumber <> 0 Then myForm.eventSetLog(Now & " - Errore " & db.sqlErrorDescription)
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next
        myForm.eventSetLog(Now & " - Fine Importazione Tabella Listini")

        dtTemp.Dispose()
        dtRemote.Dispose()

        Return Nothing

    End Function

    ''' <summary>
    ''' Rebuilds rooms and their tables from SetSale.dat and a table map file. Each accepted room
    ''' row becomes a Sale record with a code taken from its position. The map rows whose COL4
    ''' equals that position become its tables, laid out on a 12-column grid.
    ''' </summary>
    Private Function ImportPosMasterSale(ByRef oConn As OleDb.OleDbConnection, Optional bolReImport As Boolean = False) As Boolean

        Dim db As New clsSqlDB
        Dim strNomeTabella As String = "Sale"
        Dim iCounter As Integer = 0
        Dim bolMultiSala As Boolean = False
        Dim m_Dir As String = String.Empty
        Dim m_DirSale As String = String.Empty
        Dim m_DirTavoli As String = String.Empty
        'Gestione Errore
        On Error Resume Next

        Dim dtSALEX As DataTable = getDataTable("SELECT * FROM Sale", "Table", False)
        Dim dtTAvoliX As DataTable = getDataTable("SELECT * FROM Tavoli", "Table", False)

        ' bolReImport follows whether Sale has rows and bolMultiSala whether Tavoli has rows. The
        ' two are set independently, so rooms and tables can take different insert or update
        ' paths.
        If getDataTableCount("Sale", "") > 0 Then bolReImport = True
        If getDataTableCount("Tavoli", "") > 0 Then bolMultiSala = True

        'Gestione Modifica PosBy
        m_Dir = MSQL_Server
        ' For POSBY both files are read from Dati whichever branch runs. Otherwise Settings is
        ' preferred over Dati, and for tables MappaTavoli.dat is tried before falling back to
        ' Dati\MappaSale.dat, whose existence is not checked.
        If m_ImportType = "POSBY" Then
            If File.Exists(m_Dir & "\Dati\SetSale.dat") = True Then
                m_DirSale = m_Dir & "\Dati\SetSale.dat"
                m_DirTavoli = m_Dir & "\Dati\MappaSale.dat"
            Else
                m_DirSale = m_Dir & "\Dati\SetSale.dat"
                m_DirTavoli = m_Dir & "\Dati\MappaSale.dat"
            End If
        Else
            If File.Exists(m_Dir & "\Settings\SetSale.dat") = True Then
                m_DirSale = m_Dir & "\Settings\SetSale.dat"
            Else
                m_DirSale = m_Dir & "\Dati\SetSale.dat"
            End If
            If File.Exists(m_Dir & "\Settings\MappaTavoli.dat") = True Then
                m_DirTavoli = m_Dir & "\Settings\MappaTavoli.dat"
            Else
                m_DirTavoli = m_Dir & "\Dati\MappaTavoli.dat"
                If File.Exists(m_DirTavoli) = False Then
                    m_DirTavoli = m_Dir & "\Dati\MappaSale.dat"
                End If
            End If
        End If

        ' These are semicolon-separated. Room fields are read by index 1, 2 and 11; table fields
        ' by index 1 and 2 and through the column named COL4.
        Dim dtSale0 As DataTable = getDataTableByCsv(m_DirSale, vbCrLf, ";")
        Dim dtTavoli0 As DataTable = getDataTableByCsv(m_DirTavoli, vbCrLf, ";")

        ' Only a missing room file stops the import, and nothing is logged in that case.
        If dtSale0 Is Nothing Then Return Nothing


        myForm.eventSetLog(Now & " - Importazione Tabella " & strNomeTabella)

        For Each mRow As DataRow In dtSale0.Rows

            ' A room is taken only when field 1 holds a name and field 2 is exactly "0". Other
            ' rows are skipped without advancing iCounter, though the progress total still counts
            ' them.
            If (mRow(1).ToString <> String.Empty And mRow(2).ToString = "0") Then

                Dim sCodSala As String = String.Empty

                iCounter += 1
                myForm.eventSetLog("Import " & strNomeTabella & ": " & iCounter & "/" & dtSale0.Rows.Count)

                db = New clsSqlDB
                db.sqlConnection = connRemoteDB
                db.sqlTable = "Sale"

                'Definisco un Codice Numerico
                If iCounter.ToString.Length = 1 Then
                    sCodSala = "0" & iCounter
                Else
                    sCodSala = iCounter
                End If

                db.sqlSetField("codice", sCodSala, clsSqlDB.sqlTipoDati.Testo)
                db.sqlSetField("nome", mRow(1).ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)

                ' A table belongs to a room when its COL4 equals the room's position among
                ' accepted rows, not its line number in the file.
                Dim dtTavoli As DataRow() = dtTavoli0.Select("COL4='" & iCounter & "'")

                If dtTavoli.Length = 0 Then
                    db.sqlSetField("numero_tavoli", 0, clsSqlDB.sqlTipoDati.Numerico)
                Else
                    db.sqlSetField("numero_tavoli", dtTavoli.Length, clsSqlDB.sqlTipoDati.Numerico)
                End If
                db.sqlSetField("centro_costo", mRow(1).ToString.ToUpper, clsSqlDB.sqlTipoDati.Testo)
                db.sqlSetField("note", "", clsSqlDB.sqlTipoDati.Testo)

                ' Val takes the leading number of field 11, giving 0 for text. Any nonzero value
                ' marks the room and all its tables as takeaway.
                Dim sTipo As String = Val(mRow(11).ToString)
                If CDbl(sTipo) = 0 Then
                    db.sqlSetField("asporto", False, clsSqlDB.sqlTipoDati.Booleano)
                Else
                    db.sqlSetField("asporto", True, clsSqlDB.sqlTipoDati.Booleano)
                End If
                db.sqlSetField("bilancia", False, clsSqlDB.sqlTipoDati.Booleano)

                db.sqlSetField("icona", 0, clsSqlDB.sqlTipoDati.Numerico)

                db.sqlSetField("numero_colonne", 12, clsSqlDB.sqlTipoDati.Numerico)
                db.sqlSetField("numero_righe", 8, clsSqlDB.sqlTipoDati.Numerico)

                If bolReImport = False Then
                    db.sqlInsert(False)
                Else
                    ' Rooms are matched by positional code, so reordering rooms in the file makes
                    ' each row update a different existing record.
                    Dim dtSALEXR As DataRow() = dtSALEX.Select("codice='" & sCodSala & "'")
                    If dtSALEXR.Length = 0 Then
                        db.sqlInsert(False)
                    Else
                        db.sqlSetWhere("codice", sCodSala, clsSqlDB.sqlTipoDati.Numerico)
                        db.sqlUpdate(False)
                    End If
                End If

                ' The id is read from the room's db object right after its write and stored as
                ' id_sal on each of its tables.
                Dim IDSala As Long = db.sqlID()

                Dim i As Integer = 0

                ' The first table goes to column 1, row 1, and after column 12 the next wraps to
                ' column 1 of the next row. So the 13th table lands at PosX 1, PosY 2; the row
                ' count is not held to numero_righe.
                Dim iRiga As Integer = 1
                Dim iColonna As Integer = 0
                For i = 0 To dtTavoli.Length - 1
                    If iColonna > 11 Then
                        iRiga = iRiga + 1
                        iColonna = 1
                    Else
                        iColonna = iColonna + 1
                    End If
                    Dim sCodTavoli As String = String.Empty
                    Dim sNomeTavoli As String = String.Empty
                    db = New clsSqlDB
                    db.sqlConnection = connRemoteDB
                    db.sqlTable = "tavoli"

                    sCodTavoli = dtTavoli(i).ItemArray(1).ToString.ToUpper
                    ' A blank code is stored as "-".
                    If sCodTavoli = String.Empty Then sCodTavoli = "-"
                    db.sqlSetField("id_sal", IDSala, clsSqlDB.sqlTipoDati.Numerico)

                    db.sqlSetField("codice", sCodTavoli, clsSqlDB.sqlTipoDati.Testo)
                    ' An unnamed table is called "TAV. " or, in a takeaway room, "ASP " plus its
                    ' code, so code 5 gives "TAV. 5".
                    If dtTavoli(i).ItemArray(2).ToString.Trim = String.Empty Then
                        If CDbl(sTipo) = 0 Then
                            sNomeTavoli = "TAV. " & dtTavoli(i).ItemArray(1).ToString.ToUpper
                        Else
                            sNomeTavoli = "ASP " & dtTavoli(i).ItemArray(1).ToString.ToUpper
                        End If
                    Else
                        sNomeTavoli = dtTavoli(i).ItemArray(2).ToString.ToUpper
                    End If
                    db.sqlSetField("nome", sNomeTavoli, clsSqlDB.sqlTipoDati.Testo)

                    db.sqlSetField("coperti_min", 1, clsSqlDB.sqlTipoDati.Numerico)
                    db.sqlSetField("coperti_totali", 4, clsSqlDB.sqlTipoDati.Numerico)
                    db.sqlSetField("coperti", 0, clsSqlDB.sqlTipoDati.Numerico)
                    db.sqlSetField("password", "", clsSqlDB.sqlTipoDati.Testo)
                    db.sqlSetField("note", "", clsSqlDB.sqlTipoDati.Testo)
                    db.sqlSetField("PosX", iColonna, clsSqlDB.sqlTipoDati.Numerico)
                    db.sqlSetField("PosY", iRiga, clsSqlDB.sqlTipoDati.Numerico)
                    db.sqlSetField("id_icon", 0, clsSqlDB.sqlTipoDati.Numerico)

                    If CDbl(sTipo) = 0 Then
                        db.sqlSetField("Asporto", False, clsSqlDB.sqlTipoDati.Booleano)
                    Else
                        db.sqlSetField("Asporto", True, clsSqlDB.sqlTipoDati.Booleano)
                    End If

                    db.sqlSetField("Visibile", True, clsSqlDB.sqlTipoDati.Booleano)
                    ' On a first import, a numeric table code is also written as id_sys, and a
                    ' non-numeric code is inserted without it. When Tavoli already had rows, a
                    ' numeric code is found in the snapshot by id_sys and updated, and a
                    ' non-numeric one by its code, and then nothing is written.
                    If bolMultiSala = False Then
                        If IsNumeric(sCodTavoli) Then
                            db.sqlSetField("id_sys", sCodTavoli, clsSqlDB.sqlTipoDati.Numerico)
                            db.sqlInsert(True)
                        Else
                            db.sqlInsert(False)
                        End If
                    Else
                        Dim dtTAVOLIXR As DataRow() = dtTAvoliX.Select(If(IsNumeric(sCodTavoli), "id_sys='" & sCodTavoli & "'", "codice='" & sCodTavoli.Replace("'", "''") & "'"))
                        If dtTAVOLIXR.Length = 0 Then
                            If IsNumeric(sCodTavoli) Then
                                db.sqlSetField("id_sys", sCodTavoli, clsSqlDB.sqlTipoDati.Numerico)
                                db.sqlInsert(True)
                            Else
                                db.sqlInsert(False)
                            End If
                        Else
                            If IsNumeric(sCodTavoli) Then
                                db.sqlSetWhere("id_sys", sCodTavoli, clsSqlDB.sqlTipoDati.Numerico)
                                db.sqlUpdate(False)
                            End If
                        End If
                    End If
                Next
                ' Only the last db object is checked here: the last table's write, or the room's
                ' when it has no tables.
                If db.sqlErrorNumber <> 0 Then myForm.eventSetLog(Now & " - Errore " & db.sqlErrorDescription)
            End If
            ' The icon is set for every file row, accepted or skipped.
            myForm.eventSetIcon(iconaSync.Lavorazione)
        Next

        myForm.eventSetLog(Now & " - Fine Importazione Tabella " & strNomeTabella)

        dtSale0.Dispose()
        dtTavoli0.Dispose()

        Return Nothing

    End Function

#End Region

End Module
