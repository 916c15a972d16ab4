Imports System.Data.SqlClient

Namespace CabineTRACK_Host_UI
Public Class App
    Public Shared Configuration As StationConfiguration

    ''' <summary>
    ''' Runs once, before first use of App.Configuration. The constructor sets defaults first, so
    ''' Initialize only overrides the values the stored file holds.
    ''' </summary>
    Shared Sub New()
        Configuration = New StationConfiguration
        Configuration.Initialize()
    End Sub

End Class
End Namespace

Namespace App.Holders
Module SettingsFileLocator

    ''' <summary>
    ''' Gets the folder that holds the settings file.
    ''' </summary>
    ''' <returns>The settings folder.</returns>
    Friend Function GetSettingsFolder() As String
        Static SettingsPath As String = Nothing

        If SettingsPath Is Nothing Then
            ' The folder is per user: the roaming application data folder, then the company name,
            ' then the product name. The result is cached in the Static variable, so it is
            ' computed once per process.
            SettingsPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            SettingsPath = IO.Path.Combine(SettingsPath, My.Application.Info.CompanyName.Trim(IO.Path.GetInvalidFileNameChars()))
            SettingsPath = IO.Path.Combine(SettingsPath, My.Application.Info.ProductName.Trim(IO.Path.GetInvalidFileNameChars()))
        End If

        Return SettingsPath
    End Function

    ''' <summary>
    ''' Gets the SQL connection string.
    ''' </summary>
    ''' <returns>The SQL connection string.</returns>
    Friend Function BuildConnectionString() As String
        'Pull the current configuration from the public instance.
        Return SQLConnectionString(DataSource:=CabineTRACK_Host_UI.App.Configuration.SQLDataSource,
                                   InitialCatalog:=CabineTRACK_Host_UI.App.Configuration.SQLInitialCatalog,
                                   IntegratedSecurity:=CabineTRACK_Host_UI.App.Configuration.SQLIntegratedSecurity,
                                   User:=CabineTRACK_Host_UI.App.Configuration.SQLUser,
                                   Password:=CabineTRACK_Host_UI.App.Configuration.SQLPassword)
    End Function

    ''' <summary>
    ''' Gets the SQL connection string.
    ''' </summary>
    ''' <param name="DataSource">The data source.</param>
    ''' <param name="InitialCatalog">The initial catalog.</param>
    ''' <param name="IntegratedSecurity">true if integrated security is enabled.</param>
    ''' <param name="User">The user.</param>
    ''' <param name="Password">The password.</param>
    ''' <returns>The SQL connection string.</returns>
    Private Function SQLConnectionString(DataSource As String, InitialCatalog As String, IntegratedSecurity As Boolean, User As String, Password As String) As String
        Dim builder = New SqlConnectionStringBuilder

        'Application name.
        builder.ApplicationName = My.Application.Info.Version.ToString(3)

        'Real values.
        builder.DataSource = DataSource
        builder.InitialCatalog = InitialCatalog
        ' With integrated security the stored user and password are never written into the
        ' connection string.
        If IntegratedSecurity Then
            builder.IntegratedSecurity = True
        Else
            ' SQL authentication uses the stored user and password exactly as given, empty or not.
            builder.IntegratedSecurity = False
            builder.UserID = User
            builder.Password = Password
        End If

        'Get the final connection string.
        Return builder.ConnectionString
    End Function


End Module
End Namespace
