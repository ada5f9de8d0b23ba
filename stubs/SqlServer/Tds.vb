' Part of the SQL Server stand-in (see Servidor.vb): the TDS pieces. Lector reads a client request,
' TipoTds reads and writes one TDS data type (TYPE_INFO and values), Respuesta writes the reply tokens.

Imports System.IO
Imports System.Numerics
Imports System.Text

Friend Class Lector
    Public Datos As Byte()
    Public Pos As Integer

    Sub New(d As Byte(), Optional p As Integer = 0)
        Datos = d
        Pos = p
    End Sub

    ReadOnly Property Fin As Boolean
        Get
            Return Pos >= Datos.Length
        End Get
    End Property

    Function Byte1() As Byte
        Pos += 1
        Return Datos(Pos - 1)
    End Function

    Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Datos, Pos - 2)
    End Function

    Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Datos, Pos - 4)
    End Function

    Function U32() As UInteger
        Pos += 4
        Return BitConverter.ToUInt32(Datos, Pos - 4)
    End Function

    Function U64() As ULong
        Pos += 8
        Return BitConverter.ToUInt64(Datos, Pos - 8)
    End Function

    Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Datos, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    Function Ucs2(caracteres As Integer) As String
        Pos += caracteres * 2
        Return Encoding.Unicode.GetString(Datos, Pos - caracteres * 2, caracteres * 2)
    End Function

    Function BVarchar() As String
        Return Ucs2(Byte1())
    End Function

    Function UsVarchar() As String
        Return Ucs2(U16())
    End Function

    ' ALL_HEADERS (transaction descriptor and the like) come first in batches, RPCs and TM requests.
    Sub SaltaCabeceras()
        Dim Total = BitConverter.ToInt32(Datos, Pos)
        Pos += Total
    End Sub

    ' A PLP value (a MAX type): total length, then chunks until a zero-length one.
    Function Plp() As Byte()
        Dim Total = U64()
        If Total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim Ms As New MemoryStream
        Do
            Dim Trozo = CInt(U32())
            If Trozo = 0 Then Exit Do
            Ms.Write(Datos, Pos, Trozo)
            Pos += Trozo
        Loop
        Return Ms.ToArray()
    End Function
End Class

