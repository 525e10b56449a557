-- The remote database (catalog named by the MSQLRemoteDB setting): every table and column the
-- program reads or writes. Documenti, Documenti_Item and Utenti_Log are completed, and
-- LogCancellazioni created, by the program itself on its first sync pass (UpdateRemoteDB).
CREATE TABLE Categorie (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, GuidUpdate NVARCHAR(50) NULL,
    Descrizione NVARCHAR(100) NULL, descrizione_en NVARCHAR(100) NULL, descrizione_de NVARCHAR(100) NULL,
    descrizione_fr NVARCHAR(100) NULL, descrizione_es NVARCHAR(100) NULL, posizione INT NULL, id_rif INT NULL,
    id_rep INT NULL, visibile BIT NULL, monitor_comande INT NULL, qr_code INT NULL, gestione_magazzino INT NULL,
    centro_costo NVARCHAR(20) NULL, back_color INT NULL, fore_color INT NULL, IdIVA INT NULL, IdIVA2 INT NULL);

CREATE TABLE Categorie_Varianti (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, GuidUpdate NVARCHAR(50) NULL,
    id_cat INT NULL, Ids_Cat NVARCHAR(MAX) NULL, id_art INT NULL, id_dis INT NULL, Quantita DECIMAL(18,3) NULL,
    tipo NVARCHAR(5) NULL, Descrizione NVARCHAR(100) NULL, Prezzo DECIMAL(18,2) NULL, prezzo_meno DECIMAL(18,2) NULL,
    prezzo_con DECIMAL(18,2) NULL, prezzo_senza DECIMAL(18,2) NULL, posizione INT NULL, PrimaPagina BIT NULL,
    PrimaPaginaT BIT NULL, Tipologia INT NULL, StampaInNegativo BIT NULL, Uscita INT NULL, Uscita2 INT NULL);

CREATE TABLE Stampanti (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, numero INT NULL,
    reparto NVARCHAR(100) NULL, stampante NVARCHAR(100) NULL, IdStampanteControllo INT NULL, com NVARCHAR(20) NULL,
    fontsize NVARCHAR(10) NULL, StampaRiepilogativa INT NULL, Note NVARCHAR(250) NULL);

CREATE TABLE Articoli (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, GuidUpdate NVARCHAR(50) NULL,
    GuidArticolo NVARCHAR(50) NULL, stato NVARCHAR(1) NULL DEFAULT 'A', Codice NVARCHAR(50) NULL,
    barcode NVARCHAR(50) NULL, ProgressivoEdicola NVARCHAR(50) NULL, posizione INT NULL, Preferiti INT NULL,
    PreferitiTipo INT NULL, Articolo NVARCHAR(100) NULL, Descrizione NVARCHAR(250) NULL, allergeni NVARCHAR(250) NULL,
    UM NVARCHAR(10) NULL, id_cat INT NULL, id_sca INT NULL, categoria NVARCHAR(100) NULL, GestioneMagazzino INT NULL,
    TakeAway INT NULL, iva DECIMAL(5,2) NULL, ivaA DECIMAL(5,2) NULL, PrezzoA DECIMAL(18,2) NULL,
    Listino1 DECIMAL(18,2) NULL, Listino2 DECIMAL(18,2) NULL, Listino3 DECIMAL(18,2) NULL, Listino4 DECIMAL(18,2) NULL,
    Listino5 DECIMAL(18,2) NULL, Visibile BIT NULL, visibile_cliente INT NULL, Sincronizza INT NULL,
    richiedi_quantita INT NULL, QntScortaMinima DECIMAL(18,3) NULL, Disponibilita DECIMAL(18,3) NULL,
    reparto_fiscale INT NULL, Note NVARCHAR(MAX) NULL, StampanteReparto INT NULL, StampanteReparto2 INT NULL,
    MenuGiorno INT NULL, MenuGiornoPrezzoFisso INT NULL, DataModifica DATETIME NULL, Cantina NVARCHAR(100) NULL,
    Regione NVARCHAR(100) NULL, Annata INT NULL, TempoProduzione INT NULL, id_for INT NULL,
    CodiceFornitore NVARCHAR(50) NULL, ControllaPrezzoZero BIT NULL, TipoScadenza INT NULL, CellBackColor INT NULL,
    CellForeColor INT NULL);

CREATE TABLE Articoli_Barcode (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, id_art INT NULL, barcode NVARCHAR(50) NULL, quantita DECIMAL(18,3) NULL);

