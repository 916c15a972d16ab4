Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' What the tests share: the repository's files and the service's settings, installed where the
''' service reads them.
''' </summary>
Public Module TestEnvironment

    Public ReadOnly Property RepoRoot As String
        Get
            Dim Dir As String = AppDomain.CurrentDomain.BaseDirectory
            While Not Directory.Exists(Path.Combine(Dir, "002_CabineTRACKHostService"))
                Dir = Path.GetDirectoryName(Dir.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Return Dir
        End Get
    End Property

    ''' <summary>Puts the settings file that ships with the service where it reads it.</summary>
    Public Sub InstallServiceSettings()
        Dim Target As String = CabineTRACK_Host_Service.Configuration.CommonApplicationDataPath
        Directory.CreateDirectory(Target)
        File.Copy(Path.Combine(RepoRoot, "002_CabineTRACKHostService", "CabineTrackHostSvc.Config.json"),
                  Path.Combine(Target, "CabineTrackHostSvc.Config.json"), True)
    End Sub

    ''' <summary>True once a TCP connection to the port succeeds within the time.</summary>
    Public Function WaitForPort(Port As Integer, Optional Open As Boolean = True, Optional TimeoutMs As Integer = 20000) As Boolean
        Dim Until As Date = Now.AddMilliseconds(TimeoutMs)
        Do
            Dim Accepted As Boolean
            Try
                Using Client As New TcpClient()
                    Client.Connect("127.0.0.1", Port)
                    Accepted = True
                End Using
            Catch ex As SocketException
                Accepted = False
            End Try
            If Accepted = Open Then Return True
            If Now > Until Then Return False
            Threading.Thread.Sleep(200)
        Loop
    End Function

End Module
