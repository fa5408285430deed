-- jra_data.mdb on the administrator's drive (VB\JraSpAnalyzerGOLD\DB): one row per JRA race of the
-- JRA-VAN data (Module28 creatBabaFile: writeRaceData writes it, calRtime/calRsisuu add the mean time of
-- 2nd-4th and its difference from the class mean, calTsisuu averages the differences per day).
CREATE TABLE T_Rdata (
  R_code TEXT PRIMARY KEY,
  R_date DATETIME NOT NULL,
  R_no INTEGER NOT NULL DEFAULT 0,
  R_class TEXT NOT NULL DEFAULT '',
  R_class01 TEXT NOT NULL DEFAULT '',
  R_class02 TEXT NOT NULL DEFAULT '',
  R_class03 TEXT NOT NULL DEFAULT '',
  R_name TEXT NOT NULL DEFAULT '',
  R_siba INTEGER NOT NULL DEFAULT 0,
  R_baba INTEGER NOT NULL DEFAULT 0,
  R_kyori INTEGER NOT NULL DEFAULT 0,
  R_syurui INTEGER NOT NULL DEFAULT 0,
  R_tousuu INTEGER NOT NULL DEFAULT 0,
  R_zyo TEXT NOT NULL DEFAULT '',
  R_zyo02 TEXT NOT NULL DEFAULT '',
  R_time SINGLE NOT NULL DEFAULT 0,
  R_sisuu SINGLE NOT NULL DEFAULT 0);
