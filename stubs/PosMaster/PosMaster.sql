-- Stand-in for the till's database (see README): the tables and columns of the point-of-sale
-- program that the import and export code read and write. The same script makes POSMaster3.mdb,
-- RistoQuick.mdb and the training file (SQLite, through the OleDb stand-in), Dati/Log/LogCANC.dat
-- and LogSTOR.dat (their Log table), and the catalog of a till on SQL Server (PosBy, PosMasterSQL).
CREATE TABLE GRUPPI (IDGruppo INT, Descrizione NVARCHAR(50), Ordinale INT, Attivo BIT, BackColor INT, ForeColor INT);
CREATE TABLE GruppiReparti (IDGruppo INT, IDReparto INT);
CREATE TABLE Reparti (IDReparto INT, Descrizione NVARCHAR(50), Ordinale INT, Attivo BIT, BackColor INT,
    ForeColor INT, IdIVA INT, IdIVA2 INT);
CREATE TABLE Varianti (Codice INT, DescrizioneB NVARCHAR(50), DescrizioneN NVARCHAR(50), PrezzoPiu MONEY,
    PrezzoMeno MONEY, PrezzoCon MONEY, PrezzoSenza MONEY, PrimaPagina BIT, PrimaPaginaT BIT, Tipo INT,
    StampaInNegativo BIT, Uscita INT, Uscita2 INT);
CREATE TABLE RepartiVarianti (IDReparto INT, CodiceVariante INT);
CREATE TABLE Articoli (Codice INT, IDReparto INT, StringaFornitore NVARCHAR(50), OrdinaleArticolo INT,
    PrimaPagina BIT, PrimaPaginaT BIT, DescrizioneB NVARCHAR(50), DescrizioneN NVARCHAR(50), Prezzo1 MONEY,
    Prezzo2 MONEY, Prezzo3 MONEY, Prezzo4 MONEY, Prezzo5 MONEY, Attivo BIT, Scorta DECIMAL(18,3), Uscita INT,
    Uscita2 INT, ColorePersonalizzato INT, BackColor INT, ForeColor INT);
CREATE TABLE Barcode (Codice INT, Barcode NVARCHAR(50), Quantita DECIMAL(18,3));
CREATE TABLE Operatori (CodiceOperatore INT, Operatore NVARCHAR(50), Pwd NVARCHAR(50), Chiave NVARCHAR(50),
    Note NVARCHAR(250), IDProfilo INT, Cellulare NVARCHAR(50), Email NVARCHAR(100), DocumentiSospesi INT,
    SpostaParziale INT, Fattorino INT, PerTerminale INT, ChiusureTerminale INT, ScontiTerminale INT,
    StorniTerminale INT, PrezziTerminale INT, Aut1 INT, Aut2 INT, Aut3 INT, Aut4 INT, Aut5 INT, Aut6 INT, Aut7 INT,
    Aut8 INT, Aut9 INT, Aut10 INT, Aut11 INT, Aut12 INT, Aut13 INT, Aut14 INT, Aut15 INT, Aut16 INT, Aut17 INT,
    Aut18 INT, Aut19 INT, Aut20 INT, Aut21 INT, Aut22 INT, Aut23 INT, Aut24 INT, Aut25 INT, Aut26 INT, Aut27 INT,
    Aut28 INT, Aut29 INT, Aut30 INT, Aut31 INT, Aut32 INT, Aut99 INT);
CREATE TABLE Uscite (IdUscita INT, Descrizione NVARCHAR(50));
CREATE TABLE Listini (IDListino INT, DescrizioneN NVARCHAR(50));
CREATE TABLE CLIENTI (IDClienti INT, card NVARCHAR(50), cognome NVARCHAR(100), nome NVARCHAR(100),
    indirizzo NVARCHAR(250), cap NVARCHAR(10), citta NVARCHAR(100), provincia NVARCHAR(10), piva NVARCHAR(50),
    cf NVARCHAR(50), telefono NVARCHAR(50), email NVARCHAR(100));
CREATE TABLE Pagamenti (IDPagamento INT, Descrizione NVARCHAR(50), Sospeso BIT);
CREATE TABLE DocumentiTesta (IDChiusura INT, Trasferito INT DEFAULT 0, Data DATETIME, NumeroDocumento INT,
    TipoDocumento INT, Pagamento NVARCHAR(50), BuoniPasto MONEY, ImportoDocumento MONEY, ImportoNONPagato MONEY,
    Abbuoni MONEY, Sconti MONEY, Servizio MONEY, Coperti INT, IDCliente INT, Tavolo INT, AliasTavolo NVARCHAR(50),
    IDOperatoreChiusura INT, NotaDoc NVARCHAR(250), postazioneDOC NVARCHAR(50), Cancellato NVARCHAR(5),
    DataCancellazione DATETIME, IDOperatoreCancellazione INT);
CREATE TABLE DocumentiCorpo (IDChiusura INT, ID INT, Tipo INT, Codice INT, IDReparto INT, DescrizioneB NVARCHAR(50),
    DescrizioneN NVARCHAR(50), Quantita DECIMAL(18,3), Prezzo MONEY, ImportoCalcolato MONEY, PrezzoOriginale MONEY,
    AliquotaRiga DECIMAL(5,2), OperatoreRiga INT, OraRiga DATETIME, Abbuonato INT, ImportoForzato BIT);
CREATE TABLE Log (ID INT, Trasferito BIT DEFAULT 0, Data DATETIME, IDOperatore INT, Postazione NVARCHAR(50),
    Tavolo INT, DescrizioneN NVARCHAR(50), ImportoPerCassa MONEY, Codice NVARCHAR(50), Qta DECIMAL(18,3),
    Motivo NVARCHAR(250), LastP FLOAT);
