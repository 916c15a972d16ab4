' SQL Server stand-in for this project's runs and tests (not SQL Server): the TDS 7.4 encoding it needs.
' TdsIn reads requests (RPC parameters, table-valued parameters, BULK LOAD rows); TdsOut builds a whole reply.
' Result columns: INTN 1/2/4/8, BITN, DATETIMN 8, FLTN 8, NUMERICN (precision, scale), NVARCHAR, BIGVARBINARY.
Imports System.Globalization
Imports System.Numerics
Imports System.Text.RegularExpressions

''' <summary>
''' Col.Make picks each result column's Kind, precision, scale and PLP need from its SQLite declared
''' type, or else from the values it holds. TdsOut.ResultSet then writes COLMETADATA from those
''' columns and one ROW per row through Value, which converts each SQLite value to the column's wire
''' form. TdsIn only moves Pos forward, so TypeInfo has to be read before the Value it describes.
''' Token bodies are built in a separate TdsOut first so that their length can be written ahead of
''' them.
''' </summary>
Public Enum Kind
    I1 = 1
    I2 = 2
    I4 = 4
    I8 = 8
    Bit
    Dt
    Flt
    Dec
    Str
    Bin
End Enum

''' <summary>A result column: its name and the TDS type it is sent as.</summary>
Public Class Col
    Public Name As String, Kind As Kind, Prec As Integer = 18, Scale As Integer, Plp As Boolean

    ''' <summary>Types a column from its SQLite declared type, or from its values when it has none (an expression).</summary>
    Public Shared Function Make(name As String, decl As String, values As IEnumerable(Of Object)) As Col
        Dim c As New Col With {.Name = name}, d = If(decl, "").ToUpperInvariant()
        Dim vals = values.Where(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull).ToList()
        If d.Contains("BIGINT") Then
            c.Kind = Kind.I8
        ElseIf d.Contains("SMALLINT") Then
            c.Kind = Kind.I2
        ElseIf d.Contains("TINYINT") Then
            c.Kind = Kind.I1
        ElseIf d.Contains("INT") Then
            c.Kind = Kind.I4
        ElseIf d.Contains("BIT") Then
            c.Kind = Kind.Bit
        ElseIf d.Contains("DATE") Then
            c.Kind = Kind.Dt
        ElseIf d.Contains("FLOAT") OrElse d.Contains("REAL") OrElse d.Contains("DOUBLE") Then
            c.Kind = Kind.Flt
        ElseIf d.Contains("DEC") OrElse d.Contains("NUMERIC") OrElse d.Contains("MONEY") Then
            c.Kind = Kind.Dec
            Dim m = Regex.Match(d, "\((\d+)\s*(?:,\s*(\d+))?")
            If m.Success Then
                c.Prec = CInt(m.Groups(1).Value) : c.Scale = CInt(Val(m.Groups(2).Value))
            ElseIf d.Contains("MONEY") Then
                c.Prec = 19 : c.Scale = 4
            End If
        ElseIf d.Contains("CHAR") OrElse d.Contains("TEXT") OrElse d.Contains("CLOB") OrElse d.Contains("UNIQUEIDENTIFIER") Then
            c.Kind = Kind.Str
        ElseIf d.Contains("BLOB") OrElse d.Contains("BINARY") OrElse d.Contains("IMAGE") Then
            c.Kind = Kind.Bin
        ElseIf vals.All(Function(v) TypeOf v Is Long) Then
            c.Kind = If(vals.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), Kind.I4, Kind.I8)
        ElseIf vals.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then
            c.Kind = Kind.Flt
        ElseIf vals.Count > 0 AndAlso vals.All(Function(v) TypeOf v Is String AndAlso Regex.IsMatch(CStr(v), "^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$")) Then
            c.Kind = Kind.Dt ' how this stand-in stores dates
        ElseIf vals.All(Function(v) TypeOf v Is Byte()) Then
            c.Kind = Kind.Bin
        Else
            c.Kind = Kind.Str
        End If
        ' MAX types come back from the shim as (-1); long values need PLP too.
        c.Plp = (c.Kind = Kind.Str OrElse c.Kind = Kind.Bin) AndAlso (d.Contains("(-1)") OrElse d = "TEXT" OrElse d = "NTEXT" OrElse
                vals.Any(Function(v) If(TypeOf v Is Byte(), CType(v, Byte()).Length > 8000, TdsOut.Text(v).Length > 4000)))
        Return c
    End Function
