-- Sample race day of the free-site mode (pages in tests/site), for the app folder's narbase.dat:
-- the meetings of 2026/12/12 中山 (no page on the site) and 2026/12/13 中山 (race card 1R), and the
-- course standard times (T_avetime), track variants (T_sisuu) and gate factors (T_waku) for the
-- sample runners' past runs. Loaded by tests/site/serve.sh and by the tests; the version row stays.
INSERT OR REPLACE INTO T_kaisai (Year, MonthDay, JyoCD, Kaiji, Nichiji) VALUES ('2026', '1212', '06', '05', '03');
INSERT OR REPLACE INTO T_kaisai (Year, MonthDay, JyoCD, Kaiji, Nichiji) VALUES ('2026', '1213', '06', '05', '04');

INSERT OR REPLACE INTO T_avetime (A_class, A_zyo, A_siba, A_kyori, A_sin_kyu, A_time) VALUES ('ave', '05', 1, 1600, 0, 95.6);
INSERT OR REPLACE INTO T_avetime (A_class, A_zyo, A_siba, A_kyori, A_sin_kyu, A_time) VALUES ('ave', '05', 1, 1800, 0, 109.8);
INSERT OR REPLACE INTO T_avetime (A_class, A_zyo, A_siba, A_kyori, A_sin_kyu, A_time) VALUES ('ave', '08', 0, 1400, 0, 86.8);
INSERT OR REPLACE INTO T_avetime (A_class, A_zyo, A_siba, A_kyori, A_sin_kyu, A_time) VALUES ('ave', '06', 1, 1600, 0, 96.8);

INSERT OR REPLACE INTO T_sisuu (S_date, S_zyo, S_siba, S_sisuu) VALUES ('2026-09-13 00:00:00', '06', 1, -0.3);
INSERT OR REPLACE INTO T_sisuu (S_date, S_zyo, S_siba, S_sisuu) VALUES ('2026-10-11 00:00:00', '08', 0, 0.6);
INSERT OR REPLACE INTO T_sisuu (S_date, S_zyo, S_siba, S_sisuu) VALUES ('2026-11-01 00:00:00', '05', 1, -0.5);
INSERT OR REPLACE INTO T_sisuu (S_date, S_zyo, S_siba, S_sisuu) VALUES ('2026-11-22 00:00:00', '05', 1, 0.2);
INSERT OR REPLACE INTO T_sisuu (S_date, S_zyo, S_siba, S_sisuu) VALUES ('2026-12-05 00:00:00', '06', 1, 0.8);

INSERT OR REPLACE INTO T_waku (W_zyo, W_kyori, W_sibaD, W_waku, W_kakeritu) VALUES ('Ｊ中山', 1600, 1, 0, 1.03);
INSERT OR REPLACE INTO T_waku (W_zyo, W_kyori, W_sibaD, W_waku, W_kakeritu) VALUES ('Ｊ中山', 1600, 1, 1, 1.0);
INSERT OR REPLACE INTO T_waku (W_zyo, W_kyori, W_sibaD, W_waku, W_kakeritu) VALUES ('Ｊ中山', 1600, 1, 2, 0.97);
