-- narbase.dat rows for the JRA-VAN sample day (tests/JvData): the meeting 2026/12/12 中山 (T_kaisai),
-- the mean times of the runners' earlier courses (T_avetime) and those days' track variants (T_sisuu).
INSERT OR REPLACE INTO T_kaisai (Year, MonthDay, JyoCD, Kaiji, Nichiji) VALUES ('2026', '1212', '06', '05', '03');
INSERT OR REPLACE INTO T_avetime (A_zyo, A_class, A_kyori, A_siba, A_sin_kyu, A_time) VALUES ('05', 'ave', 1600, 0, 0, 99.5);
INSERT OR REPLACE INTO T_avetime (A_zyo, A_class, A_kyori, A_siba, A_sin_kyu, A_time) VALUES ('05', 'ave', 1400, 0, 0, 86.3);
INSERT OR REPLACE INTO T_sisuu (S_date, S_zyo, S_siba, S_sisuu) VALUES ('2026-11-22 00:00:00', '05', 0, -0.4);
INSERT OR REPLACE INTO T_sisuu (S_date, S_zyo, S_siba, S_sisuu) VALUES ('2026-11-29 00:00:00', '05', 0, 0.3);