CREATE TABLE Articoli_Legami_Scarico (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, id_art INT NULL, id_rif INT NULL, Quantita DECIMAL(18,3) NULL,
    Um NVARCHAR(10) NULL, Prezzo DECIMAL(18,2) NULL);

CREATE TABLE Utenti (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, GuidUpdate NVARCHAR(50) NULL,
    cognome NVARCHAR(50) NULL, nome NVARCHAR(50) NULL, Utente NVARCHAR(50) NULL, Password NVARCHAR(50) NULL,
    CodicePalmare NVARCHAR(50) NULL, Rfid NVARCHAR(50) NULL, AppWebCam NVARCHAR(50) NULL, GestionePresenza INT NULL,
    tipo NVARCHAR(5) NULL, ScontoMax DECIMAL(18,2) NULL, Telefono NVARCHAR(50) NULL, Email NVARCHAR(100) NULL,
    DocumentiSospesi INT NULL, SpostaParziale INT NULL, Fattorino INT NULL, PerTerminale INT NULL,
    ChiusureTerminale INT NULL, ScontiTerminale INT NULL, StorniTerminale INT NULL, PrezziTerminale INT NULL,
    Moduli NVARCHAR(MAX) NULL);

CREATE TABLE Attività (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Ragione NVARCHAR(250) NULL, Intestatario NVARCHAR(250) NULL,
    IntestazioneStampa NVARCHAR(MAX) NULL, Indirizzo NVARCHAR(250) NULL, Cap NVARCHAR(10) NULL, Citta NVARCHAR(100) NULL,
    Provincia NVARCHAR(10) NULL, PartitaIva NVARCHAR(20) NULL, CodFiscale NVARCHAR(20) NULL, Telefono NVARCHAR(50) NULL,
    Fax NVARCHAR(50) NULL, Email NVARCHAR(100) NULL, Web NVARCHAR(100) NULL, Banca NVARCHAR(100) NULL,
    Iban NVARCHAR(50) NULL, Pec NVARCHAR(100) NULL, CodiceDestinatario NVARCHAR(10) NULL,
    RiferimentoAmministrazione NVARCHAR(100) NULL, RegistroFatture NVARCHAR(50) NULL, EsigibilitaIva NVARCHAR(1) NULL,
    SmtpServer NVARCHAR(100) NULL, SmtpUserName NVARCHAR(100) NULL, SmtpPassword NVARCHAR(100) NULL,
    KeyWS NVARCHAR(100) NULL, RegistroImprese NVARCHAR(100) NULL, CapitaleSociale NVARCHAR(50) NULL,
    ReportEmail INT NULL, SmtpPort INT NULL, SmtpSSL INT NULL, CostoGiornalieroFisso DECIMAL(18,2) NULL,
    CostoOrarioFisso DECIMAL(18,2) NULL, CostoFoodPercentuale DECIMAL(18,2) NULL);

CREATE TABLE Causali (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, Tipo NVARCHAR(10) NULL,
    descrizione NVARCHAR(100) NULL, posizione INT NULL, stato NVARCHAR(1) NULL);

CREATE TABLE Sale (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, codice NVARCHAR(10) NULL, nome NVARCHAR(100) NULL,
    numero_tavoli INT NULL, centro_costo NVARCHAR(20) NULL, note NVARCHAR(250) NULL, asporto BIT NULL,
    bilancia BIT NULL, icona INT NULL, numero_colonne INT NULL, numero_righe INT NULL);

CREATE TABLE Tavoli (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, id_sal INT NULL, codice NVARCHAR(10) NULL, nome NVARCHAR(100) NULL,
    coperti_min INT NULL, coperti_totali INT NULL, coperti INT NULL, password NVARCHAR(50) NULL, note NVARCHAR(250) NULL,
    PosX INT NULL, PosY INT NULL, id_icon INT NULL, Asporto BIT NULL, Visibile BIT NULL);

CREATE TABLE Clienti (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, NTessera NVARCHAR(50) NULL,
    TipoFidelityCard INT NULL, id_rif INT NULL, id_cat INT NULL, Cognome NVARCHAR(100) NULL, Nome NVARCHAR(100) NULL,
    Indirizzo NVARCHAR(250) NULL, Cap NVARCHAR(10) NULL, Citta NVARCHAR(100) NULL, Provincia NVARCHAR(10) NULL,
    Riferimento NVARCHAR(100) NULL, Nazione NVARCHAR(5) NULL, PartitaIva NVARCHAR(20) NULL, CodFiscale NVARCHAR(20) NULL,
    Prefisso NVARCHAR(5) NULL, Telefono NVARCHAR(50) NULL, Email NVARCHAR(100) NULL, Password NVARCHAR(50) NULL,
    Sconto DECIMAL(18,2) NULL, CodiceUfficio NVARCHAR(10) NULL, Newsletter INT NULL, Delivery INT NULL,
    BlackList INT NULL, Note NVARCHAR(MAX) NULL, Disattivato INT NULL);

