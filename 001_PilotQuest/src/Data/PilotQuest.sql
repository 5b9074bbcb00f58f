-- The program's own database, Data\PilotQuest.sdf: users, installed tests, results and help.
-- Every column is NOT NULL (the code trims what it reads); text compares without regard to case.
CREATE TABLE Users(UserID INTEGER NOT NULL PRIMARY KEY, UserName TEXT NOT NULL COLLATE NOCASE,
  CallSign TEXT NOT NULL COLLATE NOCASE, DefaultUser TEXT NOT NULL COLLATE NOCASE);
CREATE TABLE MasterTests(ID INTEGER NOT NULL PRIMARY KEY, TestID TEXT NOT NULL COLLATE NOCASE,
  Description TEXT NOT NULL COLLATE NOCASE, Version TEXT NOT NULL COLLATE NOCASE,
  Base TEXT NOT NULL COLLATE NOCASE, DisplayIm TEXT NOT NULL COLLATE NOCASE,
  PercentageToPass INTEGER NOT NULL, Timer TEXT NOT NULL COLLATE NOCASE);
CREATE TABLE CustomTestAttributes(TestID TEXT NOT NULL COLLATE NOCASE, Type TEXT NOT NULL COLLATE NOCASE,
  Code TEXT NOT NULL COLLATE NOCASE);
CREATE TABLE Config(ConfigID INTEGER NOT NULL PRIMARY KEY, CFont TEXT NOT NULL COLLATE NOCASE,
  CFontSize INTEGER NOT NULL);
CREATE TABLE History(RID INTEGER NOT NULL PRIMARY KEY, TestID TEXT NOT NULL COLLATE NOCASE,
  UserID INTEGER NOT NULL, TestDate TEXT NOT NULL, Completed BIT NOT NULL, Percentage INTEGER NOT NULL);
CREATE TABLE TestReviews(RID INTEGER NOT NULL, CatID INTEGER NOT NULL, NoQuest INTEGER NOT NULL,
  Percentage INTEGER NOT NULL);
CREATE TABLE HelpChapters(ChapterID INTEGER NOT NULL PRIMARY KEY, Title TEXT NOT NULL COLLATE NOCASE,
  Description TEXT NOT NULL COLLATE NOCASE);
CREATE TABLE HelpContent(ID INTEGER NOT NULL PRIMARY KEY, Topic TEXT NOT NULL COLLATE NOCASE,
  Content TEXT NOT NULL COLLATE NOCASE, ChapterID INTEGER NOT NULL);
CREATE TABLE HelpIndex(FormID TEXT NOT NULL COLLATE NOCASE, HelpTopicID INTEGER NOT NULL);

INSERT INTO Users VALUES(1, 'Pilot', 'Pilot', 'true');
INSERT INTO MasterTests VALUES(1, 'PQ_Trial', 'Private Pilot Trial', '1.0', '', 'True', 70, '00:30:00');
INSERT INTO Config VALUES(0, 'Tahoma', 9);

INSERT INTO HelpChapters VALUES(1, 'Getting started', 'The main menu, users and settings.');
INSERT INTO HelpChapters VALUES(2, 'Taking a test', 'Test options, the question screen and the end of a test.');
INSERT INTO HelpChapters VALUES(3, 'Scores and reviews', 'The score of a test and the results saved before.');
INSERT INTO HelpChapters VALUES(4, 'Tests', 'Installed tests and the custom tests made from them.');

INSERT INTO HelpContent VALUES(1, 'The main menu', 'Start Test opens the test options. Tests lists the installed and custom tests, Settings holds the fonts, users, test settings and saved results, Reviews shows your progress and Help opens these chapters. The call sign of the selected user is shown under the menu; tap the user picture to change users.', 1);
INSERT INTO HelpContent VALUES(2, 'Settings', 'General: the font and font size of the questions. Users: add a user with a name and a call sign, update or delete it, set it as default or select it for this session. Tests: show pictures, the pass mark and the timer of each test. Reviews: the saved results of a user; delete one or all of them. Save keeps the changes of the open tab.', 1);
INSERT INTO HelpContent VALUES(3, 'Test options', 'Choose the test and a mode. Test: the questions are graded at the end. Learning: the correct answers can be shown up front or after each answer. Pre-Test: a wrong answer is shown again with the correct answers. Set the number of questions, random order, whether the category is shown and the timer, then start.', 2);
INSERT INTO HelpContent VALUES(4, 'The question screen', 'Pick one answer (round buttons) or every correct answer (square boxes). The toolbar holds the question grid, marked questions, previous, next, answer, mark, the E6-B calculator, end of test, help and the font size. The timer counts down; when it runs out the test is graded.', 2);
INSERT INTO HelpContent VALUES(5, 'The question grid', 'Each square is a question: answered, not answered or marked. Tap a square to go to that question.', 2);
INSERT INTO HelpContent VALUES(6, 'End of test', 'The counts of answered, unanswered and marked questions. Return goes back to the questions, Grade shows the score, End closes the test without a score.', 2);
INSERT INTO HelpContent VALUES(7, 'The score', 'The overall percentage against the pass mark of the test, and the result of each category. Save Results keeps the score for the reviews; tap a category to review its questions; Close Test returns to the menu.', 3);
INSERT INTO HelpContent VALUES(8, 'Reviews', 'Choose a user and a test to see each saved result, the progress of all attempts as bars (tap a bar to open that result, hold it to see its date) and the average of each category.', 3);
INSERT INTO HelpContent VALUES(9, 'Installed tests', 'Remove a test with its pictures, results and custom tests. A new test package placed in the Updates folder is installed at the next start.', 4);
INSERT INTO HelpContent VALUES(10, 'Custom tests', 'A custom test takes the questions of some categories of an installed test. Choose the base test, a category and a name, then Add; select a custom test to update or remove it.', 4);

INSERT INTO HelpIndex VALUES('TestOptions', 3);
INSERT INTO HelpIndex VALUES('TestView', 4);
INSERT INTO HelpIndex VALUES('TestView', 5);
INSERT INTO HelpIndex VALUES('QuestionGrid', 5);
INSERT INTO HelpIndex VALUES('QuestionGrid', 6);
INSERT INTO HelpIndex VALUES('TestScore', 7);
INSERT INTO HelpIndex VALUES('Tests', 9);
INSERT INTO HelpIndex VALUES('Tests', 10);
INSERT INTO HelpIndex VALUES('Settings', 2);
INSERT INTO HelpIndex VALUES('Reviews', 8);
