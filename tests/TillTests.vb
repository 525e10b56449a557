''' <summary>The till's databases through the OleDb stand-in.</summary>
Public Class TillTests

    ''' <summary>
    ''' Training.mdb is not made by MakeTill, so it is created here from the PosMaster schema
    ''' script.
    ''' </summary>
    <Fact>
    Public Sub OpenConnectionPosMaster_OpensMainTrainingCancellationAndRefundDatabases()
        Dim till As String = MakeTill()
        Configure("POSMASTER", till)
        MSQL_FileTraining = Path.Combine(till, "Training.mdb")
        Stubs.Till(MSQL_FileTraining, File.ReadAllText(Path.Combine(Root, "stubs", "PosMaster", "PosMaster.sql")))
        Try
            Assert.True(OpenConnectionPosMaster("POSMASTER"))
            For Each c In {oConnPM, oConnPMTraining, oConnPMCancellazioni, oConnPMStorni}
                Assert.Equal(ConnectionState.Open, c.State)
            Next
        Finally
            ' This runs even when an assertion fails, so no connection stays open for the next
            ' test.
            CloseConnectionPosMaster()
        End Try
    End Sub

End Class
