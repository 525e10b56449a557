' Records stock movements for an article and its components, then recomputes each touched
' article's availability, and pushes pending article and variant changes to a second database
' reached through oConnPM. SalvaMovimentiArticoli writes movement rows and calls
' AggiornaQntArticoli after every row. That function re-sums all movements of an article into
' Articoli.Disponibilita. getDistintaBaseTable supplies the second level of component links. The
' two export functions select local rows whose GuidUpdate is empty and send an UPDATE for each.
' After a successful update they stamp a new GUID so the row is not picked again.
Imports System.Data.OleDb


Partial Module mdlSyncPM


#Region "FUNZIONI SINCRONIZZAZIONE"

    ''' <summary>
    ''' Returns the id of the last movement row written, 0 when id_art_principale is 0, and 0 when
    ''' the final write reports an error. For types "S" and "C" it also writes one row per
    ''' component, up to two levels deep, before writing the row for the main article itself.
    ''' </summary>
    Public Function SalvaMovimentiArticoli(ByVal sTipo As String, ByVal sData As Date, ByVal id_rif As Long, ByVal tab_rif As String, _
                                           ByVal id_art_principale As Long, ByVal sDestinatario As String, ByVal nPrezzoA As Decimal, _
                                           ByVal nPrezzoV As Decimal, ByVal nQuantita As Decimal, ByVal nScadenza As String, ByVal nProgressivo As String, _
                                           Optional ByVal id_grid As Long = 0, _
                                           Optional ByVal sTipoMovimento As String = "", Optional ByVal bolReso As Boolean = False, _
                                           Optional ByVal sNote As String = "", Optional ByVal bolScaricaDistintaBase As Boolean = True) As Long

        Dim strSQL As String = String.Empty
        Dim myDB As New clsSqlDB()
        Dim id_mov_art As Long = 0
        Dim nQuantitaDB As Decimal = 0
        Dim bolArticoloSingolo As Boolean = False
        Dim dtElencoDistinte As New DataTable

        ' An article id of 0 writes nothing and recalculates nothing.
        If id_art_principale = 0 Then Return 0

        ' Unloads ("S") are always stored negative and loads ("C") positive, whatever sign the
        ' caller passed. For example, "S" with 3 becomes -3. Other types keep the caller's sign.
        If sTipo = "S" AndAlso nQuantita > 0 Then nQuantita = nQuantita * -1
        If sTipo = "C" AndAlso nQuantita < 0 Then nQuantita = nQuantita * -1

        ' Component rows are written only for "S" or "C", and only when the caller leaves
        ' bolScaricaDistintaBase at True.
        If (sTipo = "S" Or sTipo = "C") And bolScaricaDistintaBase Then

            ' Ids below -4 are looked up by their absolute value in Categorie_Varianti, and TOP 1
            ' limits this to one row. Any other id reads its linked articles from
            ' Articoli_Legami_Scarico, where id_rif is the main article.
            If id_art_principale < -4 Then
                strSQL = "SELECT TOP 1 Categorie_Varianti.id_dis AS id_art, Articoli.Articolo, articoli.PrezzoA,  Articoli.Listino1, Categorie_Varianti.Quantita FROM Categorie_Varianti, Articoli " & _
                         " WHERE Categorie_Varianti.id_dis=articoli.id_sys AND Categorie_Varianti.id_dis='" & Math.Abs(id_art_principale) & "'"
            Else
                strSQL = "SELECT Articoli_Legami_Scarico.id_art, Articoli.Articolo, Articoli.PrezzoA,  Articoli.Listino1, Articoli_Legami_Scarico.Quantita FROM Articoli_Legami_Scarico, Articoli " & _
                         " WHERE Articoli_Legami_Scarico.id_art=Articoli.id_sys AND id_rif='" & id_art_principale & "'"
            End If

            ' Each row is one linked article, with its own prices and a per-unit Quantita
            ' multiplier.
            Dim dtDistinta As DataTable = getDataTable(strSQL, "Table", False)
            For Each iRowTrovato As DataRow In dtDistinta.Rows
                ' Becomes True as soon as any linked row exists and never goes back to False. It
                ' is only read by the condition that writes the main row.
                bolArticoloSingolo = True

                ' Only positive linked ids are looked up for a nested list of parts; any other id has
                ' none, whatever the row before had.
                If iRowTrovato.Item("id_art") > 0 Then
                    dtElencoDistinte = getDistintaBaseTable(iRowTrovato.Item("id_art"))
                Else
                    dtElencoDistinte = New DataTable
                End If


                ' A linked article with no links of its own gets a movement for itself. Otherwise
                ' only its own components receive movements and the linked article gets none.
                If dtElencoDistinte.Rows.Count = 0 Then

                    'Scarica la quantità dell'articolo associato
                    myDB = New clsSqlDB()
                    myDB.sqlConnection = mdlGeneral.connRemoteDB
                    myDB.sqlTable = "Magazzino_Articoli"
                    myDB.sqlSetField("Tipo", sTipo, clsSqlDB.sqlTipoDati.Testo)
                    myDB.sqlSetField("data", sData, clsSqlDB.sqlTipoDati.Testo)
                    myDB.sqlSetField("tab_rif", tab_rif, clsSqlDB.sqlTipoDati.Testo)
                    myDB.sqlSetField("Id_rif", id_rif, clsSqlDB.sqlTipoDati.Numerico)
                    myDB.sqlSetField("id_art", iRowTrovato.Item("id_art"), clsSqlDB.sqlTipoDati.Numerico)
                    myDB.sqlSetField("destinatario", "DISTINTABASE", clsSqlDB.sqlTipoDati.Testo)
                    myDB.sqlSetField("prezzoA", iRowTrovato.Item("PrezzoA"), clsSqlDB.sqlTipoDati.Numerico)
                    myDB.sqlSetField("prezzoV", iRowTrovato.Item("Listino1"), clsSqlDB.sqlTipoDati.Numerico)

                    ' The main quantity is scaled by the link's multiplier. For example, -3 times
                    ' a link Quantita of 2 gives -6.
                    nQuantitaDB = nQuantita * iRowTrovato.Item("Quantita")
                    myDB.sqlSetField("quantita", nQuantitaDB, clsSqlDB.sqlTipoDati.Numerico)

                    If sTipo = "S" Then
                        myDB.sqlSetField("TipoMovimento", "SCO", clsSqlDB.sqlTipoDati.Testo)
                    Else
                        myDB.sqlSetField("TipoMovimento", "CAR", clsSqlDB.sqlTipoDati.Testo)
                    End If

                    ' Component rows carry the main article in id_art_db, so they can be traced
                    ' back to the movement that caused them.
                    myDB.sqlSetField("id_art_db", id_art_principale, clsSqlDB.sqlTipoDati.Numerico)
                    myDB.sqlSetField("Note", sNote, clsSqlDB.sqlTipoDati.Testo)
                    myDB.sqlInsert(False)
                    ' id_mov_art is overwritten by every insert. Only the last id written survives
                    ' to the return value.
                    id_mov_art = myDB.sqlID

                    'Aggiorna giacenza articoli ricevuti
                    AggiornaQntArticoli(iRowTrovato.Item("id_art"))
                Else
                    ' Second level: links of the linked article. Links below this level are not
                    ' followed.
                    For Each iRowDistinta As DataRow In dtElencoDistinte.Rows

                        'Scarica la quantità dell'articolo associato
                        myDB = New clsSqlDB()
                        myDB.sqlConnection = mdlGeneral.connRemoteDB
                        myDB.sqlTable = "Magazzino_Articoli"
                        myDB.sqlSetField("Tipo", sTipo, clsSqlDB.sqlTipoDati.Testo)
                        myDB.sqlSetField("data", sData, clsSqlDB.sqlTipoDati.Testo)
                        myDB.sqlSetField("tab_rif", tab_rif, clsSqlDB.sqlTipoDati.Testo)
                        myDB.sqlSetField("Id_rif", id_rif, clsSqlDB.sqlTipoDati.Numerico)
                        myDB.sqlSetField("id_art", iRowDistinta.Item("id_art"), clsSqlDB.sqlTipoDati.Numerico)
                        myDB.sqlSetField("destinatario", "DISTINTABASE", clsSqlDB.sqlTipoDati.Testo)
                        myDB.sqlSetField("prezzoA", iRowDistinta.Item("PrezzoA"), clsSqlDB.sqlTipoDati.Numerico)
                        myDB.sqlSetField("prezzoV", iRowDistinta.Item("Listino1"), clsSqlDB.sqlTipoDati.Numerico)

                        ' Both multipliers apply. For example, -3 times 2 times 0.5 gives -3 for
                        ' each unit of the nested article.
                        nQuantitaDB = nQuantita * iRowTrovato.Item("Quantita") * iRowDistinta.Item("Quantita")
                        myDB.sqlSetField("quantita", nQuantitaDB, clsSqlDB.sqlTipoDati.Numerico)

                        If sTipo = "S" Then
                            myDB.sqlSetField("TipoMovimento", "SCO", clsSqlDB.sqlTipoDati.Testo)
                        Else
                            myDB.sqlSetField("TipoMovimento", "CAR", clsSqlDB.sqlTipoDati.Testo)
                        End If

                        'Se esiste passo l'articolo della distinta base da aggiornare sul documento originale, altrimenti l'articolo principale
                        myDB.sqlSetField("id_art_db", iRowTrovato.Item("id_art"), clsSqlDB.sqlTipoDati.Numerico)
                        myDB.sqlSetField("Note", sNote, clsSqlDB.sqlTipoDati.Testo)
                        myDB.sqlInsert(False)
                        id_mov_art = myDB.sqlID

                        'Aggiorna giacenza articoli ricevuti
                        AggiornaQntArticoli(iRowDistinta.Item("id_art"))
                    Next
                End If

            Next
            ' Only the outer table is disposed here; each dtElencoDistinte is simply replaced on
            ' the next row.
            dtDistinta.Dispose()
        End If

        ' For "S" or "C" this always holds. For any other type the component block was skipped, so
        ' bolArticoloSingolo is still False. The main row is therefore written in every case that
        ' reaches this point.
        If (sTipo = "S" Or sTipo = "C" Or bolArticoloSingolo = False) Then


            myDB = New clsSqlDB()
            myDB.sqlConnection = mdlGeneral.connRemoteDB
            myDB.sqlTable = "Magazzino_Articoli"
            ' The main row stores the date as a short date string, while component rows pass the
            ' Date value itself.
            myDB.sqlSetField("data", sData.ToShortDateString, clsSqlDB.sqlTipoDati.Testo)

            myDB.sqlSetField("Id_rif", id_rif, clsSqlDB.sqlTipoDati.Numerico)
            myDB.sqlSetField("id_art", id_art_principale, clsSqlDB.sqlTipoDati.Numerico)

            myDB.sqlSetField("tipo", sTipo, clsSqlDB.sqlTipoDati.Testo)
            myDB.sqlSetField("tab_rif", tab_rif, clsSqlDB.sqlTipoDati.Testo)
            myDB.sqlSetField("Destinatario", sDestinatario, clsSqlDB.sqlTipoDati.Testo)
            myDB.sqlSetField("prezzoA", nPrezzoA, clsSqlDB.sqlTipoDati.Numerico)
            myDB.sqlSetField("prezzoV", nPrezzoV, clsSqlDB.sqlTipoDati.Numerico)
            myDB.sqlSetField("quantita", nQuantita, clsSqlDB.sqlTipoDati.Numerico)

            ' scadenza arrives as a string but is sent with the date-time type.
            myDB.sqlSetField("scadenza", nScadenza, clsSqlDB.sqlTipoDati.DataOra)
            myDB.sqlSetField("progressivo", nProgressivo, clsSqlDB.sqlTipoDati.Testo)

            myDB.sqlSetField("TipoMovimento", sTipoMovimento, clsSqlDB.sqlTipoDati.Testo)
            myDB.sqlSetField("Reso", bolReso, clsSqlDB.sqlTipoDati.Booleano)
            myDB.sqlSetField("Note", sNote, clsSqlDB.sqlTipoDati.Testo)

            ' With id_grid 0 a new movement is inserted. Otherwise the existing row whose id_sys
            ' equals id_grid is overwritten with these values.
            If id_grid = 0 Then
                myDB.sqlInsert(False)
            Else
                myDB.sqlSetWhere("id_sys", id_grid, clsSqlDB.sqlTipoDati.Testo)
                myDB.sqlUpdate(False)
            End If


            ' This id replaces any component id captured above.
            id_mov_art = myDB.sqlID

            ' Availability is recomputed even when the write failed, because the error is checked
            ' only afterwards.
            AggiornaQntArticoli(id_art_principale)

            ' Exit Function leaves before the function value is assigned, so the caller receives 0
            ' on error.
            If myDB.sqlErrorNumber <> 0 Then Exit Function
        End If

        SalvaMovimentiArticoli = id_mov_art

    End Function

    ''' <summary>
    ''' Rebuilds an article's availability from scratch rather than adjusting it by a delta. The
    ''' result is stored on the article and returned, rounded to two decimals.
    ''' </summary>
    Public Function AggiornaQntArticoli(ByVal id_art As Integer) As Decimal
        Dim dtItem As DataTable
        Dim nQntDisponibile As Decimal = 0

        AggiornaQntArticoli = 0

        ' The sum covers every movement of the article, including component rows written with
        ' destinatario "DISTINTABASE". With no movements, SUM still returns one row, holding NULL.
        dtItem = getDataTable("SELECT SUM(Quantita) AS nCount FROM magazzino_articoli WHERE id_art='" & id_art & "'", "Table", False)
        If dtItem.Rows.Count > 0 Then
            Try
                ' A NULL sum fails the conversion to Decimal and is treated as 0.
                nQntDisponibile = dtItem.Rows(0).Item("nCount")
            Catch ex As Exception
                nQntDisponibile = 0
            End Try
        End If

        ' FormatNumber rounds to two decimals and gives a string that is converted back to
        ' Decimal. Replace turns a comma decimal separator into a dot for the SQL literal, so 7,5
        ' is written as '7.5'.
        nQntDisponibile = FormatNumber(nQntDisponibile, 2)
        Call ExecuteQuery("UPDATE Articoli SET Disponibilita='" & Replace(nQntDisponibile, ",", ".") & "' WHERE id_sys='" & id_art & "'", False, Nothing)
        AggiornaQntArticoli = nQntDisponibile
    End Function

    '-------------------------------------------------------------
    'ArticoliLegati Scarico Qnt.
    '-------------------------------------------------------------
    Public Function getDistintaBaseTable(ByVal id_art As Integer) As DataTable
        ' Gives the direct links of one article, with the same columns as the first-level query
        ' above. SalvaMovimentiArticoli uses it for the second level of components.
        Return getDataTable("SELECT Articoli_Legami_Scarico.id_art, Articoli.Articolo, Articoli.PrezzoA,  Articoli.Listino1, Articoli_Legami_Scarico.Quantita FROM Articoli_Legami_Scarico, Articoli " & _
                                  " WHERE Articoli_Legami_Scarico.id_art=Articoli.id_sys AND Articoli_Legami_Scarico.id_rif= '" & id_art & "'", "Table", False)
    End Function

#End Region

#Region "FUNZIONI INVIO DATI"

    ''' <summary>
    ''' Sends every article whose GuidUpdate is empty to the other database, matched there by Codice
    ''' equal to the local GuidCloud. The return type is undeclared, so the function returns Object.
    ''' </summary>
    Public Function ExportPosMasterArticoli(ByVal m_ImportType As String)

        Dim dtRowsCategorie, dtRowsPostazioni As DataTable
        Dim dtArticoli As DataTable

        ' Any failing statement is skipped and execution continues with the next one. A bad row
        ' therefore leaves its lookups at 0 or its update unsent, without stopping the loop.
        On Error Resume Next

        ' An empty GuidUpdate marks articles not yet sent. A successful send below fills it in.
        dtArticoli = getDataTable("SELECT * FROM Articoli WHERE GuidUpdate=''", "Table", False)

        ' Printers and categories are read once and filtered in memory with DataTable.Select for
        ' each article.
        dtRowsPostazioni = getDataTable("SELECT * FROM STAMPANTI", "Table", False)
        dtRowsCategorie = getDataTable("SELECT * FROM CATEGORIE", "Table", False)

        For Each iRow As DataRow In dtArticoli.Rows

            Dim iRowData As DataRow()

            Dim idRep As Integer = 0
            Dim idUscita1 As Integer = 0
            Dim idUscita2 As Integer = 0

            '-------------------------------------------------------------
            'Cerca il Nome Reparto
            '-------------------------------------------------------------
            iRowData = dtRowsCategorie.Select("id_rif>0 AND id_sys='" & iRow.Item("id_sca").ToString & "'")
            If iRowData.Length > 0 Then
                ' GuidCloud is converted to Integer. A non-numeric value raises an error that On
                ' Error Resume Next skips, so idRep stays 0.
                idRep = iRowData(0).Item("GuidCloud").ToString
            End If

            '-------------------------------------------------------------
            'Cerca il Nome Postazione1
            '-------------------------------------------------------------
            iRowData = dtRowsPostazioni.Select("id_sys='" & iRow.Item("StampanteReparto").ToString & "'")
            If iRowData.Length > 0 Then
                idUscita1 = iRowData(0).Item("GuidCloud").ToString
            End If

            '-------------------------------------------------------------
            'Cerca il Nome Postazione2
            '-------------------------------------------------------------

            iRowData = dtRowsPostazioni.Select("id_sys='" & iRow.Item("StampanteReparto2").ToString & "'")
            If iRowData.Length > 0 Then
                idUscita2 = iRowData(0).Item("GuidCloud").ToString
            End If

            Dim m_SQL As String = String.Empty
            ' The two SQL forms differ in quoting. Outside "POSBY", Codice is unquoted and Attivo
            ' takes the text of Visibile. In "POSBY", Codice is quoted, Attivo becomes '0' or '1',
            ' and articles with stato "X" are blanked.
            If m_ImportType.ToUpper <> "POSBY" Then
                m_SQL = "UPDATE ARTICOLI SET " & _
                        " DescrizioneB='" & iRow.Item("Articolo").ToString.Replace("'", "''") & "', " & _
                        " DescrizioneN='" & iRow.Item("Descrizione").ToString.Replace("'", "''") & "', " & _
                        " IDReparto=" & idRep & ", " & _
                        " Prezzo1=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino1").ToString) & ", " & _
                        " Prezzo2=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino2").ToString) & ", " & _
                        " Prezzo3=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino3").ToString) & ", " & _
                        " Prezzo4=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino4").ToString) & ", " & _
                        " Prezzo5=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino5").ToString) & ", " & _
                        " PrimaPagina=" & iRow.Item("Preferiti").ToString & ", " & _
                        " PrimaPaginaT=" & iRow.Item("PreferitiTipo").ToString & ", " & _
                        " Uscita=" & idUscita1 & ", Uscita2=" & idUscita2 & ", Attivo=" & iRow.Item("Visibile").ToString & _
                        " WHERE Codice=" & iRow.Item("GuidCloud").ToString
            Else
                Dim nAttivo As Integer = 0
                ' The Visibile text is compared with True, so the text "True" gives 1 and anything
                ' else leaves 0.
                If iRow.Item("Visibile").ToString = True Then nAttivo = 1

                ' Only a stato other than "X" sends the article's real descriptions, department
                ' and prices.
                If iRow.Item("stato").ToString <> "X" Then
                    m_SQL = "UPDATE ARTICOLI SET " & _
                            " DescrizioneB='" & iRow.Item("Articolo").ToString.Replace("'", "''") & "', " & _
                            " DescrizioneN='" & iRow.Item("Descrizione").ToString.Replace("'", "''") & "', " & _
                            " IDReparto=" & idRep & ", " & _
                            " Prezzo1=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino1").ToString) & ", " & _
                            " Prezzo2=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino2").ToString) & ", " & _
                            " Prezzo3=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino3").ToString) & ", " & _
                            " Prezzo4=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino4").ToString) & ", " & _
                            " Prezzo5=" & mdlGeneral.AccessFormatNumber(iRow.Item("Listino5").ToString) & ", " & _
                            " PrimaPagina=" & iRow.Item("Preferiti").ToString & ", " & _
                            " PrimaPaginaT=" & iRow.Item("PreferitiTipo").ToString & ", " & _
                            " Uscita=" & idUscita1 & ", Uscita2=" & idUscita2 & ", Attivo='" & nAttivo & "'" & _
                            " WHERE Codice='" & iRow.Item("GuidCloud").ToString & "'"
                Else
                    ' With stato "X" the target row is emptied: descriptions cleared, department
                    ' and all five prices set to 0, and Attivo to 0. Favourites and outputs are
                    ' still sent.
                    m_SQL = "UPDATE ARTICOLI SET " & _
                             " DescrizioneB='', " & _
                             " DescrizioneN='', " & _
                             " IDReparto=0, " & _
                             " Prezzo1=" & mdlGeneral.AccessFormatNumber(0) & ", " & _
                             " Prezzo2=" & mdlGeneral.AccessFormatNumber(0) & ", " & _
                             " Prezzo3=" & mdlGeneral.AccessFormatNumber(0) & ", " & _
                             " Prezzo4=" & mdlGeneral.AccessFormatNumber(0) & ", " & _
                             " Prezzo5=" & mdlGeneral.AccessFormatNumber(0) & ", " & _
                             " PrimaPagina=" & iRow.Item("Preferiti").ToString & ", " & _
                             " PrimaPaginaT=" & iRow.Item("PreferitiTipo").ToString & ", " & _
                             " Uscita=" & idUscita1 & ", Uscita2=" & idUscita2 & ", Attivo=0" & _
                             " WHERE Codice='" & iRow.Item("GuidCloud").ToString & "'"
                End If

            End If

            ' Only a True result from the other database marks the local article as sent;
            ' otherwise it is retried on the next call.
            Dim bolUpdate As Boolean = mdlGeneral.ExecuteAccessQuery(m_SQL, oConnPM, False)
            If bolUpdate Then

                ' For stato "X" the local GuidCloud is also cleared in both modes. That breaks the
                ' link to the target row, while GuidUpdate still stops it being resent.
                If iRow.Item("stato").ToString <> "X" Then
                    Call ExecuteQuery("UPDATE ARTICOLI SET GuidUpdate='" & Guid.NewGuid.ToString & "' WHERE id_sys=" & iRow.Item("id_sys").ToString, False, Nothing)
                Else
                    Call ExecuteQuery("UPDATE ARTICOLI SET GuidUpdate='" & Guid.NewGuid.ToString & "', GuidCloud='' WHERE id_sys=" & iRow.Item("id_sys").ToString, False, Nothing)
                End If

                myForm.eventSetLog(Now & " - Update Articolo ID: " & iRow.Item("GuidCloud").ToString & " - " & iRow.Item("Articolo").ToString.ToUpper)
            End If
        Next
        ' The tables are disposed after the whole loop.
        dtArticoli.Dispose()
        dtRowsPostazioni.Dispose()
        dtRowsCategorie.Dispose()

        ' Always returns True, even when rows failed, because errors are skipped rather than
        ' raised.
        Return True

    End Function

    ''' <summary>
    ''' Same flow as ExportPosMasterArticoli, for the rows of Categorie_Varianti whose GuidUpdate is
    ''' empty, written to the Varianti table. There is no department lookup and no stato handling.
    ''' </summary>
    Public Function ExportPosMasterVarianti(ByVal m_ImportType As String)

        Dim dtRowsPostazioni As DataTable
        Dim dtVarianti As DataTable

        On Error Resume Next

        ' Only variants whose GuidUpdate is empty are sent; a successful send fills it in below.
        dtVarianti = getDataTable("SELECT * FROM Categorie_Varianti WHERE GuidUpdate=''", "Table", False)
        dtRowsPostazioni = getDataTable("SELECT * FROM STAMPANTI", "Table", False)

        For Each iRow As DataRow In dtVarianti.Rows
            Dim iRowData() As DataRow
            Dim idUscita1 As Integer = 0
            Dim idUscita2 As Integer = 0

            '-------------------------------------------------------------
            'Cerca il Nome Postazione1
            '-------------------------------------------------------------
            iRowData = dtRowsPostazioni.Select("id_sys='" & iRow.Item("Uscita").ToString & "'")
            If iRowData.Length > 0 Then
                ' If GuidCloud is not numeric, the conversion error is skipped and the output
                ' stays 0.
                idUscita1 = iRowData(0).Item("GuidCloud").ToString
            End If

            '-------------------------------------------------------------
            'Cerca il Nome Postazione2
            '-------------------------------------------------------------
            iRowData = dtRowsPostazioni.Select("id_sys='" & iRow.Item("Uscita2").ToString & "'")
            If iRowData.Length > 0 Then
                idUscita2 = iRowData(0).Item("GuidCloud").ToString
            End If

            Dim m_SQL As String = String.Empty
            ' The two branches differ only in whether Codice is quoted. DescrizioneB and
            ' DescrizioneN both receive the same Descrizione.
            If m_ImportType.ToUpper <> "POSBY" Then
                m_SQL = "UPDATE Varianti SET " & _
                        " DescrizioneB='" & iRow.Item("Descrizione").ToString.Replace("'", "''") & "', " & _
                        " DescrizioneN='" & iRow.Item("Descrizione").ToString.Replace("'", "''") & "', " & _
                        " PrezzoPiu=" & mdlGeneral.AccessFormatNumber(iRow.Item("Prezzo").ToString) & ", " & _
                        " PrezzoMeno=" & mdlGeneral.AccessFormatNumber(iRow.Item("prezzo_meno").ToString) & ", " & _
                        " PrezzoCon=" & mdlGeneral.AccessFormatNumber(iRow.Item("prezzo_con").ToString) & ", " & _
                        " PrezzoSenza=" & mdlGeneral.AccessFormatNumber(iRow.Item("prezzo_senza").ToString) & ", " & _
                        " Tipo=" & iRow.Item("Tipologia").ToString & ", " & _
                        " PrimaPagina=" & iRow.Item("PrimaPagina").ToString & ", " & _
                        " PrimaPaginaT=" & iRow.Item("PrimaPaginaT").ToString & ", " & _
                        " StampaInNegativo=" & iRow.Item("StampaInNegativo").ToString & ", " & _
                        " Uscita=" & idUscita1 & ", Uscita2=" & idUscita2 & _
                        " WHERE Codice=" & iRow.Item("GuidCloud").ToString
            Else
                m_SQL = "UPDATE Varianti SET " & _
                        " DescrizioneB='" & iRow.Item("Descrizione").ToString.Replace("'", "''") & "', " & _
                        " DescrizioneN='" & iRow.Item("Descrizione").ToString.Replace("'", "''") & "', " & _
                        " PrezzoPiu=" & mdlGeneral.AccessFormatNumber(iRow.Item("Prezzo").ToString) & ", " & _
                        " PrezzoMeno=" & mdlGeneral.AccessFormatNumber(iRow.Item("prezzo_meno").ToString) & ", " & _
                        " PrezzoCon=" & mdlGeneral.AccessFormatNumber(iRow.Item("prezzo_con").ToString) & ", " & _
                        " PrezzoSenza=" & mdlGeneral.AccessFormatNumber(iRow.Item("prezzo_senza").ToString) & ", " & _
                        " Tipo=" & iRow.Item("Tipologia").ToString & ", " & _
                        " PrimaPagina=" & iRow.Item("PrimaPagina").ToString & ", " & _
                        " PrimaPaginaT=" & iRow.Item("PrimaPaginaT").ToString & ", " & _
                        " StampaInNegativo=" & iRow.Item("StampaInNegativo").ToString & ", " & _
                        " Uscita=" & idUscita1 & ", Uscita2=" & idUscita2 & _
                        " WHERE Codice='" & iRow.Item("GuidCloud").ToString & "'"
            End If

            ' Only a True result from the other database marks the local variant as sent;
            ' otherwise it is retried on the next call.
            Dim bolUpdate As Boolean = mdlGeneral.ExecuteAccessQuery(m_SQL, oConnPM, False)
            If bolUpdate Then
                ' A new GUID in GuidUpdate keeps this variant out of the next export until
                ' GuidUpdate is emptied again.
                Call ExecuteQuery("UPDATE Categorie_Varianti SET GuidUpdate='" & Guid.NewGuid.ToString & "' WHERE id_sys=" & iRow.Item("id_sys").ToString, False, Nothing)
                myForm.eventSetLog(Now & " - Update Variante ID: " & iRow.Item("GuidCloud").ToString & " - " & iRow.Item("Descrizione").ToString)
            End If
        Next
        dtVarianti.Dispose()
        dtRowsPostazioni.Dispose()

        ' Always returns True, whatever happened to individual rows.
        Return True

    End Function


#End Region


End Module
