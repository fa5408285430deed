-- narbase.dat (the Gold info file) as a fresh install has it: schema and the version row.
-- version.newDate is an OLD date on purpose: the expiry check (Module6 subSetKigen) stays in force.
-- Dates are stored as 'yyyy-MM-dd HH:mm:ss' (the Jet stand-in writes and reads them so).
CREATE TABLE version (date DATETIME, newDate DATETIME);
INSERT INTO version VALUES ('2015-03-01 00:00:00', '2015-03-01 00:00:00');

-- Meeting days. Read by position: Year 3, MonthDay 4, JyoCD 5 (Module4), Kaiji 6, Nichiji 7 (Module7).
CREATE TABLE T_kaisai (
  ID INTEGER PRIMARY KEY,
  RecordSpec TEXT NOT NULL DEFAULT '',
  DataKubun TEXT NOT NULL DEFAULT '',
  Year TEXT NOT NULL DEFAULT '',
  MonthDay TEXT NOT NULL DEFAULT '',
  JyoCD TEXT NOT NULL DEFAULT '',
  Kaiji TEXT NOT NULL DEFAULT '',
  Nichiji TEXT NOT NULL DEFAULT '',
  UNIQUE (Year, MonthDay, JyoCD));

-- Class mean times by course (Module10 dbAveTime, Module28 calRsisuu).
CREATE TABLE T_avetime (
  A_zyo TEXT NOT NULL DEFAULT '',
  A_class TEXT NOT NULL DEFAULT '',
  A_kyori INTEGER NOT NULL DEFAULT 0,
  A_siba INTEGER NOT NULL DEFAULT 0,
  A_sin_kyu INTEGER NOT NULL DEFAULT 0,
  A_time SINGLE NOT NULL DEFAULT 0,
  PRIMARY KEY (A_zyo, A_class, A_kyori, A_siba, A_sin_kyu));

-- Track variant of a day (Module10 dbBabasa, Module28 writeDateToTsisuu/calTsisuu).
CREATE TABLE T_sisuu (
  S_date DATETIME NOT NULL,
  S_zyo TEXT NOT NULL DEFAULT '',
  S_siba INTEGER NOT NULL DEFAULT 0,
  S_sisuu SINGLE NOT NULL DEFAULT 0,
  S_baba INTEGER NOT NULL DEFAULT 0,
  S_taisyo INTEGER NOT NULL DEFAULT 0,
  PRIMARY KEY (S_date, S_zyo, S_siba));

-- Gate factors (Module34 calAnaSisuu02).
CREATE TABLE T_waku (
  W_zyo TEXT NOT NULL DEFAULT '',
  W_kyori INTEGER NOT NULL DEFAULT 0,
  W_sibaD INTEGER NOT NULL DEFAULT 0,
  W_waku INTEGER NOT NULL DEFAULT 0,
  W_kakeritu SINGLE NOT NULL DEFAULT 0,
  PRIMARY KEY (W_zyo, W_kyori, W_sibaD, W_waku));
