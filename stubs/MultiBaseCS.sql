CREATE TABLE tblImport (GUID_Import TEXT, ID_Importtyp INTEGER, FileName TEXT, DateImport DATETIME, DateFile DATETIME, Flag_Commit BOOLEAN);
CREATE TABLE tblDatenDetails (GUID_Daten TEXT, ID_UF INTEGER, Bezeichnung TEXT, Wert TEXT);
CREATE TABLE tblOrte (GUID_Ort TEXT, Ortsbezeichnung TEXT, ID_Ortstyp INTEGER, ID_Toleranz INTEGER, ID_Gewaessertyp INTEGER);
CREATE TABLE tblAufnahmen (GUID_Aufnahme TEXT, ID_Aufnahmetyp INTEGER, GUID_Ort TEXT, GUID_Beobachter TEXT, WeitereBeobachter TEXT, Datum DATETIME, Abschnitt TEXT, Bemerkung TEXT, Lagebeschreibung TEXT, xWGS84 DOUBLE, yWGS84 DOUBLE);
CREATE TABLE tblAufnahmenDetails (GUID_Aufnahme TEXT, ID_UF INTEGER, Wert TEXT, ID_Auswahl INTEGER);
