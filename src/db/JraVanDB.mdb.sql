-- JraVanDB.mdb: the JRA-VAN DataLab data as the importers write it; empty at install.
-- Every JV-Data field is text. The keys are the WHERE of each importer's UpdateDB, so that a
-- duplicate insert raises and the importer falls back to its update.

-- ZclsImportAV (AV: scratched/excluded runners)
CREATE TABLE TORIKESI_JYOGAI (
  RecordSpec TEXT NOT NULL DEFAULT '',
  DataKubun TEXT NOT NULL DEFAULT '',
  MakeDate TEXT NOT NULL DEFAULT '',
  Year TEXT NOT NULL DEFAULT '',
  MonthDay TEXT NOT NULL DEFAULT '',
  JyoCD TEXT NOT NULL DEFAULT '',
  Kaiji TEXT NOT NULL DEFAULT '',
  Nichiji TEXT NOT NULL DEFAULT '',
  RaceNum TEXT NOT NULL DEFAULT '',
  HappyoTime TEXT NOT NULL DEFAULT '',
  Umaban TEXT NOT NULL DEFAULT '',
  Bamei TEXT NOT NULL DEFAULT '',
  JiyuKubun TEXT NOT NULL DEFAULT '',
  PRIMARY KEY (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, Umaban));

-- ZclsImportCC (CC: course changes)
CREATE TABLE COURSE_CHANGE (
  RecordSpec TEXT NOT NULL DEFAULT '',
  DataKubun TEXT NOT NULL DEFAULT '',
  MakeDate TEXT NOT NULL DEFAULT '',
  Year TEXT NOT NULL DEFAULT '',
  MonthDay TEXT NOT NULL DEFAULT '',
  JyoCD TEXT NOT NULL DEFAULT '',
  Kaiji TEXT NOT NULL DEFAULT '',
  Nichiji TEXT NOT NULL DEFAULT '',
  RaceNum TEXT NOT NULL DEFAULT '',
  HappyoTime TEXT NOT NULL DEFAULT '',
  AtoKyori TEXT NOT NULL DEFAULT '',
  AtoTruckCD TEXT NOT NULL DEFAULT '',
  MaeKyori TEXT NOT NULL DEFAULT '',
  MaeTruckCD TEXT NOT NULL DEFAULT '',
  JiyuCD TEXT NOT NULL DEFAULT '',
  PRIMARY KEY (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, HappyoTime));

-- ZclsImportBR (BR: breeders)
CREATE TABLE SEISAN (
  RecordSpec TEXT NOT NULL DEFAULT '',
  DataKubun TEXT NOT NULL DEFAULT '',
  MakeDate TEXT NOT NULL DEFAULT '',
  BreederCode TEXT NOT NULL DEFAULT '',
  BreederName_Co TEXT NOT NULL DEFAULT '',
  BreederName TEXT NOT NULL DEFAULT '',
  BreederNameKana TEXT NOT NULL DEFAULT '',
  BreederNameEng TEXT NOT NULL DEFAULT '',
  Address TEXT NOT NULL DEFAULT '',
  H_SetYear TEXT NOT NULL DEFAULT '',
  H_HonSyokinTotal TEXT NOT NULL DEFAULT '',
  H_FukaSyokin TEXT NOT NULL DEFAULT '',
  H_ChakuKaisu1 TEXT NOT NULL DEFAULT '',
  H_ChakuKaisu2 TEXT NOT NULL DEFAULT '',
  H_ChakuKaisu3 TEXT NOT NULL DEFAULT '',
  H_ChakuKaisu4 TEXT NOT NULL DEFAULT '',
  H_ChakuKaisu5 TEXT NOT NULL DEFAULT '',
  H_ChakuKaisu6 TEXT NOT NULL DEFAULT '',
  R_SetYear TEXT NOT NULL DEFAULT '',
  R_HonSyokinTotal TEXT NOT NULL DEFAULT '',
  R_FukaSyokin TEXT NOT NULL DEFAULT '',
  R_ChakuKaisu1 TEXT NOT NULL DEFAULT '',
  R_ChakuKaisu2 TEXT NOT NULL DEFAULT '',
  R_ChakuKaisu3 TEXT NOT NULL DEFAULT '',
  R_ChakuKaisu4 TEXT NOT NULL DEFAULT '',
  R_ChakuKaisu5 TEXT NOT NULL DEFAULT '',
  R_ChakuKaisu6 TEXT NOT NULL DEFAULT '',
  PRIMARY KEY (BreederCode));


-- RACE and UMA_RACE: the columns that Module25/26/28 read (the RA/SE importers of the JV-Link issue write them).

