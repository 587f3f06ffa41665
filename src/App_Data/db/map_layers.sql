-- Feature tables of the map layers that have no table of the program's own (loaded into llm2 after
-- llm2.sql): EXPRESSWAY (road number No_Jalan) and the points of interest of the layers
-- BALAI_POLIS, BALAI_BOMBA, HOSPITAL, KLINIK and RNR (told apart by CATEGORY).
CREATE TABLE llmmap.expressway (
    featid integer PRIMARY KEY,
    no_jalan varchar(10) NOT NULL,
    name varchar(100) NOT NULL,
    geometry geometry(LineString, 4326)
);
INSERT INTO llmmap.expressway VALUES
    (1, 'E1', 'LEBUHRAYA BARU LEMBAH KLANG', ST_GeomFromText('LINESTRING(101.43 3.04, 101.68 3.18)', 4326)),
    (2, 'E5', 'LEBUHRAYA SHAH ALAM', ST_GeomFromText('LINESTRING(101.41 3.00, 101.69 3.06)', 4326));

CREATE TABLE llmmap.mapit_poi (
    featid integer PRIMARY KEY,
    name varchar(100) NOT NULL,
    road_name varchar(100) NOT NULL,
    category varchar(8) NOT NULL,
    geometry geometry(Point, 4326)
);
INSERT INTO llmmap.mapit_poi VALUES
    (1, 'BALAI POLIS KAJANG', 'JALAN REKO', '06011505', ST_SetSRID(ST_MakePoint(101.79, 2.99), 4326)),
    (2, 'BALAI POLIS SERDANG', 'JALAN SERDANG RAYA', '06011505', ST_SetSRID(ST_MakePoint(101.72, 3.02), 4326)),
    (3, 'BALAI BOMBA NILAI', 'JALAN NILAI 3', '06010900', ST_SetSRID(ST_MakePoint(101.80, 2.82), 4326)),
    (4, 'HOSPITAL KAJANG', 'JALAN SEMENYIH', '05050700', ST_SetSRID(ST_MakePoint(101.79, 2.99), 4326)),
    (5, 'HOSPITAL SERDANG', 'JALAN PUCHONG', '05050700', ST_SetSRID(ST_MakePoint(101.72, 2.98), 4326)),
    (6, 'KLINIK KESIHATAN BANGI', 'JALAN BANGI', '05050201', ST_SetSRID(ST_MakePoint(101.77, 2.91), 4326)),
    (7, 'KLINIK DESA SEMENYIH', 'JALAN SEMENYIH', '05050202', ST_SetSRID(ST_MakePoint(101.84, 2.95), 4326)),
    (8, 'RNR SHAH ALAM', 'LEBUHRAYA SHAH ALAM', '10021400', ST_SetSRID(ST_MakePoint(101.52, 3.03), 4326)),
    (9, 'RNR SUNGAI BULOH', 'LEBUHRAYA BARU LEMBAH KLANG', '10021400', ST_SetSRID(ST_MakePoint(101.57, 3.16), 4326));
