-- GB_Fix: the start-up messages shown by frmMessaggi (read by AccessMessaggioDAO).
CREATE TABLE messaggi (
    IdMess INTEGER PRIMARY KEY,
    Anno SMALLINT,
    Titolo VARCHAR(255),
    Descrizione VARCHAR(255),
    Messaggio TEXT,
    Idapp SMALLINT,
    Evento VARCHAR(255)
);
