-- motofile.mdb on the administrator's drive (VB\NarTipsterGOLD\DB): the master of the Gold info file.
-- creatBabaFile fills its T_sisuu, stamps its version row and copies it as 情報ファイル\GOLD情報ファイルyyMMdd.nar,
-- which users install as narbase.dat: so it has narbase.dat's tables (read from that file; sqlite3 runs in src/).
.read db/narbase.dat.sql
