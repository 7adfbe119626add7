-- A small company database to try the checks on (SQLite, standing in for the server database):
-- the host's tables artico and artfasi, with the columns that checks 8, 9, 15, 16 and 50 read.
-- Check 8 finds two anomalies (A1 is not phased but has two phases), check 15 one (A2 is phased
-- with last phase 0), checks 9, 16 and 50 none.
CREATE TABLE artico (
    codditt TEXT NOT NULL,
    ar_codart TEXT NOT NULL,
    ar_descr TEXT NOT NULL,
    ar_gesfasi TEXT NOT NULL,
    ar_ultfase INTEGER NOT NULL,
    PRIMARY KEY (codditt, ar_codart)
);
CREATE TABLE artfasi (
    codditt TEXT NOT NULL,
    af_codart TEXT NOT NULL,
    af_fase INTEGER NOT NULL,
    PRIMARY KEY (codditt, af_codart, af_fase)
);
INSERT INTO artico VALUES ('DEMO', 'A1', 'Vite M6', 'N', 0);
INSERT INTO artico VALUES ('DEMO', 'A2', 'Dado M6', 'S', 0);
INSERT INTO artico VALUES ('DEMO', 'A3', 'Staffa', 'S', 2);
INSERT INTO artfasi VALUES ('DEMO', 'A1', 1);
INSERT INTO artfasi VALUES ('DEMO', 'A1', 2);
INSERT INTO artfasi VALUES ('DEMO', 'A2', 1);
INSERT INTO artfasi VALUES ('DEMO', 'A3', 1);
INSERT INTO artfasi VALUES ('DEMO', 'A3', 2);
