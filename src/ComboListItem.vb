''' <summary>
''' Holds one selectable entry that pairs a display Name with a database origin's GUID and integer
''' ID, a source table name and two flags. ToString yields Name while ItemData reads and writes the
''' GUID, so anything that shows the item as text sees only Name and the GUID travels with it.
''' </summary>
Public Class ComboListItem
    Public Property CheckDataBase As Boolean
    Public Property GUID_Datenbankherkunft As String

    ''' <summary>
    ''' Hier die ID der Datenbank Herkunft
    ''' </summary>
    Public Property ID_Datenbankherkunft As Integer
    Public Property Name As String
    Public Property SourceTable As String
    Public Property CreateAufnahme As Boolean

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' ItemData has no storage of its own; setting it replaces GUID_Datenbankherkunft.
    ''' </summary>
    Public Property ItemData() As String
        Get
            Return GUID_Datenbankherkunft
        End Get
        Set(ByVal value As String)
            GUID_Datenbankherkunft = value
        End Set
    End Property


    Public Sub New()
        ' Nothing assigned to an Integer is 0, so 0 stands for no origin ID; the strings start
        ' empty rather than Nothing.
        ID_Datenbankherkunft = Nothing
        Name = ""
        SourceTable = ""
        GUID_Datenbankherkunft = ""
    End Sub

    ''' <summary>
    ''' SourceTable is not set here and stays Nothing, unlike in the parameterless constructor.
    ''' </summary>
    Public Sub New(Name As String, GUID_Datenbankherkunft As String)
        ID_Datenbankherkunft = Nothing

        Me.Name = Name
        Me.GUID_Datenbankherkunft = GUID_Datenbankherkunft
    End Sub

    Public Sub New(Name As String, GUID_Datenbankherkunft As String, SourceTable As String)
        ID_Datenbankherkunft = Nothing

        Me.Name = Name
        Me.GUID_Datenbankherkunft = GUID_Datenbankherkunft
        Me.SourceTable = SourceTable
    End Sub

    ''' <summary>
    ''' Omitted optional values become 0 and False, the defaults of Integer and Boolean.
    ''' </summary>
    Public Sub New(Name As String, GUID_Datenbankherkunft As String, SourceTable As String, CheckDataBase As Boolean, Optional ID_Datenbankherkunft As Integer = Nothing, Optional CreateAufnahme As Boolean = Nothing)
        Me.ID_Datenbankherkunft = Nothing

        Me.Name = Name
        Me.GUID_Datenbankherkunft = GUID_Datenbankherkunft
        Me.SourceTable = SourceTable
        Me.CheckDataBase = CheckDataBase
        Me.ID_Datenbankherkunft = ID_Datenbankherkunft
        Me.CreateAufnahme = CreateAufnahme
    End Sub
End Class
