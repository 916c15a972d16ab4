' Stand-in for the maker's utility library (RenleTro, RenleTro.Utility): only the members this
' project calls.
Imports System.Data.SqlClient
Imports System.Threading

Namespace RenleTro

    Public NotInheritable Class Memory
        Public Shared Sub CollectGarbage()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub
    End Class

    Public NotInheritable Class StringG
        ''' <summary>Trims, and gives "" for Nothing.</summary>
        Public Shared Function Trim(Value As String) As String
            Return If(Value, "").Trim()
        End Function
    End Class

    ''' <summary>
    ''' Reads typed values from a data record by column name (DBNull gives the type's default) and
    ''' builds parameters ("@" is put before the name).
    ''' </summary>
    Public Module SqlValues

        Public Function GetSqlString(Rdr As IDataRecord, Name As String) As String
            Dim Value As Object = Rdr(Name)
            Return If(IsDBNull(Value), Nothing, Convert.ToString(Value))
        End Function

        Public Function GetSqlBoolean(Rdr As IDataRecord, Name As String) As Boolean
            Dim Value As Object = Rdr(Name)
            Return Not IsDBNull(Value) AndAlso Convert.ToBoolean(Value)
        End Function

        Public Function GetSqlInt16(Rdr As IDataRecord, Name As String) As Short
            Return CShort(GetSqlInt64(Rdr(Name)))
        End Function

        Public Function GetSqlInt32(Rdr As IDataRecord, Name As String) As Integer
            Return GetSqlInt32(Rdr(Name))
        End Function

        Public Function GetSqlInt32(Value As Object) As Integer
            Return CInt(GetSqlInt64(Value))
        End Function

        Public Function GetSqlInt64(Rdr As IDataRecord, Name As String) As Long
            Return GetSqlInt64(Rdr(Name))
        End Function

        Private Function GetSqlInt64(Value As Object) As Long
            If Value Is Nothing OrElse IsDBNull(Value) Then Return 0
            Return Convert.ToInt64(Value)
        End Function

        Public Function GetSqlDate(Rdr As IDataRecord, Name As String) As Date
            Dim Value As Object = Rdr(Name)
            Return If(IsDBNull(Value), Date.MinValue, Convert.ToDateTime(Value))
        End Function

        ''' <summary>
        ''' Nothing goes as NULL; with NullIfEmpty an empty string does too. Unsigned numbers go as the
        ''' next wider signed type, which SQL Server has (a 64-bit one keeps its bits).
        ''' </summary>
        Public Function GetSqlParameter(Cmd As SqlCommand, Name As String, Value As Object, Optional NullIfEmpty As Boolean = True) As SqlParameter
            If Value Is Nothing OrElse (NullIfEmpty AndAlso TypeOf Value Is String AndAlso CStr(Value).Length = 0) Then
                Value = DBNull.Value
            ElseIf TypeOf Value Is ULong Then
                Value = BitConverter.ToInt64(BitConverter.GetBytes(CULng(Value)), 0)
            ElseIf TypeOf Value Is UInteger Then
                Value = CLng(CUInt(Value))
            ElseIf TypeOf Value Is UShort Then
                Value = CInt(CUShort(Value))
            End If
            Return New SqlParameter(If(Name.StartsWith("@"), Name, "@" & Name), Value)
        End Function

    End Module

End Namespace

Namespace RenleTro.Utility

    ''' <summary>
    ''' A thread-safe first-in first-out queue whose DataEvent is set while it holds data.
    ''' A capacity of 0 means no limit; otherwise Enqueue waits for room.
    ''' </summary>
    Public Class BlockingQueue(Of T)
        Private ReadOnly mQueue As New Queue(Of T)
        Private ReadOnly mCapacity As Integer
        Private ReadOnly mDataEvent As New ManualResetEvent(False)

        Public Sub New(Capacity As Integer)
            mCapacity = Capacity
        End Sub

        Public ReadOnly Property DataEvent As WaitHandle
            Get
                Return mDataEvent
            End Get
        End Property

        Public ReadOnly Property DataAvailable As Boolean
            Get
                SyncLock mQueue
                    Return mQueue.Count > 0
                End SyncLock
            End Get
        End Property

        Public Sub Enqueue(Item As T)
            SyncLock mQueue
                While mCapacity > 0 AndAlso mQueue.Count >= mCapacity
                    Monitor.Wait(mQueue)
                End While
                mQueue.Enqueue(Item)
                mDataEvent.Set()
            End SyncLock
        End Sub

        ''' <summary>Returns the oldest item, or the default when empty.</summary>
        Public Function Dequeue() As T
            SyncLock mQueue
                If mQueue.Count = 0 Then Return Nothing
                Dim Item As T = mQueue.Dequeue()
                If mQueue.Count = 0 Then mDataEvent.Reset()
                Monitor.PulseAll(mQueue)
                Return Item
            End SyncLock
        End Function
    End Class

End Namespace
