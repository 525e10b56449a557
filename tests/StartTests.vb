''' <summary>Job 1 (start) and job 6 (tray menu).</summary>
Public Class StartTests

    ''' <summary>
    ''' Runs this test assembly as a program under mono, from the assembly's own folder, with each
    ''' argument wrapped in double quotes so a till path with spaces stays one argument. It returns
    ''' everything the run wrote to standard output.
    ''' </summary>
    Private Function RunDriver(ParamArray args() As String) As String
        Dim exe As String = New Uri(GetType(StartTests).Assembly.CodeBase).LocalPath
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Path.GetDirectoryName(exe)}
        Using p As Process = Process.Start(psi)
            ' The output is read to its end before waiting, so the child never blocks on a full
            ' output pipe while the test waits on it.
            Dim output As String = p.StandardOutput.ReadToEnd()
            ' The run gets 60000 ms, one minute, to end before the test fails.
            Assert.True(p.WaitForExit(60000), "the program did not end")
            Return output
        End Using
    End Function

    <Fact>
    Public Sub Start_WithoutConfiguration_OpensTheDialogThenSaysSoAndEnds()
        ' "start" is passed with no till path, so the run has no configuration to find.
        Dim output As String = RunDriver("start")
        Assert.Contains("nessuna configurazione per il software", output)
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Assert.True(Directory.Exists(Path.Combine(dir, "temp")) AndAlso Directory.Exists(Path.Combine(dir, "log")))
    End Sub

    <Fact>
    Public Sub Start_WithATill_StartsTheTimers()
        Configure("POSMASTER", MakeTill())
        Dim f As New frmSync
        f.Show()
        ' Showing the form must be enough to enable both timers.
        Assert.True(f.tTimer.Enabled AndAlso f.tTimerReport.Enabled)
        ' The log grid's second cell holds the message text, and the load message is its first
        ' row.
        Assert.Equal("Load Service Sync Cloud", f.dgLog.Rows(0).Cells(1).Value)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub TrayMenu_AdministrationShowsTheLogAndCloseHidesIt()
        Configure("POSMASTER", MakeTill())
        Dim f As New frmSync
        f.Show()
        ' The form is hidden first, so only the tray menu item can make it visible again.
        f.Hide()
        Answerer.Click(f.mnuGestione)
        Assert.True(f.Visible)
        Answerer.Click(f.btnClose)
        Assert.False(f.Visible)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub TrayMenu_StopAsksAndEndsOnlyOnYes()
        ' The output must hold both the stop question and "still running", so the process kept
        ' going after it asked.
        Dim output As String = RunDriver("stop", MakeTill())
        Assert.Contains("interrompere il servizio", output)
        Assert.Contains("still running", output)
    End Sub

End Class
