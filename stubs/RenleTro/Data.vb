' Stand-in for the maker's data library (RenleTro.Data): a SQL Server connection manager that
' remembers the last connection string that tested good, and whether the database could be reached.
Imports System.Data.SqlClient

Namespace RenleTro.Data

    Public Class SqlConnectionManager
        Implements IDisposable

        Protected mConnectionString As String
        Protected mDBExists As Boolean
        Protected mLastError As Exception

        Public ReadOnly Property DBExists As Boolean
            Get
                Return mDBExists
            End Get
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return mDBExists
            End Get
        End Property

        Public Function HasConnectionError() As Boolean
            Return Not mDBExists OrElse mLastError IsNot Nothing
        End Function

        ''' <summary>
        ''' Opens the database once; on success later commands use this connection string.
        ''' </summary>
        Public Function TestConnection(ConnectionString As String, TimeoutMs As Integer) As Boolean
            Try
                Dim Builder As New SqlConnectionStringBuilder(ConnectionString) With {.ConnectTimeout = Math.Max(1, TimeoutMs \ 1000)}
                Using Conn As New SqlConnection(Builder.ConnectionString)
                    Conn.Open()
                End Using
                mConnectionString = ConnectionString
                SetState(Nothing)
            Catch ex As Exception
                SetState(ex)
            End Try
            Return mDBExists
        End Function

        Public Function ExecuteNonQuery(Query As String) As Integer
            Return CInt(Execute(Query, Nothing, False))
        End Function

        ''' <summary>
        ''' Runs a statement with its one parameter @Value; the outcome sets the connection state.
        ''' </summary>
        Public Function setParameterValue(Statement As String, Value As Object) As Object
            Return Execute(Statement, Value, True)
        End Function

        Private Function Execute(Query As String, Value As Object, Scalar As Boolean) As Object
            Try
                Using Conn As New SqlConnection(mConnectionString), Cmd As New SqlCommand(Query, Conn)
                    If Scalar Then Cmd.Parameters.AddWithValue("@Value", If(Value, DBNull.Value))
                    Conn.Open()
                    Dim Result As Object = If(Scalar, Cmd.ExecuteScalar(), Cmd.ExecuteNonQuery())
                    SetState(Nothing)
                    Return Result
                End Using
            Catch ex As Exception
                SetState(ex)
                Throw
            End Try
        End Function

        ''' <summary>A quoted string literal; Nothing gives NULL.</summary>
        Protected Shared Function String_Sql(Value As Object) As String
            If Value Is Nothing Then Return "NULL"
            Return "'" & Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture).Replace("'", "''") & "'"
        End Function

        ''' <summary>A quoted Unicode text literal; Nothing gives NULL.</summary>
        Protected Shared Function Text_Sql(Value As Object) As String
            If Value Is Nothing Then Return "NULL"
            Return "N" & String_Sql(Value)
        End Function

        Protected Shared Function Sql_Date(Value As Date) As String
            Return "'" & Value.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>
        ''' The value as a number where it is one, else as a quoted string. An empty value gives NULL
        ''' when AllowNull, else DefaultValue.
        ''' </summary>
        Protected Shared Function Number_Sql(Value As Object, Optional DefaultValue As Integer = 0, Optional AllowNull As Boolean = False) As String
            Dim Text As String = If(Value Is Nothing, "", Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture).Trim())
            If Text.Length = 0 Then Return If(AllowNull, "NULL", DefaultValue.ToString())
            Dim Number As Decimal
            If Decimal.TryParse(Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, Number) Then
                Return Number.ToString(Globalization.CultureInfo.InvariantCulture)
            End If
            Return String_Sql(Text)
        End Function

        Public Function GetConnection(ConnectionString As String) As SqlConnection
            Return New SqlConnection(ConnectionString)
        End Function

        Public Function GetCommand(Sql As String, Conn As SqlConnection) As SqlCommand
            Return New SqlCommand(Sql, Conn)
        End Function

        ''' <summary>Opens the connection; the outcome sets the connection state.</summary>
        Public Sub OpenConnection(Conn As SqlConnection)
            Try
                Conn.Open()
                SetState(Nothing)
            Catch ex As Exception
                SetState(ex)
                Throw
            End Try
        End Sub

        ''' <summary>A parameter; Nothing goes as NULL, and with NullIfEmpty an empty string does too.</summary>
        Public Function AddParam(Name As String, Value As Object, Optional Direction As ParameterDirection = ParameterDirection.Input, Optional NullIfEmpty As Boolean = False) As SqlParameter
            Dim Param As SqlParameter = GetSqlParameter(Nothing, Name, Value, NullIfEmpty)
            Param.Direction = Direction
            Return Param
        End Function

        Public Function AddParam(Cmd As SqlCommand, Name As String, Value As Object) As SqlParameter
            Return Cmd.Parameters.Add(AddParam(Name, Value))
        End Function

        ''' <summary>The value, or DefaultValue where it is NULL.</summary>
        Public Function CheckNull(Value As Object, DefaultValue As Object) As Object
            Return If(Value Is Nothing OrElse IsDBNull(Value), DefaultValue, Value)
        End Function

        Public Sub LogError(Level As Logger.LogLevel, Message As String, Optional ex As Exception = Nothing)
            Logger.Log(Level, "{0} {1}", Message, If(ex Is Nothing, "", Logger.FormatLogString(ex)))
        End Sub

        Private Sub SetState(ex As Exception)
            mLastError = ex
            mDBExists = ex Is Nothing
        End Sub

        ''' <summary>
        ''' Marks the connection as lost; the next use must test it again.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            mDBExists = False
        End Sub

    End Class

End Namespace
