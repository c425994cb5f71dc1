-- Stand-in for the MultiBaseCS target database, which this project does not own: the tables and
-- columns that the program's SQL and the stand-ins read and write on the target, for SQLite.
-- An empty target: sqlite3 ziel.mdb < stubs/MultiBaseCS.sql
CREATE TABLE tblBenutzer (GUID_Benutzer VARCHAR(38), Benutzer VARCHAR(255), Flag_Admin BIT);
INSERT INTO tblBenutzer (GUID_Benutzer, Benutzer, Flag_Admin) VALUES ('{5D0C7A4E-8B21-4F3A-9E61-2C7B0A9D1E01}', 'Admin', -1);
CREATE TABLE tblBeobachter (GUID_Beobachter VARCHAR(38), Beobachter VARCHAR(255));
CREATE TABLE tblHerkunft (GUID_Herkunft VARCHAR(38), Herkunft VARCHAR(255));
CREATE TABLE tblSammlung (GUID_Sammlung VARCHAR(38), Sammlung VARCHAR(255));
CREATE TABLE tblArten (ID_Art INT, ID_Kategorie INT);
CREATE TABLE tblDaten (ID_Daten INT, Flag_LastImport BIT);
CREATE TABLE tblDatenAnzahl (Anzahl INT);
CREATE TABLE tblGeometrie (GUID_Ort VARCHAR(38));
