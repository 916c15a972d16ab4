' Holds one station's UI settings (window layout, service endpoint names, SQL connection values
' and broker credentials) and tells the Westwind configuration base class where to store them. The
' constructor fills the defaulted properties through SetDefaults. App's shared constructor then
' calls Initialize, which gets its storage from OnCreateDefaultProvider. That provider keeps the
' values in a file in the per-user folder given by SettingsFileLocator, with some properties
' encrypted. BuildConnectionString reads the SQL properties back to build the database connection
' string.
Imports App.Holders
Imports Westwind.Utilities.Configuration

Namespace CabineTRACK_Host_UI
Public Class StationConfiguration
    Inherits AppConfiguration

    Private Const DefaultSectionName As String = "CoreUI"
    Private Const DefaultSettingsUpgraded As Boolean = False
    Private Const DefaultStationViewOrder As String = ""
    ''' <summary>
    ''' ReadOnly rather than Const because a Rectangle structure cannot be a constant. The default is
    ''' empty: no bounds saved yet, so the window keeps its designer bounds.
    ''' </summary>
    Private ReadOnly DefaultBounds As Rectangle = Rectangle.Empty
    Private Const DefaultSavedSplitterDistance As Integer = 480
    Private Const DefaultWindowState As FormWindowState = FormWindowState.Normal
    Private Const DefaultKeepWindowOnTop As Boolean = False
    Private Const DefaultMinimizeToSysTray As Boolean = False
    Private Const DefaultCoreEndpointName As String = "NetNamedPipeBinding_ICabineTRACKHostService"
    Private Const DefaultCoreMonitorEndpointName As String = "NetNamedPipeBinding_ICabineTRACKMonitorService"
    Private Const DefaultSQLDataSource As String = ".\SQLExpress"
    Private Const DefaultSQLInitialCatalog As String = "CabineTRACK"
    Private Const DefaultSQLIntegratedSecurity As Boolean = True
    Private Const DefaultSQLUser As String = ""
    Private Const DefaultSQLPassword As String = ""

    ''' <summary>
    ''' The defaults are set here, before App calls Initialize, so they are in place before any
    ''' stored values are read.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Apply the default settings.
        Call SetDefaults()
    End Sub

    Public Property SettingsUpgraded As Boolean

    Public Property StationViewOrder As String

    Public Property Bounds As Rectangle

    Public Property WindowState As FormWindowState

    Public Property SavedSplitterDistance As Integer

    Public Property SpecifyStationsListSize As Size

    Public Property RememberAlarmPauseState As Boolean

    Public Property KeepWindowOnTop As Boolean

    Public Property MinimizeToSysTray As Boolean

    Public Property CoreEndpointName As String

    Public Property CoreMonitorEndpointName As String

    ''' <summary>
    ''' When SQLIntegratedSecurity is True, the connection string uses only the data source and
    ''' catalog, and SQLUser and SQLPassword are ignored.
    ''' </summary>
    Public Property SQLDataSource As String

    Public Property SQLInitialCatalog As String

    Public Property SQLIntegratedSecurity As Boolean

    Public Property SQLUser As String

    Public Property SQLPassword As String

    Public Property BrokerUsername As String

    Public Property BrokerPassword As String

    ''' <summary>
    ''' SpecifyStationsListSize, RememberAlarmPauseState and the two broker properties are not set
    ''' here, so they keep their type defaults.
    ''' </summary>
    Public Sub SetDefaults()
        SettingsUpgraded = DefaultSettingsUpgraded

        StationViewOrder = DefaultStationViewOrder
        Bounds = DefaultBounds

        WindowState = DefaultWindowState
        SavedSplitterDistance = DefaultSavedSplitterDistance

        KeepWindowOnTop = DefaultKeepWindowOnTop

        MinimizeToSysTray = DefaultMinimizeToSysTray

        CoreEndpointName = DefaultCoreEndpointName
        CoreMonitorEndpointName = DefaultCoreMonitorEndpointName

        SQLDataSource = DefaultSQLDataSource
        SQLInitialCatalog = DefaultSQLInitialCatalog
        SQLIntegratedSecurity = DefaultSQLIntegratedSecurity
        SQLUser = DefaultSQLUser
        SQLPassword = DefaultSQLPassword
    End Sub

    Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As IConfigurationProvider
        ' The folder must exist before the provider can write its file there. GetSettingsFolder
        ' works out the path once and caches it in a Static local, so the repeated calls cost
        ' little.
        If Not IO.Directory.Exists(SettingsFileLocator.GetSettingsFolder()) Then
            IO.Directory.CreateDirectory(SettingsFileLocator.GetSettingsFolder())
        End If

        Dim Provider = New ConfigurationFileConfigurationProvider(Of StationConfiguration) _
            With {.ConfigurationSection = sectionName}

        With Provider
            .ConfigurationFile = IO.Path.Combine(SettingsFileLocator.GetSettingsFolder(), My.Resources.MODULE_NAME_UI_CoreConfigurationFileName)
            ' The list of properties to encrypt and the key both come from resource strings, not
            ' from the settings file itself.
            .PropertiesToEncrypt = My.Resources.MODULE_NAME_UI_ThrowExceptions
            .EncryptionKey = My.Resources.MODULE_NAME_UI_RegistryThrowExceptions
        End With

        Return Provider
    End Function

End Class
End Namespace
