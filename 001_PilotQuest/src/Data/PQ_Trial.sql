-- The shipped trial test, Data\PQ_Trial.sdf, laid out like a test package: its MasterTests row,
-- categories, questions, answers and the codes the review groups them under.
CREATE TABLE MasterTests(ID INTEGER NOT NULL PRIMARY KEY, TestID TEXT NOT NULL COLLATE NOCASE,
  Description TEXT NOT NULL COLLATE NOCASE, Version TEXT NOT NULL COLLATE NOCASE,
  Base TEXT NOT NULL COLLATE NOCASE, DisplayIm TEXT NOT NULL COLLATE NOCASE,
  PercentageToPass INTEGER NOT NULL, Timer TEXT NOT NULL COLLATE NOCASE);
CREATE TABLE Categories(ID INTEGER NOT NULL PRIMARY KEY, CatID INTEGER NOT NULL,
  TestID TEXT NOT NULL COLLATE NOCASE, Description TEXT NOT NULL COLLATE NOCASE);
CREATE TABLE Questions(QuestID INTEGER NOT NULL PRIMARY KEY, TestID TEXT NOT NULL COLLATE NOCASE,
  CatID INTEGER NOT NULL, Overview TEXT NOT NULL COLLATE NOCASE, Img TEXT NOT NULL COLLATE NOCASE,
  mImg TEXT NOT NULL COLLATE NOCASE, Ord INTEGER NOT NULL, SMKCode TEXT NOT NULL COLLATE NOCASE);
CREATE TABLE Answers(AnsID INTEGER NOT NULL PRIMARY KEY, QuestID INTEGER NOT NULL,
  AText TEXT NOT NULL COLLATE NOCASE, Valid BIT NOT NULL, Img TEXT NOT NULL COLLATE NOCASE,
  mImg TEXT NOT NULL COLLATE NOCASE, Ord INTEGER NOT NULL);
CREATE TABLE SMKCodes(SMKCode TEXT NOT NULL COLLATE NOCASE, Description TEXT NOT NULL COLLATE NOCASE,
  CFRCode TEXT NOT NULL COLLATE NOCASE);
CREATE TABLE CFRCodes(CFRCode TEXT NOT NULL COLLATE NOCASE, Description TEXT NOT NULL COLLATE NOCASE);

INSERT INTO MasterTests VALUES(1, 'PQ_Trial', 'Private Pilot Trial', '1.0', '', 'True', 70, '00:30:00');

INSERT INTO Categories VALUES(1, 1, 'PQ_Trial', 'Air Law');
INSERT INTO Categories VALUES(2, 2, 'PQ_Trial', 'Meteorology');
INSERT INTO Categories VALUES(3, 3, 'PQ_Trial', 'Navigation');

INSERT INTO CFRCodes VALUES('CFR-A', 'Rules of the air');
INSERT INTO CFRCodes VALUES('CFR-B', 'Weather');
INSERT INTO CFRCodes VALUES('CFR-C', 'Flight planning');
INSERT INTO SMKCodes VALUES('SMK01', 'Right of way', 'CFR-A');
INSERT INTO SMKCodes VALUES('SMK02', 'Lights and signals', 'CFR-A');
INSERT INTO SMKCodes VALUES('SMK03', 'The standard atmosphere', 'CFR-B');
INSERT INTO SMKCodes VALUES('SMK04', 'Fog and visibility', 'CFR-B');
INSERT INTO SMKCodes VALUES('SMK05', 'Time, speed and distance', 'CFR-C');
INSERT INTO SMKCodes VALUES('SMK06', 'Wind and heading', 'CFR-C');

INSERT INTO Questions VALUES(1, 'PQ_Trial', 1, 'Which aircraft has the right of way over all other air traffic?', '', '', 1, 'SMK01');
INSERT INTO Answers VALUES(1, 1, 'An aircraft in distress', 1, '', '', 1);
INSERT INTO Answers VALUES(2, 1, 'A glider', 0, '', '', 2);
INSERT INTO Answers VALUES(3, 1, 'An airship', 0, '', '', 3);
INSERT INTO Answers VALUES(4, 1, 'A balloon', 0, '', '', 4);

