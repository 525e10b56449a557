-- The central operators database (catalog ZenlenorLiveOperatori, on the server of the
-- OperatoriServer setting): its Utenti table, read by ExportPosMasterOperatoriTelvalin.
CREATE TABLE Utenti (
    id_sys INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GuidCloud NVARCHAR(50) NULL, GuidUpdate NVARCHAR(50) NULL,
    cognome NVARCHAR(50) NULL, nome NVARCHAR(50) NULL, Utente NVARCHAR(50) NULL, Password NVARCHAR(50) NULL,
    CodicePalmare NVARCHAR(50) NULL, Rfid NVARCHAR(50) NULL, AppWebCam NVARCHAR(50) NULL, GestionePresenza INT NULL,
    tipo NVARCHAR(5) NULL, Telefono NVARCHAR(50) NULL, Email NVARCHAR(100) NULL, DocumentiSospesi INT NULL,
    SpostaParziale INT NULL, Fattorino INT NULL, PerTerminale INT NULL, ChiusureTerminale INT NULL,
    ScontiTerminale INT NULL, StorniTerminale INT NULL, PrezziTerminale INT NULL, Moduli NVARCHAR(MAX) NULL);
