-- Schema of the Detail database (tables Caisse, FournMag, Ticket), in the form that runs on
-- its SQLite replacement: dates are stored as text 'yyyy-MM-dd HH:mm:ss'.
CREATE TABLE Caisse (
    id INTEGER PRIMARY KEY,
    date DATETIME NOT NULL,
    idMag INT NOT NULL REFERENCES FournMag (id));
CREATE TABLE FournMag (
    id INTEGER PRIMARY KEY,
    raison_sociale VARCHAR(50) NOT NULL,
    compteAuxiliaire VARCHAR(17),
    libelleCompta VARCHAR(35));
CREATE TABLE Ticket (
    id INTEGER PRIMARY KEY,
    idCaisse INT NOT NULL REFERENCES Caisse (id),
    idVendeur INT NOT NULL,
    montant DECIMAL(19,2) NOT NULL,
    nomClient VARCHAR(30),
    optionTicket INT,
    heure DATETIME NOT NULL,
    idFidel INT,
    obs VARCHAR(255),
    detaxeInfo VARCHAR(255),
    idPreviousTicket INT,
    dateChange SMALLDATETIME,
    empreinte NVARCHAR(256));
