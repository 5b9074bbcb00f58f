-- A test package for the package tests and a run by hand (not shipped): Updates\PQ_Nav.sdf, built
-- on the tables of Data\PQ_Trial.sql (read first) with its own rows, MasterTests first; its
-- picture is Updates\TImg\nav1.jpg.
DELETE FROM MasterTests; DELETE FROM Categories; DELETE FROM Questions; DELETE FROM Answers;
DELETE FROM SMKCodes; DELETE FROM CFRCodes;

INSERT INTO MasterTests VALUES(1, 'PQ_Nav', 'Navigation', '1.0', '', 'True', 70, '00:10:00');
INSERT INTO Categories VALUES(1, 1, 'PQ_Nav', 'Navigation');
INSERT INTO CFRCodes VALUES('CFR-C', 'Flight planning');
INSERT INTO SMKCodes VALUES('SMK05', 'Time, speed and distance', 'CFR-C');

INSERT INTO Questions VALUES(1, 'PQ_Nav', 1, 'At 90 kt, how long does a leg of 45 NM take?', 'nav1.jpg', '', 1, 'SMK05');
INSERT INTO Answers VALUES(1, 1, '30 min', 1, '', '', 1);
INSERT INTO Answers VALUES(2, 1, '45 min', 0, '', '', 2);
