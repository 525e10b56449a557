''' <summary>Entry point of the tests' child process: runs the program's own Sub Main with its
''' dialogs answered, for the paths that end the process (args(0) names the scenario).</summary>
Friend Module Driver

    Sub Main(args As String())
        Settings.Reset()
        If args(0) = "start" Then
            Dim a As New Answerer(Answerer.OnForm(Of frmMSQLConfig)(Sub(f) Answerer.Click(f.btnAnnulla)), Answerer.Box("OK"))
        Else
            Configure("POSMASTER", args(1))
            Dim stopIt = Answerer.OnForm(Of frmSync)(Sub(f) Answerer.Click(f.mnuStop))
            Dim a As New Answerer(stopIt, Answerer.Box("No"), Answerer.OnForm(Of frmSync)(Sub(f) Console.WriteLine("still running")), stopIt, Answerer.Box("Yes"))
        End If
        mdlGeneral.Main()
    End Sub

End Module
