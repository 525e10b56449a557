Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D



''' <summary>
''' Classe di connessione a SqlServer
''' </summary>
''' <remarks></remarks>
Public Class clsSqlDB

    Dim sql_connection As SqlConnection
    Dim sql_table As String
    Dim sql_where As String
    Dim sql_id As String

    Dim sql_ErrorNumber As Long
    Dim sql_ErrorDescription As String

    Dim colField As New Collection
    Dim colFieldValue As New Collection
    Dim colFieldParam As New Dictionary(Of String, Object)
    Dim colWhereParam As New Dictionary(Of String, Object)

    ''' <summary>
    ''' Apertura della connessione al db
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property sqlConnection() As SqlConnection
        Get
            sqlConnection = sql_connection
        End Get
        Set(ByVal value As SqlConnection)
            sql_connection = value
        End Set
    End Property

    ''' <summary>Tabella su cui si sta lavorando</summary>
    Public Property sqlTable() As String
        Get
            sqlTable = sql_table
        End Get
        Set(ByVal value As String)
            sql_table = value
        End Set
    End Property

    ''' <summary>Restituisce l'id inserito o aggiornato</summary>
    Public ReadOnly Property sqlID() As Long
        Get
            ' sql_id is text converted to Long on read, so a text condition such as a code throws
            ' InvalidCastException here.
            sqlID = sql_id
        End Get
    End Property

    ''' <summary>Restituisce il valore dell'errore riscontrato se il comando non è stato eseguito alcorretto                                                                                  
    '''esegue il comando</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property sqlErrorNumber() As String
        Get
            sqlErrorNumber = sql_ErrorNumber
        End Get
    End Property

    ''' <summary>Restituisce il valore dell'errore riscontrato se il comando non è stato eseguito al corretto                                                                                  
    '''esegue il comando</summary>
    Public ReadOnly Property sqlErrorDescription() As String
        Get
            sqlErrorDescription = sql_ErrorDescription
        End Get
    End Property

    Enum sqlTipoDati
        ''' <summary>Dato testo</summary>
        Testo = 1
        ''' <summary>Dato numerico</summary>
        Numerico = 2
        ''' <summary>Dato per data e ora</summary>
        DataOra = 3
        ''' <summary>Dato per valore booleano</summary>
        Booleano = 4
    End Enum

    ''' <summary>Restituisce l'id dell'ultimo inserimento di questa connessione</summary>
    Private Function getIdMax() As Long

        ' @@IDENTITY is the identity value of this session's last insert, so a row that another
        ' session inserts meanwhile is never taken for ours.
        Dim sql_command As New SqlCommand
        sql_command.Connection = sql_connection
        sql_command.CommandText = "SELECT @@IDENTITY as IdMax"
        Dim Reader As SqlDataReader
        Reader = sql_command.ExecuteReader

        If Reader.Read = True Then
            Dim IdMax As Long
            ' With no insert yet @@IDENTITY is DBNull, which cannot become Long; this runs only
            ' after an insert succeeds.
            IdMax = Reader.Item("IdMax")
            Reader.Close()
            sql_command.Dispose()
            getIdMax = IdMax
        Else
            Reader.Close()
            sql_command.Dispose()
            getIdMax = 0
        End If

    End Function

    ''' <summary>Indicazione di un elemento da inserire o da aggiornare nel db</summary>
    ''' <param name="strNomeCampo">Nome del campo</param>
    ''' <param name="strValueCampo">Valore del campo</param> 
    ''' <param name="IsStringa">
    ''' Il valore può essere:
    '''Testo = Inserimento dati testo
    ''' Numerico = Inserimento dati Numerici
    ''' DataOra = Inserimento dati Data e Ora
    ''' Booleano = Inserimento dati 1 o 0 rappresentano rispettivamente True o False</param>
    ''' <remarks></remarks>
    Public Sub sqlSetField(ByVal strNomeCampo As String, ByVal strValueCampo As String, Optional ByVal IsStringa As sqlTipoDati = sqlTipoDati.Testo)

        If strValueCampo Is Nothing Then
            strValueCampo = String.Empty
        End If

        colField.Add(strNomeCampo)

        ' The parameter number is the field's 1-based position, taken after the add, so the third
        ' field gets "@f3" even when earlier fields were stored as literals.
        Dim strParam As String = "@f" & colField.Count

        ' Only the four enum values store a value; callers must pass one of them so colField and
        ' colFieldValue stay the same length.
        Select Case Val(IsStringa)
            Case sqlTipoDati.Testo

                ' Typographic apostrophes are stored as plain ones.
                colFieldParam.Add(strParam, Replace(strValueCampo, "’", "'"))
                colFieldValue.Add(strParam)

            Case sqlTipoDati.Numerico

                ' Non-numeric text is written as the literal 0 with no parameter; "abc" stores 0.
                If IsNumeric(strValueCampo) = True Then
                    colFieldParam.Add(strParam, CDec(strValueCampo))
                    colFieldValue.Add(strParam)
                Else
                    colFieldValue.Add("0")
                End If

            Case sqlTipoDati.DataOra

                ' A valid date keeps only its date part, so a time of day is stored as midnight;
                ' invalid text becomes SQL Null.
                If IsDate(strValueCampo) = True Then
                    colFieldParam.Add(strParam, CDate(strValueCampo).Date)
                    colFieldValue.Add(strParam)
                Else
                    colFieldValue.Add("Null")
                End If

            Case sqlTipoDati.Booleano

                ' Empty means False; CBool accepts "True", "False" or numeric text such as "1",
                ' and any other text throws to the caller because this method has no handler.
                If strValueCampo = String.Empty Then strValueCampo = False
                If CBool(strValueCampo) = True Then
                    colFieldValue.Add("1")
                Else
                    colFieldValue.Add("0")
                End If

        End Select

    End Sub

    ''' <summary>Insert o Update di un'Immagine all'interno del db</summary>
    ''' <param name="strNomeCampoImage">Nome del campo Image presente nella tabella</param>
    ''' <param name="strFileImage">File da aprire (simbolo...)</param>
    ''' <remarks>Funziona solo su SQLSERVER</remarks>
    Public Sub sqlSetImage(ByVal strNomeCampoImage As String, ByVal strFileImage As String)

        ' Any failure here, such as a missing file, unreadable picture or SQL error, stops the
        ' update and is recorded in the error number and description.
        On Error GoTo ErrHandler

        Dim fs As FileStream
        ' Open file and get binary data
        fs = New FileStream(strFileImage, FileMode.Open, FileAccess.Read)
        Dim bytes As Byte()
        Dim r As BinaryReader = New BinaryReader(fs)
        bytes = r.ReadBytes(CInt(fs.Length))
        Dim btresize As Byte()
        btresize = getCompressImageFromBinary(bytes, 50)
        r.Close()
        fs.Close()

        ' The row is chosen by id_sys = sql_id, so this must follow sqlInsert, which sets sql_id
        ' to the id_sys it inserted, or sqlSetWhere, which sets it to the last condition value.
        Dim strSQL As String = "UPDATE " & sql_table & " SET " & strNomeCampoImage & "=@Logo WHERE id_sys=@IdSys"

        Dim sql_command As New SqlCommand(strSQL, sql_connection)
        ' Parameter for binary data
        sql_command.Parameters.Add("@Logo", SqlDbType.Image, btresize.Length).Value = btresize
        sql_command.Parameters.AddWithValue("@IdSys", If(sql_id, String.Empty))
        sql_command.ExecuteNonQuery()
        sql_command.Dispose()
        Exit Sub

ErrHandler:
        sql_ErrorNumber = Err.Number
        sql_ErrorDescription = Err.Description
    End Sub

    ''' <summary>Imposta una condizione sql (WHERE) in abbinamento ad un update </summary>
    ''' <param name="strNomeCampo">Nome del campo</param>
    ''' <param name="strValueCampo">Valore del campo</param>
    ''' <param name="IsStringa">
    ''' Il valore può essere:
    ''' Testo = Inserimento dati testo
    ''' Numerico = Inserimento dati Numerici
    ''' DataOra = Inserimento dati Data e Ora
    ''' Booleano = Inserimento dati 1 o 0 rappresentano rispettivamente True o False</param>
    ''' <remarks></remarks>
    Public Sub sqlSetWhere(ByVal strNomeCampo As String, ByVal strValueCampo As String, ByVal IsStringa As sqlTipoDati)

        ' Condition parameters use the "@w" prefix, so they never clash with the "@f" field
        ' parameters bound to the same update command.
        Dim strParam As String = "@w" & (colWhereParam.Count + 1)

        If sql_where = String.Empty Then
            sql_where = "WHERE " & strNomeCampo & "=" & strParam
        Else
            sql_where &= " AND " & strNomeCampo & "=" & strParam
        End If

        Select Case IsStringa

            Case sqlTipoDati.Testo

                colWhereParam.Add(strParam, If(strValueCampo, String.Empty))
                ' sql_id always takes the value of the latest condition, so with several
                ' conditions only the last one remains.
                sql_id = strValueCampo

            Case sqlTipoDati.Numerico

                ' CBool, CDate and CDbl throw on text they cannot convert, and this method does
                ' not catch it.
                colWhereParam.Add(strParam, CDbl(strValueCampo))
                sql_id = CDbl(strValueCampo)

            Case sqlTipoDati.DataOra

                colWhereParam.Add(strParam, CDate(strValueCampo))
                sql_id = CDate(strValueCampo)

            Case sqlTipoDati.Booleano

                colWhereParam.Add(strParam, CBool(strValueCampo))
                sql_id = CBool(strValueCampo)

        End Select

    End Sub

    ''' <summary>
    ''' The text is appended as is; with no condition yet it must itself begin with WHERE, and a
    ''' later sqlSetWhere joins with " AND ".
    ''' </summary>
    Public Sub sqlSetAndCustom(ByVal strNomeCampo As String)

        sql_where &= " " & strNomeCampo & " "

    End Sub

    ''' <summary>Comando di inserimento del record nel db </summary>
    ''' <param name="bolForceId">Valore true nel caso si voglia forzare l'inserimento di un'id all'interno del db. Normalmente false in quanto il valore nel db è gestito in automatico come identity</param>
    ''' <returns>Ritorna False in caso di mancato inserimento</returns>
    ''' <remarks></remarks>
    Public Function sqlInsert(Optional ByVal bolForceId As Boolean = False) As Boolean

        Dim sql_command As New SqlCommand
        Dim strSQL As String
        Dim i As Integer
        Dim strTmpNomeCampo As String = ""
        Dim strTmpValoreCampo As String = ""

        On Error GoTo ErrHandler
        sqlInsert = False

        ' No table or no fields returns False without setting the error number or description.
        If sql_table = Nothing Or colField.Count = 0 Then
            Exit Function
        End If

        'Costruzione della stringa SQL
        strSQL = "INSERT INTO " & sql_table & " "

        ' Collection indices start at 1, and names and values pair by position.
        For i = 1 To colFieldValue.Count
            strTmpNomeCampo = strTmpNomeCampo & colField.Item(i) & ","
            strTmpValoreCampo = strTmpValoreCampo & colFieldValue.Item(i) & ","
        Next

        ' Drops the trailing comma; the guard above ensures at least one field.
        strTmpNomeCampo = Left(strTmpNomeCampo, Len(strTmpNomeCampo) - 1)
        strTmpValoreCampo = Left(strTmpValoreCampo, Len(strTmpValoreCampo) - 1)

        strSQL = strSQL & " (" & strTmpNomeCampo & ")"
        strSQL = strSQL & " VALUES "
        strSQL = strSQL & " (" & strTmpValoreCampo & ")"

        ' identity_insert lets an explicit id_sys value reach an identity column; ON and OFF run
        ' in the same batch as the insert.
        If bolForceId Then
            ' Per inserimento forzato manuale dell'ID
            strSQL = "SET identity_insert " & sql_table & " ON;" & vbCrLf & strSQL & ";" & vbCrLf & "SET identity_insert " & sql_table & " OFF" & vbCrLf
        End If

        'Richiamo funzione di insert
        sql_command.Connection = sql_connection
        sql_command.CommandText = strSQL
        ' Only parameterised fields are bound; the literals 0, 1 and Null need none.
        For Each kvParam As KeyValuePair(Of String, Object) In colFieldParam
            sql_command.Parameters.AddWithValue(kvParam.Key, kvParam.Value)
        Next
        sql_command.ExecuteNonQuery()
        sql_command.Dispose()

        'Reset campi di compilazione
        colField = New Collection
        colFieldValue = New Collection
        colFieldParam = New Dictionary(Of String, Object)

        'Reset Codice Inserito 
        sql_id = getIdMax()

        sqlInsert = True
        Exit Function

' On failure the collections are not reset, so the same fields can be sent again after the cause
' is fixed.
ErrHandler:
        sql_ErrorNumber = Err.Number
        sql_ErrorDescription = Err.Description
        sqlInsert = False
    End Function

    ''' <summary>Comando di aggiornamento del record nel db</summary>
    ''' <param name="bolForceId">Valore true nel caso si voglia forzare l'aggiornamento di un'id all'interno del db. Normalmente false in quanto il valore nel db è gestito in automatico come identity</param>
    ''' <returns>Ritorna False in caso di mancato aggiornamento</returns>
    ''' <remarks></remarks>
    Public Function sqlUpdate(Optional ByVal bolForceId As Boolean = False) As Boolean

        Dim sql_command As New SqlCommand
        Dim strSQL As String
        Dim i As Integer
        Dim strTmp As String = ""

        On Error GoTo ErrHandler
        sqlUpdate = False

        If sql_table = Nothing Or colField.Count = 0 Then
            Exit Function
        End If

        'Costruzione della stringa SQL
        strSQL = "UPDATE " & sql_table & " SET "

        For i = 1 To colFieldValue.Count
            strTmp = strTmp & colField.Item(i) & "=" & colFieldValue.Item(i) & ","
        Next

        strTmp = Left(strTmp, Len(strTmp) - 1)

        strSQL = strSQL & " " & strTmp

        ' Without a condition the update never runs: a message is shown and False is returned.
        If sql_where = Nothing Then
            MsgBox("Manca Condizione WHERE", vbExclamation)
            Exit Function
        End If

        strSQL = strSQL & " " & sql_where

        If bolForceId Then
            ' Per aggiornamento forzato manuale dell'ID
            strSQL = "SET identity_insert " & sql_table & " ON;" & vbCrLf & strSQL & ";" & vbCrLf & "SET identity_insert " & sql_table & " OFF" & vbCrLf
        End If

        'Richiamo funzione di update
        sql_command.Connection = sql_connection
        sql_command.CommandText = strSQL
        ' Field and condition parameters are both bound; their prefixes keep the names distinct.
        For Each kvParam As KeyValuePair(Of String, Object) In colFieldParam
            sql_command.Parameters.AddWithValue(kvParam.Key, kvParam.Value)
        Next
        For Each kvParam As KeyValuePair(Of String, Object) In colWhereParam
            sql_command.Parameters.AddWithValue(kvParam.Key, kvParam.Value)
        Next
        sql_command.ExecuteNonQuery()
        sql_command.Dispose()

        sqlUpdate = True
        Exit Function

ErrHandler:
        sql_ErrorNumber = Err.Number
        sql_ErrorDescription = Err.Description
        sqlUpdate = False
    End Function

    Private Function GetCodecInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        ' Throws when no installed encoder matches; GDI+ normally provides image/jpeg.
        Throw New ArgumentOutOfRangeException(String.Format("'{0}' not supported", mimeType))
    End Function

    ''' <summary>Funzione per il resize e la ricompressione delle immagini in byte per un maggiore comprerssione dello spazio nel db per le immagini</summary>
    ''' <param name="img">Immagine</param>
    ''' <param name="fileName">File di Arrivo</param>
    ''' <param name="quality">Qualita da ottenere da 1 a 100 solitamente 50</param> 
    ''' <remarks></remarks>
    Public Sub getCompressImageFromImage(ByVal img As Image, ByVal fileName As String, Optional ByVal quality As Long = 50)

        Dim parameterSet As EncoderParameters = New EncoderParameters(1)
        parameterSet.Param(0) = New EncoderParameter(Encoder.Quality, quality)

        ' A failed save is passed on to the caller.
        Try
            img.Save(fileName, GetCodecInfo("image/jpeg"), parameterSet)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>Funzione per il resize e la ricompressione delle immagini in byte per un maggiore comprerssione dello spazio nel db per le immagini</summary>
    ''' <param name="oImage">Array di Immagine</param>
    ''' <param name="quality">Qualita da ottenere da 1 a 100 solitamente 50</param> 
    ''' <returns>Array ridimensionato e ricompresso ideale per un immagine logo da visualizzare nelle stampe e con valori massimi in larghezza pari a 300x300 pixel</returns>
    ''' <remarks></remarks>
    Public Function getCompressImageFromBinary(ByVal oImage() As Byte, Optional ByVal quality As Long = 50) As Byte()
        Dim oSecondImage As System.Drawing.Image
        Dim oResult As System.IO.MemoryStream = New System.IO.MemoryStream
        Dim parameterSet As EncoderParameters = New EncoderParameters(1)
        parameterSet.Param(0) = New EncoderParameter(Encoder.Quality, quality)
        Dim Memory As System.IO.MemoryStream

        ' Input that is not a picture throws to the caller, so no empty image is stored.
        Try
            Memory = New System.IO.MemoryStream
            Memory.Write(oImage, 0, oImage.Length)
            oSecondImage = System.Drawing.Image.FromStream(Memory)

            ''Riscalo immagine
            oSecondImage = ResizeImage(oSecondImage, 1140)

            oSecondImage.Save(oResult, GetCodecInfo("image/jpeg"), parameterSet)
            oSecondImage = Bitmap.FromStream(oResult)
            Memory.Close()
        Catch exAny As Exception
            Throw
        End Try

        Return oResult.ToArray
    End Function

    ''' <summary>Funzione per la modifica delle dimensioni dell'immagine da inserire nel database.
    ''' Vengono mantenute le proporzioni, stabilendo anche una dimensione massima (larghezza)</summary>
    ''' <param name="imgOriginal">Immagine originale da ridimensionare.
    ''' </param>
    ''' <param name="nMaxWidth">Dimensione massima della larghezza. Default: 1140</param>
    ''' <returns>Imagine ridimensionata.</returns>
    ''' <remarks></remarks>
    Public Function ResizeImage(ByVal imgOriginal As Drawing.Image, Optional ByVal nMaxWidth As Int32 = 1140) As Drawing.Image
        Dim yNewHeight As Int32
        Dim bmpResized As Bitmap
        Dim g As Graphics

        ' Narrower pictures come back as the same object, not a copy; a width exactly equal to the
        ' limit is still redrawn.
        If imgOriginal.Width < nMaxWidth Then Return imgOriginal

        'le proporzioni , stabilendo  una  dimensione massima 
        yNewHeight = (nMaxWidth * imgOriginal.Height / imgOriginal.Width)
        ' The height keeps the aspect ratio: 2280x1520 becomes 1140x760.
        bmpResized = New Bitmap(nMaxWidth, yNewHeight)
        g = Graphics.FromImage(bmpResized)

        ' High-quality smoothing, bicubic interpolation and pixel offset keep downscaled logos
        ' sharp.
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

        g.DrawImage(imgOriginal, New Rectangle(0, 0, nMaxWidth, yNewHeight))
        g.Dispose()

        Return bmpResized
    End Function

End Class