End Class

''' <summary>A table-valued parameter's rows.</summary>
Public Class Tvp
    Public Rows As New List(Of Object())
End Class

''' <summary>TYPE_INFO of a parameter or a bulk column.</summary>
Public Class Ti
    Public Type, Size, Prec, Scale As Integer
End Class

Public Class TdsIn
    ReadOnly B As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        B = data
    End Sub

    Public ReadOnly Property Left As Integer
        Get
            Return B.Length - Pos
        End Get
    End Property

    Public Function U8() As Integer
        Pos += 1
        Return B(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(B, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(B, Pos - 4)
    End Function

    Public Function Take(n As Integer) As Byte()
        Pos += n
        Return B.AsSpan(Pos - n, n).ToArray()
    End Function

    Public Function Ucs(chars As Integer) As String
        Return Encoding.Unicode.GetString(Take(chars * 2))
    End Function

    Public Function BVar() As String
        Return Ucs(U8())
    End Function

    ''' <summary>Skips the ALL_HEADERS that open SQLBatch, RPC and TM requests.</summary>
    Public Sub SkipHeaders()
        Pos += BitConverter.ToInt32(B, Pos)
    End Sub

    Public Function TypeInfo() As Ti
        Dim t As New Ti With {.Type = U8()}
        Select Case t.Type
            Case &H30, &H32 : t.Size = 1                        ' INT1, BIT
            Case &H34 : t.Size = 2                              ' INT2
            Case &H38, &H3A, &H3B, &H7A : t.Size = 4            ' INT4, DATETIM4, FLT4, MONEY4
            Case &H7F, &H3D, &H3E, &H3C : t.Size = 8            ' INT8, DATETIME, FLT8, MONEY
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24 : t.Size = U8() ' INTN, BITN, FLTN, DATETIMN, MONEYN, GUID
            Case &H6A, &H6C : t.Size = U8() : t.Prec = U8() : t.Scale = U8() ' DECIMALN, NUMERICN
            Case &H2A : t.Scale = U8()                          ' DATETIME2
            Case &H28                                           ' DATE
            Case &HA7, &HAF, &HE7, &HEF : t.Size = U16() : Pos += 5 ' (N)VARCHAR, (N)CHAR + collation
            Case &HA5, &HAD : t.Size = U16()                    ' VARBINARY, BINARY
            Case &HF3 : BVar() : BVar() : BVar()                ' TVP: database, schema, type name
            ' Types outside this list, such as time, datetimeoffset, xml or sql_variant, throw
            ' here, while SQL Server accepts them.
            Case Else : Throw New NotSupportedException($"TDS type 0x{t.Type:X2} is not supported by this stand-in.")
        End Select
        Return t
    End Function

    ''' <summary>Reads one value as Long, Double, Decimal, Boolean, DateTime, String, Byte(), Tvp or Nothing.</summary>
    Public Function Value(t As Ti) As Object
        Dim n As Integer
        Select Case t.Type
            Case &H30, &H32, &H34, &H38, &H3A, &H3B, &H7A, &H7F, &H3D, &H3E, &H3C : n = t.Size
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim data = If(t.Size = &HFFFF, Plp(), Short16())
                If data Is Nothing Then Return Nothing
                If t.Type = &HA5 OrElse t.Type = &HAD Then Return data
                Return If(t.Type = &HE7 OrElse t.Type = &HEF, Encoding.Unicode, Encoding.Latin1).GetString(data)
            Case &HF3 : Return TableValue()
            Case Else
                n = U8()
                If n = 0 Then Return Nothing
        End Select
        Dim b = Take(n)
        Select Case t.Type
            Case &H30, &H34, &H38, &H7F, &H26
                Return If(n = 1, CLng(b(0)), If(n = 2, CLng(BitConverter.ToInt16(b)), If(n = 4, CLng(BitConverter.ToInt32(b)), BitConverter.ToInt64(b))))
            Case &H32, &H68 : Return b(0) <> 0
            Case &H3B, &H3E, &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b)), BitConverter.ToDouble(b))
            Case &H3D, &H3A, &H6F
                If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
            Case &H3C, &H7A, &H6E
                Return If(n = 4, BitConverter.ToInt32(b), (CLng(BitConverter.ToInt32(b)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case &H6A, &H6C
                Dim m(15) As Byte
                Array.Copy(b, 1, m, 0, n - 1)
                Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), b(0) = 0, CByte(t.Scale))
            Case &H28, &H2A
                Dim d(3) As Byte, tm(7) As Byte
                Array.Copy(b, n - 3, d, 0, 3)
                Array.Copy(b, 0, tm, 0, n - 3)
                Return New DateTime(1, 1, 1).AddDays(BitConverter.ToInt32(d)).AddTicks(BitConverter.ToInt64(tm) * CLng(10 ^ (7 - t.Scale)))
            Case &H24 : Return New Guid(b).ToString()
        End Select
        Throw New NotSupportedException($"TDS type 0x{t.Type:X2} is not supported by this stand-in.")
    End Function

    Function Short16() As Byte()
        Dim n = U16()
        Return If(n = &HFFFF, Nothing, Take(n))
    End Function

    ''' <summary>A PLP value (MAX types): total length, then chunks up to a zero-length one.</summary>
    Function Plp() As Byte()
        If BitConverter.ToInt64(Take(8)) = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(Take(n))
        Loop
    End Function

    ''' <summary>A TVP value: column metadata (or the null token), optional order tokens, rows.</summary>
    Function TableValue() As Tvp
        Dim cols As New List(Of Ti), count = U16()
        If count <> &HFFFF Then
            For i = 1 To count
                I32() : U16() : cols.Add(TypeInfo()) : BVar()
            Next
        End If
        Do
            Dim token = U8()
            If token = 0 Then Exit Do
            Dim n = U16()
            Pos += n * If(token = &H10, 3, 2)
        Loop
        Dim result As New Tvp
        Do While U8() = 1
            result.Rows.Add(cols.Select(Function(c) Value(c)).ToArray())
        Loop
        Return result
    End Function
End Class

Public Class TdsOut
    Public ReadOnly Buf As New MemoryStream()
    Public Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}
    Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Sub U8(v As Integer)
        Buf.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub

    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub Bytes(b As Byte())
        Buf.Write(b, 0, b.Length)
    End Sub

    Public Sub BVar(s As String)
        U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Writes a token whose body is prefixed by its USHORT length.</summary>
    Public Sub Token(type As Integer, body As TdsOut)
        U8(type) : U16(CInt(body.Buf.Length)) : Bytes(body.Buf.ToArray())
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim t As New TdsOut
        t.U8(type) : t.BVar(newValue) : t.BVar(oldValue)
        Token(&HE3, t)
    End Sub

    Public Sub EnvChange(type As Integer, newValue As Byte(), oldValue As Byte())
        Dim t As New TdsOut
        t.U8(type) : t.U8(newValue.Length) : t.Bytes(newValue) : t.U8(oldValue.Length) : t.Bytes(oldValue)
        Token(&HE3, t)
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Public Sub ErrorToken(message As String)
        Dim t As New TdsOut
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        t.I32(50000) : t.U8(1) : t.U8(16) : t.U16(message.Length) : t.Bytes(Encoding.Unicode.GetBytes(message))
        t.BVar("SqlServerStandIn") : t.BVar("") : t.I32(1)
        Token(&HAA, t)
    End Sub

    Public Sub ResultSet(cols As List(Of Col), rows As List(Of Object()))
        U8(&H81) : U16(cols.Count)
        For Each c In cols
            ' Each column is given user type 0 and only the nullable flag, whatever its
            ' definition; SQL Server marks NOT NULL, identity and updatable columns as they are.
            I32(0) : U16(1)
            Select Case c.Kind
                Case Kind.I1, Kind.I2, Kind.I4, Kind.I8 : U8(&H26) : U8(c.Kind)
                Case Kind.Bit : U8(&H68) : U8(1)
                ' Any declared type containing DATE, such as date, datetime2 or datetimeoffset,
                ' comes back as 8-byte DATETIMN, where SQL Server sends each as its own type.
                Case Kind.Dt : U8(&H6F) : U8(8)
                Case Kind.Flt : U8(&H6D) : U8(8)
                Case Kind.Dec : U8(&H6C) : U8(17) : U8(c.Prec) : U8(c.Scale)
                ' Strings go out as NVARCHAR(4000) or NVARCHAR(MAX) with one fixed collation
                ' whatever the declared type, so char and varchar columns arrive as Unicode; SQL
                ' Server sends the column's own type and collation.
                Case Kind.Str : U8(&HE7) : U16(If(c.Plp, &HFFFF, 8000)) : Bytes(Collation)
                Case Kind.Bin : U8(&HA5) : U16(If(c.Plp, &HFFFF, 8000))
            End Select
            BVar(c.Name)
        Next
        For Each r In rows
            U8(&HD1)
            For i = 0 To cols.Count - 1
                Value(cols(i), r(i))
            Next
        Next
    End Sub

    ''' <summary>Writes a SQLite value as the column's type; a value that does not convert throws.</summary>
    Sub Value(c As Col, v As Object)
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            If c.Plp Then
                I64(-1)
            ElseIf c.Kind = Kind.Str OrElse c.Kind = Kind.Bin Then
                U16(&HFFFF)
            Else
                U8(0)
            End If
            Return
        End If
        Select Case c.Kind
            Case Kind.I1, Kind.I2, Kind.I4, Kind.I8
                Dim n = Convert.ToInt64(If(TypeOf v Is Double, Math.Truncate(CDbl(v)), v), Inv)
                If (c.Kind = Kind.I1 AndAlso (n < 0 OrElse n > 255)) OrElse (c.Kind = Kind.I2 AndAlso (n < Short.MinValue OrElse n > Short.MaxValue)) OrElse
                   (c.Kind = Kind.I4 AndAlso (n < Integer.MinValue OrElse n > Integer.MaxValue)) Then
                    Throw New OverflowException($"Arithmetic overflow: {n} does not fit the column {c.Name}.")
                End If
                U8(c.Kind) : Buf.Write(BitConverter.GetBytes(n), 0, c.Kind)
            Case Kind.Bit
                Dim b As Boolean
                U8(1) : U8(If(If(TypeOf v Is String AndAlso Boolean.TryParse(CStr(v), b), b, Convert.ToInt64(v, Inv) <> 0), 1, 0))
            Case Kind.Dt
                Dim d = If(TypeOf v Is DateTime, CDate(v), DateTime.Parse(CStr(v), Inv))
                Dim days = (d.Date - New DateTime(1900, 1, 1)).Days, t = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                If t >= 25920000 Then days += 1 : t = 0
                U8(8) : I32(days) : I32(CInt(t))
            Case Kind.Flt
                U8(8) : I64(BitConverter.DoubleToInt64Bits(Convert.ToDouble(v, Inv)))
            Case Kind.Dec
                Dim d = Math.Round(Convert.ToDecimal(v, Inv), c.Scale)
                Dim m = New BigInteger(Math.Abs(d) * CDec(10 ^ c.Scale)).ToByteArray()
                If m.Length > 16 Then Throw New OverflowException($"Arithmetic overflow: {d} does not fit the column {c.Name}.")
                Array.Resize(m, 16)
                U8(17) : U8(If(d < 0, 0, 1)) : Bytes(m)
            Case Kind.Str, Kind.Bin
                Dim b = If(c.Kind = Kind.Bin, If(TryCast(v, Byte()), Encoding.UTF8.GetBytes(Text(v))), Encoding.Unicode.GetBytes(Text(v)))
                If c.Plp Then
                    I64(b.Length)
                    If b.Length > 0 Then I32(b.Length) : Bytes(b)
                    I32(0)
                Else
                    U16(b.Length) : Bytes(b)
                End If
        End Select
    End Sub

    Public Shared Function Text(v As Object) As String
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
        If TypeOf v Is Byte() Then Return "0x" & Convert.ToHexString(CType(v, Byte()))
        Return Convert.ToString(v, Inv)
    End Function
End Class
