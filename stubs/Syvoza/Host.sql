-- Stand-in tables of the host program's data (see README): account numbers per shop and key
-- (ca, caht, tva, esp, ch, av, dep, vtded and each card type), and the figures of each till.
-- Issued credit notes have negative values (emis = 1), used ones positive values (emis = 0).
CREATE TABLE OptCompta (idMag INT NOT NULL, cle VARCHAR(10) NOT NULL, numCompte VARCHAR(17) NOT NULL, PRIMARY KEY (idMag, cle));
CREATE TABLE CaisseInfo (idCaisse INT PRIMARY KEY, cloturee BIT NOT NULL, CATTC FLOAT NOT NULL, CAHT FLOAT NOT NULL,
    TVA FLOAT NOT NULL, esp FLOAT NOT NULL, chq FLOAT NOT NULL, depenses FLOAT NOT NULL);
CREATE TABLE CaisseCB (idCaisse INT NOT NULL, typeCB VARCHAR(10) NOT NULL, montant FLOAT NOT NULL);
CREATE TABLE CaisseAvoir (idCaisse INT NOT NULL, numero VARCHAR(20) NOT NULL, valeur FLOAT NOT NULL, emis BIT NOT NULL);
