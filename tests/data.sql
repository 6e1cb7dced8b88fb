-- The tests' data set, dated relative to today; loading it again starts the set afresh.
-- User TUSER in hospital TST sees the four known panels; user PUSER sees six (two unknown to the page).
DELETE FROM theatre_booking WHERE thc_code IN ('T1', 'T2', 'T9');
DELETE FROM group_dashboard WHERE grp_key IN ('TG4', 'TG6');
DELETE FROM user_group WHERE user_code IN ('TUSER', 'PUSER');
DELETE FROM dashboard WHERE db_code IN ('TH05', 'TH06');
DELETE FROM theatre WHERE thc_code IN ('T1', 'T2', 'T9');
DELETE FROM hospital WHERE mh_code IN ('TST', 'OTH');
INSERT INTO hospital VALUES ('TST', 'Test General Hospital'), ('OTH', 'Other Hospital');
INSERT INTO user_group VALUES ('TUSER', 'TST', 'TG4'), ('PUSER', 'TST', 'TG6');
INSERT INTO dashboard VALUES ('TH05', 'TH', 'BEDSTATUS', 'Bed Status', 'Beds in use'), ('TH06', 'TH', 'STAFFROSTER', 'Staff Roster', 'Staff on duty');
INSERT INTO group_dashboard VALUES ('TG4', 'TH01', 1, 'MSColumn', '2D'), ('TG4', 'TH02', 2, NULL, NULL),
    ('TG4', 'TH03', 3, 'Pie', '3D'), ('TG4', 'TH04', 4, 'Column', '2D'),
    ('TG6', 'TH01', 1, 'MSColumn', '2D'), ('TG6', 'TH02', 2, NULL, NULL), ('TG6', 'TH03', 3, 'Pie', '3D'),
    ('TG6', 'TH04', 4, 'Column', '2D'), ('TG6', 'TH05', 5, NULL, NULL), ('TG6', 'TH06', 6, NULL, NULL);
INSERT INTO theatre VALUES ('T1', 'TST', 'Theatre One'), ('T2', 'TST', 'Theatre Two'), ('T9', 'OTH', 'Theatre Elsewhere');
INSERT INTO surgery VALUES ('S1', 'APPENDECTOMY'), ('S2', 'HERNIA REPAIR'), ('S3', 'KNEE REPLACEMENT') ON CONFLICT DO NOTHING;
INSERT INTO diagnosis VALUES ('I1', 'K35', 'ACUTE APPENDICITIS'), ('I2', 'K40', 'INGUINAL HERNIA') ON CONFLICT DO NOTHING;
INSERT INTO doctor VALUES ('D1', 'DRA', 'ANNA SMITH'), ('D2', 'DRB', 'BEN JONES') ON CONFLICT DO NOTHING;
INSERT INTO theatre_booking (thc_code, src_code, icc_code, doc_code, tb_date, status) VALUES
    ('T1', 'S1', 'I1', 'D1', current_date, 'COMPLETED'),
    ('T1', 'S1', 'I1', 'D1', current_date, 'CANCELLED'),
    ('T1', 'S2', 'I2', 'D2', current_date - 7, 'COMPLETED'),
    ('T2', 'S2', 'I2', 'D1', current_date - 8, 'BOOKED'),
    ('T2', 'S3', 'I1', 'D2', current_date - 30, 'COMPLETED'),
    ('T1', 'S3', 'I2', 'D1', current_date - 31, 'COMPLETED'),
    ('T9', 'S3', 'I1', 'D1', current_date, 'COMPLETED');
