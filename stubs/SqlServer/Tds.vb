' Stand-in for SQL Server, part 1: the TDS packets and tokens, written from the protocol's public
' description (TDS 7.4). Only what a SqlClient or FreeTDS client needs for logins, batches and
' sp_executesql is here.
Imports System.Net.Sockets

''' <summary>The kinds of column this stand-in sends, each with its TDS type.</summary>
Public Enum ColumnKind
    Int
    BigInt
    Float
    Bit
    DateTime
    NVarChar
End Enum

''' <summary>Reads whole TDS messages from a client and writes replies in packets.</summary>
Public Class TdsChannel
    Private ReadOnly stream As NetworkStream
    Public PacketSize As Integer = 4096

    Public Sub New(ByVal s As NetworkStream)
        stream = s
    End Sub

    Private Function ReadExact(ByVal count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim got As Integer = 0
        Do While got < count
            Dim n = stream.Read(data, got, count - got)
            If n <= 0 Then Return Nothing
            got += n
        Loop
        Return data
    End Function

    ''' <summary>One message: its packet type and the joined payload; Nothing at end of stream.</summary>
    Public Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Do
            Dim header = ReadExact(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length = header(2) * 256 + header(3)
            Dim part = ReadExact(length - 8)
            If part Is Nothing Then Return Nothing
            body.Write(part, 0, part.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    ''' <summary>
    ''' Bytes 4 and 5 of each packet header (the SPID) and byte 7 (the window) stay zero in this
    ''' stub, whereas SQL Server puts the connection's session id in the SPID of the packets it
    ''' sends.
    ''' </summary>
    Public Sub Send(ByVal type As Byte, ByVal payload As Byte())
        Dim room = PacketSize - 8
        Dim offset = 0
        Dim packetId As Byte = 1
        Do
            Dim size = Math.Min(room, payload.Length - offset)
            Dim last = offset + size >= payload.Length
            Dim packet(size + 7) As Byte
            packet(0) = type
            packet(1) = If(last, 1, 0)
            packet(2) = (size + 8) \ 256
            packet(3) = (size + 8) Mod 256
            packet(6) = packetId
            Array.Copy(payload, offset, packet, 8, size)
            stream.Write(packet, 0, packet.Length)
            offset += size
            packetId = CByte((packetId + 1) Mod 256)
            If last Then Exit Do
        Loop
    End Sub
End Class

''' <summary>Reads the little-endian fields of a request payload.</summary>
Public Class TdsReader
    Public ReadOnly Data As Byte()
    Public Pos As Integer

    Public Sub New(ByVal payload As Byte(), Optional ByVal start As Integer = 0)
        Data = payload
        Pos = start
    End Sub

    Public Function U8() As Byte
        Pos += 1
        Return Data(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function
    Public Function U32() As UInteger
        Pos += 4
        Return BitConverter.ToUInt32(Data, Pos - 4)
    End Function
    Public Function Bytes(ByVal count As Integer) As Byte()
        Dim b(count - 1) As Byte
        Array.Copy(Data, Pos, b, 0, count)
        Pos += count
        Return b
    End Function
    Public Function Chars(ByVal count As Integer) As String
        Pos += count * 2
        Return Encoding.Unicode.GetString(Data, Pos - count * 2, count * 2)
    End Function
    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property
End Class

''' <summary>Builds a reply's token stream.</summary>
Public Class TdsWriter
    Private ReadOnly buf As New MemoryStream
    ''' <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub U8(ByVal b As Integer)
        buf.WriteByte(CByte(b))
    End Sub
    Public Sub Raw(ByVal b As Byte())
        buf.Write(b, 0, b.Length)
    End Sub
    Public Sub U16(ByVal v As Integer)
        Raw(BitConverter.GetBytes(CUShort(v)))
    End Sub
    Public Sub I32(ByVal v As Integer)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Public Sub U64(ByVal v As Long)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Public Sub BVarChar(ByVal s As String)
        U8(s.Length)
        Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub UsVarChar(ByVal s As String)
        U16(s.Length)
        Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Function ToArray() As Byte()
        Return buf.ToArray()
    End Function

    ''' <summary>Writes a token whose body starts with its own USHORT length.</summary>
    Public Sub Sized(ByVal token As Byte, ByVal body As TdsWriter)
        Dim b = body.ToArray()
        U8(token)
        U16(b.Length)
        Raw(b)
    End Sub

    Public Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
        Dim body As New TdsWriter
        body.U8(type)
        body.BVarChar(newValue)
        body.BVarChar(oldValue)
        Sized(&HE3, body)
    End Sub

    Public Sub CollationChange()
        Dim body As New TdsWriter
        body.U8(7)
        body.U8(Collation.Length)
        body.Raw(Collation)
        body.U8(0)
        Sized(&HE3, body)
    End Sub

    Public Sub LoginAck()
        Dim body As New TdsWriter
        body.U8(1)
        body.Raw({&H74, 0, 0, 4})
        body.BVarChar("Microsoft SQL Server")
        body.Raw({15, 0, 7, &HD0})
        Sized(&HAD, body)
    End Sub

    Public Sub [Error](ByVal number As Integer, ByVal severity As Integer, ByVal message As String)
        Dim body As New TdsWriter
        body.I32(number)
        body.U8(1)
        body.U8(severity)
        body.UsVarChar(message)
        body.BVarChar("standin")
        body.BVarChar("")
        body.I32(1)
        Sized(&HAA, body)
    End Sub

    ''' <summary>DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF).</summary>
    Public Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal curCmd As Integer, ByVal rows As Long)
        U8(token)
        U16(status)
        U16(curCmd)
        U64(rows)
    End Sub

    ''' <summary>
    ''' Each column is sent with user type 0, flagged nullable, and every NVarChar column as 8000
    ''' bytes, whatever the real column is; SQL Server reports each column's own nullability and
    ''' declared length.
    ''' </summary>
    Public Sub ColumnMetadata(ByVal names As IList(Of String), ByVal kinds As IList(Of ColumnKind))
        U8(&H81)
        U16(names.Count)
        For i As Integer = 0 To names.Count - 1
            I32(0)
            U16(1)
            Select Case kinds(i)
                Case ColumnKind.Int : U8(&H26) : U8(4)
                Case ColumnKind.BigInt : U8(&H26) : U8(8)
                Case ColumnKind.Float : U8(&H6D) : U8(8)
                Case ColumnKind.Bit : U8(&H68) : U8(1)
                Case ColumnKind.DateTime : U8(&H6F) : U8(8)
                Case Else : U8(&HE7) : U16(8000) : Raw(Collation)
            End Select
            BVarChar(names(i))
        Next
    End Sub

    Public Sub Row(ByVal values As Object(), ByVal kinds As IList(Of ColumnKind))
        U8(&HD1)
        For i As Integer = 0 To values.Length - 1
            Dim v = values(i)
            Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
            Select Case kinds(i)
                Case ColumnKind.Int
                    If isNull Then U8(0) Else U8(4) : I32(Convert.ToInt32(v))
                Case ColumnKind.BigInt
                    If isNull Then U8(0) Else U8(8) : U64(Convert.ToInt64(v))
                Case ColumnKind.Float
                    If isNull Then U8(0) Else U8(8) : Raw(BitConverter.GetBytes(Convert.ToDouble(v)))
                Case ColumnKind.Bit
                    If isNull Then U8(0) Else U8(1) : U8(If(Convert.ToBoolean(v), 1, 0))
                Case ColumnKind.DateTime
                    If isNull Then
                        U8(0)
                    Else
                        Dim d As Date = If(TypeOf v Is Date, v, Dialect.ParseStored(v.ToString()))
                        U8(8)
                        I32(CInt((d.Date - New Date(1900, 1, 1)).TotalDays))
                        I32(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                    End If
                Case Else
                    If isNull Then
                        U16(&HFFFF)
                    Else
                        Dim s = If(TypeOf v Is Date, Dialect.ToStored(v), v.ToString())
                        If s.Length > 4000 Then s = s.Substring(0, 4000)
                        U16(s.Length * 2)
                        Raw(Encoding.Unicode.GetBytes(s))
                    End If
            End Select
        Next
    End Sub
End Class
