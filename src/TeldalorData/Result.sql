-- The database that GetData opens as TeldalorData\Result.teldalor, made from this file when it is missing.
CREATE TABLE MResult (MR_AutoID INTEGER PRIMARY KEY AUTOINCREMENT, MR_UserID TEXT, MR_Date DATETIME, MR_Time DATETIME,
  MR_Slot INT, MR_Type INT, MR_Value1 DOUBLE, MR_Value2 DOUBLE, MR_Value3 DOUBLE, MR_BGType INT DEFAULT 0,
  MR_Note TEXT, MR_UploadDate DATETIME, MR_MProjCode TEXT);
CREATE TABLE UserProfile (UP_AutoID INTEGER PRIMARY KEY AUTOINCREMENT, UP_UserID TEXT, UP_Name TEXT, UP_Birthdat DATETIME,
  UP_Sex INT, UP_Height DOUBLE, UP_Height1 DOUBLE, UP_Height2 DOUBLE, UP_Weight DOUBLE,
  UP_TargetU DOUBLE, UP_TargetU1 DOUBLE, UP_TargetL DOUBLE, UP_TargetL1 DOUBLE,
  UP_Time1 TEXT, UP_Time2 TEXT, UP_Time3 TEXT, UP_Time4 TEXT, UP_Time5 TEXT, UP_Time6 TEXT, UP_Time7 TEXT,
  UP_Sys_TargetU DOUBLE, UP_Sys_TargetL DOUBLE, UP_Dia_TargetU DOUBLE, UP_Dia_TargetL DOUBLE,
  UP_ThermoTargetU DOUBLE, UP_ThermoTargetL DOUBLE);
CREATE TABLE UserSystemSet (US_AutoID INTEGER PRIMARY KEY AUTOINCREMENT, US_UserID TEXT, US_Lang INT, US_BGUnit INT,
  US_Meter INT, US_UserNo INT, US_COM TEXT, US_BPUnit INT, US_HeightUnit INT, US_WeightUnit INT, US_ThermoUnit INT);
CREATE TABLE MeterInfo (MeterName TEXT, MeterID TEXT, OrderNo INT, Visible TEXT, IsHID YESNO, UserNo INT);
CREATE TABLE LanguageName (LanguageName TEXT, LI_Cde INT, Visible TEXT, OrderNo INT);
CREATE TABLE LanguageItem (LI_Type TEXT, LI_Language TEXT, LI_Cde INT, LI_Context TEXT);
CREATE TABLE LiveUpdate (UP_AutoID INTEGER PRIMARY KEY AUTOINCREMENT, UP_RemotePath TEXT);

INSERT INTO LanguageName VALUES ('English', 1, '1', 1);
INSERT INTO LanguageItem VALUES ('Language', 'en', 1, 'en');
INSERT INTO LanguageItem VALUES ('DataRange', 'en', 1, '1 month'), ('DataRange', 'en', 2, '2 months'),
  ('DataRange', 'en', 3, '6 months'), ('DataRange', 'en', 4, '1 year');
INSERT INTO LanguageItem VALUES ('slot', 'en', 0, 'All slots'), ('slot', 'en', 1, 'Before breakfast'),
  ('slot', 'en', 2, 'After breakfast'), ('slot', 'en', 3, 'Before lunch'), ('slot', 'en', 4, 'After lunch'),
  ('slot', 'en', 5, 'Before dinner'), ('slot', 'en', 6, 'After dinner'), ('slot', 'en', 7, 'Bedtime');
INSERT INTO LanguageItem VALUES ('ChartGroup', 'en', 0, 'Date'), ('ChartGroup', 'en', 1, 'Time'),
  ('ChartGroup', 'en', 2, 'Weekday'), ('ChartGroup', 'en', 3, 'Slot');
INSERT INTO LanguageItem VALUES ('WeekDayName', 'en', 1, 'Sunday'), ('WeekDayName', 'en', 2, 'Monday'),
  ('WeekDayName', 'en', 3, 'Tuesday'), ('WeekDayName', 'en', 4, 'Wednesday'), ('WeekDayName', 'en', 5, 'Thursday'),
  ('WeekDayName', 'en', 6, 'Friday'), ('WeekDayName', 'en', 7, 'Saturday');
