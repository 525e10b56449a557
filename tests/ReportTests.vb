Imports System.Threading
Imports OfficeOpenXml

''' <summary>Job 5: the e-mailed sales report.</summary>
Public Class ReportTests

    ''' <summary>
    ''' Mail files are read from mail/new under STUB_DIR, or under the default folder when that
    ''' variable is unset.
    ''' </summary>
    Private ReadOnly MailDir As String = Path.Combine(If(Environment.GetEnvironmentVariable("STUB_DIR"), "/tmp/eldelor-stubs"), "mail", "new")

    ''' <summary>Margherita (0.2 kg of Mozzarella at 8 each) sold 15 times today
    ''' and 4 times five days ago, in category PIZZE.</summary>
    Private Sub SalesData()
        ' Worked numbers: today 15 pizzas × 0.2 kg = 3.00 kg of mozzarella, at 8 that is 24. Sales
        ' are 15 × 6.5 = 97.50, and purchases are 15 × PrezzoA 2 = 30. The 4 sales five days ago
        ' must not count.
        ClearRemote()
        Configure("POSMASTER", MakeTill())
        Remote("INSERT INTO Categorie (Descrizione, id_rif) VALUES ('PIZZE', 0)")
        Dim cat As Object = Remote("SELECT id_sys FROM Categorie").Rows(0)(0)
        Remote("INSERT INTO Articoli (Articolo, id_sca, PrezzoA, UM) VALUES ('MARGHERITA', " & cat & ", 2, 'PZ'); INSERT INTO Articoli (Articolo, id_sca, PrezzoA, UM) VALUES ('MOZZARELLA', " & cat & ", 8, 'KG')")
        Dim pizza As Object = Remote("SELECT id_sys FROM Articoli WHERE Articolo='MARGHERITA'").Rows(0)(0)
        Dim mozzarella As Object = Remote("SELECT id_sys FROM Articoli WHERE Articolo='MOZZARELLA'").Rows(0)(0)
        Remote("INSERT INTO Articoli_Legami_Scarico (id_rif, id_art, Quantita, Um, Prezzo) VALUES (" & pizza & ", " & mozzarella & ", 0.2, 'KG', 8)")
        For Each sale In {New With {.Day = Today, .Qnt = 15}, New With {.Day = Today.AddDays(-5), .Qnt = 4}}
            ' Dates go in as dd/MM/yyyy text and totals in invariant culture, so 97.5 reaches the
            ' SQL with a decimal point whatever the thread culture.
            Remote("INSERT INTO Documenti (Data, Ora, tipoDocumento, Totale) VALUES ('" & sale.Day.ToString("dd/MM/yyyy") & "', '20:00', 'SCO', " & (sale.Qnt * 6.5).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
            ' max(id_sys) picks the document just inserted, which the item row is then tied to.
            Dim doc As Object = Remote("SELECT max(id_sys) FROM Documenti").Rows(0)(0)
            Remote("INSERT INTO Documenti_Item (id_rif, id_art, Articolo, Quantita, Prezzo, Importo) VALUES (" & doc & ", " & pizza & ", 'MARGHERITA', " & sale.Qnt & ", 6.5, " & (sale.Qnt * 6.5).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
        Next
        OpenRemoteConnection()
        Settings.TipologiaReport = 0
    End Sub

    <Fact>
    Public Sub ReportTables_CountTodaysBusinessDayOnly()
        SalesData()
        Dim distinta As DataRow = ReportDistinteBase().Rows.Cast(Of DataRow)().Single()
        ' The expected texts use a decimal comma, as the report tables format them.
        Assert.Equal("MOZZARELLA|3,00|KG", distinta("Articolo") & "|" & distinta("QntTotale") & "|" & distinta("UM"))
        Assert.Contains("24,000", CStr(distinta("PrezzoTotale")))
        Dim venduto As List(Of DataRow) = ReportVendutoArticoli().Rows.Cast(Of DataRow)().ToList()
        ' Rows come as a category line, then its articles, then TOTALI. A total of 15 rather than
        ' 19 shows that only today's sales were counted.
        Assert.Equal("PIZZE|15", venduto(0)("Descrizione") & "|" & venduto(0)("Totale"))
        Assert.Equal("MARGHERITA|15,000|30,00", venduto(1)("Descrizione") & "|" & venduto(1)("Totale") & "|" & venduto(1)("ImportoA"))
        Assert.Contains("97,50", CStr(venduto(1)("ImportoV")))
        Assert.Equal("TOTALI|15", venduto.Last()("Descrizione") & "|" & venduto.Last()("Totale"))
    End Sub

    <Fact>
    Public Sub ReportThread_AtTheChosenTimeMailsTheWorkbook()
        SalesData()
        ' In the last ten seconds of a minute the test sleeps into the next minute. At second 55
        ' it waits 6 s, so the HH:mm set below still matches while the worker runs.
        If Now.Second > 50 Then Thread.Sleep((61 - Now.Second) * 1000)
        Settings.InviaReport = True
        Settings.EmailInvioReport = "titolare@example.org"
        ' Weekday counts Sunday as 1. This maps Sunday to 7 and shifts the rest down, so Wednesday
        ' (4) becomes 3 and the list names today on a Monday-first scale.
        Settings.GiorniInvioReport = (If(Weekday(Today) = 1, 7, Weekday(Today) - 1)).ToString() & ";"
        Settings.OrarioInvioReport = Now.ToString("HH:mm")
        m_SyncTimerReportMilliseconds = Integer.MaxValue
        ' The mail folder may not exist yet, in which case the count before starts at 0.
        Dim before As Integer = If(Directory.Exists(MailDir), Directory.GetFiles(MailDir).Length, 0)
        Using f As New frmSync
            ' Waits up to 60 s for a log line starting with Report inviato or Errore, while the
            ' worker runs on a background thread.
            RunWorker(f, "sincInitReport", "Report inviato", "Errore")
            Assert.Equal("Report inviato con successo!", f.dgLog.Rows(0).Cells(1).Value)
        End Using
        Dim mail As String = File.ReadAllText(Directory.GetFiles(MailDir).OrderBy(Function(m) File.GetLastWriteTime(m)).Last())
        Assert.Equal(before + 1, Directory.GetFiles(MailDir).Length)
        Assert.Contains("titolare@example.org", mail)
        Assert.Contains("Invio Report Vendite", mail)
        ' The workbook is the newest Export_*.xlsx in the temp folder that Configure set, and the
        ' mail must name it.
        Dim xlsx As String = Directory.GetFiles(m_Local_Dir_Temp, "Export_*.xlsx").OrderBy(Function(x) File.GetLastWriteTime(x)).Last()
        Assert.Contains(Path.GetFileName(xlsx), mail)
        Using p As New ExcelPackage(New FileInfo(xlsx))
            Assert.Equal({"DistintaBase", "VendutoArticoli"}, p.Workbook.Worksheets.Select(Function(w) w.Name).ToArray())
            ' EPPlus counts rows and columns from 1, so cell (2,2) is the second column of the row
            ' under the first.
            Assert.Equal("MOZZARELLA", p.Workbook.Worksheets("DistintaBase").Cells(2, 2).Value)
        End Using
    End Sub

    <Fact>
    Public Sub ReportSwitchedOff_StartsNoThread()
        ' With InviaReport False, one tick invoked through reflection must disable the timer and
        ' leave trdCloudReport unset.
        Configure("POSMASTER", MakeTill())
        Settings.InviaReport = False
        Using f As New frmSync
            f.tTimerReport.Enabled = True
            GetType(frmSync).GetMethod("tTimerReport_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
            Assert.False(f.tTimerReport.Enabled)
            Assert.Null(GetType(frmSync).GetField("trdCloudReport", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
        End Using
    End Sub

End Class
