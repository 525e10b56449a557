''' <summary>Job 2: the configuration dialog.</summary>
Public Class ConfigTests

    Private Sub SaveSettings(type As String, keyPos As String)
        Configure(type, "/tmp/till")
        Settings.KeyPOS = keyPos
        Settings.FileTraining = "/tmp/till/Training.mdb"
        Settings.MSQLVersion = "0"
        Settings.InviaReport = True
        Settings.EmailInvioReport = "report@example.org"
        Settings.OrarioInvioReport = "21:30"
        Settings.GiorniInvioReport = "1;3;7;"
        Settings.TipologiaReport = 2
        Settings.PosBySQLServer = "127.0.0.1,1"
        Settings.PosBySQLDB = "PosBy"
        Settings.PosBySQLUser = "sa"
        Settings.PosBySQLPassword = "pw"
    End Sub

    <Fact>
    Public Sub Save_KeepsEverySettingAndTheTypeInUpperCase()
        SaveSettings("POSMASTER", "POS1")
        Dim loaded As String = Nothing
        ' The steps run in order on the dialog's own message loop while ShowDialog blocks. The
        ' lambda reads what the dialog loaded, edits the key, moves the report combo and clicks
        ' save, then Box("OK") closes the box that follows and records its text.
        Dim a As New Answerer(Answerer.OnForm(Of frmMSQLConfig)(Sub(f)
                                                                    ' With the day list 1;3;7; the expected TrueFalse
                                                                    ' shows Mercoledi ticked and Martedi clear.
                                                                    loaded = f.txtFileTraining.Text & "|" & f.txtPathApp.Text & "|" & f.txtOrarioInvio.Text & "|" & f.chkMercoledi.Checked & f.chkMartedi.Checked
                                                                    f.txtKeyPos.Text = "POS2"
                                                                    ' Moving the combo to 0 and back to 1 makes its
                                                                    ' selection change twice. The assertions below
                                                                    ' require InviaReport to be still True and the
                                                                    ' remote server untouched afterwards.
                                                                    f.cmbInviaReport.SelectedIndex = 0
                                                                    f.cmbInviaReport.SelectedIndex = 1
                                                                    Answerer.Click(f.btnsalva)
                                                                End Sub), Answerer.Box("OK"))
        Using f As New frmMSQLConfig
            ' OK comes back only if the save closes the dialog itself.
            Assert.Equal(DialogResult.OK, f.ShowDialog())
        End Using
        Assert.Equal("/tmp/till/Training.mdb|/tmp/till|21:30|TrueFalse", loaded)
        Assert.Equal("/tmp/till/Training.mdb", Settings.FileTraining)
        Assert.Equal("POSMASTER", Settings.ImportType)
        ' The module variable m_ImportType must follow the saved type as well as Settings.
        Assert.Equal("POSMASTER", m_ImportType)
        Assert.Equal("POS2", Settings.KeyPOS)
        Assert.Equal("1;3;7;", Settings.GiorniInvioReport)
        Assert.True(Settings.InviaReport)
        Assert.Equal(2, Settings.TipologiaReport)
        Assert.Equal("PosBy", Settings.PosBySQLDB)
        ' The saved remote server outlives the version presets and the report combos.
        Assert.Equal(SqlServer & "|syncuser|test", Settings.MSQLRemoteServer & "|" & Settings.MSQLRemoteUser & "|" & Settings.MSQLRemotePassword)
    End Sub

    <Fact>
    Public Sub Save_RefusesAnEmptyRequiredField()
        ' With type POSBY and an empty PosBySQLUser, save must show the warning, Box("OK") closes
        ' it and Annulla leaves. The setting stays empty, so nothing was written.
        SaveSettings("POSBY", "POS1")
        Settings.PosBySQLUser = ""
        Dim a As New Answerer(Answerer.OnForm(Of frmMSQLConfig)(Sub(f) Answerer.Click(f.btnsalva)), Answerer.Box("OK"),
                              Answerer.OnForm(Of frmMSQLConfig)(Sub(f) Answerer.Click(f.btnAnnulla)))
        ' Messages is shared by every Answerer and every test, so it is cleared to count only this
        ' dialog's boxes.
        Answerer.Messages.Clear()
        Using f As New frmMSQLConfig
            f.ShowDialog()
        End Using
        Assert.Equal({"Attenzione, compilare i dati del form!"}, Answerer.Messages)
        Assert.Equal("POSBY", Settings.ImportType)
        Assert.Equal("", Settings.PosBySQLUser)
    End Sub

    <Fact>
    Public Sub Save_WithoutTrainingFileAsksFirst()
        ' An empty training file makes save ask first. Answering No keeps the dialog open until
        ' Annulla, so ShowDialog must not return OK, and exactly one box, naming Training, must
        ' appear.
        SaveSettings("RISTOQUICK", "POS1")
        Settings.FileTraining = ""
        Dim a As New Answerer(Answerer.OnForm(Of frmMSQLConfig)(Sub(f) Answerer.Click(f.btnsalva)), Answerer.Box("No"),
                              Answerer.OnForm(Of frmMSQLConfig)(Sub(f) Answerer.Click(f.btnAnnulla)))
        Answerer.Messages.Clear()
        Using f As New frmMSQLConfig
            Assert.NotEqual(DialogResult.OK, f.ShowDialog())
        End Using
        Assert.Contains("Training", Answerer.Messages.Single())
    End Sub

    <Fact>
    Public Sub TypeCombo_SetsTheFolderDefaultAndEnablesThePosByFields()
        SaveSettings("POSMASTER", "POS1")
        ' Show is modeless, so no Answerer is needed. For POSMASTER the PosBy server field starts
        ' disabled, and index 2 of the type combo must set the folder to C:\Posby and enable it.
        Using f As New frmMSQLConfig
            f.Show()
            Assert.False(f.txtPosByServer.Enabled)
            f.cmbTipoSync.SelectedIndex = 2
            Assert.Equal("C:\Posby", f.txtPathApp.Text)
            Assert.True(f.txtPosByServer.Enabled)
        End Using
    End Sub

End Class
