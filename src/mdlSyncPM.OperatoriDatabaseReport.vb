' Pushes operator records from the local Utenti table into the Operatori table written through
' ExecuteAccessQuery, and builds and emails a sales report as an Excel workbook. The two export
' functions read Utenti rows and build one UPDATE per row (the Telvalin variant may INSERT
' instead). When the Access write reports success, they stamp the source row with a fresh
' GuidUpdate. ValoreNumericoAccess turns cell values into unquoted numeric literals for those
' statements. The report runs from InviaReportEmail through ReportDistinteBase and
' ReportVendutoArticoli to ExportDataSet and InviaEmailConAllegato, handing the workbook on as a
' file path in the temp directory.
Imports System.Data.OleDb
Imports OfficeOpenXml

Partial Module mdlSyncPM

    'CONNESSIONI AL DB DI ACCESS

#Region "Funzioni Protette Export"

    ''' <summary>
    ''' Only Utenti rows whose GuidUpdate is still empty are read, and each successful write gives
    ''' the row a new GUID, so a later call skips it unless its GuidUpdate is emptied again. Outside
    ''' POSBY mode the UPDATE writes name, password, the Aut1 to Aut32 and Aut99 values that
    ''' AccessGetAut derives from the Moduli text, and eight flag columns, matching CodiceOperatore
    ''' as a number. In POSBY mode it writes Utente, Password, Rfid, AppWebCam and GestionePresenza
    ''' into Operatore, Pwd, Chiave, Note and IDProfilo, matching CodiceOperatore as quoted text.
    ''' Returns True on every path.
    ''' </summary>
    Public Function ExportPosMasterOperatori(ByVal m_ImportType As String)

        ' With On Error Resume Next a failing statement is skipped and execution goes on with the
        ' next one, so one bad row does not end the loop. For example, if ValoreNumericoAccess
        ' throws on text like "1.5" while cSQL is being built, cSQL keeps the String.Empty set at
        ' the top of the loop.
        On Error Resume Next

        Dim cSQL As String
        Dim aDT As DataTable = getDataTable("SELECT * FROM Utenti WHERE GuidUpdate=''", "Table", False)

        For Each aRow As DataRow In aDT.Rows

            cSQL = String.Empty

            ' ToUpper makes the mode test ignore letter case: "posby" and "PosBy" both take the
            ' POSBY branch, and any other value, including an empty string, takes the
            ' full-permissions branch.
            If m_ImportType.ToUpper <> "POSBY" Then
                ' Text fields are embedded as quoted literals with each single quote doubled, so
                ' it's becomes 'it''s'. Numeric fields pass through ValoreNumericoAccess and go in
                ' unquoted, so Fattorino True is written as Fattorino=True.
                cSQL = "UPDATE Operatori " & _
                    "SET  " & _
                    "Operatore='" & aRow("Utente").ToString.Replace("'", "''") & "', " & _
                    "Pwd='" & aRow("Password").ToString.Replace("'", "''") & "', " & _
                    "Aut1=" & AccessGetAut("Aut1", aRow("Moduli").ToString) & ", " & _
                    "Aut2=" & AccessGetAut("Aut2", aRow("Moduli").ToString) & ", " & _
                    "Aut3=" & AccessGetAut("Aut3", aRow("Moduli").ToString) & ", " & _
                    "Aut4=" & AccessGetAut("Aut4", aRow("Moduli").ToString) & ", " & _
                    "Aut5=" & AccessGetAut("Aut5", aRow("Moduli").ToString) & ", " & _
                    "Aut6=" & AccessGetAut("Aut6", aRow("Moduli").ToString) & ", " & _
                    "Aut7=" & AccessGetAut("Aut7", aRow("Moduli").ToString) & ", " & _
                    "Aut8=" & AccessGetAut("Aut8", aRow("Moduli").ToString) & ", " & _
                    "Aut9=" & AccessGetAut("Aut9", aRow("Moduli").ToString) & ", " & _
                    "Aut10=" & AccessGetAut("Aut10", aRow("Moduli").ToString) & ", " & _
                    "Aut11=" & AccessGetAut("Aut11", aRow("Moduli").ToString) & ", " & _
                    "Aut12=" & AccessGetAut("Aut12", aRow("Moduli").ToString) & ", " & _
                    "Aut13=" & AccessGetAut("Aut13", aRow("Moduli").ToString) & ", " & _
                    "Aut14=" & AccessGetAut("Aut14", aRow("Moduli").ToString) & ", " & _
                    "Aut15=" & AccessGetAut("Aut15", aRow("Moduli").ToString) & ", " & _
                    "Aut16=" & AccessGetAut("Aut16", aRow("Moduli").ToString) & ", " & _
                    "Aut17=" & AccessGetAut("Aut17", aRow("Moduli").ToString) & ", " & _
                    "Aut18=" & AccessGetAut("Aut18", aRow("Moduli").ToString) & ", " & _
                    "Aut19=" & AccessGetAut("Aut19", aRow("Moduli").ToString) & ", " & _
                    "Aut20=" & AccessGetAut("Aut20", aRow("Moduli").ToString) & ", " & _
                    "Aut21=" & AccessGetAut("Aut21", aRow("Moduli").ToString) & ", " & _
                    "Aut22=" & AccessGetAut("Aut22", aRow("Moduli").ToString) & ", " & _
                    "Aut23=" & AccessGetAut("Aut23", aRow("Moduli").ToString) & ", " & _
                    "Aut24=" & AccessGetAut("Aut24", aRow("Moduli").ToString) & ", " & _
                    "Aut25=" & AccessGetAut("Aut25", aRow("Moduli").ToString) & ", " & _
                    "Aut26=" & AccessGetAut("Aut26", aRow("Moduli").ToString) & ", " & _
                    "Aut27=" & AccessGetAut("Aut27", aRow("Moduli").ToString) & ", " & _
                    "Aut28=" & AccessGetAut("Aut28", aRow("Moduli").ToString) & ", " & _
                    "Aut29=" & AccessGetAut("Aut29", aRow("Moduli").ToString) & ", " & _
                    "Aut30=" & AccessGetAut("Aut30", aRow("Moduli").ToString) & ", " & _
                    "Aut31=" & AccessGetAut("Aut31", aRow("Moduli").ToString) & ", " & _
                    "Aut32=" & AccessGetAut("Aut32", aRow("Moduli").ToString) & ", " & _
                    "Aut99=" & AccessGetAut("Aut99", aRow("Moduli").ToString) & ", " & _
                    "DocumentiSospesi=" & ValoreNumericoAccess(aRow("DocumentiSospesi")) & ", " & _
                    "SpostaParziale=" & ValoreNumericoAccess(aRow("SpostaParziale")) & ", " & _
                    "Fattorino=" & ValoreNumericoAccess(aRow("Fattorino")) & ", " & _
                    "PerTerminale=" & ValoreNumericoAccess(aRow("PerTerminale")) & ", " & _
                    "ChiusureTerminale=" & ValoreNumericoAccess(aRow("ChiusureTerminale")) & ", " & _
                    "ScontiTerminale=" & ValoreNumericoAccess(aRow("ScontiTerminale")) & ", " & _
                    "StorniTerminale=" & ValoreNumericoAccess(aRow("StorniTerminale")) & ", " & _
                    "PrezziTerminale=" & ValoreNumericoAccess(aRow("PrezziTerminale")) & " " & _
                    "WHERE CodiceOperatore=" & ValoreNumericoAccess(aRow("GuidCloud"))

            Else
                cSQL = "UPDATE Operatori " & _
                           "SET  " & _
                           "Operatore='" & aRow("Utente").ToString.Replace("'", "''") & "', " & _
                           "Pwd='" & aRow("Password").ToString.Replace("'", "''") & "', " & _
                           "Chiave='" & aRow("Rfid").ToString.Replace("'", "''") & "', " & _
                           "Note='" & aRow("AppWebCam").ToString.Replace("'", "''") & "', " & _
                           "IDProfilo='" & aRow("GestionePresenza").ToString.Replace("'", "''") & "' " & _
                           "WHERE CodiceOperatore='" & aRow("GuidCloud").ToString.Replace("'", "''") & "'"
            End If

            ' Reset per row first, so a row whose write throws is never stamped with the result of
            ' the row before.
            Dim result As Boolean = False
            ' The Boolean returned here is the only success signal the stamping below looks at.
            result = ExecuteAccessQuery(cSQL, oConnPM, False)

            If result Then
                ' The stamp targets the source row by id_sys. Because the initial query selects
                ' only an empty GuidUpdate, writing any GUID here takes the row out of the next
                ' call's selection. The stamp and the log line happen only after
                ' ExecuteAccessQuery returned True.
                ExecuteQuery("UPDATE Utenti SET GuidUpdate='" & Guid.NewGuid.ToString & "' WHERE id_sys=" & aRow("id_sys").ToString, False, Nothing)
                myForm.eventSetLog(Now & " - Update Operatore ID: " & aRow("GuidCloud").ToString & " - " & aRow("Utente").ToString.ToUpper)
            End If

        Next

        aDT.Dispose()

        Return True

    End Function

    ''' <summary>
    ''' Does the same per-row export as ExportPosMasterOperatori, with three differences. Rows come
    ''' from getDataTableTelvalin without a GuidUpdate filter, so every Utenti row is processed on
    ''' each call. Each ExecuteAccessQuery call sits inside its own branch. In POSBY mode an
    ''' operator already present is updated and a missing one is inserted. The existence check reads
    ''' through the oConn argument, while the writes go through oConnPM. Returns True on every path.
    ''' </summary>
    Public Function ExportPosMasterOperatoriTelvalin(ByVal m_ImportType As String, ByRef oConn As OleDbConnection)

        On Error Resume Next

        Dim cSQL As String
        Dim aDT As DataTable = getDataTableTelvalin("SELECT * FROM Utenti", "Table", False)

        For Each aRow As DataRow In aDT.Rows

            cSQL = String.Empty
            Dim result As Boolean = False

            If m_ImportType.ToUpper <> "POSBY" Then
                cSQL = "UPDATE Operatori " & _
                    "SET  " & _
                    "Operatore='" & aRow("Utente").ToString.Replace("'", "''") & "', " & _
                    "Pwd='" & aRow("Password").ToString.Replace("'", "''") & "', " & _
                    "Aut1=" & AccessGetAut("Aut1", aRow("Moduli").ToString) & ", " & _
                    "Aut2=" & AccessGetAut("Aut2", aRow("Moduli").ToString) & ", " & _
                    "Aut3=" & AccessGetAut("Aut3", aRow("Moduli").ToString) & ", " & _
                    "Aut4=" & AccessGetAut("Aut4", aRow("Moduli").ToString) & ", " & _
                    "Aut5=" & AccessGetAut("Aut5", aRow("Moduli").ToString) & ", " & _
                    "Aut6=" & AccessGetAut("Aut6", aRow("Moduli").ToString) & ", " & _
                    "Aut7=" & AccessGetAut("Aut7", aRow("Moduli").ToString) & ", " & _
                    "Aut8=" & AccessGetAut("Aut8", aRow("Moduli").ToString) & ", " & _
                    "Aut9=" & AccessGetAut("Aut9", aRow("Moduli").ToString) & ", " & _
                    "Aut10=" & AccessGetAut("Aut10", aRow("Moduli").ToString) & ", " & _
                    "Aut11=" & AccessGetAut("Aut11", aRow("Moduli").ToString) & ", " & _
                    "Aut12=" & AccessGetAut("Aut12", aRow("Moduli").ToString) & ", " & _
                    "Aut13=" & AccessGetAut("Aut13", aRow("Moduli").ToString) & ", " & _
                    "Aut14=" & AccessGetAut("Aut14", aRow("Moduli").ToString) & ", " & _
                    "Aut15=" & AccessGetAut("Aut15", aRow("Moduli").ToString) & ", " & _
                    "Aut16=" & AccessGetAut("Aut16", aRow("Moduli").ToString) & ", " & _
                    "Aut17=" & AccessGetAut("Aut17", aRow("Moduli").ToString) & ", " & _
                    "Aut18=" & AccessGetAut("Aut18", aRow("Moduli").ToString) & ", " & _
                    "Aut19=" & AccessGetAut("Aut19", aRow("Moduli").ToString) & ", " & _
                    "Aut20=" & AccessGetAut("Aut20", aRow("Moduli").ToString) & ", " & _
                    "Aut21=" & AccessGetAut("Aut21", aRow("Moduli").ToString) & ", " & _
                    "Aut22=" & AccessGetAut("Aut22", aRow("Moduli").ToString) & ", " & _
                    "Aut23=" & AccessGetAut("Aut23", aRow("Moduli").ToString) & ", " & _
                    "Aut24=" & AccessGetAut("Aut24", aRow("Moduli").ToString) & ", " & _
                    "Aut25=" & AccessGetAut("Aut25", aRow("Moduli").ToString) & ", " & _
                    "Aut26=" & AccessGetAut("Aut26", aRow("Moduli").ToString) & ", " & _
                    "Aut27=" & AccessGetAut("Aut27", aRow("Moduli").ToString) & ", " & _
                    "Aut28=" & AccessGetAut("Aut28", aRow("Moduli").ToString) & ", " & _
                    "Aut29=" & AccessGetAut("Aut29", aRow("Moduli").ToString) & ", " & _
                    "Aut30=" & AccessGetAut("Aut30", aRow("Moduli").ToString) & ", " & _
                    "Aut31=" & AccessGetAut("Aut31", aRow("Moduli").ToString) & ", " & _
                    "Aut32=" & AccessGetAut("Aut32", aRow("Moduli").ToString) & ", " & _
                    "Aut99=" & AccessGetAut("Aut99", aRow("Moduli").ToString) & ", " & _
                    "DocumentiSospesi=" & ValoreNumericoAccess(aRow("DocumentiSospesi")) & ", " & _
                    "SpostaParziale=" & ValoreNumericoAccess(aRow("SpostaParziale")) & ", " & _
                    "Fattorino=" & ValoreNumericoAccess(aRow("Fattorino")) & ", " & _
                    "PerTerminale=" & ValoreNumericoAccess(aRow("PerTerminale")) & ", " & _
                    "ChiusureTerminale=" & ValoreNumericoAccess(aRow("ChiusureTerminale")) & ", " & _
                    "ScontiTerminale=" & ValoreNumericoAccess(aRow("ScontiTerminale")) & ", " & _
                    "StorniTerminale=" & ValoreNumericoAccess(aRow("StorniTerminale")) & ", " & _
                    "PrezziTerminale=" & ValoreNumericoAccess(aRow("PrezziTerminale")) & " WHERE CodiceOperatore=" & ValoreNumericoAccess(aRow("GuidCloud"))
                ' Outside POSBY the UPDATE runs without an existence check, so an operator absent
                ' from Operatori is not created in this mode.
                result = ExecuteAccessQuery(cSQL, oConnPM, False)
            Else
                ' Looks the operator up by CodiceOperatore as quoted text: one or more rows
                ' returned means UPDATE, zero rows means INSERT. This costs one extra read per
                ' Utenti row.
                Dim checkDT As DataTable = getAccessDataTable(oConn, "SELECT * FROM Operatori WHERE CodiceOperatore='" & aRow("GuidCloud").ToString.Replace("'", "''") & "'", False)
                If checkDT.Rows.Count > 0 Then
                    cSQL = "UPDATE Operatori " & _
                           "SET  " & _
                           "Operatore='" & aRow("Utente").ToString.Replace("'", "''") & "', " & _
                           "Pwd='" & aRow("Password").ToString.Replace("'", "''") & "', " & _
                           "Chiave='" & aRow("Rfid").ToString.Replace("'", "''") & "', " & _
                           "Note='" & aRow("AppWebCam").ToString.Replace("'", "''") & "', " & _
                           "IDProfilo='" & aRow("GestionePresenza").ToString.Replace("'", "''") & "' " & _
                           "WHERE CodiceOperatore='" & aRow("GuidCloud").ToString.Replace("'", "''") & "'"
                    result = ExecuteAccessQuery(cSQL, oConnPM, False)
                Else
                    ' Here CodiceOperatore comes from GuidCloud through ValoreNumericoAccess and
                    ' is written unquoted, unlike the quoted key used by the lookup and the
                    ' UPDATE. The other five fields are quoted text with single quotes doubled.
                    ' Example: GuidCloud 42 and Utente cassa1 give VALUES (42, 'cassa1', ...).
                    cSQL = "INSERT INTO Operatori (CodiceOperatore, Operatore, Pwd, Chiave, Note, IDProfilo) VALUES (" & ValoreNumericoAccess(aRow("GuidCloud")) & ", '" & aRow("Utente").ToString.Replace("'", "''") & "', '" & aRow("Password").ToString.Replace("'", "''") & "', '" & aRow("Rfid").ToString.Replace("'", "''") & "', '" & aRow("AppWebCam").ToString.Replace("'", "''") & "', '" & aRow("GestionePresenza").ToString.Replace("'", "''") & "') "
                    result = ExecuteAccessQuery(cSQL, oConnPM, True)
                End If
                checkDT.Dispose()
            End If

            If result Then
                ' Since this variant reads every row whatever its GuidUpdate, the new GUID does
                ' not keep the row out of later calls; it changes on every successful write.
                ExecuteQuery("UPDATE Utenti SET GuidUpdate='" & Guid.NewGuid.ToString & "' WHERE id_sys=" & aRow("id_sys").ToString, False, Nothing)
                myForm.eventSetLog(Now & " - Update Operatore ID: " & aRow("GuidCloud").ToString & " - " & aRow("Utente").ToString.ToUpper)
            End If

        Next

        aDT.Dispose()

        Return True

    End Function

