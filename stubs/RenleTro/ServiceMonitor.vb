' Stand-in for the service control manager's view of a service (RenleTro.Utility): there is no
' service control manager here, so a service counts as running while its mono-service lock file,
' <temp folder>/<service name>.lock, names a live process.
Imports System.IO
Imports System.ServiceProcess

Namespace RenleTro.Utility

    Public Class ServiceMonitor
        Inherits RenleTro.Threading.ThreadManager

        Public Delegate Sub StatusChangedDelegate(ServiceName As String, Status As ServiceControllerStatus)

        ''' <summary>Raised on the monitor's thread when the status differs from the last one seen.</summary>
        Public Event StatusChanged As StatusChangedDelegate

        Private ReadOnly mServiceName As String
        Private mLastStatus As ServiceControllerStatus

        Public Property PollInterval As Integer = 1000

        Private Sub New(ServiceName As String)
            mServiceName = ServiceName
        End Sub

        Public Shared Function getService(ServiceName As String) As ServiceMonitor
            Return New ServiceMonitor(ServiceName)
        End Function

        Public Overrides ReadOnly Property Name As String
            Get
                Return "ServiceMonitor " & mServiceName
            End Get
        End Property

        Public ReadOnly Property LockFile As String
            Get
                Return Path.Combine(Path.GetTempPath(), mServiceName & ".lock")
            End Get
        End Property

        ''' <summary>The status now.</summary>
        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Try
                    Dim Pid As Integer
                    If Integer.TryParse(File.ReadAllText(LockFile).Trim(), Pid) Then
                        Using Proc As Process = Process.GetProcessById(Pid)
                            If Not Proc.HasExited Then Return ServiceControllerStatus.Running
                        End Using
                    End If
                Catch ex As Exception
                End Try
                Return ServiceControllerStatus.Stopped
            End Get
        End Property

        ''' <summary>The first poll always reports.</summary>
        Protected Overrides Sub ThreadMain()
            Do
                Dim Current As ServiceControllerStatus = Status
                If Current <> mLastStatus Then
                    mLastStatus = Current
                    RaiseEvent StatusChanged(mServiceName, Current)
                End If
            Loop Until mThreadShutdownEvent.WaitOne(PollInterval)
        End Sub

    End Class

End Namespace

Namespace RenleTro.Utility.ServiceManager

    Public NotInheritable Class ServiceManager
        ''' <summary>Starts the monitor's periodic status check.</summary>
        Public Shared Sub addHeartbeat(Monitor As ServiceMonitor)
            Monitor.StartThread()
        End Sub
    End Class

End Namespace
