' Stand-in for the maker's logging library (RenleTro.Logger): only the members this project calls.
' A logger writes each message at or above its level; a message that its LogMessage does not take
' goes to the alternate logger. The base class writes to the console and, when it is given a source,
' to the event log.
Imports System.Text.RegularExpressions

Namespace RenleTro

    Public Class Logger

        Public Enum LogLevel
            Trace = 0
            DEBUG_DETAILED_DIAGNOSTIC = 0
            Debug = 1
            Detail = 1
            DEBUG_HIGH_LEVEL_DIAGNOSTIC = 1
            Verbose = 2
            Info = 3
            Information = 3
            Normal = 3
            Warning = 4
            MINOR_ERROR = 4
            [Error] = 5
            Err = 5
            Alert = 6
            Fatal = 7
        End Enum

        Private Shared mInstance As Logger = New Logger(LogLevel.Info)

        Private mLevel As LogLevel
        Private ReadOnly mAltLogger As Logger
        Private ReadOnly mSource As String

        Public Sub New(Level As LogLevel)
            mLevel = Level
        End Sub

        Public Sub New(AltLogger As Logger)
            Me.New(LogLevel.Info, AltLogger)
        End Sub

        Public Sub New(Level As LogLevel, AltLogger As Logger)
            mLevel = Level
            mAltLogger = AltLogger
        End Sub

        Public Sub New(Level As LogLevel, Source As String, LogName As String)
            mLevel = Level
            mSource = Source
        End Sub

        Public Shared ReadOnly Property Instance As Logger
            Get
                Return mInstance
            End Get
        End Property

        Public Property Level As LogLevel
            Get
                Return mLevel
            End Get
            Set(value As LogLevel)
                mLevel = value
            End Set
        End Property

        Public Shared Sub SetInstance(NewLogger As Logger)
            mInstance = NewLogger
        End Sub

        Public Shared Sub Log(Level As LogLevel, Fmt As String, ParamArray Params() As Object)
            mInstance.Write(Level, Fmt, Params)
        End Sub

        Public Shared Function FormatLogString(ex As Exception) As String
            Return ex.GetType().Name & ": " & ex.Message & Environment.NewLine & ex.StackTrace
        End Function

        ''' <summary>
        ''' Named holes such as {ID} are numbered in order, so either style of format string works.
        ''' </summary>
        Public Function Write(Level As LogLevel, Fmt As String, ParamArray Params() As Object) As Boolean
            If Level < mLevel Then Return True
            Dim Hole As Integer = 0
            Fmt = Regex.Replace(If(Fmt, ""), "\{[A-Za-z_]\w*(?=[}:,])", New MatchEvaluator(Function(m)
                                                                                       Hole += 1
                                                                                       Return "{" & CStr(Hole - 1)
                                                                                   End Function))
            Dim Taken As Boolean = LogMessage(Now, Level, Fmt, Params)
            If Not Taken AndAlso mAltLogger IsNot Nothing Then
                Taken = mAltLogger.Write(Level, Fmt, Params)
            End If
            Return Taken
        End Function

        Public Function IfLog(Level As LogLevel) As LogEntry
            Return New LogEntry(Me, Level)
        End Function

        Public Sub WriteEx(ex As Exception)
            Write(LogLevel.Error, "{0}", FormatLogString(ex))
        End Sub

        Protected Overridable Function LogMessage(Timestamp As Date, Level As LogLevel, Fmt As String, ParamArray Params() As Object) As Boolean
            Dim Text As String = Fmt
            Try
                If Params IsNot Nothing AndAlso Params.Length > 0 Then Text = String.Format(Fmt, Params)
            Catch ex As FormatException
            End Try
            Console.WriteLine("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}", Timestamp, Level, Text)
            If mSource IsNot Nothing Then
                Try
                    Dim EntryType As EventLogEntryType = If(Level >= LogLevel.Error, EventLogEntryType.Error, If(Level = LogLevel.Warning, EventLogEntryType.Warning, EventLogEntryType.Information))
                    EventLog.WriteEntry(mSource, Text, EntryType)
                Catch ex As Exception
                    Return False
                End Try
            End If
            Return True
        End Function

        ''' <summary>
        ''' A message built in parts; it is written only if its level passes.
        ''' </summary>
        Public Class LogEntry
            Private ReadOnly mLogger As Logger
            Private ReadOnly mLevel As LogLevel
            Private ReadOnly mText As New Text.StringBuilder

            Friend Sub New(Owner As Logger, Level As LogLevel)
                mLogger = Owner
                mLevel = Level
            End Sub

            Public Function Add(Text As String) As LogEntry
                mText.Append(Text)
                Return Me
            End Function

            Public Sub Write()
                mLogger.Write(mLevel, "{0}", mText.ToString())
            End Sub
        End Class

        Public Class LogConfiguration
            Public ReadOnly Property Level As LogLevel
            Public ReadOnly Property Target As String
            Public ReadOnly Property Layout As String

            Public Sub New(Level As LogLevel, Target As String, Layout As String)
                Me.Level = Level
                Me.Target = Target
                Me.Layout = Layout
            End Sub
        End Class

        ''' <summary>
        ''' Reaches the current logger; messages are written as they come, so there is nothing to flush.
        ''' </summary>
        Public NotInheritable Class LogDispatcher
            Public Shared Sub Flush()
            End Sub

            Public Shared Sub Configure(Config As LogConfiguration)
                mInstance.Level = Config.Level
            End Sub

            Public Shared Sub Log(Level As LogLevel, Fmt As String, ParamArray Params() As Object)
                Logger.Log(Level, Fmt, Params)
            End Sub
        End Class

    End Class

End Namespace
