-- The theatre dashboard's tables, and the four panels the page knows. Safe to load again.
CREATE TABLE IF NOT EXISTS hospital (mh_code varchar(10) PRIMARY KEY, mhc_desc varchar(100) NOT NULL);
CREATE TABLE IF NOT EXISTS user_group (user_code varchar(20), mh_code varchar(10) REFERENCES hospital, grp_key varchar(20),
    PRIMARY KEY (user_code, mh_code, grp_key));
CREATE TABLE IF NOT EXISTS dashboard (db_code varchar(10) PRIMARY KEY, module_name varchar(10) NOT NULL, dbc_uniqueid varchar(40) NOT NULL UNIQUE,
    dbc_displayname varchar(100) NOT NULL, dbc_dashboardnote varchar(200));
CREATE TABLE IF NOT EXISTS group_dashboard (grp_key varchar(20), db_code varchar(10) REFERENCES dashboard, display_order int NOT NULL,
    graphtype varchar(30), graphdimension varchar(5), PRIMARY KEY (grp_key, db_code));
CREATE TABLE IF NOT EXISTS theatre (thc_code varchar(10) PRIMARY KEY, mh_code varchar(10) NOT NULL REFERENCES hospital, thc_desc varchar(100) NOT NULL);
CREATE TABLE IF NOT EXISTS surgery (src_code varchar(10) PRIMARY KEY, src_desc varchar(200) NOT NULL);
CREATE TABLE IF NOT EXISTS diagnosis (icc_code varchar(10) PRIMARY KEY, icc_alias varchar(20) NOT NULL, icc_desc varchar(200) NOT NULL);
CREATE TABLE IF NOT EXISTS doctor (doc_code varchar(10) PRIMARY KEY, aliasname varchar(20) NOT NULL, doctorname varchar(100) NOT NULL);
CREATE TABLE IF NOT EXISTS theatre_booking (tb_id serial PRIMARY KEY, thc_code varchar(10) NOT NULL REFERENCES theatre,
    src_code varchar(10) NOT NULL REFERENCES surgery, icc_code varchar(10) NOT NULL REFERENCES diagnosis, doc_code varchar(10) NOT NULL REFERENCES doctor,
    tb_date date NOT NULL, status varchar(10) NOT NULL CHECK (status IN ('BOOKED', 'CANCELLED', 'COMPLETED')));
INSERT INTO dashboard VALUES
    ('TH01', 'TH', 'THBOOKCANCEL', 'Bookings and Cancellations', 'Theatre bookings and cancellations per theatre'),
    ('TH02', 'TH', 'TOP10SURGERIES', 'Top Surgeries', 'The most frequent surgeries'),
    ('TH03', 'TH', 'SURGERYDIAGNOSIS', 'Surgeries by Diagnosis', 'Surgeries per diagnosis'),
    ('TH04', 'TH', 'SURGERYCOMPLETED', 'Surgeries Completed', 'Completed surgeries per doctor')
ON CONFLICT DO NOTHING;
