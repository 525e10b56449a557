' Turns rows from local DataTables into JSON payloads and posts them to a remote sync web API,
' with one endpoint for each kind of record: activity, customers, fidelity card holders, card
' movements and documents. Each public Set method copies DataRow columns into one of the nested
' payload classes, swapping DBNull for a default on the columns it checks, and then hands the
' object to postDataString. postDataString serializes the object with Newtonsoft.Json, posts it,
' logs the outcome with any card password masked, and returns whether the reply text contained
' "true". The endpoint URLs are built in the constructor from the two host fields, so every Set
' call depends on construction having run first.
Imports Newtonsoft.Json

Public Class clsApiNetFoodSync

    ''' <summary>
    ''' Base address for the fidelity card and movement endpoints; the constructor assigns it, and
    ''' the URL fields below are built from it by string concatenation.
    ''' </summary>
    Private m_net_retail_host_name As Object = String.Empty
    ''' <summary>
    ''' Base address for the activity, customer and document endpoints. It is kept separate so those
    ''' three can point elsewhere, although the constructor currently gives it the same value as the
    ''' retail host.
    ''' </summary>
    Private m_net_retail_admin_host_name As Object = String.Empty

    ''' <summary>
    ''' Each initializer holds only the endpoint name; the constructor overwrites it with the host
    ''' prefix followed by that name, giving the full URL that postDataString receives.
    ''' </summary>
    Private m_net_url_set_fidelity_card As String = "PastPaySetFidelityCard"
    Private m_net_url_set_movimenti As String = "PastPaySetMovimenti"
    Private m_net_url_set_attivita As String = "PastPaySetAttivita"
    Private m_net_url_set_clienti As String = "PastPaySetClienti"
    Private m_net_url_set_documenti As String = "PastPaySetDocumenti"

    Public Sub New()
        m_net_retail_host_name = "https://api.sync.example/api/"
        m_net_retail_admin_host_name = "https://api.sync.example/api/"
        m_net_url_set_fidelity_card = m_net_retail_host_name & "PastPaySetFidelityCard"
        m_net_url_set_movimenti = m_net_retail_host_name & "PastPaySetMovimenti"
        m_net_url_set_attivita = m_net_retail_admin_host_name & "PastPaySetAttivita"
        m_net_url_set_clienti = m_net_retail_admin_host_name & "PastPaySetClienti"
        m_net_url_set_documenti = m_net_retail_admin_host_name & "PastPaySetDocumenti"
    End Sub

    ''' <summary>
    ''' Sends one fidelity card holder and returns True only when the API reply contains "true".
    ''' sGuidSinc becomes the record's id, and a fresh random password is generated on every call,
    ''' so resending the same row posts a different password each time. cli_guid_attivita is left
    ''' unset here.
    ''' </summary>
    Public Function SetClientiFidelityCard(ByRef oRowCliente As DataRow, ByRef sGuidSinc As String) As Boolean

        Dim client As New ClientiFidelityCard
        Dim rst As Boolean = False

        client = New ClientiFidelityCard
        client.cli_id_guid = sGuidSinc
        client.cli_fidelity_card = oRowCliente("FidelityCard")
        client.cli_cognome = oRowCliente("Cognome")
        client.cli_nome = oRowCliente("Nome")
        client.cli_indirizzo = oRowCliente("Indirizzo")
        client.cli_cap = oRowCliente("Cap")
        client.cli_citta = oRowCliente("Citta")
        client.cli_provincia = oRowCliente("Provincia")

        ' A null tax code or birth date is sent as an empty string; the other columns are copied
        ' without a null check.
        If Not IsDBNull(oRowCliente("CodFiscale")) Then
            client.cli_codice_fiscale = oRowCliente("CodFiscale")
        Else
            client.cli_codice_fiscale = String.Empty
        End If

        If Not IsDBNull(oRowCliente("DataNascita")) Then
            client.cli_data_nascita = oRowCliente("DataNascita")
        Else
            client.cli_data_nascita = String.Empty
        End If

        ' A non-empty email is copied as is; an empty one is replaced with a fixed fallback
        ' address so the payload never carries a blank email.
        If oRowCliente("Email") <> String.Empty Then
            client.cli_email = oRowCliente("Email")
        Else
            client.cli_email = "info@shop.example"
        End If

        ' createPw with its default key gives "cli" followed by 12 digits, for a 15-character
        ' password.
        client.cli_password = createPw().ToString
        rst = postDataString(m_net_url_set_fidelity_card, client)
        Try
            Return rst
        Catch ex As Exception
            Return rst
        End Try

    End Function

    ''' <summary>
    ''' Sends one card movement together with its article lines as a single payload. sGuidAttivita
    ''' links the movement to its activity, and mov_numero is always 0.
    ''' </summary>
    Public Function SetMovimenti(ByRef oRowMovimento As DataRow, ByRef oTableArticoli As DataTable, ByRef sGuidAttivita As String) As Boolean

        Dim rec As New Movimenti
        ' The array is sized to the row count before the loop fills it in row order. An empty
        ' table gives Dim item(-1), a zero-length array, so the movement is posted with no
        ' articles.
        Dim item(oTableArticoli.Rows.Count - 1) As Articoli
        Dim rst As Boolean = False
        Dim intI As Integer = 0

        rec = New Movimenti
        rec.mov_id_guid = oRowMovimento("GuidMovimento")
        rec.mov_id_fid = oRowMovimento("FidelityCard")
        ' Formatting to "dd/MM/yyyy HH:mm" and converting back drops the seconds, so 14:35:52 is
        ' sent as 14:35.
        rec.mov_data = CDate(CDate(oRowMovimento("Data")).ToString("dd/MM/yyyy HH:mm"))
        rec.mov_numero = 0
        rec.mov_tipo = oRowMovimento("Tipo")

        ' Types S, T and F are sent with the amount negated and every other type keeps its sign:
        ' an Importo of 12.50 with Tipo "S" is posted as -12.50.
        If oRowMovimento("Tipo") <> "S" _
            And oRowMovimento("Tipo") <> "T" _
            And oRowMovimento("Tipo") <> "F" Then
            rec.mov_importo = CDec(oRowMovimento("Importo"))
        Else
            rec.mov_importo = CDec(-oRowMovimento("Importo"))
        End If

        ' A null Punti sends 0 points rather than failing the assignment.
        If Not IsDBNull(oRowMovimento("Punti")) Then
            rec.mov_punti = oRowMovimento("Punti")
        Else
            rec.mov_punti = 0
        End If

        rec.mov_cli_guid_attivita = sGuidAttivita
        For Each row As DataRow In oTableArticoli.Rows
            item(intI) = New Articoli
            item(intI).mov_item_quantita = row("Quantita")
            ' For a Tipo "R" movement each line's article name is replaced with the fixed text
            ' "RICARICA CREDITO"; quantity, price, discount and amount still come from the row.
            If oRowMovimento("Tipo") <> "R" Then
                item(intI).mov_item_articolo = row("Articolo")
            Else
                item(intI).mov_item_articolo = "RICARICA CREDITO"
            End If
            item(intI).mov_item_prezzo = row("Prezzo")
            item(intI).mov_item_sconto = row("Sconto")
            item(intI).mov_item_importo = row("Importo")
            intI = intI + 1
        Next

        rec.mov_articoli = item
        rst = postDataString(m_net_url_set_movimenti, rec)
        Try
            Return rst
        Catch ex As Exception
            Return rst
        End Try

    End Function

    ''' <summary>
    ''' Sends the activity's master data. Only Logo is null-checked, so the other columns must hold
    ''' non-null values, and sGuidSinc is sent as att_cloud_guid.
    ''' </summary>
    Public Function SetAttivita(ByRef oRowAttivita As DataRow, ByRef sGuidSinc As String) As Boolean

        Dim attivita As New Attivita
        Dim rst As Boolean = False

        attivita = New Attivita
        attivita.att_ragione = oRowAttivita("Ragione")
        attivita.att_intestatario = oRowAttivita("Intestatario")
        attivita.att_intestazione_stampa = oRowAttivita("IntestazioneStampa")
        attivita.att_indirizzo = oRowAttivita("Indirizzo")
        attivita.att_cap = oRowAttivita("Cap")
        attivita.att_citta = oRowAttivita("Citta")
        attivita.att_provincia = oRowAttivita("Provincia")
        attivita.att_nazione = oRowAttivita("Nazione")
        attivita.att_telefono = oRowAttivita("Telefono")
        attivita.att_fax = oRowAttivita("Fax")
        attivita.att_email = oRowAttivita("Email")
        attivita.att_sito_web = oRowAttivita("Web")
        attivita.att_partita_iva = oRowAttivita("PartitaIva")
        attivita.att_codice_fiscale = oRowAttivita("CodFiscale")

        If Not IsDBNull(oRowAttivita("Logo")) Then
            attivita.att_logo = oRowAttivita("Logo")
        Else
            attivita.att_logo = String.Empty
        End If

        attivita.att_cloud_guid = sGuidSinc

        rst = postDataString(m_net_url_set_attivita, attivita)

        Try
            Return rst
        Catch ex As Exception
            Return rst
        End Try

    End Function

    ''' <summary>
    ''' Sends one customer. id_sys becomes cli_id_sinc, the record is tied to sGuidAttivita, and
    ''' sGuidSinc becomes cli_cloud_guid. Identity and address columns are copied directly, while
    ''' the optional columns fall back to an empty string when null.
    ''' </summary>
    Public Function SetClienti(ByRef oRowClienti As DataRow, ByRef sGuidSinc As String, ByRef sGuidAttivita As String) As Boolean

        Dim clienti As New Clienti
        Dim rst As Boolean = False

        clienti = New Clienti
        clienti.cli_id_sinc = oRowClienti("id_sys")
        clienti.cli_id_att = sGuidAttivita
        clienti.cli_fidelity_card = oRowClienti("FidelityCard")
        clienti.cli_cognome = oRowClienti("Cognome")
        clienti.cli_nome = oRowClienti("Nome")

        If Not IsDBNull(oRowClienti("DataNascita")) Then
            clienti.cli_data_nascita = oRowClienti("DataNascita")
        Else
            clienti.cli_data_nascita = String.Empty
        End If
        clienti.cli_indirizzo = oRowClienti("Indirizzo")
        clienti.cli_cap = oRowClienti("Cap")
        clienti.cli_citta = oRowClienti("Citta")
        clienti.cli_provincia = oRowClienti("Provincia")

        If Not IsDBNull(oRowClienti("PartitaIva")) Then
            clienti.cli_partita_iva = oRowClienti("PartitaIva")
        Else
            clienti.cli_partita_iva = String.Empty
        End If

        If Not IsDBNull(oRowClienti("CodFiscale")) Then
            clienti.cli_codice_fiscale = oRowClienti("CodFiscale")
        Else
            clienti.cli_codice_fiscale = String.Empty
        End If

        If Not IsDBNull(oRowClienti("Telefono")) Then
            clienti.cli_telefono = oRowClienti("Telefono")
        Else
            clienti.cli_telefono = String.Empty
        End If

        If Not IsDBNull(oRowClienti("Email")) Then
            clienti.cli_email = oRowClienti("Email")
        Else
            clienti.cli_email = String.Empty
        End If

        If Not IsDBNull(oRowClienti("Note")) Then
            clienti.cli_note = oRowClienti("Note")
        Else
            clienti.cli_note = String.Empty
        End If

        If Not IsDBNull(oRowClienti("Sconto")) Then
            clienti.cli_sconto = oRowClienti("Sconto")
        Else
            clienti.cli_sconto = String.Empty
        End If

        If Not IsDBNull(oRowClienti("TipoFattura")) Then
            clienti.cli_tipo_fattura = oRowClienti("TipoFattura")
        Else
            clienti.cli_tipo_fattura = String.Empty
        End If

        If Not IsDBNull(oRowClienti("CodiceUfficio")) Then
            clienti.cli_codice_ufficio = oRowClienti("CodiceUfficio")
        Else
            clienti.cli_codice_ufficio = String.Empty
        End If

        clienti.cli_cloud_guid = sGuidSinc

        rst = postDataString(m_net_url_set_clienti, clienti)
        Try
            Return rst
        Catch ex As Exception
            Return rst
        End Try

    End Function

    ''' <summary>
    ''' Sends a card holder read from a fidelity table. Unlike SetClientiFidelityCard it takes the
    ''' id, card number and password from the row and sets cli_guid_attivita. The birth date is
    ''' always "0", and sGuidSinc is not used.
    ''' </summary>
    Public Function SetFidelityCard(ByRef oRowFidelity As DataRow, ByRef sGuidAttivita As String, ByRef sGuidSinc As String) As Boolean

        Dim rst As Boolean = False

        Dim client As New ClientiFidelityCard
        client.cli_id_guid = oRowFidelity("id_sys")
        client.cli_fidelity_card = oRowFidelity("NTessera")
        client.cli_cognome = oRowFidelity("Cognome")
        client.cli_nome = oRowFidelity("Nome")
        client.cli_indirizzo = oRowFidelity("Indirizzo")
        client.cli_cap = oRowFidelity("cap")
        client.cli_citta = oRowFidelity("citta")
        client.cli_provincia = oRowFidelity("provincia")
        client.cli_codice_fiscale = oRowFidelity("CodFiscale")
        client.cli_data_nascita = "0"
        client.cli_email = oRowFidelity("Email")
        client.cli_password = oRowFidelity("Password")
        client.cli_guid_attivita = sGuidAttivita
        rst = postDataString(m_net_url_set_fidelity_card, client)
        Try
            Return rst
        Catch ex As Exception
            Return rst
        End Try

    End Function

    ''' <summary>
    ''' Sends one document with its article lines and payment lines as a single nested payload. Both
    ''' arrays are sized from their table's row count and filled in row order, so an empty table
    ''' posts an empty array. Most row values land in String properties and are converted by Visual
    ''' Basic's conversion rules.
    ''' </summary>
    Public Function SetDocumenti(ByRef oRowMovimento As DataRow, ByRef oTableArticoliItem As DataTable, ByRef oTablePagamenti As DataTable, ByRef sGuidAttivita As String, ByRef sGuidSync As String) As Boolean

        Dim rec As New Documenti
        Dim itemArticoli(oTableArticoliItem.Rows.Count - 1) As ArticoliItem
        Dim itemPagamenti(oTablePagamenti.Rows.Count - 1) As DocPagamenti

        Dim rst As Boolean = False
        Dim intI As Integer = 0
        Dim intP As Integer = 0

        rec = New Documenti
        rec.doc_id_imp_doc = oRowMovimento("id_sys")
        rec.doc_id_att = sGuidAttivita
        rec.doc_id_cassa = oRowMovimento("id_cassa")
        rec.doc_tipo_documento = oRowMovimento("TipoDocumento")
        rec.doc_data = oRowMovimento("Data")
        rec.doc_ora = oRowMovimento("Ora")
        rec.doc_numero = oRowMovimento("Numero")

        ' A missing reason id is sent as the text "0".
        If Not IsDBNull(oRowMovimento("id_cau")) Then
            rec.doc_id_causale = oRowMovimento("id_cau")
        Else
            rec.doc_id_causale = "0"
        End If

        rec.doc_id_pag = oRowMovimento("id_pag")
        rec.doc_id_cli = oRowMovimento("id_cli")
        rec.doc_imponibile = oRowMovimento("Imponibile")
        rec.doc_aliquota = oRowMovimento("Aliquota")
        rec.doc_iva = oRowMovimento("Iva")
        rec.doc_sconto = oRowMovimento("Sconto")
        rec.doc_totale = oRowMovimento("Totale")
        rec.doc_pagato = oRowMovimento("Pagato")
        rec.doc_colli = oRowMovimento("Colli")
        rec.doc_chiusura_turno = oRowMovimento("ChiusuraTurno")
        rec.doc_chiusura_cassa = oRowMovimento("ChiusuraCassa")

        ' A missing closing date is sent as the literal text "NULL", not as an empty string.
        If Not IsDBNull(oRowMovimento("ChiusuraCassaData")) Then
            rec.doc_chiusura_cassa_data = oRowMovimento("ChiusuraCassaData")
        Else
            rec.doc_chiusura_cassa_data = "NULL"
        End If

        If Not IsDBNull(oRowMovimento("GuidRicevutaFiscale")) Then
            rec.doc_guid_ricevuta_fiscale = oRowMovimento("GuidRicevutaFiscale")
        Else
            rec.doc_guid_ricevuta_fiscale = String.Empty
        End If

        rec.doc_note = oRowMovimento("Note")
        rec.doc_id_usr = oRowMovimento("id_usr")
        rec.doc_cloud_guid = sGuidSync

        ' When CloudData is null the current local time is sent instead, so the payload always
        ' carries a cloud timestamp.
        If Not IsDBNull(oRowMovimento("CloudData")) Then
            rec.doc_cloud_data = oRowMovimento("CloudData")
        Else
            rec.doc_cloud_data = Now
        End If

        For Each item_row As DataRow In oTableArticoliItem.Rows

            itemArticoli(intI) = New ArticoliItem

            itemArticoli(intI).doc_item_id_rif = item_row("id_rif")
            itemArticoli(intI).doc_item_id_art = item_row("id_art")
            itemArticoli(intI).doc_item_id_rep = item_row("id_rep")
            itemArticoli(intI).doc_item_articolo = item_row("Articolo")
            itemArticoli(intI).doc_item_quantita = item_row("Quantita")
            itemArticoli(intI).doc_item_prezzo = item_row("Prezzo")
            itemArticoli(intI).doc_item_sconto = item_row("Sconto")
            itemArticoli(intI).doc_item_importo = item_row("Importo")
            itemArticoli(intI).doc_item_note = item_row("Note")

            intI = intI + 1

        Next

        rec.doc_item_articoli = itemArticoli

        For Each pag_row As DataRow In oTablePagamenti.Rows

            itemPagamenti(intP) = New DocPagamenti

            itemPagamenti(intP).doc_pag_id_doc = pag_row("id_doc")
            itemPagamenti(intP).doc_pag_id_pag = pag_row("id_pag")
            ' Payment descriptions are upper-cased, so "contanti" is sent as "CONTANTI".
            itemPagamenti(intP).doc_pag_descrizione = pag_row("Pagamento").ToString.ToUpper
            itemPagamenti(intP).doc_pag_importo = pag_row("Importo")
            itemPagamenti(intP).doc_pag_ticket = pag_row("Ticket")
            itemPagamenti(intP).doc_pag_ticket_qnt = pag_row("TicketQnt")

            ' Only the ticket return code is null-checked; the other payment columns are copied as
            ' they are.
            If Not IsDBNull(pag_row("TicketCodiceRientro")) Then
                itemPagamenti(intP).doc_pag_ticket_cod_rientro = pag_row("TicketCodiceRientro")
            Else
                itemPagamenti(intP).doc_pag_ticket_cod_rientro = String.Empty
            End If

            intP = intP + 1

        Next

        rec.doc_item_pagamenti = itemPagamenti
        rst = postDataString(m_net_url_set_documenti, rec)
        Try
            Return rst
        Catch ex As Exception
            Return rst
        End Try

    End Function

    ''' <summary>
    ''' Its signature matches the form logging method that the Catch block invokes, which lets the
    ''' error text and flag cross to the form's thread.
    ''' </summary>
    Private Delegate Sub SetTextLog(ByVal sLog As String, ByVal bolError As Boolean)

    ''' <summary>
    ''' Shared by every Set method. It posts dictData as indented UTF-8 JSON to the given URL and
    ''' decides the outcome from the reply text alone. Success is any reply containing "true", with
    ''' no JSON parsing, so a reply such as {"result":true} counts and one without that substring
    ''' does not. A failed request or serialization error returns False after reporting to the form.
    ''' </summary>
    Public Function postDataString(ByVal m_WebServiceUrl As String, ByVal dictData As Object) As Boolean
        Dim wc As New System.Net.WebClient()
        Dim responseData As Byte()
        Dim postData As Byte() = Nothing
        Dim response As String = String.Empty

        Try
            wc.Headers("content-type") = "application/json"
            postData = System.Text.Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(dictData, Formatting.Indented))
            responseData = wc.UploadData(m_WebServiceUrl, "post", postData)
            ' The reply bytes are decoded with the system default encoding before the substring
            ' search.
            response = System.Text.Encoding.Default.GetString(responseData)
            wc.Dispose()

            ' Both outcomes are logged with the URL and the payload as text; logDataString masks
            ' the password first, so the plain value never reaches the log.
            If InStr(response, "true") > 0 Then
                CreateLog("OK - " & m_WebServiceUrl & " " & logDataString(dictData))
                Return True
            Else
                CreateLog("KO - " & m_WebServiceUrl & " " & logDataString(dictData))
                Return False
            End If

        Catch ex As Exception
            ' Runs off the UI thread, so the message and URL are marshalled to the running sync
            ' form's thread before being shown as an error.
            myForm.dgLog.Invoke(New SetTextLog(AddressOf myForm.ImpostaLog), ex.Message & vbCrLf & vbCrLf & m_WebServiceUrl, True)
            Return False
        Finally
            wc.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Serializes the payload the same way as the post, then swaps a ClientiFidelityCard password
    ''' for "***". Because the search text is built by serializing the password with the same
    ''' library, its quoting and escaping match the payload exactly: a password of cli391... appears
    ''' as "cli_password": "***". Other payload types are returned unchanged.
    ''' </summary>
    Private Function logDataString(ByVal dictData As Object) As String
        Dim sData As String = JsonConvert.SerializeObject(dictData, Formatting.Indented)
        If TypeOf dictData Is ClientiFidelityCard AndAlso DirectCast(dictData, ClientiFidelityCard).cli_password IsNot Nothing Then
            sData = sData.Replace("""cli_password"": " & JsonConvert.SerializeObject(DirectCast(dictData, ClientiFidelityCard).cli_password), """cli_password"": ""***""")
        End If
        Return sData
    End Function

    ''' <summary>
    ''' Builds a password from sKey in lower case followed by one digit per random byte. The bytes
    ''' come from the cryptographic random generator rather than System.Random.
    ''' </summary>
    Private Function createPw(Optional ByVal sKey As String = "cli") As String
        Dim sPw As String = String.Empty
        Dim bytes(11) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(bytes)
        End Using
        ' Each random byte is reduced to a digit from 1 to 9. For bytes 200, 17 and 9 the
        ' remainders are 2, 8 and 0, so the result starts "cli391"; twelve digits give 9^12
        ' possible passwords per key.
        sPw = sKey.ToLower
        For Each b As Byte In bytes
            sPw &= ((b Mod 9) + 1).ToString
        Next
        Return sPw
    End Function

    ''' <summary>
    ''' Returns 1 when sValue compares equal to True and 0 otherwise, for example 0 for False.
    ''' </summary>
    Public Function convertBooltoInt(sValue As Object) As Integer
        Dim sRet As Integer = 0
        On Error Resume Next
        ' A value that cannot be compared leaves 0.
        sRet = If(sValue = True, 1, 0)
        Return sRet
    End Function

    ''' <summary>
    ''' Payload for both fidelity card methods. Like the other nested classes it has no JSON
    ''' attributes, so each property name is sent as the JSON key exactly as written.
    ''' </summary>
    Public Class ClientiFidelityCard
        Public Property cli_id_guid As String
        Public Property cli_fidelity_card As String
        Public Property cli_cognome As String
        Public Property cli_nome As String
        Public Property cli_indirizzo As String
        Public Property cli_cap As String
        Public Property cli_citta As String
        Public Property cli_provincia As String
        Public Property cli_codice_fiscale As String
        Public Property cli_data_nascita As String
        Public Property cli_email As String
        Public Property cli_password As String
        Public Property cli_guid_attivita As String

    End Class

    ''' <summary>
    ''' One article line inside a movement; all values are sent as strings.
    ''' </summary>
    Public Class Articoli
        Public Property mov_item_quantita As String
        Public Property mov_item_articolo As String
        Public Property mov_item_prezzo As String
        Public Property mov_item_sconto As String
        Public Property mov_item_importo As String
    End Class

    ''' <summary>
    ''' mov_data is the only Date property, so it is serialized in Newtonsoft's date format while
    ''' the other fields go out as text.
    ''' </summary>
    Public Class Movimenti
        Public Property mov_id_guid As String
        Public Property mov_id_fid As String
        Public Property mov_articoli As Articoli()
        Public Property mov_data As Date
        Public Property mov_numero As String
        Public Property mov_tipo As String
        Public Property mov_importo As String
        Public Property mov_punti As String
        Public Property mov_cli_guid_attivita As String
    End Class

    ''' <summary>
    ''' Activity payload filled by SetAttivita; att_logo is sent as the Logo column's value, or
    ''' empty when that column is null.
    ''' </summary>
    Public Class Attivita
        Public Property att_ragione As String
        Public Property att_intestatario As String
        Public Property att_intestazione_stampa As String
        Public Property att_indirizzo As String
        Public Property att_cap As String
        Public Property att_citta As String
        Public Property att_provincia As String
        Public Property att_nazione As String
        Public Property att_telefono As String
        Public Property att_fax As String
        Public Property att_email As String
        Public Property att_sito_web As String
        Public Property att_partita_iva As String
        Public Property att_codice_fiscale As String
        Public Property att_logo As String
        Public Property att_cloud_guid As String
    End Class

    ''' <summary>
    ''' Customer payload filled by SetClienti; cli_sconto is a String, so a discount column value is
    ''' sent as text.
    ''' </summary>
    Public Class Clienti
        Public Property cli_id_sinc As String
        Public Property cli_id_att As String
        Public Property cli_fidelity_card As String
        Public Property cli_cognome As String
        Public Property cli_nome As String
        Public Property cli_data_nascita As String
        Public Property cli_indirizzo As String
        Public Property cli_cap As String
        Public Property cli_citta As String
        Public Property cli_provincia As String
        Public Property cli_partita_iva As String
        Public Property cli_codice_fiscale As String
        Public Property cli_telefono As String
        Public Property cli_email As String
        Public Property cli_note As String
        Public Property cli_sconto As String
        Public Property cli_tipo_fattura As String
        Public Property cli_codice_ufficio As String
        Public Property cli_cloud_guid As String
    End Class

    ''' <summary>
    ''' Card payload with creation, modification and status fields, shaped like the other nested
    ''' classes.
    ''' </summary>
    Public Class FidelityCard
        Public Property fid_numero As String
        Public Property fid_id_cli As String
        Public Property fid_id_utente As String
        Public Property fid_id_att As String
        Public Property fid_punti As String
        Public Property fid_data_creazione As String
        Public Property fid_data_modifica As String
        Public Property fid_cloud_guid As String
        Public Property fid_cloud_data As String
        Public Property fid_stato As String
    End Class


    ''' <summary>
    ''' Document payload; the two array properties nest the article and payment lines inside the one
    ''' posted JSON object.
    ''' </summary>
    Public Class Documenti
        Public Property doc_id_imp_doc As String
        Public Property doc_id_att As String
        Public Property doc_id_cassa As String
        Public Property doc_tipo_documento As String
        Public Property doc_data As String
        Public Property doc_ora As String
        Public Property doc_numero As String
        Public Property doc_id_causale As String
        Public Property doc_id_pag As String
        Public Property doc_id_cli As String
        Public Property doc_imponibile As String
        Public Property doc_aliquota As String
        Public Property doc_iva As String
        Public Property doc_sconto As String
        Public Property doc_totale As String
        Public Property doc_pagato As String
        Public Property doc_colli As String
        Public Property doc_chiusura_turno As String
        Public Property doc_chiusura_cassa As String
        Public Property doc_chiusura_cassa_data As String
        Public Property doc_guid_ricevuta_fiscale As String
        Public Property doc_note As String
        Public Property doc_id_usr As String
        Public Property doc_cloud_guid As String
        Public Property doc_cloud_data As String
        Public Property doc_item_articoli As ArticoliItem()
        Public Property doc_item_pagamenti As DocPagamenti()
    End Class

    ''' <summary>
    ''' One article line of a document; doc_item_id_rif, doc_item_id_art and doc_item_id_rep carry
    ''' the row's id_rif, id_art and id_rep values.
    ''' </summary>
    Public Class ArticoliItem
        Public Property doc_item_id_rif As String
        Public Property doc_item_id_art As String
        Public Property doc_item_id_rep As String
        Public Property doc_item_articolo As String
        Public Property doc_item_quantita As String
        Public Property doc_item_prezzo As String
        Public Property doc_item_sconto As String
        Public Property doc_item_importo As String
        Public Property doc_item_note As String
    End Class

    ''' <summary>
    ''' One payment line of a document; doc_pag_ticket_cod_rientro is empty when the row's return
    ''' code is null.
    ''' </summary>
    Public Class DocPagamenti
        Public Property doc_pag_id_doc As String
        Public Property doc_pag_id_pag As String
        Public Property doc_pag_descrizione As String
        Public Property doc_pag_importo As String
        Public Property doc_pag_ticket As String
        Public Property doc_pag_ticket_qnt As String
        Public Property doc_pag_ticket_cod_rientro As String
    End Class

End Class
