' Starts the Windows Forms host. Main creates one HostApplication, stores it in a shared field and
' calls Run, which drives the overridden hooks in turn. OnInitialize names the UI thread and pins
' the process to one processor. OnStartup copies settings into the application configuration
' before the main form is created. CloseMainForm ends the app from any thread.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading
Imports Microsoft.VisualBasic.ApplicationServices

Namespace App.Holders
    Friend NotInheritable Class HostApplication
        Inherits WindowsFormsApplicationBase

        ''' <summary>
        ''' Set once in Main; Instance and CloseMainForm read it, so using them before Main runs
        ''' meets Nothing.
        ''' </summary>
        Private Shared currentApp As HostApplication

        Public Sub New()
            MyBase.New(AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            ' Because of this setting, disposing the main form in CloseMainForm lets Run return
            ' and the process end.
            Me.ShutdownStyle = ShutdownMode.AfterMainFormCloses
        End Sub

        <STAThread>
        Public Shared Sub Main(args As String())
            currentApp = New HostApplication()
            currentApp.Run(args)
        End Sub

        Public Shared ReadOnly Property Instance() As HostApplication
            Get
                Return currentApp
            End Get
        End Property

        Public Shared Sub CloseMainForm()
            If currentApp.MainForm IsNot Nothing Then
                If currentApp.MainForm.InvokeRequired Then
                    ' Called from a worker thread, this re-enters the same method on the form's UI
                    ' thread and returns, so only the UI thread reaches Dispose.
                    currentApp.MainForm.Invoke(New MethodInvoker(AddressOf CloseMainForm))
                    Return
                End If
                currentApp.MainForm.Dispose()
            End If
        End Sub

        ''' <summary>
        '''     Determines if we are in design mode.
        ''' </summary>
        Public Shared Function IsSupportedRuntimeMode() As Boolean
            Return LicenseManager.UsageMode = LicenseUsageMode.Designtime
        End Function

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CabineTRACK_Host_UI.frmMain
        End Sub

        Protected Overrides Sub OnCreateSplashScreen()

        End Sub

        Protected Overrides Function OnInitialize(
            ByVal commandLineArgs As ObjectModel.ReadOnlyCollection(Of String)) _
            As Boolean
            Thread.CurrentThread.Name = StringPool.ReadString(690)
            ' The affinity bitmask 1 keeps only bit 0 set, so the process runs on the first
            ' logical processor alone.
            Process.GetCurrentProcess().ProcessorAffinity = New IntPtr(1)
            Return MyBase.OnInitialize(commandLineArgs)
        End Function

        Protected Overrides Function OnStartup(ByVal eventArgs As StartupEventArgs) As Boolean
            ' Upgrade runs once. The flag is set and saved right after, so later starts skip it.
            If Not My.Settings.IsUpgraded Then
                My.Settings.Upgrade()
                My.Settings.IsUpgraded = True
                My.Settings.Save()
            End If

            ' Runs only while SettingsUpgraded is false; if any read below throws, Write is not reached
            ' and the flag is not persisted.
            If Not CabineTRACK_Host_UI.App.Configuration.SettingsUpgraded Then
                CabineTRACK_Host_UI.App.Configuration.SettingsUpgraded = True
                CabineTRACK_Host_UI.App.Configuration.CoreEndpointName =
                    My.Settings.CoreEndpointName
                ' The connection string is stored encrypted. It is decrypted, then split by the
                ' builder into server, catalog, security mode and credentials.
                Dim builder As New SqlConnectionStringBuilder(Library.Security.Encryption.DecryptString(My.Settings.DBConnString))
                CabineTRACK_Host_UI.App.Configuration.SQLDataSource = builder.DataSource
                CabineTRACK_Host_UI.App.Configuration.SQLIntegratedSecurity = builder.IntegratedSecurity
                CabineTRACK_Host_UI.App.Configuration.SQLInitialCatalog = builder.InitialCatalog
                CabineTRACK_Host_UI.App.Configuration.SQLUser = builder.UserID
                CabineTRACK_Host_UI.App.Configuration.SQLPassword = builder.Password
                CabineTRACK_Host_UI.App.Configuration.CoreMonitorEndpointName =
                    My.Settings.CoreMonitorEndpointName
                CabineTRACK_Host_UI.App.Configuration.BrokerUsername =
                    My.Settings.BrokerUsername
                CabineTRACK_Host_UI.App.Configuration.BrokerPassword =
                    Library.Security.Encryption.DecryptString(My.Settings.BrokerPassword)

                ' Persists the copied values and the SettingsUpgraded flag together.
                CabineTRACK_Host_UI.App.Configuration.Write()
            End If

            Return MyBase.OnStartup(eventArgs)
        End Function

        Protected Overrides Function OnUnhandledException(ByVal e As ApplicationServices.UnhandledExceptionEventArgs) As Boolean
            ' The Yes/No answer is discarded. Whether the app keeps running depends only on the
            ' base handler's result.
            MessageBox.Show(String.Format("Message: {0}", e.Exception.Message), "Unhandled exception",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Error)
            Return MyBase.OnUnhandledException(e)
        End Function
    End Class
End Namespace
