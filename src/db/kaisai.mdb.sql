-- kaisai.mdb: meeting days found in the DataLab data (Module25 modWriteKaisai); empty at install.
CREATE TABLE kaisai (
  R_code TEXT PRIMARY KEY,
  Year02 TEXT NOT NULL DEFAULT '',
  MonthDay TEXT NOT NULL DEFAULT '',
  JyoCD TEXT NOT NULL DEFAULT '',
  Kaiji TEXT NOT NULL DEFAULT '',
  Nichiji TEXT NOT NULL DEFAULT '');
