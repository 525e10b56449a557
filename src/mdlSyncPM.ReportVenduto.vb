' Builds a per-article sales report for a date window taken from the settings. getSQL assembles a
' grouped SQL query over documents and their lines, and getDataTable runs it.
' ReportVendutoArticoli then walks the rows in category order. It inserts a header row for each
' category, fills that row with the category's subtotals when the category changes or the rows
' end, and finishes with a blank row and a grand-total row.
Partial Module mdlSyncPM

    ''' <summary>
    ''' Depends on getSQL returning rows sorted by category; unsorted rows would produce a separate
    ''' header row each time the category reappears.
    ''' </summary>
    Public Function ReportVendutoArticoli() As DataTable
        Dim tb As New DataTable
        Dim tbStat As New DataTable("VendutoArticoli")
        tbStat.Columns.Add("id_art")
        tbStat.Columns.Add("Data")
        tbStat.Columns.Add("Categoria")
        tbStat.Columns.Add("Descrizione")
        tbStat.Columns.Add("UM")
        tbStat.Columns.Add("PrezzoA")
        tbStat.Columns.Add("PrezzoV")
        tbStat.Columns.Add("Pranzo")
        tbStat.Columns.Add("Cena")
        tbStat.Columns.Add("Totale")
        tbStat.Columns.Add("ImportoA")
        tbStat.Columns.Add("ImportoV")

        ' The per-category accumulators (totQnt, ImportoA, ImportoV, totImportoPA, totImportoCe)
        ' are reset at each new header, while the tot*Generale/totImporto* sums run across the
        ' whole report.
        Dim totImportoV As Decimal = 0, totImportoA As Decimal = 0, totQntGenerale As Decimal = 0, ImportoV As Decimal = 0, ImportoA As Decimal = 0, totQnt As Decimal = 0
        Dim totImportoPA As Decimal = 0, totImportoCe As Decimal = 0
        Dim numPA As Integer = 0, numCe As Integer = 0
        ' Passing True for bolEscludiDivisioneConti means the extra filter in getSQL is not added.
        tb = getSQL("", False, True)
        Dim categoriaPrecedente As String = String.Empty
        Dim indiceTotaliCategoria As Integer = -1
        For Each r As DataRow In tb.Rows
            ' Null categories are relabelled before the comparison, so all of them are compared as
            ' one category name.
            If IsDBNull(r.Item("Categoria")) = True Then r.Item("Categoria") = "Varianti"
            ' categoriaPrecedente starts empty, so the first row always opens a header.
            If categoriaPrecedente <> r.Item("Categoria") Then
                ' Before a new header is added, the previous header, found through its saved
                ' index, receives the totals of the category that just ended.
                If indiceTotaliCategoria > -1 Then
                    tbStat.Rows(indiceTotaliCategoria).Item("Pranzo") = totImportoPA
                    tbStat.Rows(indiceTotaliCategoria).Item("Cena") = totImportoCe
                    tbStat.Rows(indiceTotaliCategoria).Item("Totale") = totQnt
                    tbStat.Rows(indiceTotaliCategoria).Item("ImportoA") = FormatCurrency(ImportoA, 2)
                    tbStat.Rows(indiceTotaliCategoria).Item("ImportoV") = FormatCurrency(ImportoV, 2)
                End If
                ' The header row uses id_art -1 and puts the category in the Descrizione column;
                ' its zero totals are placeholders that are overwritten later.
                tbStat.Rows.Add(New Object() {-1, "", "", UCase(r.Item("Categoria").ToString()), String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, FormatCurrency(0, 2)})
                totImportoPA = 0 : totImportoCe = 0 : totQnt = 0 : ImportoV = 0 : ImportoA = 0
                indiceTotaliCategoria = tbStat.Rows.Count - 1
            End If
            If IsDBNull(r.Item("UM")) = True Then r.Item("UM") = "PZ"
            numPA = 0 : numCe = 0

            ' Empty cost values become 0 so the sums and FormatNumber below do not fail on them.
            If r.Item("tImportoA").ToString = String.Empty Then r.Item("tImportoA") = 0
            If r.Item("PrezzoA").ToString = String.Empty Then r.Item("PrezzoA") = 0
            ' String values are converted implicitly to Decimal; for example, lines with tQnt 3
            ' and 2 in one category give that header a Totale of 5.
            totImportoPA += numPA : totImportoCe += numCe : totQnt += r.Item("tQnt").ToString : ImportoV += r.Item("tImportoV").ToString : ImportoA += r.Item("tImportoA").ToString
            tbStat.Rows.Add(New Object() {r.Item("id_art").ToString, "", "", UCase(r.Item("Articolo").ToString), UCase(r.Item("UM").ToString), FormatNumber(r.Item("PrezzoA").ToString, 2), FormatNumber(r.Item("Prezzo").ToString, 2), numPA, numCe, r.Item("tQnt").ToString, FormatNumber(r.Item("tImportoA").ToString, 2), FormatCurrency(r.Item("tImportoV").ToString, 2)})
            totQntGenerale += r.Item("tQnt")
            totImportoA += r.Item("tImportoA")
            totImportoV += r.Item("tImportoV")
            categoriaPrecedente = r.Item("Categoria").ToString
        Next
        ' The last category has no following change to close it, so its header is filled here.
        If indiceTotaliCategoria > -1 Then
            tbStat.Rows(indiceTotaliCategoria).Item("Pranzo") = totImportoPA
            tbStat.Rows(indiceTotaliCategoria).Item("Cena") = totImportoCe
            tbStat.Rows(indiceTotaliCategoria).Item("Totale") = totQnt
            tbStat.Rows(indiceTotaliCategoria).Item("ImportoA") = FormatCurrency(ImportoA, 2)
            tbStat.Rows(indiceTotaliCategoria).Item("ImportoV") = FormatCurrency(ImportoV, 2)
        End If
        tbStat.Rows.Add(New Object() {})
        ' The total quantity is formatted with 0 decimals, while the amounts are formatted as
        ' currency.
        tbStat.Rows.Add(New Object() {"", "", "", "TOTALI", "", "", "", "", "", FormatNumber(totQntGenerale, 0), FormatCurrency(totImportoA, 2), FormatCurrency(totImportoV, 2)})
        tb.Dispose()
        Return tbStat
    End Function

    Private Function getSQL(Optional ByVal sTurno As String = "", Optional ByVal bolSoloPagamentiSospesi As Boolean = False, Optional ByVal bolEscludiDivisioneConti As Boolean = True) As DataTable
        Dim sSQL As String = String.Empty
        ' The window starts TipologiaReport days before today; for example, 7 gives a start date
        ' seven days back.
        Dim dataInizioReport As Date = FormatDateTime(Today.AddDays(-CInt(My.Settings.TipologiaReport)), DateFormat.ShortDate)
        Dim dataFineReport As Date = FormatDateTime(Today, DateFormat.ShortDate)


        ' Groups sales lines per article, computing the average sale price, total quantity, cost
        ' as quantity times purchase price, and revenue; the right outer join keeps lines whose
        ' article has no match.
        sSQL = "SELECT Categorie.Descrizione AS Categoria, Documenti_Item.id_art, Documenti_Item.Articolo, Documenti_Item.Descrizione, Articoli.UM, " & _
            " AVG(Documenti_Item.Prezzo) AS Prezzo, AVG(Articoli.PrezzoA) AS PrezzoA, SUM(Documenti_Item.Quantita) AS tQnt, SUM(Documenti_Item.Quantita*Articoli.PrezzoA) AS tImportoA, SUM(Documenti_Item.Importo) AS tImportoV " & _
            " FROM Categorie INNER JOIN Articoli On Categorie.Id_sys = Articoli.Id_sca RIGHT OUTER JOIN Documenti " & _
            " INNER JOIN Documenti_Item ON Documenti.id_sys = Documenti_Item.id_rif ON Articoli.Id_sys = Documenti_Item.id_art" & _
            " WHERE (NOT Documenti_Item.Articolo Like '%doc. fisc.%') AND (Not Documenti_Item.Articolo LIKE '%PASTO COMPLETO%') "
        ' Only lines with a positive amount are counted.
        sSQL += " AND Documenti_Item.Importo>0"
        ' With a setting of 0 both dates are today, so the end moves to tomorrow and the window
        ' runs from 05:00 today to 05:00 tomorrow. Otherwise it ends at 05:00 today.
        If dataInizioReport = dataFineReport Then
            dataFineReport = dataFineReport.AddDays(1)
            sSQL += " AND (CAST(CAST(Documenti.Data  + ' ' + Documenti.Ora as DATETIME) AS datetime) >= '" & dataInizioReport & " 05:00')"
            sSQL += " AND (CAST(CAST(Documenti.Data  + ' ' + Documenti.Ora as DATETIME) AS datetime) <= '" & dataFineReport & " 05:00')"
        Else
            sSQL += " AND (CAST(CAST(Documenti.Data  + ' ' + Documenti.Ora as DATETIME) AS datetime) >= '" & dataInizioReport & " 05:00')"
            sSQL += " AND (CAST(CAST(Documenti.Data  + ' ' + Documenti.Ora as DATETIME) AS datetime) <= '" & dataFineReport & " 05:00')"
        End If
        ' Documents of types FAC, ODA and NCV are left out.
        sSQL += " AND Documenti.tipoDocumento<>'FAC'"
        sSQL += " AND Documenti.tipoDocumento<>'ODA'"
        sSQL += " AND Documenti.tipoDocumento<>'NCV'"
        If Not bolEscludiDivisioneConti Then
            sSQL += " AND (Documenti_Item.id_art<>0) AND (Documenti_item.Articolo<>'DIVISIONE CONTI')"
        End If

        sSQL += " GROUP BY Categorie.Descrizione, Documenti_Item.id_art, Documenti_Item.Articolo, " & _
            " Documenti_Item.Descrizione, " & _
            " Articoli.UM "
        ' Category must be the first sort key, because the header logic in ReportVendutoArticoli
        ' relies on it; within each category, articles are sorted by quantity, highest first.
        sSQL += " ORDER BY Categorie.Descrizione, tQnt DESC, Documenti_Item.Articolo"


        Return getDataTable(sSQL, "Table", False)
    End Function
End Module
