' Stand-in for Microsoft SQL Server: speaks TDS on 127.0.0.1 and hands every call to MariaDB.
' This file holds the TDS encoding: the token writer for replies and the reader of RPC parameter values.

''' <summary>
''' A reply being built: TDS tokens written little-endian into memory, sent as packets by Session.
''' </summary>
Friend Class TdsWriter
    Inherits MemoryStream

    ''' <summary>SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, sort id 52 (code page 1252).</summary>
    Public Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    ''' <summary>End of the last complete token or row; an error drops what was written after it.</summary>
    Public Safe As Long

    Public Sub U8(ByVal v As Integer)
        WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub U16(ByVal v As Integer)
        U8(v) : U8(v >> 8)
    End Sub

    Public Sub I32(ByVal v As Integer)
        Write(BitConverter.GetBytes(v), 0, 4)
    End Sub

    Public Sub I64(ByVal v As Long)
        Write(BitConverter.GetBytes(v), 0, 8)
    End Sub

    ''' <summary>B_VARCHAR: a one-byte character count, then UCS-2.</summary>
    Public Sub BStr(ByVal s As String)
        U8(s.Length) : Write(Encoding.Unicode.GetBytes(s), 0, s.Length * 2)
    End Sub

    ''' <summary>US_VARCHAR: a two-byte character count, then UCS-2.</summary>
    Public Sub UStr(ByVal s As String)
        U16(s.Length) : Write(Encoding.Unicode.GetBytes(s), 0, s.Length * 2)
    End Sub

    ''' <summary>Starts a token whose two-byte length is filled in by Finish.</summary>
    Public Function Begin(ByVal token As Integer) As Long
        U8(token) : U16(0)
        Return Position
    End Function

    Public Sub Finish(ByVal start As Long)
        Dim e = Position
        Position = start - 2 : U16(CInt(e - start)) : Position = e
    End Sub

    Public Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
        Dim p = Begin(&HE3) : U8(type) : BStr(newValue) : BStr(oldValue) : Finish(p)
    End Sub

    ''' <summary>DONE (FD), DONEPROC (FE) or DONEINPROC (FF).</summary>
    Public Sub Done(ByVal token As Integer, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        U8(token) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Public Sub ErrorToken(ByVal number As Integer, ByVal severity As Integer, ByVal message As String, ByVal proc As String)
        Dim p = Begin(&HAA)
        I32(number) : U8(1) : U8(severity) : UStr(message) : BStr("") : BStr(proc) : I32(1)
        Finish(p)
    End Sub

    ''' <summary>COLMETADATA for a MariaDB result; fills the kind of each column for Value.</summary>
    Public Sub Columns(ByVal rd As MySqlConnector.MySqlDataReader, ByVal kind As Char(), ByVal prec As Integer(), ByVal scale As Integer())
        Dim schema = rd.GetColumnSchema()
        U8(&H81) : U16(rd.FieldCount)
        For i = 0 To rd.FieldCount - 1
            I32(0) : U16(1)   ' user type; flags: nullable
            Select Case Type.GetTypeCode(rd.GetFieldType(i))
                Case TypeCode.Boolean : kind(i) = "b"c : U8(&H68) : U8(1)
                Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32
                    kind(i) = "i"c : U8(&H26) : U8(4)
                Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64 : kind(i) = "l"c : U8(&H26) : U8(8)
                Case TypeCode.Decimal
                    kind(i) = "d"c
                    prec(i) = Math.Max(1, Math.Min(38, If(schema(i).NumericPrecision, 38)))
                    scale(i) = Math.Min(prec(i), If(schema(i).NumericScale, 0))
                    U8(&H6A) : U8(17) : U8(prec(i)) : U8(scale(i))
                Case TypeCode.Single, TypeCode.Double : kind(i) = "f"c : U8(&H6D) : U8(8)
                Case TypeCode.DateTime : kind(i) = "t"c : U8(&H6F) : U8(8)
                Case Else : kind(i) = "s"c : U8(&HE7) : U16(8000) : Write(Collation, 0, 5)
            End Select
            BStr(rd.GetName(i))
        Next
    End Sub

    ''' <summary>One column value of a ROW, in the type its COLMETADATA announced.</summary>
    Public Sub Value(ByVal kind As Char, ByVal v As Object, ByVal prec As Integer, ByVal scale As Integer)
        If v Is DBNull.Value Then
            If kind = "s"c Then U16(&HFFFF) Else U8(0)
            Return
        End If
        Select Case kind
            Case "b"c : U8(1) : U8(If(CBool(v), 1, 0))
            Case "i"c : U8(4) : I32(Convert.ToInt32(v))
            Case "l"c : U8(8) : I64(Convert.ToInt64(v))
            Case "d"c
                Dim d = SqlDecimal.ConvertToPrecScale(New SqlDecimal(CDec(v)), prec, scale)
                U8(17) : U8(If(d.IsPositive, 1, 0))
                For Each part In d.Data : I32(part) : Next
            Case "f"c : U8(8) : Write(BitConverter.GetBytes(Convert.ToDouble(v)), 0, 8)
            Case "t"c
                ' days since 1900-01-01, then the time of day in 1/300 seconds
                Dim t = CDate(v), days = (t.Date - New Date(1900, 1, 1)).Days
                Dim ticks = CLng(Math.Round(t.TimeOfDay.Ticks * 3 / 100000.0))
                If ticks >= 25920000 Then days += 1 : ticks = 0
                U8(8) : I32(days) : I32(CInt(ticks))
            Case Else
                Dim s = Convert.ToString(v, CultureInfo.InvariantCulture)
                If s.Length > 4000 Then s = s.Substring(0, 4000)
                U16(s.Length * 2) : Write(Encoding.Unicode.GetBytes(s), 0, s.Length * 2)
        End Select
    End Sub

End Class

Friend Module TdsReader

    Public ReadOnly Ansi As Encoding = CodePage1252()

    Private Function CodePage1252() As Encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return Encoding.GetEncoding(1252)
    End Function

    Public Function Chars(ByVal r As BinaryReader, ByVal count As Integer) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(count * 2))
    End Function

    ''' <summary>An RPC parameter value: its TYPE_INFO, then the value (DBNull for NULL).</summary>
    Public Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6E, &H6F, &H6D   ' INTN, BITN, MONEYN, DATETIMEN, FLTN
                r.ReadByte()
                Dim n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim b = r.ReadBytes(n)
                Select Case type
                    Case &H68 : Return b(0) <> 0
                    Case &H26 : Return If(n = 1, CLng(b(0)), If(n = 2, BitConverter.ToInt16(b, 0), If(n = 4, BitConverter.ToInt32(b, 0), BitConverter.ToInt64(b, 0))))
                    Case &H6E   ' money: high then low half of the value times 10000
                        If n = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                        Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
                    Case &H6F   ' datetime: days and 1/300 seconds; smalldatetime: days and minutes
                        If n = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddTicks(BitConverter.ToUInt32(b, 4) * 100000L \ 3)
                    Case Else : Return If(n = 4, BitConverter.ToSingle(b, 0), BitConverter.ToDouble(b, 0))
                End Select
            Case &H6A, &H6C   ' DECIMALN, NUMERICN
                r.ReadByte()
                Dim prec = r.ReadByte(), scale = r.ReadByte(), n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim b = r.ReadBytes(n), x(16) As Byte
                Array.Copy(b, x, n)
                Return New SqlDecimal(prec, scale, b(0) = 1, BitConverter.ToInt32(x, 1), BitConverter.ToInt32(x, 5), BitConverter.ToInt32(x, 9), BitConverter.ToInt32(x, 13)).Value
            Case &HA7, &HAF, &HE7, &HEF   ' BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
                Dim max = r.ReadUInt16(), b As Byte()
                r.ReadBytes(5)   ' collation
                If max = &HFFFF Then   ' (max) type: chunks after the total length
                    If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
                    Dim ms As New MemoryStream()
                    Do
                        Dim c = r.ReadInt32()
                        If c = 0 Then Exit Do
                        ms.Write(r.ReadBytes(c), 0, c)
                    Loop
                    b = ms.ToArray()
                Else
                    Dim n = r.ReadUInt16()
                    If n = &HFFFF Then Return DBNull.Value
                    b = r.ReadBytes(n)
                End If
                Return If(type >= &HE7, Encoding.Unicode, Ansi).GetString(b)
            Case Else
                Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported.")
        End Select
    End Function

End Module
