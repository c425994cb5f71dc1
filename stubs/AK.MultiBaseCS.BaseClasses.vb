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

        Public Sub AddErrorLog(ByVal Message As String, ByVal ModulFullname As String, ByVal MethodName As String, ByVal StackTrace As String, ByVal CallList As String, ByVal DebugInfo As String)
            Throw New NotImplementedException()
        End Sub

    End Class

    ''' <summary>
    ''' The target database: its connection and the transaction that the stored objects join.
    ''' </summary>
    Public Class clsDatabase

        Public Property OLEDBConnection As OleDbConnection
        Public Property OLEDBTransaction As OleDbTransaction
        Public Property CommandTimeOut As Integer = 500

        Public Sub ConnectDataBase(ByVal FileName As String, ByVal Exclusive As Boolean, ByVal Open As Boolean, ByVal Password As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub BeginTransaction()
            Throw New NotImplementedException()
        End Sub

        Public Sub CommitTransaction()
            Throw New NotImplementedException()
        End Sub

        Public Sub RollbackTransaction()
            Throw New NotImplementedException()
        End Sub

        Public Sub CloseConnection()
            Throw New NotImplementedException()
        End Sub

    End Class

    Public Class clsUser

        Private ReadOnly _App As clsApplication

        Public Sub New(ByVal App As clsApplication)
            _App = App
        End Sub

        Public Sub LoadAdmin()
            Throw New NotImplementedException()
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