' One TDS data type. Codigo is the TDS type byte; Largo the length byte or maximum length (-1 for MAX,
' sent as PLP); Precision and Escala for decimals; Colacion (5 bytes) for character types.
Friend Class TipoTds
    Public Const INTN As Byte = &H26, BITN As Byte = &H68, FLTN As Byte = &H6D, DECIMALN As Byte = &H6A
    Public Const NUMERICN As Byte = &H6C, MONEYN As Byte = &H6E, DATETIMN As Byte = &H6F
    Public Const NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF, BIGVARCHR As Byte = &HA7, BIGCHAR As Byte = &HAF
    Public Const BIGVARBIN As Byte = &HA5, BIGBINARY As Byte = &HAD, IMAGE As Byte = &H22, TEXT As Byte = &H23
    Public Const NTEXT As Byte = &H63, GUID As Byte = &H24, DATEN As Byte = &H28, NULO As Byte = &H1F

    ' Modern_Spanish_CI_AS: LCID 0x0C0A (code page 1252), ignore case, kana and width.
    Public Shared ReadOnly ColacionServidor As Byte() = {&HA, &HC, &HD0, 0, 0}
    Public Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

    Public Codigo As Byte
    Public Largo As Integer
    Public Precision As Byte
    Public Escala As Byte
    ''' <summary>
    ''' Character types made here rather than read from a request always carry this fixed
    ''' Modern_Spanish_CI_AS collation, while SQL Server reports each column's own collation.
    ''' </summary>
    Public Colacion As Byte() = ColacionServidor

    Sub New(c As Byte, l As Integer, Optional p As Byte = 0, Optional e As Byte = 0)
        Codigo = c
        Largo = l
        Precision = p
        Escala = e
    End Sub

    ' Fixed-length types: their length goes without a TYPE_INFO length byte.
    Private Shared Function LargoFijo(c As Byte) As Integer
        Select Case c
            Case &H30, &H32 : Return 1               ' INT1, BIT
            Case &H34 : Return 2                     ' INT2
            Case &H38, &H3A, &H3B, &H7A : Return 4   ' INT4, DATETIM4, FLT4, MONEY4
            Case &H3C, &H3D, &H3E, &H7F : Return 8   ' MONEY, DATETIME, FLT8, INT8
            Case NULO : Return 0
        End Select
        Return -2
    End Function

    Shared Function Lee(l As Lector) As TipoTds
        Dim c = l.Byte1()
        Dim Fijo = LargoFijo(c)
        If Fijo >= 0 Then Return New TipoTds(c, Fijo)
        Select Case c
            Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUID
                Return New TipoTds(c, l.Byte1())
            Case DECIMALN, NUMERICN
                Dim n = l.Byte1()
                Dim p = l.Byte1()
                Return New TipoTds(c, n, p, l.Byte1())
            Case DATEN
                Return New TipoTds(c, 3)
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR
                Dim n = l.U16()
                Dim t As New TipoTds(c, If(n = &HFFFF, -1, n))
                t.Colacion = l.Bytes(5)
                Return t
            Case BIGVARBIN, BIGBINARY
                Dim n = l.U16()
                Return New TipoTds(c, If(n = &HFFFF, -1, n))
            Case TEXT, NTEXT
                Dim t As New TipoTds(c, l.I32())
                t.Colacion = l.Bytes(5)
                Return t
            Case IMAGE
                Return New TipoTds(c, l.I32())
        End Select
        ' Any other type code, such as those of datetime2, time, datetimeoffset, xml or a
        ' table-valued parameter, ends the request with error 50000 in this stub, while SQL Server
        ' accepts such parameters.
        Throw New ErrorSql(50000, "Tipo de datos TDS 0x" & c.ToString("X2") & " no admitido por este servidor.")
    End Function

    Private ReadOnly Property EsTexto As Boolean
        Get
            Return Codigo = NVARCHAR OrElse Codigo = NCHAR OrElse Codigo = BIGVARCHR OrElse Codigo = BIGCHAR OrElse Codigo = TEXT OrElse Codigo = NTEXT
        End Get
    End Property

    Private Function Cadena(b As Byte()) As String
        If Codigo = NVARCHAR OrElse Codigo = NCHAR OrElse Codigo = NTEXT Then Return Encoding.Unicode.GetString(b)
        Return Ansi.GetString(b)
    End Function

    ' A value of this type (DBNull for NULL).
    Function LeeValor(l As Lector) As Object
        Dim Fijo = LargoFijo(Codigo)
        Dim n As Integer
        If Fijo >= 0 Then
            n = Fijo
            If Codigo = NULO Then Return DBNull.Value
        Else
            Select Case Codigo
                Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR, BIGVARBIN, BIGBINARY
                    Dim b As Byte()
                    If Largo = -1 Then
                        b = l.Plp()
                    Else
                        Dim m = l.U16()
                        b = If(m = &HFFFF, Nothing, l.Bytes(m))
                    End If
                    If b Is Nothing Then Return DBNull.Value
                    Return If(EsTexto, CObj(Cadena(b)), b)
                Case TEXT, NTEXT, IMAGE
                    Dim m = l.I32()
                    If m = -1 Then Return DBNull.Value
                    Dim b = l.Bytes(m)
                    Return If(EsTexto, CObj(Cadena(b)), b)
                Case DATEN
                    n = l.Byte1()
                    If n = 0 Then Return DBNull.Value
                    Dim d = l.Bytes(3)
                    Return New DateTime(1, 1, 1).AddDays(d(0) + d(1) * 256 + d(2) * 65536)
            End Select
            n = l.Byte1()
            If n = 0 Then Return DBNull.Value
        End If
        Select Case Codigo
            Case INTN, &H30, &H34, &H38, &H7F
                Select Case n
                    Case 1 : Return l.Byte1()
                    Case 2 : Return BitConverter.ToInt16(l.Bytes(2), 0)
                    Case 4 : Return l.I32()
                    Case Else : Return BitConverter.ToInt64(l.Bytes(8), 0)
                End Select
            Case BITN, &H32
                Return l.Byte1() <> 0
            Case FLTN, &H3B, &H3E
                If n = 4 Then Return BitConverter.ToSingle(l.Bytes(4), 0)
                Return BitConverter.ToDouble(l.Bytes(8), 0)
            Case MONEYN, &H3C, &H7A
                If n = 4 Then Return CDec(l.I32()) / 10000D
                Dim Alto = CLng(l.I32())
                Return CDec((Alto << 32) Or CLng(l.U32())) / 10000D
            Case DATETIMN, &H3A, &H3D
                If n = 4 Then
                    Dim Dias = l.U16()
                    Return New DateTime(1900, 1, 1).AddDays(Dias).AddMinutes(l.U16())
                End If
                Dim D = l.I32()
                Return New DateTime(1900, 1, 1).AddDays(D).AddMilliseconds(Math.Round(l.U32() / 0.3))
            Case DECIMALN, NUMERICN
                Dim Signo = l.Byte1()
                Dim B(15) As Byte
                Array.Copy(l.Bytes(n - 1), B, n - 1)
                Return New Decimal(BitConverter.ToInt32(B, 0), BitConverter.ToInt32(B, 4), BitConverter.ToInt32(B, 8), Signo = 0, Escala)
            Case GUID
                Return New Guid(l.Bytes(16)).ToString()
        End Select
        Throw New ErrorSql(50000, "Tipo de datos TDS 0x" & Codigo.ToString("X2") & " no admitido por este servidor.")
    End Function

    ' TYPE_INFO, for COLMETADATA and RETURNVALUE.
    Sub Escribe(w As BinaryWriter)
        w.Write(Codigo)
        Select Case Codigo
            Case INTN, BITN, FLTN, MONEYN, DATETIMN
                w.Write(CByte(Largo))
            Case DECIMALN, NUMERICN
                w.Write(CByte(Largo))
                w.Write(Precision)
                w.Write(Escala)
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR
                w.Write(CUShort(If(Largo = -1, &HFFFF, Largo)))
                w.Write(Colacion)
            Case BIGVARBIN, BIGBINARY
                w.Write(CUShort(If(Largo = -1, &HFFFF, Largo)))
            Case Else
                ' Result columns of any type not listed above, date included, fail here with error
                ' 50000, while SQL Server also sends date, time, datetime2, xml and other types in
                ' replies.
                Throw New ErrorSql(50000, "Tipo de datos TDS 0x" & Codigo.ToString("X2") & " no admitido en una respuesta.")
        End Select
    End Sub

    Sub EscribeValor(w As BinaryWriter, v As Object)
        Dim Nulo = v Is Nothing OrElse IsDBNull(v)
        Select Case Codigo
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR, BIGVARBIN, BIGBINARY
                Dim b As Byte() = Nothing
                If Not Nulo Then
                    If TypeOf v Is Byte() Then
                        b = DirectCast(v, Byte())
                    ElseIf Codigo = NVARCHAR OrElse Codigo = NCHAR Then
                        b = Encoding.Unicode.GetBytes(Texto(v))
                    Else
                        b = Ansi.GetBytes(Texto(v))
                    End If
                End If
                If Largo = -1 Then
                    If b Is Nothing Then
                        w.Write(&HFFFFFFFFFFFFFFFFUL)
                    Else
                        w.Write(CULng(b.Length))
                        If b.Length > 0 Then
                            w.Write(b.Length)
                            w.Write(b)
                        End If
                        w.Write(0)
                    End If
                ElseIf b Is Nothing Then
                    w.Write(CUShort(&HFFFF))
                Else
                    w.Write(CUShort(b.Length))
                    w.Write(b)
                End If
                Return
        End Select
        If Nulo Then
            w.Write(CByte(0))
            Return
        End If
        Select Case Codigo
            Case INTN
                w.Write(CByte(Largo))
                Select Case Largo
                    Case 1 : w.Write(Convert.ToByte(v))
                    Case 2 : w.Write(Convert.ToInt16(v))
                    Case 4 : w.Write(Convert.ToInt32(v))
                    Case Else : w.Write(Convert.ToInt64(v))
                End Select
            Case BITN
                w.Write(CByte(1))
                w.Write(CByte(If(Convert.ToBoolean(If(TypeOf v Is String, Val(v), v)), 1, 0)))
            Case FLTN
                w.Write(CByte(Largo))
                If Largo = 4 Then w.Write(Convert.ToSingle(v)) Else w.Write(Convert.ToDouble(v))
            Case MONEYN
                Dim m = CLng(Decimal.Round(Convert.ToDecimal(v) * 10000D))
                w.Write(CByte(Largo))
                If Largo = 4 Then
                    w.Write(CInt(m))
                Else
                    w.Write(CInt(m >> 32))
                    w.Write(CInt(m And &HFFFFFFFFL))
                End If
            Case DATETIMN
                Dim d = If(TypeOf v Is DateTime, DirectCast(v, DateTime), DateTime.Parse(Texto(v), Globalization.CultureInfo.InvariantCulture))
                Dim Dias = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                w.Write(CByte(Largo))
                If Largo = 4 Then
                    w.Write(CUShort(Dias))
                    w.Write(CUShort(Math.Round(d.TimeOfDay.TotalMinutes)))
                Else
                    Dim Tics = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                    If Tics >= 25920000 Then
                        Dias += 1
                        Tics = 0
                    End If
                    w.Write(Dias)
                    w.Write(CUInt(Tics))
                End If
            Case DECIMALN, NUMERICN
                Dim d = Decimal.Round(Convert.ToDecimal(v, Globalization.CultureInfo.InvariantCulture), Math.Min(CInt(Escala), 28))
                Dim Bits = Decimal.GetBits(d)
                Dim Mag = New BigInteger(Bits(0) And &HFFFFFFFFL) + (New BigInteger(Bits(1) And &HFFFFFFFFL) << 32) + (New BigInteger(Bits(2) And &HFFFFFFFFL) << 64)
                Mag *= BigInteger.Pow(10, Escala - ((Bits(3) >> 16) And &HFF))
                Dim b = Mag.ToByteArray()
                If b.Length > Largo - 1 AndAlso b(b.Length - 1) <> 0 Then
                    Throw New ErrorSql(8115, "Error de desbordamiento aritmético al convertir numeric al tipo de datos numeric.")
                End If
                w.Write(CByte(Largo))
                w.Write(CByte(If(d < 0, 0, 1)))
                Dim Relleno(Largo - 2) As Byte
                Array.Copy(b, Relleno, Math.Min(b.Length, Largo - 1))
                w.Write(Relleno)
        End Select
    End Sub

    Private Shared Function Texto(v As Object) As String
        If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff")
        Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
    End Function

    ' The TDS length of a DECIMALN with this precision.
    Shared Function LargoDecimal(p As Integer) As Integer
        Return If(p <= 9, 5, If(p <= 19, 9, If(p <= 28, 13, 17)))
    End Function
