Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' What the tests share: the repository's files, the service's settings installed where the service
''' reads them, and the SQL Server stand-in on the port those settings name, with fresh catalogs.
''' </summary>
Public Module TestEnvironment

    Private mDatabase As Process

    Public ReadOnly Property RepoRoot As String
        Get
            Dim Dir As String = AppDomain.CurrentDomain.BaseDirectory
            While Not Directory.Exists(Path.Combine(Dir, "CabineTRACKHostService"))
                Dir = Path.GetDirectoryName(Dir.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Return Dir
        End Get
    End Property

    ''' <summary>Installs the service's settings and starts the database, once for all the tests.</summary>
    Public Sub Prepare()
        If mDatabase IsNot Nothing Then Return
        Dim Target As String = CabineTRACK_Host_Service.Configuration.CommonApplicationDataPath
        Directory.CreateDirectory(Target)
        File.Copy(Path.Combine(RepoRoot, "CabineTRACKHostService", "CabineTrackHostSvc.Config.json"),
                  Path.Combine(Target, "CabineTrackHostSvc.Config.json"), True)
        Dim DataDir As String = Path.Combine(Path.GetTempPath(), "cabinetrack-test-" & Guid.NewGuid().ToString("N"))
        Dim Start As New ProcessStartInfo("dotnet", String.Format("""{0}"" 14330 ""{1}"" ""{2}""",
            Path.Combine(RepoRoot, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll"), DataDir,
            Path.Combine(RepoRoot, "CabineTRACKHostService", "Database"))) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        mDatabase = Process.Start(Start)
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub(s, e) mDatabase.Kill()
        Assert.StartsWith("listening", mDatabase.StandardOutput.ReadLine())
    End Sub

    ''' <summary>Runs SQL on a catalog of the stand-in; gives row 1 column 1.</summary>
    Public Function Sql(Catalog As String, Text As String, ParamArray Values() As Object) As Object
        Using Conn As New SqlConnection("Data Source=127.0.0.1,14330;User ID=test;Password=test;Enlist=False;Initial Catalog=" & Catalog),
              Cmd As New SqlCommand(Text, Conn)
            For i As Integer = 0 To Values.Length - 1
                Cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            Conn.Open()
            Return Cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>True once a TCP connection to the port succeeds (or, with Open False, fails) within the time.</summary>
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

    ''' <summary>True once the condition holds within the time.</summary>
    Public Function WaitFor(Condition As Func(Of Boolean), Optional TimeoutMs As Integer = 20000) As Boolean
        Dim Until As Date = Now.AddMilliseconds(TimeoutMs)
        While Not Condition()
            If Now > Until Then Return False
            Threading.Thread.Sleep(200)
        End While
        Return True
    End Function

End Module
