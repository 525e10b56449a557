''' <summary>Job 3 for the tills on a local SQL Server (PosBy, PosMasterSQL), reached through the
''' OLE DB provider SQLNCLI11 and the SQL Server stand-in's PosBy catalog.</summary>
Public Class SqlTillTests

    Private Sub PassWith(type As String, marker As String)
        ClearRemote()
        ClearRemote("PosBy")
        Remote(File.ReadAllText(Path.Combine(Root, "tests", "Data", "till-data.sql")), "PosBy")
        Dim till As String = MakeTill(Path.Combine("Dati", "unused.mdb"))
        File.WriteAllText(Path.Combine(till, marker), "")
        FillTill(till, Path.Combine("Dati", "unused.mdb"))
        For Each f As String In {"SetSale.dat", "MappaTavoli.dat"}
            File.Copy(Path.Combine(till, "Settings", f), Path.Combine(till, "Dati", If(f = "MappaTavoli.dat", "MappaSale.dat", f)))
        Next
        Configure(type, till)
        MSQL_LocalServer = SqlServer
        MSQL_LocalDatabase = "PosBy"
        MSQL_LocalUser = "sa"
        MSQL_LocalPassword = "test"
        Using f As New frmSync
            Assert.True(SyncPass(f))
        End Using
        Assert.Equal(3, Remote("SELECT * FROM Articoli").Rows.Count)
        Assert.Equal("SALA,ASPORTO", String.Join(",", Remote("SELECT nome FROM Sale ORDER BY codice").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        Assert.Equal("14,50|-6,50", String.Join("|", Remote("SELECT Totale FROM Documenti ORDER BY numero").Rows.Cast(Of DataRow)().Select(Function(r) CDec(r(0)).ToString("0.00"))))
        Assert.Equal(1, Remote("SELECT * FROM LogCancellazioni").Rows.Count)
        Assert.Equal(1, Remote("SELECT Trasferito FROM DocumentiTesta WHERE IDChiusura=1", "PosBy").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PosBy_OnePass()
        PassWith("POSBY", "Posby.bag")
    End Sub

    <Fact>
    Public Sub PosMasterSQL_OnePass()
        PassWith("POSMASTERSQL", "POSMaster3.bag")
    End Sub

End Class