#End Region

    ''' <summary>
    ''' Turns a cell value into the text of a SQL numeric literal. Nothing and DBNull give an empty
    ''' string, and Boolean or numeric .NET values return their own ToString, so True gives "True".
    ''' Any other value is trimmed and parsed as a whole number with an optional sign in the
    ''' invariant culture, so " -12 " gives "-12". Failing that, "true" or "false" in any letter
    ''' case gives "True" or "False". Any other text, such as "1.5" or "abc", throws
    ''' ArgumentException.
    ''' </summary>
    Private Function ValoreNumericoAccess(ByVal valore As Object) As String
        If valore Is Nothing OrElse IsDBNull(valore) Then Return String.Empty
        If TypeOf valore Is Boolean OrElse TypeOf valore Is Byte OrElse TypeOf valore Is SByte OrElse _
           TypeOf valore Is Short OrElse TypeOf valore Is UShort OrElse TypeOf valore Is Integer OrElse _
           TypeOf valore Is UInteger OrElse TypeOf valore Is Long OrElse TypeOf valore Is ULong OrElse _
           TypeOf valore Is Decimal OrElse TypeOf valore Is Double OrElse TypeOf valore Is Single Then
            Return valore.ToString
        End If
        Dim testo As String = valore.ToString.Trim
        Dim numero As Long
        ' AllowLeadingSign on its own rejects decimal points, thousands separators and surrounding
        ' spaces, which is why the text was trimmed first. A number outside the Long range also
        ' fails here and, unless it reads as a Boolean, ends in the exception.
        If Long.TryParse(testo, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, numero) Then
            Return numero.ToString(Globalization.CultureInfo.InvariantCulture)
        End If
        Dim flag As Boolean
        If Boolean.TryParse(testo, flag) Then Return flag.ToString
        Throw New ArgumentException("Valore numerico non valido.")
    End Function

    ''' <summary>
    ''' Runs seventeen DELETE statements through ExecuteQuery in the order listed. Every listed
    ''' table loses all its rows except Causali, where only rows with Tipo='LIS-VEN' are removed.
    ''' There is no error handler here, so if ExecuteQuery raises, the remaining deletes do not run.
    ''' </summary>
    Public Function DeleteDB() As Boolean

        ExecuteQuery("DELETE FROM Categorie", False, Nothing)
        ExecuteQuery("DELETE FROM Categorie_Varianti", False, Nothing)
        ExecuteQuery("DELETE FROM Articoli", False, Nothing)
        ' Emptying Utenti also removes the rows that both operator export functions read from.
        ExecuteQuery("DELETE FROM Utenti", False, Nothing)
        ExecuteQuery("DELETE FROM Stampanti", False, Nothing)
        ExecuteQuery("DELETE FROM Causali WHERE Tipo='LIS-VEN'", False, Nothing)
        ExecuteQuery("DELETE FROM SALE", False, Nothing)
        ExecuteQuery("DELETE FROM TAVOLI", False, Nothing)
        ExecuteQuery("DELETE FROM CLIENTI", False, Nothing)
        ExecuteQuery("DELETE FROM Documenti", False, Nothing)
        ExecuteQuery("DELETE FROM Documenti_Item", False, Nothing)
        ExecuteQuery("DELETE FROM Documenti_Pagamenti", False, Nothing)
        ExecuteQuery("DELETE FROM Utenti_log", False, Nothing)
        ExecuteQuery("DELETE FROM Tipo_Pagamenti", False, Nothing)
        ExecuteQuery("DELETE FROM Magazzino_Documenti", False, Nothing)
        ExecuteQuery("DELETE FROM Magazzino_Articoli", False, Nothing)
        ExecuteQuery("DELETE FROM Fornitori", False, Nothing)

    End Function

#Region "Aggiorna Tabella Prezzi in Verso Verità sql pos master server 2016 Start"

    ''' <summary>
    ''' Adds columns and one table to the SQL Server schema with T-SQL statements run one by one
    ''' through ExecuteQuery. On Error Resume Next lets the sequence run again on a database that
    ''' already has some of these changes. A statement that raises, such as adding a column that
    ''' already exists, is skipped and the next one still runs.
    ''' </summary>
    Public Sub UpdateRemoteDB()
        Dim cSQL As String = String.Empty
        On Error Resume Next

        cSQL = "ALTER TABLE Documenti  ADD [ImportoNonPagato] [Decimal](10, 2) DEFAULT(0) "
        ExecuteQuery(cSQL, False, Nothing)

        ' SQL Server applies a new nullable column's DEFAULT only to rows inserted later and
        ' leaves existing Documenti rows NULL, so this UPDATE sets them to 0. It has to follow the
        ' ALTER above, since before it the column does not exist.
        cSQL = "UPDATE Documenti SET ImportoNonPagato=0 WHERE ImportoNonPagato IS NULL "
        ExecuteQuery(cSQL, False, Nothing)

        cSQL = "ALTER TABLE Documenti_item  ADD [Descrizione] [nvarchar](250) NULL  "
        ExecuteQuery(cSQL, False, Nothing)

        cSQL = "ALTER TABLE Documenti_item  ADD [OraRiga]  [datetime] NULL "
        ExecuteQuery(cSQL, False, Nothing)

        cSQL = "ALTER TABLE Utenti_Log  ADD [DataPreconto]  [datetime] NULL "
        ExecuteQuery(cSQL, False, Nothing)

        ' Creates LogCancellazioni with an id_sys identity starting at 1 and stepping by 1, a
        ' clustered primary key on id_sys, and tipo defaulting to 'D'.
        cSQL = "CREATE Table [dbo].[LogCancellazioni]( " & _
                " [id_sys] [Int] IDENTITY(1, 1) Not NULL, " & _
                " [data_cancellazione] [smalldatetime] NULL, [tipo] [nvarchar](1) Default('D') " & _
                " CONSTRAINT [PK_LogCancellazioni] PRIMARY KEY CLUSTERED  " & _
                " ([id_sys] Asc)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY] "
        ExecuteQuery(cSQL, False, Nothing)

        ' This and the next two columns are nullable with no default, so existing documents read
        ' NULL in them.
        cSQL = "ALTER TABLE Documenti  ADD [DataCancellazione]  [datetime] NULL "
        ExecuteQuery(cSQL, False, Nothing)

        cSQL = "ALTER TABLE Documenti  ADD [IdOperatoreCancellazione] INT NULL "
        ExecuteQuery(cSQL, False, Nothing)

        cSQL = "ALTER TABLE Documenti  ADD [TipoCancellazione] [nvarchar](10) NULL "
        ExecuteQuery(cSQL, False, Nothing)
    End Sub
#End Region

    'INVIO REPORT EMAIL
    Public Function InviaReportEmail(ByVal m_ImportType As String)

        ' Builds the workbook from two tables, DistintaBase and the one ReportVendutoArticoli
        ' returns, and saves it to disk. It then mails the file to the EmailInvioReport setting,
        ' using the same text for subject and body. Returns True on every path, because a failed
        ' send is logged inside InviaEmailConAllegato rather than raised.
        Dim myDS As DataSet = New DataSet("Report")

        myForm.eventSetLog("Creazione file per invio report....")
        myDS.Tables.Add(ReportDistinteBase())
        myDS.Tables.Add(ReportVendutoArticoli())

        ' ExportDataSet names each worksheet after its table's TableName, so the two tables here
        ' need different names.
        Dim filePath As String = ExportDataSet(myDS)
        InviaEmailConAllegato(My.Settings.EmailInvioReport, "Invio Report Vendite", "Invio Report Vendite", filePath)

        Return True

    End Function

    ''' <summary>
    ''' Sends one message through the SmtpServer setting on port 587 with EnableSsl False, from the
    ''' report account to destinatario. Any exception, from creating the client to the send, is
    ''' caught and logged with its message, and the method returns normally either way. If filePath
    ''' does not exist, the message is still sent, without an attachment.
    ''' </summary>
    Public Sub InviaEmailConAllegato(destinatario As String, oggetto As String, corpo As String, filePath As String)
        Try
            ' Configurazione client SMTP
            Dim smtp As New System.Net.Mail.SmtpClient(My.Settings.SmtpServer)
            smtp.Port = 587
            ' The report account is the only credential; default Windows credentials are not used.
            ' Its password comes from the SmtpPassword setting.
            smtp.Credentials = New System.Net.NetworkCredential("report@mail.example", My.Settings.SmtpPassword)
            smtp.EnableSsl = False
            smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network

            ' Creazione messaggio
            Dim mail As New System.Net.Mail.MailMessage()
            mail.From = New System.Net.Mail.MailAddress("report@mail.example")
            mail.To.Add(destinatario)
            mail.Subject = oggetto
            mail.Body = corpo
            mail.Priority = System.Net.Mail.MailPriority.Normal

            ' Aggiunta allegato
            If System.IO.File.Exists(filePath) Then
                Dim attachment As New System.Net.Mail.Attachment(filePath)
                mail.Attachments.Add(attachment)
            End If

            ' Invio messaggio
            smtp.Send(mail)
            ' Releases the attachment's file and the connection.
            mail.Dispose()
            smtp.Dispose()
            myForm.eventSetLog("Report inviato con successo!")

        Catch ex As Exception
            myForm.eventSetLog("Errore nell'invio del report: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each table of ds to its own worksheet, named by TableName. Column names go in bold on
    ''' row 1 and data starts on row 2, because EPPlus cells are 1-based: a table with 3 columns and
    ''' 2 rows fills A1:C1 with headers and A2:C3 with values. The workbook is saved in
    ''' m_Local_Dir_Temp as Export_ followed by a new GUID and .xlsx, so each call makes a new file
    ''' that stays on disk after the package is disposed.
    ''' </summary>
    Private Function ExportDataSet(ds As DataSet) As String
        Using xlPackage As New ExcelPackage()

            For Each aTable As DataTable In ds.Tables
                Dim worksheet As ExcelWorksheet = xlPackage.Workbook.Worksheets.Add(aTable.TableName)

                ' Scrivi le colonne
                For col As Integer = 0 To aTable.Columns.Count - 1
                    worksheet.Cells(1, col + 1).Value = aTable.Columns(col).ColumnName
                    worksheet.Cells(1, col + 1).Style.Font.Bold = True
                Next

                ' Scrivi i dati
                For row As Integer = 0 To aTable.Rows.Count - 1
                    For col As Integer = 0 To aTable.Columns.Count - 1
                        ' Every value is stored as its ToString text, so numbers land in the sheet
                        ' as text and DBNull cells become empty strings.
                        worksheet.Cells(row + 2, col + 1).Value = aTable.Rows(row)(col).ToString()
                    Next
                Next
            Next

            ' Salva il file
            Dim filePath As String = IO.Path.Combine(m_Local_Dir_Temp, "Export_" & Guid.NewGuid.ToString & ".xlsx")
            xlPackage.SaveAs(New System.IO.FileInfo(filePath))

            Return filePath
        End Using
    End Function

    ''' <summary>
    ''' Builds the DistintaBase table of component totals. For each sold article, every linked row
    ''' in Articoli_Legami_Scarico turns the sold quantity into a component quantity and amount, and
    ''' these are summed per component article. The five columns are added without a type, so they
    ''' hold strings.
    ''' </summary>
    Public Function ReportDistinteBase() As DataTable

        Dim cSQL As String = String.Empty
        Dim aTable As New DataTable
        Dim aNewTable As New DataTable("DistintaBase")
        aNewTable.Columns.Add("ID")
        aNewTable.Columns.Add("Articolo")
        aNewTable.Columns.Add("QntTotale")
        aNewTable.Columns.Add("UM")
        aNewTable.Columns.Add("PrezzoTotale")

        ' datada is TipologiaReport days before today: 0 gives today, and 7 gives the same weekday
        ' one week back. Passing through the short-date string leaves only the date part.
        Dim datada As Date = FormatDateTime(Today.AddDays(-My.Settings.TipologiaReport), DateFormat.ShortDate)
        Dim dataa As Date = FormatDateTime(Today, DateFormat.ShortDate)

        ' The inner query multiplies each link's Quantita by the summed sold quantity, and by the
        ' link's Prezzo for Importo; the outer query adds these across parent articles. Example:
        ' parent A sold 3 plus 2 units with a link of 0.2 of component X at 10, giving 1.0 and 10.
        ' Parent B sold 4 with a link of 0.1 of X at 10, adding 0.4 and 4, so X shows 1.4 and 14.
        ' The LEFT JOIN with IS NOT NULL drops links whose component article is missing.
        cSQL = " SELECT id_sys,  id_sca, SUM(Quantita) As Quantita, Um, SUM(Importo) As Importo, Articolo " & _
               " FROM  (SELECT  Articoli_1.id_sys, Articoli_1.id_sca, (Articoli_Legami_Scarico.Quantita * SUM(Documenti_Item.Quantita)) AS Quantita, Articoli_Legami_Scarico.Um, " & _
               " (Articoli_Legami_Scarico.Quantita * SUM(Documenti_Item.Quantita)* Articoli_Legami_Scarico.Prezzo) AS Importo, Articoli_1.Articolo " & _
               " FROM Articoli INNER Join Documenti_Item On Articoli.Id_sys = Documenti_Item.id_art " & _
               " INNER Join " & _
               " Documenti On Documenti_Item.id_rif = Documenti.id_sys " & _
               " INNER Join " & _
               " Articoli_Legami_Scarico On Articoli.Id_sys = Articoli_Legami_Scarico.id_rif " & _
               " LEFT OUTER JOIN " & _
               " Articoli AS Articoli_1 ON Articoli_Legami_Scarico.id_art = Articoli_1.Id_sys " & _
               " WHERE Documenti_Item.id_art >0 AND Articoli_1.id_sys IS NOT NULL "

        ' Both branches add a day to dataa and apply the same filter, so the window always runs
        ' from 05:00 on datada to 05:00 on the day after today, both ends inclusive, with Data and
        ' Ora joined into one datetime. With TipologiaReport 0 this covers today 05:00 to tomorrow
        ' 05:00.
        If datada = dataa Then
            dataa = dataa.AddDays(+1)
            cSQL += " AND (CAST(CAST(Documenti.Data  + ' ' + Documenti.Ora as DATETIME) AS datetime) >= '" & datada & " 05:00')"
            cSQL += " AND (CAST(CAST(Documenti.Data  + ' ' + Documenti.Ora as DATETIME) AS datetime) <= '" & dataa & " 05:00')"
        Else
            dataa = dataa.AddDays(+1)
            cSQL += " AND (CAST(CAST(Documenti.Data  + ' ' + Documenti.Ora as DATETIME) AS datetime) >= '" & datada & " 05:00')"
            cSQL += " AND (CAST(CAST(Documenti.Data  + ' ' + Documenti.Ora as DATETIME) AS datetime) <= '" & dataa & " 05:00')"
        End If

        ' The outer ORDER BY uses the summed Quantita alias, so components are grouped by id_sca
        ' with the largest quantities first.
        cSQL += " GROUP BY  Articoli_1.id_sys, Articoli_1.id_sca, Articoli_Legami_Scarico.Quantita, Articoli_Legami_Scarico.Um, Articoli_Legami_Scarico.Prezzo, Articoli_1.Articolo) AS Q1  GROUP BY id_sys, id_sca, Um, Articolo  ORDER BY id_sca, Quantita DESC"

        aTable = getDataTable(cSQL, "Table", False)

        Dim nTotQuantita, nTotImporto As Decimal
        nTotQuantita = 0
        nTotImporto = 0

        For Each aRow As DataRow In aTable.Rows
            ' FormatNumber with 2 decimals and FormatCurrency with 3 decimals yield text in the
            ' current culture's format, so the sheet shows display strings rather than numbers.
            aNewTable.Rows.Add(New Object() {aRow("id_sys").ToString, aRow("Articolo").ToString, FormatNumber(aRow("Quantita").ToString(), 2), aRow("Um").ToString, FormatCurrency(aRow("Importo").ToString(), 3)})
            nTotQuantita = nTotQuantita + CDec(aRow("Quantita").ToString())
            nTotImporto = nTotImporto + CDec(aRow("Importo").ToString())
        Next

        aTable.Dispose()

        Return aNewTable

    End Function


End Module
