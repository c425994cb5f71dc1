' Stand-in for the application object of the maker's library AK.MultiBaseCS.BaseClasses
' (NORNERIO.MultiBaseCS.BaseClasses), which is not available: the target database connection, the
' user, the options and the origins of imported data, written from their callers.
Imports System.Data.OleDb
Imports AK.Standard.Components

Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsApplication

        Public ReadOnly Property Database As New clsDatabase
        Public ReadOnly Property User As New clsUser(Me)
        Public ReadOnly Property Optionen As New clsOptionen
        Public ReadOnly Property Version As New clsVersion
        Public ReadOnly Property NetObjects As New clsNetObjects

        ''' <summary>
        ''' Appends the error to ErrorLog.txt beside the program: it is called after the target is closed.
        ''' </summary>
        Public Sub AddErrorLog(ByVal Message As String, ByVal ModulFullname As String, ByVal MethodName As String, ByVal Causes As String, ByVal CallList As String, ByVal DebugInfo As String)
            Dim sFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
            WriteLogLineToFile(sFile, Message)
            WriteLineToFile(sFile, ModulFullname & "." & MethodName)
            WriteLineToFile(sFile, Causes)
            WriteLineToFile(sFile, CallList)
            WriteLineToFile(sFile, DebugInfo)
        End Sub

    End Class

    ''' <summary>
    ''' The target database: its connection and the transaction that the stored objects join.
    ''' </summary>
    Public Class clsDatabase

        Public Property OLEDBConnection As OleDbConnection
        Public Property OLEDBTransaction As OleDbTransaction
        Public Property CommandTimeOut As Integer = 500

        ''' <summary>
        ''' Opens the target file (an .mdb, or a .udl naming one); fails when it cannot be opened.
        ''' </summary>
        Public Sub ConnectDataBase(ByVal FileName As String, ByVal Exclusive As Boolean, ByVal Open As Boolean, ByVal Password As String)
            OLEDBConnection = New OleDbConnection("Data Source=" & FileName)
            OLEDBConnection.Open()
        End Sub

        Public Sub BeginTransaction()
            OLEDBTransaction = OLEDBConnection.BeginTransaction()
        End Sub

        ''' <summary>
        ''' Changes nothing when no transaction is open.
        ''' </summary>
        Public Sub CommitTransaction()
            If OLEDBTransaction Is Nothing Then Exit Sub
            OLEDBTransaction.Commit()
            OLEDBTransaction = Nothing
        End Sub

        ''' <summary>
        ''' Changes nothing when no transaction is open.
        ''' </summary>
        Public Sub RollbackTransaction()
            If OLEDBTransaction Is Nothing Then Exit Sub
            OLEDBTransaction.Rollback()
            OLEDBTransaction = Nothing
        End Sub

        ''' <summary>
        ''' Closes the target, rolling back an open transaction; a second call changes nothing.
        ''' </summary>
        Public Sub CloseConnection()
            OLEDBConnection?.Close()
            OLEDBConnection = Nothing
            OLEDBTransaction = Nothing
        End Sub

    End Class

    Public Class clsUser

        Private ReadOnly _App As clsApplication

        Public Sub New(ByVal App As clsApplication)
            _App = App
        End Sub

        ''' <summary>
        ''' The admin user of the target, read by LoadAdmin.
        ''' </summary>
        Public ReadOnly Property GUID_Benutzer As String

        Public Sub LoadAdmin()
            _GUID_Benutzer = NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Benutzer", "tblBenutzer", "Flag_Admin <> 0"), "").ToString
        End Sub

    End Class

    Public Class clsOptionen
        Public ReadOnly Property ViewSettings As New clsViewSettings
    End Class

    Public Class clsViewSettings
        Public Property VisualTheme As Integer
    End Class

    Public Class clsVersion
        Public Property AppType As clsEnums.eAppType
    End Class

    Public Class clsNetObjects
        Public ReadOnly Property Access As New clsAccess
        Public ReadOnly Property Fundpunkt As New clsFundpunkt
    End Class

    Public Class clsEnums

        Public Enum eAppType
            MultiBaseImportKassierer = 1
        End Enum

        Public Enum eImportTypes
            Beobachtungsdaten = 1
        End Enum

        Public Enum eAddInType
            GarnitureFischerei = 1
        End Enum

    End Class

    Public Enum eID_tblDaten
        IMPORT_AVH_MDB_45 = 45
        IMPORT_MOZART_ACCESS = 46
    End Enum

    Public Module modDatenbankherkunft
        ''' <summary>
        ''' The highest origin number.
        ''' </summary>
        Public Const eMaxDBs As Integer = 46
    End Module

    ''' <summary>
    ''' Name and GUID of the origins that the program offers.
    ''' </summary>
    Public Class clsDatenbankherkunftData

        Public Shared Function GUID_Datenbankherkunft(ByVal ID_Datenbankherkunft As Integer) As String
            Select Case ID_Datenbankherkunft
                Case eID_tblDaten.IMPORT_AVH_MDB_45 : Return "{6A1F0C2E-45D3-4B8E-9C21-7E5A3B0D4F45}"
                Case eID_tblDaten.IMPORT_MOZART_ACCESS : Return "{0B7D93A4-2E61-4F0C-8A5B-3C9E1D7F2A46}"
            End Select
            Return ""
        End Function

        Public Shared Function GetDBName(ByVal ID_Datenbankherkunft As Integer) As String
            Select Case ID_Datenbankherkunft
                Case eID_tblDaten.IMPORT_AVH_MDB_45 : Return "Import AVH (MDB)"
                Case eID_tblDaten.IMPORT_MOZART_ACCESS : Return "Import MOZART (Access)"
            End Select
            Return ""
        End Function

    End Class

End Namespace