-- RA: races
CREATE TABLE RACE (
  RecordSpec TEXT NOT NULL DEFAULT '',
  DataKubun TEXT NOT NULL DEFAULT '',
  MakeDate TEXT NOT NULL DEFAULT '',
  Year TEXT NOT NULL DEFAULT '',
  MonthDay TEXT NOT NULL DEFAULT '',
  JyoCD TEXT NOT NULL DEFAULT '',
  Kaiji TEXT NOT NULL DEFAULT '',
  Nichiji TEXT NOT NULL DEFAULT '',
  RaceNum TEXT NOT NULL DEFAULT '',
  Ryakusyo10 TEXT NOT NULL DEFAULT '',
  Ryakusyo6 TEXT NOT NULL DEFAULT '',
  GradeCD TEXT NOT NULL DEFAULT '',
  SyubetuCD TEXT NOT NULL DEFAULT '',
  KigoCD TEXT NOT NULL DEFAULT '',
  JyuryoCD TEXT NOT NULL DEFAULT '',
  JyokenCD1 TEXT NOT NULL DEFAULT '',
  JyokenCD2 TEXT NOT NULL DEFAULT '',
  JyokenCD3 TEXT NOT NULL DEFAULT '',
  JyokenCD4 TEXT NOT NULL DEFAULT '',
  JyokenCD5 TEXT NOT NULL DEFAULT '',
  Kyori TEXT NOT NULL DEFAULT '',
  TrackCD TEXT NOT NULL DEFAULT '',
  HassoTime TEXT NOT NULL DEFAULT '',
  TorokuTosu TEXT NOT NULL DEFAULT '',
  SyussoTosu TEXT NOT NULL DEFAULT '',
  NyusenTosu TEXT NOT NULL DEFAULT '',
  SibaBabaCD TEXT NOT NULL DEFAULT '',
  DirtBabaCD TEXT NOT NULL DEFAULT '',
  PRIMARY KEY (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum));

-- SE: runners of a race
CREATE TABLE UMA_RACE (
  RecordSpec TEXT NOT NULL DEFAULT '',
  DataKubun TEXT NOT NULL DEFAULT '',
  MakeDate TEXT NOT NULL DEFAULT '',
  Year TEXT NOT NULL DEFAULT '',
  MonthDay TEXT NOT NULL DEFAULT '',
  JyoCD TEXT NOT NULL DEFAULT '',
  Kaiji TEXT NOT NULL DEFAULT '',
  Nichiji TEXT NOT NULL DEFAULT '',
  RaceNum TEXT NOT NULL DEFAULT '',
  Wakuban TEXT NOT NULL DEFAULT '',
  Umaban TEXT NOT NULL DEFAULT '',
  KettoNum TEXT NOT NULL DEFAULT '',
  Bamei TEXT NOT NULL DEFAULT '',
  SexCD TEXT NOT NULL DEFAULT '',
  Barei TEXT NOT NULL DEFAULT '',
  KisyuRyakusyo TEXT NOT NULL DEFAULT '',
  Futan TEXT NOT NULL DEFAULT '',
  BaTaijyu TEXT NOT NULL DEFAULT '',
  NyusenJyuni TEXT NOT NULL DEFAULT '',
  KakuteiJyuni TEXT NOT NULL DEFAULT '',
  Time TEXT NOT NULL DEFAULT '',
  TimeDiff TEXT NOT NULL DEFAULT '',
  HaronTimeL3 TEXT NOT NULL DEFAULT '',
  Ninki TEXT NOT NULL DEFAULT '',
  Jyuni1c TEXT NOT NULL DEFAULT '',
  Jyuni2c TEXT NOT NULL DEFAULT '',
  Jyuni3c TEXT NOT NULL DEFAULT '',
  Jyuni4c TEXT NOT NULL DEFAULT '',
  PRIMARY KEY (Year, MonthDay, JyoCD, Kaiji, Nichiji, RaceNum, KettoNum));

-- YS: meeting schedule (ZclsImportYS writes it, Module28 writeDateToTsisuu reads it)
CREATE TABLE SCHEDULE (
  RecordSpec TEXT NOT NULL DEFAULT '',
  DataKubun TEXT NOT NULL DEFAULT '',
  MakeDate TEXT NOT NULL DEFAULT '',
  Year TEXT NOT NULL DEFAULT '',
  MonthDay TEXT NOT NULL DEFAULT '',
  JyoCD TEXT NOT NULL DEFAULT '',
  Kaiji TEXT NOT NULL DEFAULT '',
  Nichiji TEXT NOT NULL DEFAULT '',
  YoubiCD TEXT NOT NULL DEFAULT '',
  PRIMARY KEY (Year, MonthDay, JyoCD, Kaiji, Nichiji));
