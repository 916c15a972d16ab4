' Holds the host service's settings with built-in defaults and loads them through the Westwind
' configuration library from a JSON file in the common application data folder. A new AppConfig
' first gets every property from SetDefaults. Initialize, inherited from AppConfiguration, then
' gets the file provider from OnCreateDefaultProvider and reads the stored values over those
' defaults. App exposes one shared AppConfig and the logger instance. Its shared constructor runs
' Initialize once, so settings load the first time any shared member of App is touched.
Imports Westwind.Utilities.Configuration

Public Class AppConfig
    Inherits AppConfiguration

    Private Const CoreName As String = "CabineTRACKCore"
    Private Const DefaultSettingsUpgraded As Boolean = False
    Private Const DefaultVerboseLoggingEnabled As Boolean = False
    Private Const DefaultRFIDExportBackupLogStopTime As Date = #1/1/2001#
    Private Const DefaultListenPort As Integer = 14220
    Private Const DefaultBulkCopyTimeout As Integer = 60
    Private Const DefaultBulkCopyBatchSize As Integer = 10000

    ''' <summary>
    ''' TimeSpan cannot be a Const, so this default is a ReadOnly field. "00:05:00" parses as five
    ''' minutes, which as a time of day means five minutes past midnight.
    ''' </summary>
    Private ReadOnly DefaultSnapshotTimeofDay As TimeSpan = TimeSpan.Parse("00:05:00")

    ''' <summary>
    ''' Nine table names in one comma-separated string with no spaces. The first literal ends with a
    ''' comma, so the &amp; join gives "RFIDItemBase,RFIDReadLocation". Dropping that comma in an
    ''' edit would fuse two names.
    ''' </summary>
    Private Const DefaultSnapshotTableNames As String = "MasterTable,MasterTableXRef,PaintedItemStructure,RFIDItemBase," &
                            "RFIDReadLocation,RFIDBadgeNoRights,RFIDKronosBadgeNo,RFIDProcessCode,ShopCalendar"

    ''' <summary>
    ''' The CabineTRACK and SnapshotDst connections default to the SQLExpress named instance on the
    ''' local machine (".") with integrated security on.
    ''' </summary>
    Private Const DefaultSQLDataSource_CabineTRACK As String = ".\SQLExpress"
    Private Const DefaultSQLInitialCatalog_CabineTRACK As String = "CabineTRACK"
    Private Const DefaultSQLIntegratedSecurity_CabineTRACK As Boolean = True
    Private Const DefaultSQLUser_CabineTRACK As String = ""
    Private Const DefaultSQLPassword_CabineTRACK As String = ""

    Private Const DefaultSQLDataSource_SnapshotDst As String = ".\SQLExpress"
    Private Const DefaultSQLInitialCatalog_SnapshotDst As String = "AWCSnapshot"
    Private Const DefaultSQLIntegratedSecurity_SnapshotDst As Boolean = True
    Private Const DefaultSQLUser_SnapshotDst As String = ""
    Private Const DefaultSQLPassword_SnapshotDst As String = ""

    Private Const DefaultPlantCode As Integer = 4
    Private Const DefaultProductionServer As String = "sqlserver.example"

    Private Const DefaultSQLDataSource_SnapshotSrc As String = "sqlserver.example"
    Private Const DefaultSQLInitialCatalog_SnapshotSrc As String = "CabineTRACKWork"
    ''' <summary>
    ''' The SnapshotSrc and RFIDExport connections default to the same server and catalog as each
    ''' other, with integrated security off.
    ''' </summary>
    Private Const DefaultSQLIntegratedSecurity_SnapshotSrc As Boolean = False
    Private Const DefaultSQLUser_SnapshotSrc As String = "appuser"
    Private Const DefaultSQLPassword_SnapshotSrc As String = "YOUR_PASSWORD_HERE"

    Private Const DefaultSQLDataSource_RFIDExport As String = "sqlserver.example"
    Private Const DefaultSQLInitialCatalog_RFIDExport As String = "CabineTRACKWork"
    Private Const DefaultSQLIntegratedSecurity_RFIDExport As Boolean = False
    Private Const DefaultSQLUser_RFIDExport As String = "appuser"
    Private Const DefaultSQLPassword_RFIDExport As String = "YOUR_PASSWORD_HERE"

    ''' <summary>
    ''' Defaults are applied here so every property has a value before Initialize reads the stored
    ''' file over them.
    ''' </summary>
    Public Sub New()
        SetDefaults()
    End Sub

    Public Property PlantCode As Integer

    Public Property SettingsUpgraded As Boolean
    Public Property VerboseLoggingEnabled As Boolean
    Public Property RFIDExportBackupLogStopTime As Date

    Public Property ListenPort As Integer
    Public Property BulkCopyTimeout As Integer
    Public Property BulkCopyBatchSize As Integer

    Public Property SnapshotTimeofDay As TimeSpan

    ''' <summary>
    ''' Kept as a single comma-separated string, in the same form as DefaultSnapshotTableNames, not
    ''' as a list.
    ''' </summary>
    Public Property SnapshotTableNames As String

    Public Property SQLDataSource_CabineTRACK As String
    Public Property SQLInitialCatalog_CabineTRACK As String
    Public Property SQLIntegratedSecurity_CabineTRACK As Boolean
    Public Property SQLUser_CabineTRACK As String
    Public Property SQLPassword_CabineTRACK As String

    Public Property SQLDataSource_SnapshotDst As String
    Public Property SQLInitialCatalog_SnapshotDst As String
    Public Property SQLIntegratedSecurity_SnapshotDst As Boolean
    Public Property SQLUser_SnapshotDst As String
    Public Property SQLPassword_SnapshotDst As String

    Public Property SQLDataSource_RFIDExport As String
    Public Property SQLInitialCatalog_RFIDExport As String
    Public Property SQLIntegratedSecurity_RFIDExport As Boolean
    Public Property SQLUser_RFIDExport As String
    Public Property SQLPassword_RFIDExport As String

    Public Property SQLDataSource_SnapshotSrc As String
    Public Property SQLInitialCatalog_SnapshotSrc As String
    Public Property SQLIntegratedSecurity_SnapshotSrc As Boolean
    Public Property SQLUser_SnapshotSrc As String
    Public Property SQLPassword_SnapshotSrc As String

    ''' <summary>
    ''' Resets every property to its Default constant. It only changes this instance and writes
    ''' nothing to the file. A new property needs both a Default constant and an assignment here, or
    ''' a new instance leaves it at its type's default (0, False or Nothing).
    ''' </summary>
    Public Sub SetDefaults()
        PlantCode = DefaultPlantCode
        SettingsUpgraded = DefaultSettingsUpgraded
        VerboseLoggingEnabled = DefaultVerboseLoggingEnabled
        RFIDExportBackupLogStopTime = DefaultRFIDExportBackupLogStopTime
        ListenPort = DefaultListenPort
        BulkCopyTimeout = DefaultBulkCopyTimeout
        BulkCopyBatchSize = DefaultBulkCopyBatchSize
        SnapshotTimeofDay = DefaultSnapshotTimeofDay
        SnapshotTableNames = DefaultSnapshotTableNames

        SQLDataSource_CabineTRACK = DefaultSQLDataSource_CabineTRACK
        SQLInitialCatalog_CabineTRACK = DefaultSQLInitialCatalog_CabineTRACK
        SQLIntegratedSecurity_CabineTRACK = DefaultSQLIntegratedSecurity_CabineTRACK
        SQLUser_CabineTRACK = DefaultSQLUser_CabineTRACK
        SQLPassword_CabineTRACK = DefaultSQLPassword_CabineTRACK

        SQLDataSource_SnapshotDst = DefaultSQLDataSource_SnapshotDst
        SQLInitialCatalog_SnapshotDst = DefaultSQLInitialCatalog_SnapshotDst
        SQLIntegratedSecurity_SnapshotDst = DefaultSQLIntegratedSecurity_SnapshotDst
        SQLUser_SnapshotDst = DefaultSQLUser_SnapshotDst
        SQLPassword_SnapshotDst = DefaultSQLPassword_SnapshotDst

        SQLDataSource_SnapshotSrc = DefaultSQLDataSource_SnapshotSrc
        SQLInitialCatalog_SnapshotSrc = DefaultSQLInitialCatalog_SnapshotSrc
        SQLIntegratedSecurity_SnapshotSrc = DefaultSQLIntegratedSecurity_SnapshotSrc
        SQLUser_SnapshotSrc = DefaultSQLUser_SnapshotSrc
        SQLPassword_SnapshotSrc = DefaultSQLPassword_SnapshotSrc

        SQLDataSource_RFIDExport = DefaultSQLDataSource_RFIDExport
        SQLInitialCatalog_RFIDExport = DefaultSQLInitialCatalog_RFIDExport
        SQLIntegratedSecurity_RFIDExport = DefaultSQLIntegratedSecurity_RFIDExport
        SQLUser_RFIDExport = DefaultSQLUser_RFIDExport
        SQLPassword_RFIDExport = DefaultSQLPassword_RFIDExport
    End Sub

    ' Override to provide specific configuration implementation to use. The default implementation uses
    ' ConfigurationFileConfigurationProvider<TAppConfiguration> to store settings in a text/Xml file.

    ' You can replace this with your own custom providers that persist using a custom mechanism
    ' or if you need the default provider but need to override properties you can customize the
    ' ConfigurationFileConfigurationProvider<TAppConfiguration> as needed overriding some of
    ' it's virtual properties.
    Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As IConfigurationProvider

        ' The provider keeps its file in this folder, so the folder is made first. CreateDirectory
        ' also makes any missing parent folders.
        If Not System.IO.Directory.Exists(Configuration.CommonApplicationDataPath) Then
            System.IO.Directory.CreateDirectory(Configuration.CommonApplicationDataPath)
        End If

        ' Provide specific configuration setup
        Dim provider As New ConfigurationFileConfigurationProvider(Of AppConfig)() With {
            .ConfigurationSection = sectionName}

        ' The settings file is CabineTrackHostSvc.Config.json in the common application data
        ' folder, read for the section name the base class passes in.
        With provider
            .ConfigurationFile = System.IO.Path.Combine(Configuration.CommonApplicationDataPath, "CabineTrackHostSvc.Config.json")
            .EncryptionKey = "huh"
            .PropertiesToEncrypt = ""
        End With

        ' The base class uses the returned provider to read and write this configuration.
        Return provider
    End Function

End Class


Public Class App
    ''' <summary>
    ''' Shared field initializers run before the body of Shared Sub New, so this instance already
    ''' holds its defaults when Initialize is called on it.
    ''' </summary>
    Public Shared Configuration As AppConfig = New AppConfig()

    ''' <summary>
    ''' Returns RenleTro.Logger.Instance on each call rather than caching it in App.
    ''' </summary>
    Public Shared ReadOnly Property Logger As RenleTro.Logger
        Get
            Return RenleTro.Logger.Instance
        End Get
    End Property
    ''' <summary>
    ''' Runs once, before the first use of Configuration or Logger. An exception from Initialize
    ''' here would surface as a TypeInitializationException, and App would stay unusable afterwards.
    ''' </summary>
    Shared Sub New()
        Configuration.Initialize()
    End Sub

End Class
