-- GB_Com: one row for each message a user has dismissed (the VisualizzaMessaggio DAOs).
CREATE TABLE VisualizzaMessaggi (
    IdMessaggio INTEGER,
    Username VARCHAR(50),
    Data DATETIME,
    IdDoc INTEGER,
    CodDitta VARCHAR(10),
    idApp SMALLINT,
    Anno SMALLINT
);
