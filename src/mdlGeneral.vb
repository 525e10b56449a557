' Shared support for a Windows Forms sync program, holding its settings, connections and SQL
' Server and OLE DB data helpers. Main blocks a second running copy, creates the temp and log
' folders, shows the splash form and then runs frmSync. Most SQL helpers open their own
' connection, either from m_RemoteConnectionString or from m_ConnectionString, and report failure
' through a return value or an empty result rather than an exception. SincroRemoteTable ties the
' helpers together: it reads rows with an unset GuidCloud, inserts them over a separate remote
' connection, and marks each row that was inserted.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Math
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Reflection


Module mdlGeneral

    ''' <summary>
    ''' Win32 volume query; the volume serial number comes back through the ByRef VolumeSerialNumber
    ''' argument, and getSerialComputer reads only that value.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetVolumeInformation")>
    Public Function GetVolumeInformation(ByVal RootPathName As String, ByVal VolNameBuffer As System.Text.StringBuilder, ByVal VolumeSize As Integer, ByRef VolumeSerialNumber As Integer, ByRef maxComponentLength As Integer, ByVal FileSysFlags As Integer, ByVal FileSystemName As System.Text.StringBuilder, ByVal FileSystemNameSize As Integer) As Boolean
    End Function

    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Long, ByVal lpOperation As String, _
ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long

    Public m_Local_Dir_Temp As String = ""
    Public m_Local_Dir_Log As String = ""

    ''' <summary>
    ''' Module-wide connections filled by OpenConnection and OpenRemoteConnection. Several helpers
    ''' below declare a local variable with the same name, which hides these fields inside those
    ''' methods.
    ''' </summary>
    Public connDB As New System.Data.SqlClient.SqlConnection
    Public connRemoteDB As New System.Data.SqlClient.SqlConnection

    ''' <summary>
    ''' The local connection string is used by getRecord, getRecordCount and OpenConnection. The
    ''' remote one is built by OpenRemoteConnection and read by getDataTable, getDataTableCount,
    ''' getIDAttivita and ExecuteQuery.
    ''' </summary>
    Public m_ConnectionString As String = ""
    Public m_RemoteConnectionString As String = ""

    Public m_ImportType As String = My.Settings.ImportType
    Public m_KeyPos As String = My.Settings.KeyPOS

    Public m_SyncTimerMilliseconds As Long = 120000      'Syncronizzazione TIMER aspetta 120 sencondo ogni sincroniz
    Public m_SyncTimerReportMilliseconds As Long = 60000 'Syncronizzazione TIMER aspetta 60 sencondo ogni sincroniz
    Public m_SyncAll As Boolean = True

    Public m_StopSync As Boolean = False

    Public m_FirstOpen As Boolean = True

    'MS_SQL Init 
    Public MSQL_Server As String = My.Settings.MSQLServer
    Public MSQL_FileTraining As String = My.Settings.FileTraining
    Public MSQL_Password As String = "<MSQL_PASSWORD>"
    Public MSQL_RemoteServer As String = My.Settings.MSQLRemoteServer
    Public MSQL_RemoteDatabase As String = My.Settings.MSQLRemoteDB
    Public MSQL_RemoteUser As String = My.Settings.MSQLRemoteUser
    Public MSQL_RemotePassword As String = My.Settings.MSQLRemotePassword

    Public MSQL_LocalServer As String = My.Settings.PosBySQLServer
    Public MSQL_LocalDatabase As String = My.Settings.PosBySQLDB
    Public MSQL_LocalUser As String = My.Settings.PosBySQLUser
    Public MSQL_LocalPassword As String = My.Settings.PosBySQLPassword

    'CODICE ACCESSO CAMBIO RAPIDO
    Public m_AppZenlenor As Boolean = True
    Public m_AppPassword As String = My.Settings.AppPassword

    ''' <summary>
    ''' The duplicate-process check runs first, so a second copy exits before it creates folders or
    ''' shows any form. The splash form is shown modally and disposed before frmSync becomes the
    ''' main form of the message loop.
    ''' </summary>
    Public Sub Main()

        'Se trova già un processo attivo viene cancellato
        If getProcessExists() Then
            MsgBox("Attenzione, processo già lanciato il programma verrà terminato!", MsgBoxStyle.Critical)
            End
        End If

        Application.EnableVisualStyles()
        Application.DoEvents()

        m_Local_Dir_Temp = My.Application.Info.DirectoryPath & "\temp"
        ' CreateDirectory does not fail if the folder already exists, so this is safe on every
        ' start; CreateLog writes into the log folder.
        My.Computer.FileSystem.CreateDirectory(m_Local_Dir_Temp)

        m_Local_Dir_Log = My.Application.Info.DirectoryPath & "\log"
        My.Computer.FileSystem.CreateDirectory(m_Local_Dir_Log)

        frmSpashScreen.ShowDialog()
        frmSpashScreen.Dispose()

        Application.Run(frmSync)
    End Sub

    ''' <summary>
    ''' GetProcessesByName includes the current process. With one copy running, the array has a
    ''' single element and UBound is 0, so the function returns True only when at least one other
    ''' process has the same name.
    ''' </summary>
    Public Function getProcessExists() As Boolean

        'Controllo se il programma non è pertato
        Dim arrRunning() As Process = Process.GetProcessesByName(Application.ProductName)

        If UBound(arrRunning) > 0 Then
            Return True

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Reads the serial number of the C: volume and returns its octal digits reversed. If the API
    ''' call fails, the serial stays 0 and the result is "0".
    ''' </summary>
    Public Function getSerialComputer() As String
        Dim myDrive As String = "C:\"
        Dim myVolumeLabel As New StringBuilder("")
        Dim myVolumeSerialNumber As Integer = 0
        Dim maxFileNameLength As Integer = 0
        Dim fileSysFlags As Integer = 0
        Dim myFileSystemName As New StringBuilder("")
        GetVolumeInformation(myDrive, myVolumeLabel, myVolumeLabel.Capacity, myVolumeSerialNumber, maxFileNameLength, fileSysFlags, myFileSystemName, myFileSystemName.Capacity)

        Return StrReverse(Oct(myVolumeSerialNumber))

    End Function

    ''' <summary>
    ''' Passes the string from getSerialComputer through Oct twice and then Hex, so the key depends
    ''' only on the volume serial.
    ''' </summary>
    Public Function getSerialKey() As String
        Return Hex(Oct(Oct(getSerialComputer())))
    End Function


    ''' <summary>
    ''' Sends text to the log shown by frmSync; the False argument is passed straight through to
    ''' ImpostaLog.
    ''' </summary>
    Public Sub SetRemoteLog(ByVal sTextLog As String)
        frmSync.ImpostaLog(sTextLog, False)
    End Sub

    ''' <summary>
    ''' Runs a SELECT on the remote database and returns the first table of the result. On any
    ''' error, it returns the empty DataTable created here, so callers can read Rows.Count without a
    ''' null check. With bolError set, it also shows the message and the SQL text.
    ''' </summary>
    Public Function getDataTable(ByVal strSQL As String, Optional ByVal sTableName As String = "Table", Optional ByVal bolError As Boolean = False) As System.Data.DataTable

        'Apro connessione
        Dim connDB As New SqlConnection
        Dim comDB As New System.Data.SqlClient.SqlDataAdapter
        Dim oDS As New System.Data.DataSet
        Dim oDT As New System.Data.DataTable

        Try
            connDB.ConnectionString = m_RemoteConnectionString
            connDB.Open()

            comDB = New SqlDataAdapter(strSQL, connDB)
            comDB.Fill(oDS, sTableName)

            oDT = oDS.Tables(0)

            oDS.Dispose()
            comDB.Dispose()
            connDB.Dispose()

        Catch ex As Exception
            connDB.Dispose()

            If bolError = True Then
                MsgBox(ex.Message & vbCrLf & vbCrLf & strSQL, MsgBoxStyle.Critical)
            End If

        End Try

        Return oDT
    End Function

    ''' <summary>
    ''' Counts rows by loading every matching row and counting them on the client. sWHERE is
    ''' appended as written, so it must start with "WHERE" when used. Errors return 0, which looks
    ''' the same as an empty table.
    ''' </summary>
    Public Function getDataTableCount(ByVal sTableName As String, Optional ByVal sWHERE As String = "") As Long

        'Apro connessione
        Dim connDB As New SqlConnection
        Dim comDB As New System.Data.SqlClient.SqlDataAdapter
        Dim oDS As New System.Data.DataSet
        Dim nRowCount As Long = 0

        Dim strSQL As String = "SELECT * FROM " & sTableName & " " & sWHERE

        Try
            connDB.ConnectionString = m_RemoteConnectionString
            connDB.Open()

            comDB = New SqlDataAdapter(strSQL, connDB)
            comDB.Fill(oDS, sTableName)

            nRowCount = oDS.Tables(0).Rows.Count

            oDS.Dispose()
            comDB.Dispose()
            connDB.Dispose()

        Catch ex As Exception
            connDB.Dispose()
        End Try

        Return nRowCount
    End Function

    ''' <summary>
    ''' Returns id_sys from the first row of the Attività table, or 0 when the table is empty or the
    ''' query fails.
    ''' </summary>
    Public Function getIDAttivita() As Long

        'Apro connessione
        Dim connDB As New SqlConnection
        Dim comDB As New System.Data.SqlClient.SqlDataAdapter
        Dim oDS As New System.Data.DataSet
        Dim nID As Long = 0

        Dim strSQL As String = "SELECT * FROM Attività"

        Try

            connDB.ConnectionString = m_RemoteConnectionString
            connDB.Open()

            comDB = New SqlDataAdapter(strSQL, connDB)
            comDB.Fill(oDS, "Attivita")

            If oDS.Tables(0).Rows.Count > 0 Then

                nID = CLng(oDS.Tables(0).Rows(0).Item("id_sys"))

            End If

            oDS.Dispose()
            comDB.Dispose()
            connDB.Dispose()

        Catch ex As Exception
            connDB.Dispose()
        End Try

        Return nID
    End Function

    ''' <summary>
    ''' With no connection given, it builds the remote connection string on first use, opens a
    ''' private connection and disposes it afterwards. A passed connection is used as is and left
    ''' open, which lets a caller run several statements, such as SET IDENTITY_INSERT, on one
    ''' session.
    ''' </summary>
    Public Function ExecuteQuery(ByVal strSQL As String, Optional ByVal bolError As Boolean = False, Optional ByVal oConnection As SqlConnection = Nothing) As Boolean

        Dim connDB As New SqlConnection
        Dim comDB As New SqlCommand
        Dim bolEseguito As Boolean = False

        Try

            If oConnection Is Nothing Then

                If m_RemoteConnectionString = String.Empty Then OpenRemoteConnection()

                connDB.ConnectionString = m_RemoteConnectionString
                connDB.Open()

                comDB.Connection = connDB
            Else
                comDB.Connection = oConnection
            End If

            comDB.CommandText = strSQL
            ' The result is True only if ExecuteNonQuery returns without throwing. The number of
            ' affected rows is not checked, so an UPDATE that matches nothing still counts as
            ' success.
            comDB.ExecuteNonQuery()

            bolEseguito = True

        Catch ex As Exception

            If bolError = True Then
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End If

            bolEseguito = False

        End Try

        connDB.Dispose()
        comDB.Dispose()

        Return bolEseguito

    End Function

    ''' <summary>
    ''' OLE DB counterpart of ExecuteQuery. The caller owns the connection and must open it; only
    ''' the command is disposed here.
    ''' </summary>
    Public Function ExecuteAccessQuery(ByVal strSQL As String, ByVal oConnection As System.Data.OleDb.OleDbConnection, Optional ByVal bolError As Boolean = False) As Boolean

        Dim comDB As New System.Data.OleDb.OleDbCommand
        Dim bolEseguito As Boolean = False

        Try

            comDB.Connection = oConnection
            comDB.CommandText = strSQL
            comDB.ExecuteNonQuery()

            bolEseguito = True

        Catch ex As Exception

            If bolError = True Then
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End If

            bolEseguito = False

        End Try

        comDB.Dispose()

        Return bolEseguito

    End Function

    ''' <summary>
    ''' Looks up one row in the local database by an exact text match and returns one field through
    ''' sFieldDataText. The return value is True when a row is found; otherwise the field is set to
    ''' Nothing. Under On Error Resume Next, a missing column or a failed close does not raise.
    ''' </summary>
    Public Function getRecord(ByVal sTable As String, ByVal sFieldSearch As String, ByVal sFieldSearchValue As String, ByVal sFieldDataField As String, ByRef sFieldDataText As String) As Boolean

        Dim connDB As New SqlConnection
        Dim comDB As New SqlCommand
        Dim rstDB As SqlDataReader

        On Error Resume Next

        ' Doubling single quotes keeps the value inside its SQL literal, for example "l'anno"
        ' becomes 'l''anno'. Table and field names are inserted unescaped.
        sFieldSearchValue = Replace(sFieldSearchValue, "'", "''")

        connDB.ConnectionString = m_ConnectionString
        connDB.Open()

        comDB.Connection = connDB
        comDB.CommandText = "SELECT * FROM " & sTable & " WHERE " & sFieldSearch & "='" & sFieldSearchValue & "'"
        rstDB = comDB.ExecuteReader()

        ' A failed open or query leaves no reader, which counts as no match.
        If rstDB IsNot Nothing AndAlso rstDB.Read() Then

            sFieldDataText = rstDB.Item(sFieldDataField).ToString

            connDB.Close()
            connDB.Dispose()
            rstDB.Close()
            comDB.Dispose()

            getRecord = True

        Else

            sFieldDataText = Nothing

            connDB.Close()
            connDB.Dispose()
            rstDB.Close()
            comDB.Dispose()

            getRecord = False

        End If

    End Function

    ''' <summary>
    ''' COUNT(id_sys) skips rows where id_sys is null. As in getDataTableCount, sWhere must include
    ''' its own "WHERE". Under On Error Resume Next, a failed query leaves nValue at 0.
    ''' </summary>
    Public Function getRecordCount(ByVal sTable As String, Optional ByVal sWhere As String = "") As Long

        Dim connDB As New SqlConnection
        Dim comDB As New SqlCommand
        Dim rstDB As SqlDataReader
        Dim nValue As Long = 0

        On Error Resume Next

        connDB.ConnectionString = m_ConnectionString
        connDB.Open()

        comDB.Connection = connDB
        comDB.CommandText = "SELECT count(id_sys) as TOT FROM " & sTable & " " & sWhere
        rstDB = comDB.ExecuteReader()

        If rstDB.Read() Then

            nValue = CLng(rstDB.Item("TOT").ToString)

            connDB.Close()
            connDB.Dispose()
            rstDB.Close()
            comDB.Dispose()

            getRecordCount = nValue

        Else

            nValue = 0

            connDB.Close()
            connDB.Dispose()
            rstDB.Close()
            comDB.Dispose()

            getRecordCount = nValue

        End If

    End Function


    ''' <summary>
    ''' Replaces connDB with a new connection opened from m_ConnectionString as it stands at call
    ''' time. Any error during the open is caught by On Error Resume Next and reported as False
    ''' through Err.Number.
    ''' </summary>
    Public Function OpenConnection() As Boolean

        On Error Resume Next
        connDB = New SqlConnection

        If MSQL_Server = String.Empty Then
            MSQL_Server = "SERVERKO"
        End If

        connDB.ConnectionString = m_ConnectionString
        connDB.Open()

        If Err.Number Then
            Err.Clear()

            OpenConnection = False

        Else

            OpenConnection = True

        End If

    End Function

    ''' <summary>
    ''' Rebuilds m_RemoteConnectionString from the remote settings each time. When no user is set,
    ''' no user or password is appended. It then opens connRemoteDB; with viewError set, the error
    ''' text is shown before returning False.
    ''' </summary>
    Public Function OpenRemoteConnection(Optional viewError As Boolean = False) As Boolean

        On Error Resume Next
        connRemoteDB = New SqlConnection

        If MSQL_RemoteServer = String.Empty Then
            MSQL_RemoteServer = "SERVERKO"
        End If

        m_RemoteConnectionString = "Data Source=" & MSQL_RemoteServer & ";Initial Catalog=" & MSQL_RemoteDatabase & ";Persist Security Info=True"

        If Not MSQL_RemoteUser = String.Empty Then
            m_RemoteConnectionString &= ";User ID=" & MSQL_RemoteUser & ";Password=" & MSQL_RemotePassword
        End If

        connRemoteDB.ConnectionString = m_RemoteConnectionString
        connRemoteDB.Open()

        If Err.Number Then
            If viewError Then
                MsgBox(Err.Description, MsgBoxStyle.Critical)
            End If

            Err.Clear()
            OpenRemoteConnection = False
        Else
            OpenRemoteConnection = True
        End If

    End Function
    ''' <summary>
    ''' Closing only when the state is Open avoids an exception on a connection that was never
    ''' opened or is already closed.
    ''' </summary>
    Public Sub CloseConnection()

        If connDB.State = ConnectionState.Open Then connDB.Close()

    End Sub

    Public Sub CloseRemoteConnection()

        If connRemoteDB.State = ConnectionState.Open Then connRemoteDB.Close()

    End Sub

    ''' <summary>
    ''' Swaps every dot for a comma, for example "12.50" becomes "12,50". No other check is made on
    ''' the text.
    ''' </summary>
    Public Function convertCDEC(ByVal sValue As String) As String

        sValue = Replace(sValue, ".", ",")

        Return sValue

    End Function

    ''' <summary>
    ''' Appends to one file per day, named with the year, then the month and day padded to two
    ''' digits. Line breaks are removed from the message, and the extra vbCrLf after WriteLine
    ''' leaves a blank line between entries. Write errors are ignored so logging never stops the
    ''' caller.
    ''' </summary>
    Public Sub CreateLog(ByVal sLog As String)

        Dim sFileLog As String = m_Local_Dir_Log & "\net_retail_cloud_log_" & CStr(Today.Year) & "_" & Format(Today.Month, "00") & "_" & Format(Today.Day, "00") & ".txt"
        Dim objWriteLogFile As System.IO.StreamWriter

        Try
            objWriteLogFile = My.Computer.FileSystem.OpenTextFileWriter(sFileLog, True)

            objWriteLogFile.WriteLine("[" & Now & "] " & Replace(sLog, vbCrLf, "") & vbCrLf)
            objWriteLogFile.Close()
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Questa funzione scarica la prenotazione dal Web Service per poterla visualizzare
    ''' integrata con la cassa
    ''' </summary>
    ''' <param name="sKeyDsag"></param>
    ''' <returns></returns>
    Public Function GartevioPetWebServiceBooking(ByVal sKeyDsag As String) As System.Data.DataTable

        ' The three possible results are: Nothing for an empty key, an empty table when the
        ' service returns nothing or the call fails, and otherwise the JSON result deserialized by
        ' Newtonsoft into a DataTable.
        Dim oDTReturn As New System.Data.DataTable

        If sKeyDsag = String.Empty Then Return Nothing

        Dim client As New System.Net.WebClient
        Dim sURLWebService As String = "http://appserv1.booking.example/petservice/api/PetOwnerBooking/" & sKeyDsag

        Try

            Dim str As Object = client.DownloadString(New Uri(sURLWebService))

            If str <> String.Empty Then

                oDTReturn = Newtonsoft.Json.JsonConvert.DeserializeObject(Of System.Data.DataTable)(str)

            Else

                'NON PRENOTAZIONE NON FA NULLA

            End If

        Catch

            'Errore Webe Service

        End Try

        Return oDTReturn

    End Function

    ''' <summary>
    ''' Queries dBASE files in a folder through the Visual FoxPro OLE DB provider, which must be
    ''' installed. There is no Try block, so provider or SQL errors reach the caller.
    ''' </summary>
    Public Function getDataTableDbf(ByVal sFolderDbf As String, ByVal sSQLDbf As String) As System.Data.DataTable

        Dim ConnectionString As New System.Text.StringBuilder
        Dim oDT As New System.Data.DataTable

        With ConnectionString
            'Builds provider (VFP).
            .Append("Provider=VFPOLEDB.1;")

            'Sets data source.
            .Append("Data Source=" & sFolderDbf & ";")

            'Sets format .DBF.
            .Append("Extended Properties=dBASE IV;")

            'Sets user.
            .Append("User ID=Admin;")

            'Sets password.
            .Append("Password=;")

        End With

        'Creates DataAdapter.
        Dim oleDataAdapter As New OleDb.OleDbDataAdapter(sSQLDbf, ConnectionString.ToString)

        'Creates and sets DataSet.
        oleDataAdapter.Fill(oDT)

        Return oDT

    End Function

    ''' <summary>
    ''' Copies to the remote database every local row whose GuidCloud is null or empty. If the
    ''' remote connection cannot be opened, it returns at once and nothing is marked.
    ''' </summary>
    Public Sub SincroRemoteTable(ByVal sTableName As String)

        Dim sSQLInsert As String = String.Empty

        'Inserisco anche i dati dello scontrino cassa
        Dim connRemoteDB As New SqlConnection

        connRemoteDB.ConnectionString = "Data Source=" & MSQL_RemoteServer & ";Initial Catalog=" & MSQL_RemoteDatabase & ";Persist Security Info=True;User ID=" & MSQL_RemoteUser & ";Password=" & MSQL_RemotePassword & ";"

        Try
            connRemoteDB.Open()
        Catch ex As Exception
            Exit Sub
        End Try

        'Carico tabella da verificare
        Dim oDT As DataTable = getDataTable("SELECT * FROM " & sTableName & " WHERE (GuidCloud is null)  OR (GuidCloud='')", "Table", False)

        'Abilito append identity
        ExecuteQuery("SET IDENTITY_INSERT " & sTableName & " ON", True, connRemoteDB)

        If oDT.Rows.Count > 0 Then
            SetRemoteLog("Remote Table Sync " & sTableName & Now.ToString)
        End If

        For Each orw As DataRow In oDT.Rows

            sSQLInsert = "INSERT " & sTableName & " ("
            For Each oColumn As DataColumn In oDT.Columns
                sSQLInsert &= "[" & oColumn.ColumnName & "],"
            Next
            ' Mid with length minus one removes the comma left after the last column name. The
            ' same step is repeated after the value list.
            sSQLInsert = Mid(sSQLInsert, 1, sSQLInsert.Length - 1)
            sSQLInsert &= ") VALUES ("

            For Each oColumn As DataColumn In oDT.Columns

                ' Numeric columns are written as quoted text with a dot as the decimal mark, for
                ' example 12,5 becomes '12.5', and an empty value becomes Null. Other empty values
                ' become '' rather than Null.
                If oColumn.DataType.Name = "Decimal" Or oColumn.DataType.Name = "Single" Or oColumn.DataType.Name = "Double" Then
                    If orw.Item(oColumn).ToString <> String.Empty Then
                        sSQLInsert &= "'" & orw.Item(oColumn).ToString.Replace(",", ".") & "',"
                    Else
                        sSQLInsert &= "Null,"
                    End If
                Else
                    If orw.Item(oColumn).ToString <> String.Empty Then
                        sSQLInsert &= "'" & orw.Item(oColumn).ToString.Replace("'", "''") & "',"
                    Else
                        sSQLInsert &= "'',"
                    End If

                End If

            Next

            sSQLInsert = Mid(sSQLInsert, 1, sSQLInsert.Length - 1)
            sSQLInsert &= ")" & vbCrLf

            ' ExecuteQuery does not close a connection passed to it, so connRemoteDB stays open
            ' for the next row and is disposed only after the loop. The row is stamped only once
            ' its insert succeeded, so a failed row is tried again.
            If ExecuteQuery(sSQLInsert, True, connRemoteDB) Then
                'Aggiorno stato GUID per non ripetere riga
                ExecuteQuery("UPDATE " & sTableName & " SET GuidCloud='" & Guid.NewGuid.ToString & "' WHERE id_sys=" & orw.Item("id_sys").ToString)
            End If

            ' This line is logged for every row, whether or not the insert succeeded.
            SetRemoteLog("Remote Add Row (" & orw.Item("id_sys").ToString & ") " & sTableName & Now.ToString)

        Next

        'Disattivo appendiente identity
        ExecuteQuery("SET IDENTITY_INSERT " & sTableName & " OFF", True, connRemoteDB)

        oDT.Dispose()
        connRemoteDB.Dispose()

    End Sub


    ''' <summary>
    ''' Returns 0 for non-numeric input. Otherwise the value goes through Decimal and back to text
    ''' in the current culture, and the comma is changed to a dot. In an Italian culture, "1,50"
    ''' gives 1.5, then "1,5", then "1.5".
    ''' </summary>
    Public Function AccessFormatNumber(ByVal sValue As String) As String

        If Not IsNumeric(sValue) Then
            Return 0
        End If

        sValue = CDec(sValue)
        sValue = Replace(sValue, ",", ".")

        Return sValue

    End Function

    Public Function AccessGetAut(ByVal sKey As String, ByVal sValue As String) As Integer

        ' Case-insensitive test for the whole entry, e.g. key "adm" in "USER;ADM;" returns 1 and
        ' in "USER;XADM;" returns 0.
        If (";" & sValue.ToUpper).Contains(";" & sKey.ToUpper & ";") Then
            Return 1

        Else
            Return 0

        End If

    End Function

    ''' <summary>
    ''' Same flow as getDataTable, but against a fixed operators database. An error leaves an empty
    ''' DataTable and shows a message only when bolError is set.
    ''' </summary>
    Public Function getDataTableTelvalin(ByVal strSQL As String, Optional ByVal sTableName As String = "Table", Optional ByVal bolError As Boolean = False) As System.Data.DataTable

        'Apro connessione
        Dim connDB As New SqlConnection
        Dim comDB As New System.Data.SqlClient.SqlDataAdapter
        Dim oDS As New System.Data.DataSet
        Dim oDT As New System.Data.DataTable

        Try
            ' Uses its own connection string, independent of m_RemoteConnectionString; the server
            ' comes from the OperatoriServer setting.
            connDB.ConnectionString = "Data Source=" & My.Settings.OperatoriServer & ";Initial Catalog=ZenlenorLiveOperatori;Persist Security Info=True;User ID=net;Password=<PASSWORD>;"
            connDB.Open()

            comDB = New SqlDataAdapter(strSQL, connDB)
            comDB.Fill(oDS, sTableName)

            oDT = oDS.Tables(0)

            oDS.Dispose()
            comDB.Dispose()
            connDB.Dispose()

        Catch ex As Exception
            connDB.Dispose()

            If bolError = True Then
                MsgBox(ex.Message & vbCrLf & vbCrLf & strSQL, MsgBoxStyle.Critical)
            End If

        End Try

        Return oDT

    End Function


End Module
