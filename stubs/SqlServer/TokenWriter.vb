' SQL Server stand-in: builds the token stream of one response ([MS-TDS] 2.2.7) and sends it as
' tabular-result packets (type 0x04).
Friend Class TokenWriter
    Public Const DONE_MORE As UShort = &H1, DONE_ERROR As UShort = &H2, DONE_COUNT As UShort = &H10, DONE_ATTN As UShort = &H20
    Public Const CMD_SELECT As UShort = &HC1, CMD_INSERT As UShort = &HC3, CMD_DELETE As UShort = &HC4, CMD_UPDATE As UShort = &HC5

    Private ReadOnly _ms As New MemoryStream()
    Public ReadOnly W As New BinaryWriter(_ms, Encoding.Unicode)
    Private _lastDone As Long = -1
    ''' <summary>True while a procedure runs: its statements end in DONEINPROC.</summary>
    Public InProc As Boolean

    Public Sub BVarChar(ByVal s As String)
        W.Write(CByte(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub UsVarChar(ByVal s As String)
        W.Write(CUShort(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + newValue.Length + oldValue.Length))
        W.Write(type)
        W.Write(CByte(newValue.Length)) : W.Write(newValue)
        W.Write(CByte(oldValue.Length)) : W.Write(oldValue)
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        Dim n As Byte() = Encoding.Unicode.GetBytes(newValue), o As Byte() = Encoding.Unicode.GetBytes(oldValue)
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + n.Length + o.Length))
        W.Write(type)
        W.Write(CByte(newValue.Length)) : W.Write(n)
        W.Write(CByte(oldValue.Length)) : W.Write(o)
    End Sub

    Public Sub LoginAck()
        Const name As String = "Microsoft SQL Server"
        W.Write(CByte(&HAD))
        W.Write(CUShort(1 + 4 + 1 + name.Length * 2 + 4))
        W.Write(CByte(1))
        ' TDS 7.4, sent high byte first
        W.Write(New Byte() {&H74, 0, 0, &H4})
        BVarChar(name)
        W.Write(New Byte() {11, 0, &HC, &H38})
    End Sub

    Public Sub [Error](ByVal number As Integer, ByVal message As String, Optional ByVal procName As String = "")
        Const server As String = "SqlServer"
        W.Write(CByte(&HAA))
        W.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + procName.Length * 2 + 4))
        W.Write(number)
        ' Every error is sent with state 1, severity class 16 and line number 1. SQL Server sends
        ' the error's own state, severity and line.
        W.Write(CByte(1))
        W.Write(CByte(16))
        UsVarChar(message)
        BVarChar(server)
        BVarChar(procName)
        W.Write(1)
    End Sub

    ''' <summary>Without flags each column is nullable, updatable unknown (0x09).</summary>
    Public Sub ColMetadata(ByVal names As IList(Of String), ByVal types As IList(Of TdsType), Optional ByVal flags As IList(Of UShort) = Nothing)
        W.Write(CByte(&H81))
        W.Write(CUShort(names.Count))
        For i As Integer = 0 To names.Count - 1
            W.Write(0UI)
            W.Write(If(flags Is Nothing, CUShort(&H9), flags(i)))
            types(i).Write(W)
            BVarChar(names(i))
        Next
    End Sub

    ''' <summary>TABNAME (0xA4) naming one table in one part.</summary>
    Public Sub TabName(ByVal table As String)
        W.Write(CByte(&HA4))
        W.Write(CUShort(1 + 2 + table.Length * 2))
        W.Write(CByte(1))
        UsVarChar(table)
    End Sub

    ''' <summary>COLINFO (0xA5): per column its number, table 1 (0 for an expression) and status.</summary>
    Public Sub ColInfo(ByVal status As IList(Of Byte))
        W.Write(CByte(&HA5))
        W.Write(CUShort(status.Count * 3))
        For i As Integer = 0 To status.Count - 1
            W.Write(CByte(i + 1))
            W.Write(If(status(i) = &H4, CByte(0), CByte(1)))
            W.Write(status(i))
        Next
    End Sub

    Public Sub Row(ByVal values As Object(), ByVal types As IList(Of TdsType))
        W.Write(CByte(&HD1))
        For i As Integer = 0 To values.Length - 1
            types(i).WriteValue(W, values(i))
        Next
    End Sub

    Public Sub ReturnStatus(ByVal value As Integer)
        W.Write(CByte(&H79)) : W.Write(value)
    End Sub

    Public Sub ReturnValue(ByVal ordinal As Integer, ByVal name As String, ByVal type As TdsType, ByVal value As Object)
        W.Write(CByte(&HAC))
        W.Write(CUShort(ordinal))
        BVarChar(name)
        W.Write(CByte(1))
        W.Write(0UI)
        W.Write(CUShort(&H9))
        type.Write(W)
        type.WriteValue(W, value)
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF); the one before it gets DONE_MORE.</summary>
    Public Sub Done(ByVal status As UShort, ByVal curCmd As UShort, ByVal count As Long, Optional ByVal token As Byte = 0)
        If token = 0 Then token = If(InProc, CByte(&HFF), CByte(&HFD))
        MarkMore()
        W.Flush()
        _lastDone = _ms.Position + 1
        W.Write(token) : W.Write(status) : W.Write(curCmd) : W.Write(count)
    End Sub

    Private Sub MarkMore()
        If _lastDone < 0 Then Return
        W.Flush()
        Dim buf As Byte() = _ms.GetBuffer()
        buf(CInt(_lastDone)) = CByte(buf(CInt(_lastDone)) Or DONE_MORE)
    End Sub

    Public ReadOnly Property HasDone As Boolean
        Get
            Return _lastDone >= 0
        End Get
    End Property

    ''' <summary>Sends the stream as packets of at most 4096 bytes.</summary>
    Public Sub Send(ByVal stream As Stream)
        W.Flush()
        Dim data As Byte() = _ms.ToArray()
        Dim pos As Integer = 0, packetId As Integer = 1
        Do
            ' Data is cut into packets of a fixed 4096 bytes, whatever packet size was negotiated
            ' at login. The header always carries SPID 51 and window 0, whereas SQL Server puts
            ' the session's own SPID there.
            Dim n As Integer = Math.Min(4088, data.Length - pos)
            Dim last As Boolean = pos + n >= data.Length
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 51, CByte(packetId And &HFF), 0}
            stream.Write(header, 0, 8)
            stream.Write(data, pos, n)
            pos += n : packetId += 1
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub
End Class
