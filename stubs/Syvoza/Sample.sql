-- Sample data of the host program stand-in (see README), for November 2026: CENTRE is exported
-- (two closed tills, one not closed), Gare has no header templates, Nord no auxiliary account.
INSERT INTO FournMag VALUES (1, 'Boutique Centre Étoile', '411CENTRE', 'CENTRE'), (2, 'Boutique Gare', '411GARE', NULL),
    (3, 'Depot Nord', NULL, 'NORD');
INSERT INTO Caisse VALUES (1, '2026-11-02 00:00:00', 1), (2, '2026-11-03 00:00:00', 1), (3, '2026-11-04 00:00:00', 1),
    (4, '2026-11-02 00:00:00', 2), (5, '2026-11-02 00:00:00', 3), (6, '2026-12-01 00:00:00', 1);
INSERT INTO Ticket (idCaisse, idVendeur, montant, nomClient, heure) VALUES (1, 1, 120.50, 'Martin', '2026-11-02 10:15:00'),
    (1, 2, 79.50, NULL, '2026-11-02 16:40:00'), (2, 1, 480, 'Durand', '2026-11-03 11:05:00');
INSERT INTO OptCompta VALUES (1, 'ca', '411000'), (1, 'caht', '706000'), (1, 'tva', '445710'), (1, 'esp', '530000'),
    (1, 'ch', '511200'), (1, 'av', '419100'), (1, 'dep', '606000'), (1, 'vtded', 'VT1'), (1, 'CB', '511500'),
    (1, 'AMEX', '511600'), (2, 'ca', '411000'), (2, 'vtded', 'VT2');
INSERT INTO CaisseInfo VALUES (1, 1, 1200, 1000, 200, 300, 150, 40), (2, 1, 480, 400, 80, 180, 0, 0),
    (3, 0, 90, 75, 15, 90, 0, 0), (4, 1, 60, 50, 10, 60, 0, 0), (5, 1, 30, 25, 5, 30, 0, 0);
INSERT INTO CaisseCB VALUES (1, 'CB', 600), (1, 'AMEX', 130), (1, 'VISA', 0), (2, 'CB', 300);
INSERT INTO CaisseAvoir VALUES (1, 'AV-0001', 50, 0), (1, 'AV-0002', -30, 1);
