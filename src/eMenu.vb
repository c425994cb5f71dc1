''' <summary>
''' Menu IDs: values from 1000 identify ribbon groups, and values from 2001 identify commands,
''' including cancel and SQL or bulk import.
''' </summary>
Public Enum eMenu
    cRibbon_Group_Functions = 1000
    cRibbon_Group_Navigate = 1001
    cRibbon_Group_Cancel = 1002

    cCheckDataBase = 2001
    cCheckData = 2002
    cPrepareData = 2003
    cCreateGUID = 2004

    cCreateID_Daten = 2010
    cCreateBeobachter = 2011
    cCreateHerkunft = 2012
    cCreateOrte = 2013

    cCancel = 2014

    cSQLFile = 2020
    cBulkImport = 2021
End Enum