INSERT INTO Questions VALUES(2, 'PQ_Trial', 1, 'Which position lights must an aircraft show at night? (select all that apply)', '', '', 2, 'SMK02');
INSERT INTO Answers VALUES(5, 2, 'A red light on the left wing tip', 1, '', '', 1);
INSERT INTO Answers VALUES(6, 2, 'A green light on the right wing tip', 1, '', '', 2);
INSERT INTO Answers VALUES(7, 2, 'A white light on the left wing tip', 0, '', '', 3);
INSERT INTO Answers VALUES(8, 2, 'A blue light on the tail', 0, '', '', 4);

INSERT INTO Questions VALUES(3, 'PQ_Trial', 1, 'What does a steady green light from the tower mean to an aircraft in flight?', '', '', 3, 'SMK02');
INSERT INTO Answers VALUES(9, 3, 'Cleared to land', 1, '', '', 1);
INSERT INTO Answers VALUES(10, 3, 'Give way and continue circling', 0, '', '', 2);
INSERT INTO Answers VALUES(11, 3, 'Airport unsafe, do not land', 0, '', '', 3);

INSERT INTO Questions VALUES(4, 'PQ_Trial', 2, 'What is the sea level temperature of the standard atmosphere?', '', '', 4, 'SMK03');
INSERT INTO Answers VALUES(12, 4, '15 °C', 1, '', '', 1);
INSERT INTO Answers VALUES(13, 4, '0 °C', 0, '', '', 2);
INSERT INTO Answers VALUES(14, 4, '20 °C', 0, '', '', 3);

INSERT INTO Questions VALUES(5, 'PQ_Trial', 2, 'Which conditions favour radiation fog? (select all that apply)', '', '', 5, 'SMK04');
INSERT INTO Answers VALUES(15, 5, 'A clear sky at night', 1, '', '', 1);
INSERT INTO Answers VALUES(16, 5, 'Light wind', 1, '', '', 2);
INSERT INTO Answers VALUES(17, 5, 'Strong wind', 0, '', '', 3);
INSERT INTO Answers VALUES(18, 5, 'Dry air', 0, '', '', 4);

INSERT INTO Questions VALUES(6, 'PQ_Trial', 3, 'At a ground speed of 120 kt, how far does an aircraft fly in 1 h 30 min?', 'q6.jpg', 'c^chart.jpg', 6, 'SMK05');
INSERT INTO Answers VALUES(19, 6, '180 NM', 1, '', '', 1);
INSERT INTO Answers VALUES(20, 6, '150 NM', 0, '', '', 2);
INSERT INTO Answers VALUES(21, 6, '200 NM', 0, '', '', 3);

INSERT INTO Questions VALUES(7, 'PQ_Trial', 3, 'What must be known to find the heading to fly? (select all that apply)', '', '', 7, 'SMK06');
INSERT INTO Answers VALUES(22, 7, 'The wind direction and speed', 1, '', '', 1);
INSERT INTO Answers VALUES(23, 7, 'The true airspeed', 1, '', '', 2);
INSERT INTO Answers VALUES(24, 7, 'The course', 1, '', '', 3);
INSERT INTO Answers VALUES(25, 7, 'The fuel on board', 0, '', '', 4);

INSERT INTO Questions VALUES(8, 'PQ_Trial', 3, 'Which compass direction is a heading of 270?', '', '', 8, 'SMK06');
INSERT INTO Answers VALUES(26, 8, 'West', 1, '', '', 1);
INSERT INTO Answers VALUES(27, 8, 'East', 0, '', '', 2);
INSERT INTO Answers VALUES(28, 8, 'South', 0, '', '', 3);
