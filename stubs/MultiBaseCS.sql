-- Stand-in for the MultiBaseCS target database, which this project does not own: the tables and
-- columns that the program's SQL and the stand-ins read and write on the target, for SQLite.
-- An empty target: sqlite3 ziel.mdb < stubs/MultiBaseCS.sql
CREATE TABLE tblBenutzer (GUID_Benutzer VARCHAR(38), Benutzer VARCHAR(255), Flag_Admin BIT);
INSERT INTO tblBenutzer (GUID_Benutzer, Benutzer, Flag_Admin) VALUES ('{5D0C7A4E-8B21-4F3A-9E61-2C7B0A9D1E01}', 'Admin', -1);
CREATE TABLE tblBeobachter (GUID_Beobachter VARCHAR(38), Beobachter VARCHAR(255), Vorname VARCHAR(255), Nachname VARCHAR(255));
CREATE TABLE tblHerkunft (GUID_Herkunft VARCHAR(38), Herkunft VARCHAR(255), Kontakt VARCHAR(255), Erfassungstyp VARCHAR(255), Bemerkung TEXT);
CREATE TABLE tblSammlung (GUID_Sammlung VARCHAR(38), Sammlung VARCHAR(255));
CREATE TABLE tblArten (ID_Art INT, ID_Kategorie INT);
CREATE TABLE tblDaten (ID_Daten INT, GUID_Daten VARCHAR(38), GUID_Import VARCHAR(38), Flag_LastImport BIT, ID_Kategorie INT, ID_Art INT, ID_Art_Negativnachweis INT, Detail_DummyArt VARCHAR(255), Erfassungsname VARCHAR(255), Merkmal VARCHAR(255), Datum DATETIME, Monat INT, Jahr INT, GUID_Beobachter VARCHAR(38), GUID_Bestimmer VARCHAR(38), GUID_Sammlung VARCHAR(38), GUID_Herkunft VARCHAR(38), GUID_Group VARCHAR(38), Quelle VARCHAR(255), WeitereBeobachter VARCHAR(255), GUID_Ort VARCHAR(38), Flag_Basisort BIT, Ortsbezeichnung VARCHAR(255), Biotop VARCHAR(255), Region VARCHAR(255), Hoehe INT, xWGS84 DOUBLE, yWGS84 DOUBLE, ID_Toleranz INT, AnzahlMin INT, AnzahlMax INT, AnzahlMaennlich INT, AnzahlWeiblich INT, AnzahlJuvenil INT, AnzahlAdult INT, AnzahlDetails VARCHAR(255), Allochthonie BIT, Ringnummer VARCHAR(255), LenUnterarm DOUBLE, Masse DOUBLE, Len5Finger DOUBLE, LenDaumen DOUBLE, Bemerkung TEXT, sDBHerkunft VARCHAR(255), ReferenzNr VARCHAR(255), GUID_Datenbankherkunft VARCHAR(38), ID_Alter INT, ID_Besatz INT, ID_Einheit INT, ID_GenauigkeitAnzahl INT, ID_GenauigkeitDatum INT, ID_Herausgabegenauigkeit INT, ID_Nachweistyp INT, ID_Qualitaet INT, ID_Quartiertyp INT, ID_Reproduktion INT, ID_Revierstatus INT, ID_Verhalten INT, ID_Verwendung INT, ID_AddIn INT);
CREATE TABLE tblDatenAnzahl (ID_Daten INT, ID_Anzahltyp INT, Anzahl INT);
CREATE TABLE tblDatenDetails (GUID_Daten VARCHAR(38), ID_UF INT, Bezeichnung VARCHAR(255), Wert VARCHAR(255));
CREATE TABLE tblImport (GUID_Import VARCHAR(38), ID_Importtyp INT, FileName VARCHAR(255), DateImport DATETIME, DateFile DATETIME, Flag_Commit BIT);
CREATE TABLE tblOrte (GUID_Ort VARCHAR(38), Ortsbezeichnung VARCHAR(255), ID_Ortstyp INT, ID_Toleranz INT, ID_Gewaessertyp INT);
CREATE TABLE tblGeometrie (GUID_Ort VARCHAR(38), xWGS84 DOUBLE, yWGS84 DOUBLE);
CREATE TABLE tblAufnahmen (GUID_Aufnahme VARCHAR(38), ID_Aufnahmetyp INT, GUID_Ort VARCHAR(38), GUID_Beobachter VARCHAR(38), WeitereBeobachter VARCHAR(255), Datum DATETIME, Abschnitt VARCHAR(255), Bemerkung TEXT, Lagebeschreibung TEXT, xWGS84 DOUBLE, yWGS84 DOUBLE);
CREATE TABLE tblAufnahmenDetails (GUID_Aufnahme VARCHAR(38), ID_UF INT, Wert VARCHAR(255), ID_Auswahl INT);