CREATE TABLE Tipo_Pagamenti (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, Tipo NVARCHAR(5) NULL, Codice INT NULL,
    CodiceRT INT NULL, Descrizione NVARCHAR(100) NULL, importo DECIMAL(18,2) NULL, CorrispettivoNonRiscosso INT NULL,
    PagamentoSospeso BIT NULL, Stato NVARCHAR(1) NULL, Posizione INT NULL, Driver NVARCHAR(50) NULL,
    DriverTerminalId NVARCHAR(50) NULL, DriverPosIp NVARCHAR(50) NULL, DriverPosPort INT NULL,
    DriverUser NVARCHAR(50) NULL, DriverPassword NVARCHAR(50) NULL);

CREATE TABLE Documenti (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, id_cassa INT NULL, numero INT NULL, tipoDocumento NVARCHAR(5) NULL,
    tipoPagamento INT NULL, Pagato INT NULL, Corrispettivo DECIMAL(18,2) NULL, Imponibile DECIMAL(18,2) NULL,
    Aliquota DECIMAL(18,2) NULL, Iva DECIMAL(18,2) NULL, Coperti INT NULL, Totale DECIMAL(18,2) NULL,
    ChiusuraCassa INT NULL, ChiusuraCassaData DATETIME NULL, Data NVARCHAR(10) NULL, Ora NVARCHAR(8) NULL,
    id_cli INT NULL, id_pre INT NULL, id_tav INT NULL, asporto BIT NULL, GuidRicevutaFiscale NVARCHAR(50) NULL,
    id_usr INT NULL, Note NVARCHAR(MAX) NULL, id_poi NVARCHAR(50) NULL, postazione NVARCHAR(50) NULL);

CREATE TABLE Documenti_Item (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, id_rif INT NULL, id_art INT NULL, id_rep INT NULL,
    GuidCloud NVARCHAR(50) NULL, GuidReparto NVARCHAR(100) NULL, Articolo NVARCHAR(250) NULL,
    Quantita DECIMAL(18,3) NULL, Prezzo DECIMAL(18,2) NULL, Importo DECIMAL(18,2) NULL, iva DECIMAL(5,2) NULL,
    variante BIT NULL, note NVARCHAR(250) NULL, id_usr_item INT NULL);

CREATE TABLE Documenti_Pagamenti (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, id_doc INT NULL, CodicePagamento NVARCHAR(10) NULL,
    Importo DECIMAL(18,2) NULL, Ticket INT NULL, TicketQnt INT NULL);

CREATE TABLE Utenti_Log (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, id_usr INT NULL, CodiceOperazione NVARCHAR(10) NULL,
    RifDocumento NVARCHAR(50) NULL, Data NVARCHAR(30) NULL, Tavolo INT NULL, Voce NVARCHAR(250) NULL,
    Importo DECIMAL(18,2) NULL, RifNumero NVARCHAR(50) NULL, QuantitaPrima INT NULL, QuantitaDopo INT NULL,
    ValorePrima DECIMAL(18,2) NULL, ValoreDopo DECIMAL(18,2) NULL, RifData NVARCHAR(30) NULL,
    postazione NVARCHAR(50) NULL, Note NVARCHAR(MAX) NULL);

CREATE TABLE Magazzino_Articoli (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Tipo NVARCHAR(1) NULL, Data NVARCHAR(30) NULL,
    tab_rif NVARCHAR(20) NULL, Id_rif INT NULL, id_art INT NULL, Destinatario NVARCHAR(100) NULL,
    prezzoA DECIMAL(18,2) NULL, prezzoV DECIMAL(18,2) NULL, Quantita DECIMAL(18,3) NULL, TipoMovimento NVARCHAR(5) NULL,
    id_art_db INT NULL, Note NVARCHAR(250) NULL, progressivo NVARCHAR(50) NULL, scadenza DATETIME NULL, Reso BIT NULL);

CREATE TABLE Magazzino_Documenti (id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY);

CREATE TABLE Fornitori (id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY);
