''' <summary>
''' A settings dialog for synchronization: Load copies saved values from My.Settings into the
''' controls, the save button checks the required fields, writes them back, saves, and copies the
''' main values into program-wide variables such as m_ImportType and the MSQL_ fields. The two
''' combo-box handlers overwrite dependent fields with per-choice defaults whenever the selection
''' changes, so Load must read saved values after changing each combo. Alt+F10 and Alt+F12 unlock a
''' database-clearing button and the remote credential fields. The connection test pushes the
''' current, possibly unsaved, remote fields into the same program-wide variables before calling
''' OpenRemoteConnection.
''' </summary>
Public Class frmMSQLConfig

    ''' <summary>
    ''' Handles keys on the form itself. The changes last until the form closes, except that
    ''' choosing version index 0 or 3 masks the server field again.
    ''' </summary>
    Private Sub frmMSQLConfig_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' `=` binds tighter than `And`, so this is a Boolean And of e.Alt and the key comparison;
        ' both sides are always evaluated.
        If e.Alt And e.KeyCode = Keys.F10 Then
            btnSvuotaDB.Visible = True
        End If

        If e.Alt And e.KeyCode = Keys.F12 Then
            txtRemoteServer.PasswordChar = ""
            txtRemotePassword.PasswordChar = ""
            txtRemoteUser.PasswordChar = ""

            ' No other code in this form clears ReadOnly on these three fields.
            txtRemoteServer.ReadOnly = False
            txtRemotePassword.ReadOnly = False
            txtRemoteUser.ReadOnly = False
        End If

    End Sub

    Private Sub frmMSQLConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every failing line below is skipped and the next one runs, so Load never stops early,
        ' and a control whose assignment fails keeps whatever value it already had.
        On Error Resume Next

        lblPC.Text = My.Computer.Name

        ' Setting Text selects the matching item and raises cmbTipoSync_SelectedIndexChanged,
        ' which overwrites txtPathApp with a default. The saved path is therefore loaded after
        ' this line.
        cmbTipoSync.Text = My.Settings.ImportType

        ' An empty saved type leaves the combo blank. Selecting index 0 then raises the type
        ' handler, which fills index 0's label and path defaults before the saved path below
        ' replaces them.
        If cmbTipoSync.Text = String.Empty Then
            cmbTipoSync.SelectedIndex = 0
        End If

        txtKeyPos.Text = My.Settings.KeyPOS
        ' This replaces the default path just written by the type handler. If the saved path is
        ' empty, the field stays blank until the per-type checks further down refill it.
        txtPathApp.Text = My.Settings.MSQLServer
        txtFileTraining.Text = My.Settings.FileTraining

        ' Going from -1 to 0 always raises cmbVersione_SelectedIndexChanged, which writes the
        ' version's preset server, user and password; the saved values read below replace them,
        ' and the presets stay only for fields never saved. A saved index outside 0-3 throws, and
        ' On Error Resume Next then leaves index 0.
        cmbVersione.SelectedIndex = 0
        cmbVersione.SelectedIndex = Val(My.Settings.MSQLVersion)

        ' Saved remote values replace the version presets even when they are empty. Blank fields
        ' are refilled by the checks after the per-type blocks.
        txtRemoteServer.Text = My.Settings.MSQLRemoteServer
        txtRemoteUser.Text = My.Settings.MSQLRemoteUser
        txtRemotePassword.Text = My.Settings.MSQLRemotePassword
        txtRemoteDatabase.Text = My.Settings.MSQLRemoteDB

        'POSBY SQL
        txtPosByServer.Text = My.Settings.PosBySQLServer
        txtPosByDataBase.Text = My.Settings.PosBySQLDB
        txtPosByUser.Text = My.Settings.PosBySQLUser
        txtPosByPassword.Text = My.Settings.PosBySQLPassword

        'INVIO REPORT
        If My.Settings.InviaReport = False Then
            ' The report combo stores the Boolean as an index: 0 for False and 1 for True. The
            ' save button maps it back the same way.
            cmbInviaReport.SelectedIndex = 0
        Else
            cmbInviaReport.SelectedIndex = 1
        End If
        txtEmailInvio.Text = My.Settings.EmailInvioReport
        txtOrarioInvio.Text = My.Settings.OrarioInvioReport

        ' The saved number is used directly as an index. An out-of-range value throws, and the
        ' line is skipped.
        cmbTipoRepot.SelectedIndex = My.Settings.TipologiaReport

        ' The days are stored as digits 1 to 7, each followed by ";", in the same order as the
        ' checkboxes are tested on save. For example, "1;3;5;" ticks the first, third and fifth
        ' boxes. Every token is a single digit plus ";", so no digit can match inside another.
        If My.Settings.GiorniInvioReport.Contains("1;") Then
            chkLunedi.Checked = True
        Else
            chkLunedi.Checked = False
        End If

        If My.Settings.GiorniInvioReport.Contains("2;") Then
            chkMartedi.Checked = True
        Else
            chkMartedi.Checked = False
        End If

        If My.Settings.GiorniInvioReport.Contains("3;") Then
            chkMercoledi.Checked = True
        Else
            chkMercoledi.Checked = False
        End If

        If My.Settings.GiorniInvioReport.Contains("4;") Then
            chkGiovedi.Checked = True
        Else
            chkGiovedi.Checked = False
        End If

        If My.Settings.GiorniInvioReport.Contains("5;") Then
            chkVenerdi.Checked = True
        Else
            chkVenerdi.Checked = False
        End If

        If My.Settings.GiorniInvioReport.Contains("6;") Then
            chkSabato.Checked = True
        Else
            chkSabato.Checked = False
        End If

        If My.Settings.GiorniInvioReport.Contains("7;") Then
            chkDomenica.Checked = True
        Else
            chkDomenica.Checked = False
        End If

        ' The save button stores the type upper-cased, so these checks compare with ToUpper. Each
        ' block sets the label and supplies a default path only when the saved path was empty.
        If cmbTipoSync.Text.ToUpper = "POSMASTER" Then
            lblLocalServer.Text = "Cartella installazione PosMaster"

            If txtPathApp.Text = String.Empty Then
                txtPathApp.Text = "C:\POSmaster3"
            End If
        End If

        If cmbTipoSync.Text.ToUpper = "RISTOQUICK" Then
            lblLocalServer.Text = "Cartella installazione RistoQuick"

            If txtPathApp.Text = String.Empty Then
                txtPathApp.Text = "C:\RistoQuick"
            End If
        End If

        If cmbTipoSync.Text.ToUpper = "POSSQLSERVER" Then
            lblLocalServer.Text = "Stringa connessione SQL SERVER"

            If txtPathApp.Text = String.Empty Then
                txtPathApp.Text = "C:\POSBY"
            End If
        End If

        If cmbTipoSync.Text.ToUpper = "POSMASTERSQL" Then
            lblLocalServer.Text = "Stringa connessione SQL SERVER"

            If txtPathApp.Text = String.Empty Then
                txtPathApp.Text = "C:\POSmaster3"
            End If
        End If

        ' These fallbacks equal version index 0's preset in cmbVersione_SelectedIndexChanged. A
        ' blank field therefore gets index 0's values even when another version is selected.
        If txtRemoteServer.Text = String.Empty Then
            txtRemoteServer.Text = "203.0.113.10,1793"
        End If

        If txtRemoteDatabase.Text = String.Empty Then
            txtRemoteDatabase.Text = "ZenlenorLive"
        End If

        If txtRemoteUser.Text = String.Empty Then
            txtRemoteUser.Text = "syncuser"
        End If

        If txtRemotePassword.Text = String.Empty Then
            txtRemotePassword.Text = "<REMOTE_PASSWORD_1>"
        End If
        ' The import-operators option exists only for version index 1. For any other version it is
        ' hidden and unchecked, and the save button writes False.
        If cmbVersione.SelectedIndex = 1 Then
            chkImportOperatori.Visible = True
            chkImportOperatori.Checked = My.Settings.ImportOperatori
        Else
            chkImportOperatori.Visible = False
            chkImportOperatori.Checked = False

        End If

    End Sub

    ''' <summary>
    ''' Closes without writing any setting and without setting DialogResult.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsalva.Click

        ' Set by any empty required field. Every check still runs, so focus lands on the last
        ' failing field in this order. For example, with both the key and the remote user empty,
        ' focus ends on txtRemoteUser.
        Dim mControlla As Boolean = False

        On Error Resume Next
        If cmbTipoSync.Text = String.Empty Then
            mControlla = True
            cmbTipoSync.Focus()
        End If

        If txtKeyPos.Text = String.Empty Then
            mControlla = True
            txtKeyPos.Focus()
        End If

        If txtPathApp.Text = String.Empty Then
            mControlla = True
            txtPathApp.Focus()
        End If

        ' The PosBy credentials are required only when the type text, upper-cased, is POSBY or
        ' POSMASTERSQL.
        If cmbTipoSync.Text.ToUpper = "POSBY" Or cmbTipoSync.Text.ToUpper = "POSMASTERSQL" Then
            If txtPosByServer.Text = String.Empty Then
                mControlla = True
                txtPosByServer.Focus()
            End If

            If txtPosByDataBase.Text = String.Empty Then
                mControlla = True
                txtPosByDataBase.Focus()
            End If

            If txtPosByUser.Text = String.Empty Then
                mControlla = True
                txtPosByUser.Focus()
            End If

            If txtPosByPassword.Text = String.Empty Then
                mControlla = True
                txtPosByPassword.Focus()
            End If

        End If

        If txtRemoteServer.Text = String.Empty Then
            mControlla = True
            txtRemoteServer.Focus()
        End If

        If txtRemoteDatabase.Text = String.Empty Then
            mControlla = True
            txtRemoteDatabase.Focus()
        End If

        If txtRemoteUser.Text = String.Empty Then
            mControlla = True
            txtRemoteUser.Focus()
        End If

        If txtRemotePassword.Text = String.Empty Then
            mControlla = True
            txtRemotePassword.Focus()
        End If

        ' Leaves before anything is written, so a rejected form changes no setting.
        If mControlla = True Then
            MsgBox("Attenzione, compilare i dati del form!", vbExclamation, " ")
            Exit Sub
        End If

        ' The training file is optional, but leaving it empty needs a Yes; No returns to the field
        ' without saving.
        If txtFileTraining.Text = String.Empty Then
            If MsgBox("Attenzione, vuoi continuare senza l'importaziomne dei Training?", vbQuestion + vbYesNo, " ") = vbNo Then
                txtFileTraining.Focus()
                Exit Sub
            End If
        End If

        ' Stored upper-cased, which is why Load and the checks above compare with ToUpper.
        My.Settings.ImportType = cmbTipoSync.Text.ToUpper
        My.Settings.KeyPOS = txtKeyPos.Text

        My.Settings.MSQLServer = txtPathApp.Text
        My.Settings.FileTraining = txtFileTraining.Text

        My.Settings.MSQLRemoteServer = txtRemoteServer.Text
        My.Settings.MSQLRemoteUser = txtRemoteUser.Text
        My.Settings.MSQLRemotePassword = txtRemotePassword.Text
        My.Settings.MSQLRemoteDB = txtRemoteDatabase.Text
        ' The index is stored here and read back in Load through Val.
        My.Settings.MSQLVersion = cmbVersione.SelectedIndex

        'POSBY SQLSERVER
        My.Settings.PosBySQLServer = txtPosByServer.Text
        My.Settings.PosBySQLDB = txtPosByDataBase.Text
        My.Settings.PosBySQLUser = txtPosByUser.Text
        My.Settings.PosBySQLPassword = txtPosByPassword.Text

        'INVIO REPORT
        If cmbInviaReport.SelectedIndex = 0 Then
            My.Settings.InviaReport = False
        Else
            My.Settings.InviaReport = True
        End If
        My.Settings.EmailInvioReport = txtEmailInvio.Text
        My.Settings.OrarioInvioReport = txtOrarioInvio.Text
        My.Settings.TipologiaReport = cmbTipoRepot.SelectedIndex
        ' Built in the format that Load parses. For example, ticking the first and fifth boxes
        ' gives "1;5;", and ticking none gives an empty string.
        Dim mGiorniInvio As String = String.Empty

        If chkLunedi.Checked = True Then
            mGiorniInvio = mGiorniInvio & "1;"
        End If
        If chkMartedi.Checked = True Then
            mGiorniInvio = mGiorniInvio & "2;"
        End If
        If chkMercoledi.Checked = True Then
            mGiorniInvio = mGiorniInvio & "3;"
        End If
        If chkGiovedi.Checked = True Then
            mGiorniInvio = mGiorniInvio & "4;"
        End If
        If chkVenerdi.Checked = True Then
            mGiorniInvio = mGiorniInvio & "5;"
        End If
        If chkSabato.Checked = True Then
            mGiorniInvio = mGiorniInvio & "6;"
        End If
        If chkDomenica.Checked = True Then
            mGiorniInvio = mGiorniInvio & "7;"
        End If
        My.Settings.GiorniInvioReport = mGiorniInvio

        If cmbVersione.SelectedIndex = 1 Then
            My.Settings.ImportOperatori = chkImportOperatori.Checked
            chkImportOperatori.Visible = True
        Else
            My.Settings.ImportOperatori = False
        End If

        ' Persists every value assigned above in one call. Nothing is saved if execution stops
        ' before this line.
        My.Settings.Save()

        ' Copies the new values into the program-wide variables, so code that reads them sees the
        ' change now, even though the message still asks for a restart.
        m_ImportType = cmbTipoSync.Text.ToUpper
        m_KeyPos = txtKeyPos.Text
        MSQL_Server = txtPathApp.Text
        MSQL_FileTraining = txtFileTraining.Text
        MSQL_RemoteServer = txtRemoteServer.Text
        MSQL_RemoteUser = txtRemoteUser.Text
        MSQL_RemotePassword = txtRemotePassword.Text
        MSQL_RemoteDatabase = txtRemoteDatabase.Text

        MsgBox("Configurazione salvata con successo." & vbNewLine & vbNewLine & "Riavviare l'applicazione per gli aggiornamenti eseguiti.", vbInformation, " ")

        ' Only a successful save sets OK. For a form shown with ShowDialog this also closes it,
        ' and the caller can tell a save from a cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    ''' <summary>
    ''' Runs on every index change, including the changes Load makes, and overwrites the path with
    ''' the type's default. Indexes 2 and 3 enable the PosBy credential fields, and 0 and 1 disable
    ''' them. With no selection (-1), nothing changes.
    ''' </summary>
    Private Sub cmbTipoSync_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoSync.SelectedIndexChanged
        If cmbTipoSync.SelectedIndex = 0 Then
            lblLocalServer.Text = "Cartella installazione PosMaster"
            txtPathApp.Text = "C:\POSmaster3"
            'POSBY
            txtPosByServer.Enabled = False
            txtPosByDataBase.Enabled = False
            txtPosByUser.Enabled = False
            txtPosByPassword.Enabled = False
        End If
        If cmbTipoSync.SelectedIndex = 1 Then
            lblLocalServer.Text = "Cartella installazione RistoQuick"
            txtPathApp.Text = "C:\RistoQuick"
            txtPosByServer.Enabled = False
            txtPosByDataBase.Enabled = False
            txtPosByUser.Enabled = False
            txtPosByPassword.Enabled = False
        End If
        If cmbTipoSync.SelectedIndex = 2 Then
            lblLocalServer.Text = "Cartella installazione PosBy"
            txtPathApp.Text = "C:\Posby"
            'POSBY
            txtPosByServer.Enabled = True
            txtPosByDataBase.Enabled = True
            txtPosByUser.Enabled = True
            txtPosByPassword.Enabled = True
        End If
        If cmbTipoSync.SelectedIndex = 3 Then
            lblLocalServer.Text = "Cartella installazione PosMasterSQL"
            txtPathApp.Text = "C:\POSmaster3"
            'POSBY
            txtPosByServer.Enabled = True
            txtPosByDataBase.Enabled = True
            txtPosByUser.Enabled = True
            txtPosByPassword.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The browser opens at the current path. Cancelling leaves the text unchanged, and the dialog
    ''' is disposed either way.
    ''' </summary>
    Private Sub btnSelezionaPM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelezionaPM.Click
        Dim fd As New FolderBrowserDialog
        fd.SelectedPath = txtPathApp.Text
        If fd.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtPathApp.Text = fd.SelectedPath
        End If
        fd.Dispose()
    End Sub

    ''' <summary>
    ''' The picker starts from the application path text and lists only .mdb files. Only a confirmed
    ''' choice fills txtFileTraining.
    ''' </summary>
    Private Sub btnSelezionaTraining_Click(sender As System.Object, e As System.EventArgs) Handles btnSelezionaTraining.Click
        Dim fd As New OpenFileDialog
        fd.FileName = txtPathApp.Text
        fd.Filter = "DB Training|*.mdb"
        If fd.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFileTraining.Text = fd.FileName
        End If
        fd.Dispose()
    End Sub

    ''' <summary>
    ''' Reachable only after Alt+F10 shows the button. DeleteDB runs only after a Yes, with the wait
    ''' cursor shown during the call.
    ''' </summary>
    Private Sub btnSvuotaDB_Click(sender As System.Object, e As System.EventArgs) Handles btnSvuotaDB.Click
        If MsgBox("Attenzione, vuoi utilizzare la funzione di svuota DB?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            Me.Cursor = Cursors.WaitCursor
            Call DeleteDB()
            Me.Cursor = Cursors.Default
            MsgBox("Operazione eseguita con successo!", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Choosing a version resets the remote server, user and password to its preset, including
    ''' anything typed after Alt+F12.
    ''' </summary>
    Private Sub cmbVersione_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbVersione.SelectedIndexChanged
        ' Each index also sets the server mask: indexes 0 and 3 mask it and indexes 1 and 2 show
        ' it. The database field is never touched, so it keeps its value across version changes.
        If cmbVersione.SelectedIndex = 0 Then
            txtRemoteServer.Text = "203.0.113.10,1793"
            txtRemoteServer.PasswordChar = "*"
            txtRemoteUser.Text = "syncuser"
            txtRemotePassword.Text = "<REMOTE_PASSWORD_1>"
        End If
        If cmbVersione.SelectedIndex = 1 Then
            txtRemoteServer.Text = "203.0.113.11,1793"
            txtRemoteServer.PasswordChar = ""
            txtRemoteUser.Text = "syncuser"
            txtRemotePassword.Text = "<REMOTE_PASSWORD_2>"
        End If
        If cmbVersione.SelectedIndex = 2 Then
            txtRemoteServer.Text = "203.0.113.12,1793"
            txtRemoteServer.PasswordChar = ""
            txtRemoteUser.Text = "syncuser"
            txtRemotePassword.Text = "<REMOTE_PASSWORD_2>"
        End If
        If cmbVersione.SelectedIndex = 3 Then
            txtRemoteServer.Text = "203.0.113.13,1974"
            txtRemoteServer.PasswordChar = "*"
            txtRemoteUser.Text = "syncuser"
            txtRemotePassword.Text = "<REMOTE_PASSWORD_3>"
        End If
    End Sub

    ''' <summary>
    ''' Tests the values currently typed, not the saved ones. They are written into the program-wide
    ''' variables first, so those variables keep the tested values even if the dialog is then
    ''' cancelled.
    ''' </summary>
    Private Sub btnTestConnessione_Click(sender As System.Object, e As System.EventArgs) Handles btnTestConnessione.Click
        Me.Cursor = Cursors.WaitCursor
        MSQL_RemoteServer = txtRemoteServer.Text
        MSQL_RemoteDatabase = txtRemoteDatabase.Text
        MSQL_RemoteUser = txtRemoteUser.Text
        MSQL_RemotePassword = txtRemotePassword.Text
        ' Only the Boolean result is used; any detail about a failure is not shown here.
        If OpenRemoteConnection(True) = True Then
            MsgBox("Connessione Server OK", vbInformation)

        Else
            MsgBox("Connessione Server KO", vbCritical)
        End If
        Me.Cursor = Cursors.Default
    End Sub
End Class
