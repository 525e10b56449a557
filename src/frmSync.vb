' Runs a tray-resident sync service form. On load it checks the configuration and the till
' database connection, then enables two timers, and the first tick of each launches an endless
' background thread. One thread repeatedly opens the till and remote databases and imports data.
' The other checks on every pass whether the weekday and the current minute match the configured
' report schedule, and if so sends the report. Worker threads reach the UI only through myForm, so
' each tick assigns it before starting a thread, and eventSetLog and eventSetIcon marshal onto the
' UI thread when called from a worker.
Imports System.Threading

Public Class frmSync

    ''' <summary>
    ''' Holds the sync worker thread, which is created on the first tTimer tick.
    ''' </summary>
    Dim trdCloudApp As Thread

    Private Sub frmSync_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' m_AppZenlenor only changes the title and the tray text.
        If m_AppZenlenor Then
            lblTitolo.Text = "EldeLor Service"
            niNetBar.Text = "EldeLor Service"
        End If
        lblVersione.Text = "Versione: " & Application.ProductVersion

        ' The tray starts with the stop icon until a sync pass reports working connections.
        niNetBar.Icon = My.Resources.icon_cloud_stop

        ImpostaLog("Load Service Sync Cloud")

        tTimer.Interval = m_SyncTimerMilliseconds
        tTimerReport.Interval = m_SyncTimerReportMilliseconds

        ' If either the remote server or the import type is missing, the config dialog is shown
        ' once. If either is still missing after the dialog closes, the tray icon is disposed and
        ' the process ends.
        If MSQL_RemoteServer = String.Empty Or m_ImportType = String.Empty Then
            frmMSQLConfig.ShowDialog()
            frmMSQLConfig.Dispose()
            If MSQL_RemoteServer = String.Empty Or m_ImportType = String.Empty Then
                MsgBox("Attenzione, nessuna configurazione per il software, riavviare il programma.", MsgBoxStyle.Exclamation)
                niNetBar.Dispose()
                End
            Else
                tTimer.Enabled = True
                tTimerReport.Enabled = True
            End If
        End If

        ' For these four till types the connection is probed and closed again. The timers are
        ' enabled whether or not the probe succeeds, and on failure the config dialog is offered
        ' first. For any other type the timers are not touched here.
        If m_ImportType.ToUpper() = "POSMASTER" Or m_ImportType.ToUpper() = "POSMASTERSQL" Or m_ImportType.ToUpper = "RISTOQUICK" Or m_ImportType.ToUpper() = "POSBY" Then
            If OpenConnectionPosMaster(m_ImportType.ToUpper) Then
                CloseConnectionPosMaster()
                tTimer.Enabled = True
                tTimerReport.Enabled = True
            Else
                MsgBox("Errore connessione dati " & m_ImportType & "!", MsgBoxStyle.Critical)
                frmMSQLConfig.ShowDialog()
                frmMSQLConfig.Dispose()

                tTimer.Enabled = True
                tTimerReport.Enabled = True
            End If
        End If

    End Sub

    Private Sub niNetBar_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles niNetBar.DoubleClick
        Me.WindowState = FormWindowState.Maximized
        Me.Show()
    End Sub

    Private Sub mnuGestione_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGestione.Click
        Me.WindowState = FormWindowState.Maximized
        Me.Show()
    End Sub

    Private Sub mnuConfiguraServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConfiguraServer.Click
        ' m_StopSync is raised only while the modal config dialog is open, and cleared as soon as
        ' it closes.
        m_StopSync = True
        frmMSQLConfig.ShowDialog()
        frmMSQLConfig.Dispose()
        m_StopSync = False
    End Sub

    Private Sub mnuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        If MsgBox("Attenzione, sei sicuro di voler interrompere il servizio?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, " ") = MsgBoxResult.No Then
            Exit Sub
        End If
        ' The tray icon is disposed before End, because End terminates without the usual form
        ' cleanup and the icon could otherwise linger in the notification area.
        niNetBar.Dispose()
        End
    End Sub

    Sub ImpostaLog(ByVal sText As String, Optional ByVal bolError As Boolean = False)

        ' New rows go to index 0, so the last row is the oldest. Past 1000 rows, one oldest row is
        ' dropped per call.
        If dgLog.RowCount > 1000 Then
            dgLog.Rows.RemoveAt(dgLog.RowCount - 1)
        End If

        If bolError = False Then
            dgLog.Rows.Insert(0, FormatDateTime(Now, DateFormat.LongTime), sText, picIconGreen.Image)
        Else
            dgLog.Rows.Insert(0, FormatDateTime(Now, DateFormat.LongTime), sText, picIconRed.Image)
        End If
        dgLog.ClearSelection()
        dgLog.Refresh()

    End Sub

    ''' <summary>
    ''' Lets the worker thread set lblTimeUpdate through Invoke, as sincInitPosMaster does.
    ''' </summary>
    Private Delegate Sub SetLastDateUpdate(sDate As String)
    Private Sub ImpostaLastDateUpdate(sDate As String)
        lblTimeUpdate.Text = sDate
    End Sub

    Private Sub dgDati_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs)
        On Error Resume Next
        ' Cancelling the event keeps the grid from showing its default error dialog for a bad cell
        ' value.
        e.Cancel = True
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Hide()
    End Sub

    Private Sub tTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tTimer.Tick

        ' Disabling the timer before starting the thread makes this tick fire only once. After
        ' that, the thread's own sleep paces the passes.
        tTimer.Enabled = False

        ' Worker-thread logging and icon changes go through myForm, so it must be set before the
        ' thread starts.
        myForm = Me

        If m_ImportType <> String.Empty Then
            ImportAppDataPosMaster()
        End If

    End Sub

    Private Sub ImportAppDataPosMaster()
        trdCloudApp = New System.Threading.Thread(AddressOf sincInitPosMaster)
        trdCloudApp.Start()
    End Sub

    Private Sub sincInitPosMaster()

        Do

            Dim bOkRemoto As Boolean = True
            Dim bOkLocal As Boolean = True

            ' The remote connection is tried only when the till connection opened. A failed pass
            ' therefore logs exactly one error and shows the stop icon.
            If OpenConnectionPosMaster(m_ImportType.ToUpper) = False Then
                bOkLocal = False
                eventSetLog("Errore comunicazione database PosMaster!")
                eventSetIcon(4)
            Else
                If OpenRemoteConnection(False) = False Then
                    bOkRemoto = False
                    eventSetLog("Errore comunicazione database Remote SQL!")
                    eventSetIcon(4)
                End If
            End If

            If bOkRemoto = True And bOkLocal = True Then

                eventSetIcon(1)

                If ImportPosMaster(m_ImportType.ToUpper()) = True Then
                    ' The call goes through Invoke because the label belongs to the UI thread. The
                    ' timestamp changes only when ImportPosMaster returns True.
                    lblTimeUpdate.Invoke(New SetLastDateUpdate(AddressOf ImpostaLastDateUpdate), "Ultima sincronizzazione " & Now.ToString)
                End If

            End If

            ' A failed connection keeps the stop icon until the next pass.
            If bOkRemoto = True And bOkLocal = True Then eventSetIcon(1)

            ' The same interval as tTimer is reused as the pause between passes.
            Threading.Thread.Sleep(CInt(m_SyncTimerMilliseconds))

        Loop

    End Sub

    Public Sub eventSetLog(ByVal sLog As String)

        ' From a worker thread the method re-enters itself on the UI thread, and the worker then
        ' continues below.
        If myForm.InvokeRequired Then
            myForm.Invoke(New SetLog(AddressOf Me.eventSetLog), sLog)
        Else

            If myForm.dgLog.RowCount > 1000 Then
                myForm.dgLog.Rows.RemoveAt(dgLog.RowCount - 1)
            End If

            myForm.dgLog.Rows.Insert(0, FormatDateTime(Now, DateFormat.LongTime), sLog, picIconGreen.Image)

            myForm.dgLog.Rows(0).Selected = True
        End If

        ' This also runs after the Invoke branch, so every log entry resets the tray to icon 1.
        ' Callers that want the stop icon must set it after logging, as the sync loops do.
        myForm.eventSetIcon(1)

    End Sub

    Public Delegate Sub SetLog(ByVal sLog As String)

    Public Delegate Sub SetTextLog(ByVal sLog As String, ByVal bolError As Boolean)

    Public Delegate Sub SetIcon(ByVal nIcona As Int32)
    ''' <summary>
    ''' The values map as 1 start, 2 syncing, 3 sync error and 4 stop. Any other value leaves the
    ''' icon unchanged.
    ''' </summary>
    Public Sub eventSetIcon(ByVal nIcona As Int32)
        If myForm.InvokeRequired Then
            myForm.Invoke(New SetIcon(AddressOf Me.eventSetIcon), nIcona)
        Else
            If nIcona = 1 Then myForm.niNetBar.Icon = My.Resources.icon_cloud_start
            If nIcona = 2 Then myForm.niNetBar.Icon = My.Resources.icon_cloud_sincro
            If nIcona = 3 Then myForm.niNetBar.Icon = My.Resources.icon_cloud_sincro_error
            If nIcona = 4 Then myForm.niNetBar.Icon = My.Resources.icon_cloud_stop
        End If
    End Sub

    Private Sub mnuUpdatDB_Click(sender As Object, e As EventArgs) Handles mnuUpdatDB.Click

        If MsgBox("Vuoi aggiornare il database locale?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

            ' As a sync pass does: the exports log through myForm and write through the till's
            ' connection, which is open only while they run.
            myForm = Me
            OpenConnectionPosMaster(m_ImportType.ToUpper())
            OpenRemoteConnection()

            ExportPosMasterArticoli(m_ImportType.ToUpper())

            ExportPosMasterVarianti(m_ImportType.ToUpper())

            ExportPosMasterOperatori(m_ImportType.ToUpper())

            CloseConnectionPosMaster()

            ' The form is brought up so the log written by the exports can be read.
            Me.WindowState = FormWindowState.Maximized
            Me.Show()
            dgLog.ClearSelection()
            dgLog.Refresh()
        End If
    End Sub

#Region " REPORT "

    Dim trdCloudReport As Thread
    Private Sub tTimerReport_Tick(sender As Object, e As EventArgs) Handles tTimerReport.Tick

        myForm = Me

        ' With InviaReport off, the timer is disabled and no report thread is started until
        ' something re-enables it.
        If My.Settings.InviaReport = False Then
            tTimerReport.Enabled = False
            Exit Sub
        End If

        tTimerReport.Enabled = False

        If m_ImportType <> String.Empty Then
            ImportAppDataReport()
        End If

    End Sub

    Private Sub ImportAppDataReport()
        trdCloudReport = New System.Threading.Thread(AddressOf sincInitReport)
        trdCloudReport.Start()
    End Sub

    Private Sub sincInitReport()

        Do

            Dim bOkRemoto As Boolean = True
            Dim bOkLocal As Boolean = True

            If OpenConnectionPosMaster(m_ImportType.ToUpper) = False Then
                bOkLocal = False
                eventSetLog("Errore comunicazione database PosMaster!")
                eventSetIcon(4)
            Else
                If OpenRemoteConnection(False) = False Then
                    bOkRemoto = False
                    eventSetLog("Errore comunicazione database Remote SQL!")
                    eventSetIcon(4)
                End If
            End If

            'verifico se è ora di inviare il report
            Dim strOra As String = String.Empty
            Dim intGiorno As Long = 0


            ' Weekday with Sunday as first day gives 1 for Sunday through 7 for Saturday. The
            ' remap below turns that into Monday 1 through Sunday 7; for example, Wednesday gives
            ' 4, which becomes 3.
            intGiorno = Weekday(CDate(Today.ToString("dd/MM/yyyy")), FirstDayOfWeek.Sunday)

            If intGiorno = 1 Then
                intGiorno = 7
            Else
                intGiorno = intGiorno - 1
            End If

            ' The day list is matched as text, so each day number must be followed by a semicolon.
            ' For Wednesday, "3;" must appear in GiorniInvioReport.
            If My.Settings.GiorniInvioReport.Contains(intGiorno.ToString & ";") Then

                strOra = Today.ToShortDateString & " " & My.Settings.OrarioInvioReport

                ' Only the hour and minute are compared. The report goes out on any pass that
                ' falls inside the configured minute, and only when both connections opened on
                ' that pass.
                If Now.ToString("HH") = CDate(strOra).ToString("HH") Then
                    If Now.ToString("mm") = CDate(strOra).ToString("mm") Then
                        If bOkRemoto = True And bOkLocal = True Then
                            InviaReportEmail(m_ImportType.ToUpper())
                        End If
                    End If

                End If
            End If

            ' The report interval sets how often the schedule is checked, and therefore how many
            ' passes can land within the target minute.
            Threading.Thread.Sleep(CInt(m_SyncTimerReportMilliseconds))

        Loop

    End Sub
#End Region


End Class