End Class

' A reply under construction: the tokens go into a memory stream, sent whole by the session.
Friend Class Respuesta
    Public Const DONE_MORE As Integer = 1, DONE_ERROR As Integer = 2, DONE_INXACT As Integer = 4
    Public Const DONE_COUNT As Integer = &H10, DONE_ATTN As Integer = &H20
    Public Const CMD_SELECT As Integer = &HC1, CMD_INSERT As Integer = &HC3, CMD_DELETE As Integer = &HC4, CMD_UPDATE As Integer = &HC5

    Public Ms As New MemoryStream
    Public W As New BinaryWriter(Ms, Encoding.Unicode)
    Public EnProc As Boolean            ' inside an RPC: DONEINPROC for each statement

    Sub Done(estado As Integer, comando As Integer, filas As Long, Optional token As Byte = &HFD)
        W.Write(token)
        W.Write(CUShort(estado))
        W.Write(CUShort(comando))
        W.Write(CULng(Math.Max(filas, 0)))
    End Sub

    ' The end of one statement inside a batch or RPC.
    Sub FinSentencia(comando As Integer, filas As Long, cuenta As Boolean)
        Done(DONE_MORE Or If(cuenta, DONE_COUNT, 0), comando, filas, If(EnProc, CByte(&HFF), CByte(&HFD)))
    End Sub

    Private Sub BVarchar(s As String)
        W.Write(CByte(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub ErrorTds(numero As Integer, clase As Integer, mensaje As String, Optional estado As Integer = 1)
        If mensaje.Length > 4000 Then mensaje = mensaje.Substring(0, 4000)
        Dim Cuerpo As New MemoryStream
        Dim B As New BinaryWriter(Cuerpo)
        B.Write(numero)
        B.Write(CByte(estado))
        B.Write(CByte(clase))
        B.Write(CUShort(mensaje.Length))
        B.Write(Encoding.Unicode.GetBytes(mensaje))
        Dim Servidor = Environment.MachineName
        B.Write(CByte(Servidor.Length))
        B.Write(Encoding.Unicode.GetBytes(Servidor))
        ' In this stub the procedure name is always empty and the line number always 1, whereas
        ' SQL Server reports the procedure that raised the error and the line within the batch.
        B.Write(CByte(0))
        B.Write(1)
        W.Write(If(clase > 10, CByte(&HAA), CByte(&HAB)))
        W.Write(CUShort(Cuerpo.Length))
        W.Write(Cuerpo.ToArray())
    End Sub

    Sub EnvChange(tipo As Byte, nuevo As String, viejo As String)
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + 2 * (nuevo.Length + viejo.Length)))
        W.Write(tipo)
        BVarchar(nuevo)
        BVarchar(viejo)
    End Sub

    Sub EnvChangeBytes(tipo As Byte, nuevo As Byte(), viejo As Byte())
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + nuevo.Length + viejo.Length))
        W.Write(tipo)
        W.Write(CByte(nuevo.Length))
        W.Write(nuevo)
        W.Write(CByte(viejo.Length))
        W.Write(viejo)
    End Sub

    ' LOGINACK for TDS 7.4, server version 11.0.
    Sub LoginAck()
        ' Always acknowledges TDS 7.4 and version 11.0, whatever the client asked for, while SQL
        ' Server answers with its own version and the TDS version it agrees with the client.
        Dim Nombre = "Microsoft SQL Server"
        W.Write(CByte(&HAD))
        W.Write(CUShort(1 + 4 + 1 + 2 * Nombre.Length + 4))
        W.Write(CByte(1))
        W.Write(New Byte() {&H74, 0, 0, 4})
        BVarchar(Nombre)
        W.Write(New Byte() {11, 0, 0, 0})
    End Sub

    Sub Columnas(tipos As TipoTds(), nombres As String())
        W.Write(CByte(&H81))
        W.Write(CUShort(tipos.Length))
        For i = 0 To tipos.Length - 1
            ' Every column is announced with user type 0 and as nullable, whatever the database
            ' says of it, while SQL Server sends each column's real nullability and flags.
            W.Write(0)                  ' user type
            W.Write(CUShort(1))         ' nullable
            tipos(i).Escribe(W)
            BVarchar(nombres(i))
        Next
    End Sub

    Sub Fila(tipos As TipoTds(), valores As Object())
        W.Write(CByte(&HD1))
        For i = 0 To tipos.Length - 1
            tipos(i).EscribeValor(W, valores(i))
        Next
    End Sub

    Sub ReturnStatus(v As Integer)
        W.Write(CByte(&H79))
        W.Write(v)
    End Sub

    Sub ReturnValue(ordinal As Integer, nombre As String, tipo As TipoTds, valor As Object)
        W.Write(CByte(&HAC))
        W.Write(CUShort(ordinal))
        BVarchar(nombre)
        W.Write(CByte(1))
        W.Write(0)
        W.Write(CUShort(1))
        tipo.Escribe(W)
        tipo.EscribeValor(W, valor)
    End Sub

    Function Bytes() As Byte()
        W.Flush()
        Return Ms.ToArray()
    End Function
End Class

' An error for the client: SQL Server's number and (Spanish) text.
Friend Class ErrorSql
    Inherits Exception
    Public Numero As Integer
    Public Clase As Integer
    Public Extra As String      ' a second, informational message (3621 after a constraint error)

    Sub New(n As Integer, mensaje As String, Optional c As Integer = 16, Optional extra As String = Nothing)
        MyBase.New(mensaje)
        Numero = n
        Clase = c
        Me.Extra = extra
    End Sub
End Class
