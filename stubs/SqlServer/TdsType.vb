' SQL Server stand-in: the TYPE_INFO of a column or parameter and the values it carries, as
' [MS-TDS] 2.2.5.4 (data type definitions) and 2.2.5.5 (data type values) lay them out.
Friend Class TdsType
    Public Const INT1 As Byte = &H30, BIT As Byte = &H32, INT2 As Byte = &H34, INT4 As Byte = &H38
    Public Const DATETIM4 As Byte = &H3A, FLT4 As Byte = &H3B, MONEY As Byte = &H3C, DATETIME As Byte = &H3D
    Public Const FLT8 As Byte = &H3E, MONEY4 As Byte = &H7A, INT8 As Byte = &H7F
    Public Const GUID As Byte = &H24, INTN As Byte = &H26, BITN As Byte = &H68, DECIMALN As Byte = &H6A
    Public Const NUMERICN As Byte = &H6C, FLTN As Byte = &H6D, MONEYN As Byte = &H6E, DATETIMN As Byte = &H6F
    Public Const DATEN As Byte = &H28, TIMEN As Byte = &H29, DATETIME2N As Byte = &H2A, DATETIMEOFFSETN As Byte = &H2B
    Public Const BIGVARBIN As Byte = &HA5, BIGVARCHR As Byte = &HA7, BIGBINARY As Byte = &HAD, BIGCHAR As Byte = &HAF
    Public Const NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF, TEXT As Byte = &H23, NTEXT As Byte = &H63, IMAGE As Byte = &H22

    ''' <summary>SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case-insensitive, sort id 52 (code page 1252).</summary>
    Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Code As Byte
    Public Length As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public Collation As Byte()

    Public Sub New(ByVal code As Byte, ByVal length As Integer, Optional ByVal precision As Byte = 0, Optional ByVal scale As Byte = 0)
        Me.Code = code : Me.Length = length : Me.Precision = precision : Me.Scale = scale
        If IsChar OrElse code = TEXT OrElse code = NTEXT Then Collation = DefaultCollation
    End Sub

    Private ReadOnly Property IsChar As Boolean
        Get
            Return Code = BIGVARCHR OrElse Code = BIGCHAR OrElse Code = NVARCHAR OrElse Code = NCHAR
        End Get
    End Property

    Private ReadOnly Property IsUShortLen As Boolean
        Get
            Return IsChar OrElse Code = BIGVARBIN OrElse Code = BIGBINARY
        End Get
    End Property

    Private ReadOnly Property IsPlp As Boolean
        Get
            Return IsUShortLen AndAlso Length = &HFFFF
        End Get
    End Property

    Private ReadOnly Property IsUnicode As Boolean
        Get
            Return Code = NVARCHAR OrElse Code = NCHAR OrElse Code = NTEXT
        End Get
    End Property

    Private ReadOnly Property TextEncoding As Encoding
        Get
            If IsUnicode Then Return Encoding.Unicode
            ' The code page comes from the type code alone, and the collation bytes are not
            ' consulted; in TDS the collation carried with a char type picks the code page for
            ' non-Unicode text.
            Try
                Return Encoding.GetEncoding(1252)
            Catch ex As Exception
                Return Encoding.GetEncoding(28591)
            End Try
        End Get
    End Property

    Public Shared Function Read(ByVal r As BinaryReader) As TdsType
        Dim code As Byte = r.ReadByte()
        Select Case code
            Case INT1, BIT : Return New TdsType(code, 1)
            Case INT2 : Return New TdsType(code, 2)
            Case INT4, DATETIM4, FLT4, MONEY4 : Return New TdsType(code, 4)
            Case INT8, MONEY, DATETIME, FLT8 : Return New TdsType(code, 8)
            Case GUID, INTN, BITN, FLTN, MONEYN, DATETIMN : Return New TdsType(code, r.ReadByte())
            Case DECIMALN, NUMERICN
                Dim len As Byte = r.ReadByte()
                Dim p As Byte = r.ReadByte()
                Return New TdsType(code, len, p, r.ReadByte())
            Case DATEN : Return New TdsType(code, 3)
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN : Return New TdsType(code, 0, 0, r.ReadByte())
            Case BIGVARBIN, BIGBINARY : Return New TdsType(code, r.ReadUInt16())
            Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
                Dim t As New TdsType(code, r.ReadUInt16())
                t.Collation = r.ReadBytes(5)
                Return t
            Case TEXT, NTEXT
                Dim t As New TdsType(code, r.ReadInt32())
                t.Collation = r.ReadBytes(5)
                Return t
            Case IMAGE : Return New TdsType(code, r.ReadInt32())
        End Select
        ' Only the listed type codes are read; other types that TDS defines, such as xml,
        ' sql_variant or UDT, end up here and throw.
        Throw New NotSupportedException("TDS type 0x" & Hex(code) & " is not supported by the stand-in")
    End Function

    Public Sub Write(ByVal w As BinaryWriter)
        w.Write(Code)
        Select Case Code
            Case GUID, INTN, BITN, FLTN, MONEYN, DATETIMN : w.Write(CByte(Length))
            Case DECIMALN, NUMERICN : w.Write(CByte(Length)) : w.Write(Precision) : w.Write(Scale)
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN : w.Write(Scale)
            Case BIGVARBIN, BIGBINARY : w.Write(CUShort(Length))
            Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR : w.Write(CUShort(Length)) : w.Write(Collation)
            Case TEXT, NTEXT : w.Write(Length) : w.Write(Collation)
            Case IMAGE : w.Write(Length)
        End Select
    End Sub

    Private Shared ReadOnly Epoch As New Date(1900, 1, 1)

    Public Function ReadValue(ByVal r As BinaryReader) As Object
        Select Case Code
            Case INT1 : Return r.ReadByte()
            Case BIT : Return r.ReadByte() <> 0
            Case INT2 : Return r.ReadInt16()
            Case INT4 : Return r.ReadInt32()
            Case INT8 : Return r.ReadInt64()
            Case FLT4 : Return r.ReadSingle()
            Case FLT8 : Return r.ReadDouble()
            Case MONEY4 : Return r.ReadInt32() / 10000D
            Case MONEY : Return ReadMoney(r)
            Case DATETIM4 : Return Epoch.AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
            Case DATETIME : Return ReadDateTime(r)
            Case BIGVARBIN, BIGBINARY, BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
                Dim bytes As Byte()
                If IsPlp Then
                    bytes = ReadPlp(r)
                Else
                    Dim len As Integer = r.ReadUInt16()
                    bytes = If(len = &HFFFF, Nothing, r.ReadBytes(len))
                End If
                If bytes Is Nothing Then Return DBNull.Value
                If Code = BIGVARBIN OrElse Code = BIGBINARY Then Return bytes
                Return TextEncoding.GetString(bytes)
            Case TEXT, NTEXT, IMAGE
                ' An RPC parameter of these types carries a LONGLEN length and the data
                Dim len As Integer = r.ReadInt32()
                If len = -1 Then Return DBNull.Value
                Dim bytes As Byte() = r.ReadBytes(len)
                If Code = IMAGE Then Return bytes
                Return TextEncoding.GetString(bytes)
        End Select
        ' The nullable types carry their own length byte; 0 means NULL
        Dim n As Integer = r.ReadByte()
        If n = 0 Then Return DBNull.Value
        Select Case Code
            Case INTN
                Select Case n
                    Case 1 : Return r.ReadByte()
                    Case 2 : Return r.ReadInt16()
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
            Case BITN : Return r.ReadByte() <> 0
            Case FLTN : Return If(n = 4, CDbl(r.ReadSingle()), r.ReadDouble())
            Case MONEYN : Return If(n = 4, r.ReadInt32() / 10000D, ReadMoney(r))
            Case DATETIMN : Return If(n = 4, Epoch.AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16()), ReadDateTime(r))
            Case DECIMALN, NUMERICN
                Dim positive As Boolean = r.ReadByte() = 1
                Dim b(15) As Byte
                ' Only the low 12 bytes become the Decimal, so the top 4 bytes of a 17-byte value
                ' are dropped, and a scale above 28 makes the Decimal constructor throw; TDS
                ' allows 16 magnitude bytes and a scale up to 38.
                r.Read(b, 0, n - 1)
                Return New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), Not positive, Scale)
            Case GUID : Return New Guid(r.ReadBytes(16))
            Case DATEN : Return New Date(1, 1, 1).AddDays(ReadUInt(r, 3))
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim timeLen As Integer = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                Dim ticks As Long = CLng(ReadUInt(r, timeLen) * Math.Pow(10, 7 - Scale))
                If Code = TIMEN Then Return New TimeSpan(ticks)
                Dim d As Date = New Date(1, 1, 1).AddDays(ReadUInt(r, 3)).AddTicks(ticks)
                ' The stored time is UTC, and adding the offset gives the local time as a plain
                ' Date, so the offset itself is lost; TDS carries the time in UTC together with
                ' the offset in minutes.
                If Code = DATETIMEOFFSETN Then d = d.AddMinutes(r.ReadInt16())
                Return d
        End Select
        Throw New NotSupportedException("TDS type 0x" & Hex(Code))
    End Function

    Private Shared Function ReadUInt(ByVal r As BinaryReader, ByVal n As Integer) As Long
        Dim v As Long = 0
        For i As Integer = 0 To n - 1
            v = v Or (CLng(r.ReadByte()) << (8 * i))
        Next
        Return v
    End Function

    Private Shared Function ReadMoney(ByVal r As BinaryReader) As Decimal
        Dim hi As Long = r.ReadInt32()
        Dim lo As Long = r.ReadUInt32()
        Return ((hi << 32) Or lo) / 10000D
    End Function

    Private Shared Function ReadDateTime(ByVal r As BinaryReader) As Date
        Dim days As Integer = r.ReadInt32()
        Dim ticks As UInteger = r.ReadUInt32()
        Return Epoch.AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0))
    End Function

    Private Shared Function ReadPlp(ByVal r As BinaryReader) As Byte()
        Dim total As ULong = r.ReadUInt64()
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim chunk As Integer = CInt(r.ReadUInt32())
            If chunk = 0 Then Exit Do
            ms.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>Writes a value of this type; the value is converted from whatever SQLite gave.</summary>
    Public Sub WriteValue(ByVal w As BinaryWriter, ByVal value As Object)
        Dim isNull As Boolean = value Is Nothing OrElse TypeOf value Is DBNull
        Select Case Code
            Case BIGVARBIN, BIGBINARY, BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
                Dim bytes As Byte() = Nothing
                If Not isNull Then bytes = If(TypeOf value Is Byte(), DirectCast(value, Byte()), TextEncoding.GetBytes(AsText(value)))
                If IsPlp Then
                    If bytes Is Nothing Then w.Write(ULong.MaxValue) : Return
                    w.Write(CULng(bytes.Length))
                    If bytes.Length > 0 Then w.Write(bytes.Length) : w.Write(bytes)
                    w.Write(0)
                Else
                    If bytes Is Nothing Then w.Write(UShort.MaxValue) : Return
                    If bytes.Length > Length Then Array.Resize(bytes, Length)
                    w.Write(CUShort(bytes.Length)) : w.Write(bytes)
                End If
                Return
        End Select
        If isNull Then w.Write(CByte(0)) : Return
        Select Case Code
            Case INTN
                Dim v As Long = Convert.ToInt64(value)
                w.Write(CByte(Length))
                For i As Integer = 0 To Length - 1
                    w.Write(CByte((v >> (8 * i)) And &HFF))
                Next
            Case BITN : w.Write(CByte(1)) : w.Write(CByte(If(AsBoolean(value), 1, 0)))
            Case FLTN
                w.Write(CByte(Length))
                If Length = 4 Then w.Write(Convert.ToSingle(value)) Else w.Write(Convert.ToDouble(value))
            Case MONEYN
                Dim v As Long = CLng(Math.Round(Convert.ToDecimal(value) * 10000D))
                w.Write(CByte(Length))
                If Length = 4 Then
                    w.Write(CInt(v))
                Else
                    w.Write(CInt(v >> 32)) : w.Write(CUInt(v And &HFFFFFFFFL))
                End If
            Case DATETIMN
                Dim d As Date = AsDate(value)
                w.Write(CByte(Length))
                If Length = 4 Then
                    w.Write(CUShort((d.Date - Epoch).TotalDays)) : w.Write(CUShort(d.TimeOfDay.TotalMinutes))
                Else
                    w.Write(CInt((d.Date - Epoch).TotalDays)) : w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 3 / 10)))
                End If
            Case DECIMALN, NUMERICN
                Dim d As Decimal = Math.Round(Convert.ToDecimal(value), Scale)
                Dim whole As Decimal = Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, Scale)))
                Dim bits As Integer() = Decimal.GetBits(whole)
                w.Write(CByte(Length))
                w.Write(CByte(If(d < 0, 0, 1)))
                Dim b(15) As Byte
                For i As Integer = 0 To 2
                    Array.Copy(BitConverter.GetBytes(bits(i)), 0, b, i * 4, 4)
                Next
                w.Write(b, 0, Length - 1)
            Case GUID
                w.Write(CByte(16))
                w.Write(If(TypeOf value Is Guid, DirectCast(value, Guid), New Guid(value.ToString())).ToByteArray())
            Case Else
                ' Only the variable-length, nullable, decimal and GUID types can be written.
                ' Fixed-length types such as INT4 or FLT8, the date and time types, and TEXT,
                ' NTEXT or IMAGE all throw here, although TDS defines values for each of them.
                Throw New NotSupportedException("Writing TDS type 0x" & Hex(Code))
        End Select
    End Sub

    Public Shared Function AsText(ByVal value As Object) As String
        If TypeOf value Is Date Then Return DirectCast(value, Date).ToString("yyyy-MM-dd HH:mm:ss.fff")
        If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), "1", "0")
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function AsBoolean(ByVal value As Object) As Boolean
        If TypeOf value Is String Then
            Dim s As String = DirectCast(value, String).Trim()
            If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
            If s.Equals("false", StringComparison.OrdinalIgnoreCase) OrElse s = "" Then Return False
            Return Convert.ToDouble(s, Globalization.CultureInfo.InvariantCulture) <> 0
        End If
        Return Convert.ToDouble(value) <> 0
    End Function

    Public Shared Function AsDate(ByVal value As Object) As Date
        If TypeOf value Is Date Then Return DirectCast(value, Date)
        Return Date.Parse(value.ToString(), Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
