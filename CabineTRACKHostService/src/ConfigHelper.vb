Imports System.Data.SqlClient

''' <summary>
''' The connection strings the settings describe.
''' </summary>
Public NotInheritable Class ConfigHelper

    ''' <summary>The CabineTRACK database.</summary>
    Public Shared Function GetDefaultConnectionString() As String
        With App.Configuration
            Return BuildConnectionString(.SQLDataSource_CabineTRACK, .SQLInitialCatalog_CabineTRACK, .SQLIntegratedSecurity_CabineTRACK, .SQLUser_CabineTRACK, .SQLPassword_CabineTRACK)
        End With
    End Function

    ''' <summary>The production floor's database, the source of the snapshot tables.</summary>
    Public Shared Function GetSevFloorConnectionString() As String
        With App.Configuration
            Return BuildConnectionString(.SQLDataSource_SnapshotSrc, .SQLInitialCatalog_SnapshotSrc, .SQLIntegratedSecurity_SnapshotSrc, .SQLUser_SnapshotSrc, .SQLPassword_SnapshotSrc)
        End With
    End Function

    Public Shared Function GetSnapshotConnectionString() As String
        With App.Configuration
            Return BuildConnectionString(.SQLDataSource_SnapshotDst, .SQLInitialCatalog_SnapshotDst, .SQLIntegratedSecurity_SnapshotDst, .SQLUser_SnapshotDst, .SQLPassword_SnapshotDst)
        End With
    End Function

    Public Shared Function GetRFIDExportConnectionString() As String
        With App.Configuration
            Return BuildConnectionString(.SQLDataSource_RFIDExport, .SQLInitialCatalog_RFIDExport, .SQLIntegratedSecurity_RFIDExport, .SQLUser_RFIDExport, .SQLPassword_RFIDExport)
        End With
    End Function

    ''' <summary>
    ''' With integrated security the user and password are left out. The service uses no ambient
    ''' transactions, and Mono's WCF leaves one behind on threads it opens channels on, so connections
    ''' do not enlist.
    ''' </summary>
    Private Shared Function BuildConnectionString(DataSource As String, InitialCatalog As String, IntegratedSecurity As Boolean, User As String, Password As String) As String
        Dim Builder As New SqlConnectionStringBuilder With {.DataSource = DataSource, .InitialCatalog = InitialCatalog, .IntegratedSecurity = IntegratedSecurity, .Enlist = False}
        If Not IntegratedSecurity Then
            Builder.UserID = User
            Builder.Password = Password
        End If
        Return Builder.ConnectionString
    End Function

End Class

''' <summary>
''' Where the service keeps its settings: the machine-wide application data folder.
''' </summary>
Public NotInheritable Class Configuration
    Public Shared ReadOnly Property CommonApplicationDataPath As String =
        IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CabineTRACK")
End Class
