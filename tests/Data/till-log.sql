INSERT INTO Log (ID, Trasferito, Data, IDOperatore, Postazione, Tavolo, DescrizioneN, ImportoPerCassa, Codice, Qta, Motivo, LastP)
    VALUES (1, 0, '2026-12-15 20:45:00', 1, 'CASSA1', 3, 'Margherita', 6.5, '500', 1, 'Errore', 46371.5);
