''' <summary>
''' Outcomes of an import: success, user cancel, error, empty database, missing file, nothing
''' importable.
''' </summary>
Public Enum eImportResult

    Erfolgreich = 1
    Benutzerabbruch = 2
    Fehler = 3
    DatenbankIstLeer = 4
    DateiNichtVorhanden = 5
    KeineInformationenImportierbar = 6

End Enum
