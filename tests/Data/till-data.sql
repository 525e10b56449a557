-- A small till for the sync tests: one group with two departments, a department outside the
-- groups, variants, articles, an operator, outputs, price lists, a customer, payments, a pending
-- receipt, a cancelled one, and a cancellation.
INSERT INTO GRUPPI VALUES (1, 'Cucina', 1, 1, -1, 0);
INSERT INTO Reparti VALUES (10, 'Pizze', 3, 1, -4144960, -16777216, 1, 0);
INSERT INTO Reparti VALUES (11, 'Bibite', 4, 1, 0, 0, 2, 0);
INSERT INTO Reparti VALUES (12, 'Dolci', 5, 1, 0, 0, 1, 0);
INSERT INTO GruppiReparti VALUES (1, 10);
INSERT INTO GruppiReparti VALUES (1, 11);
INSERT INTO Uscite VALUES (1, 'Cucina');
INSERT INTO Uscite VALUES (2, 'Bar');
INSERT INTO Varianti VALUES (100, 'Mozzarella', 'Mozzarella', 1.5, 0.5, 1, 0, 1, 0, 1, 0, 1, 0);
INSERT INTO RepartiVarianti VALUES (10, 100);
INSERT INTO Articoli VALUES (500, 10, 'F500', 5, 1, 0, 'Margherita', 'Pizza margherita', 6.5, 7, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0);
INSERT INTO Articoli VALUES (501, 11, '', 1, 0, 1, 'Acqua', 'Acqua naturale', 1.5, 1.5, 0, 0, 0, 1, 0, 2, 0, 0, 0, 0);
INSERT INTO Articoli VALUES (502, 12, '', 2, 0, 0, 'Tiramisu', 'Tiramisu', 4, 4, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0);
INSERT INTO Barcode VALUES (500, '8001234567890', 1);
INSERT INTO Operatori (CodiceOperatore, Operatore, Pwd, Cellulare, Email, DocumentiSospesi, SpostaParziale, Fattorino, PerTerminale, ChiusureTerminale, ScontiTerminale, StorniTerminale, PrezziTerminale, Aut1, Aut3)
    VALUES (1, 'Mario', '1234', '333', 'mario@example.org', 1, 0, 0, 0, 0, 0, 0, 0, 1, 1);
INSERT INTO Listini VALUES (1, 'Sala');
INSERT INTO Listini VALUES (2, 'Asporto');
INSERT INTO CLIENTI (IDClienti, card) VALUES (7, 'CARD7');
INSERT INTO Pagamenti VALUES (1, 'CONTANTI', 0);
INSERT INTO Pagamenti VALUES (2, 'CARTA', 0);
INSERT INTO DocumentiTesta (IDChiusura, Trasferito, Data, NumeroDocumento, TipoDocumento, Pagamento, BuoniPasto, ImportoDocumento, ImportoNONPagato, Abbuoni, Sconti, Servizio, Coperti, IDCliente, Tavolo, AliasTavolo, IDOperatoreChiusura, NotaDoc, postazioneDOC)
    VALUES (1, 0, '2026-12-15 20:30:00', 1, 1, 'CONTANTI', 0, 14.5, 0, 0, 0, 0, 2, 0, 3, '', 1, '', 'CASSA1');
INSERT INTO DocumentiCorpo VALUES (1, 1, 1, 500, 10, 'Margherita', 'Pizza margherita', 2, 6.5, 13, 6.5, 10, 1, '2026-12-15 20:30:00', 0, 0);
INSERT INTO DocumentiCorpo VALUES (1, 2, 1, 501, 11, 'Acqua', 'Acqua naturale', 1, 1.5, 1.5, 1.5, 10, 1, '2026-12-15 20:31:00', 0, 0);
INSERT INTO DocumentiTesta (IDChiusura, Trasferito, Data, NumeroDocumento, TipoDocumento, Pagamento, BuoniPasto, ImportoDocumento, ImportoNONPagato, Abbuoni, Sconti, Servizio, Coperti, IDCliente, Tavolo, AliasTavolo, IDOperatoreChiusura, NotaDoc, postazioneDOC, Cancellato, DataCancellazione, IDOperatoreCancellazione)
    VALUES (2, 1, '2026-12-15 19:00:00', 2, 1, 'CONTANTI', 0, 6.5, 0, 0, 0, 0, 1, 0, 4, '', 1, '', 'CASSA1', 'C', '2026-12-15 19:10:00', 1);
INSERT INTO DocumentiCorpo VALUES (2, 3, 1, 500, 10, 'Margherita', 'Pizza margherita', 1, 6.5, 6.5, 6.5, 10, 1, '2026-12-15 19:00:00', 0, 0);
INSERT INTO Barcode VALUES (500, '8009999999999', 1);
