Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' What the dialog tests share: a hook on the dialogs a click opens, and the SQL Server stand-in on
''' the port the console's settings name.
''' </summary>
Public Module DialogHarness

    ''' <summary>
    ''' Runs Start; the first visible form that Match accepts is handed to Act, from the message loop
    ''' that shows it. A dialog that Act leaves open with no result is closed, so the test goes on.
    ''' </summary>
    Public Sub OnDialog(Match As Func(Of Form, Boolean), Start As Action, Act As Action(Of Form))
        Using Poll As New Timer() With {.Interval = 50}
            AddHandler Poll.Tick, Sub()
                                      Dim Dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso Match(f))
                                      If Dialog Is Nothing Then Return
                                      Poll.Stop()
                                      Act(Dialog)
                                      If Dialog.DialogResult = DialogResult.None Then Dialog.Close()
                                  End Sub
            Poll.Start()
            Start()
        End Using
    End Sub

    Public Sub OnDialog(Of T As Form)(Start As Action, Act As Action(Of T))
        OnDialog(Function(f) TypeOf f Is T, Start, Sub(f) Act(CType(f, T)))
    End Sub

    ''' <summary>Runs Start and closes the message box it shows; gives the message, or Nothing when none came.</summary>
    Public Function MessageOf(Start As Action) As String
        Dim Message As String = Nothing
        OnDialog(Function(f) f.GetType().Name = "MessageBoxForm", Start,
                 Sub(Box)
                     Message = CStr(Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
                     Box.Close()
                 End Sub)
        Return Message
    End Function

    ''' <summary>The SQL Server stand-in on 127.0.0.1,14330 with fresh catalogs, while it lives.</summary>
    Public Class SqlStandIn
        Implements IDisposable

        Private ReadOnly mProcess As Process

        Public Sub New()
            Dim Root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not Directory.Exists(Path.Combine(Root, "stubs"))
                Root = Path.GetDirectoryName(Root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            mProcess = Process.Start(New ProcessStartInfo("dotnet", String.Format("""{0}"" 14330 ""{1}"" ""{2}""",
                Path.Combine(Root, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll"), Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")),
                Path.Combine(Root, "CabineTRACKHostService", "Database"))) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.StartsWith("listening", mProcess.StandardOutput.ReadLine())
        End Sub

        ''' <summary>Runs SQL on the CabineTRACK catalog; gives row 1 column 1.</summary>
        Public Function Sql(Text As String) As Object
            Using Conn As New SqlConnection("Data Source=127.0.0.1,14330;User ID=test;Password=test;Enlist=False;Initial Catalog=CabineTRACK"), Cmd As New SqlCommand(Text, Conn)
                Conn.Open()
                Return Cmd.ExecuteScalar()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mProcess.Kill()
            mProcess.WaitForExit()
        End Sub
    End Class

End Module
