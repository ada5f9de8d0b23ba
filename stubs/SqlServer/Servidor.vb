' Stand-in for Microsoft SQL Server, the database server of the program (module Datos talks to it through
' System.Data.SqlClient). It listens on 127.0.0.1, speaks the TDS protocol that SqlClient uses (Mono's
' and .NET's), and hands every statement to MariaDB through MySqlConnector, rewritten from T-SQL into
' MariaDB's dialect (Traduce.vb, Lote.vb). What it can't run comes back as an SQL error.
'
' Start:   dotnet SqlServer.dll [port] [--mariadb host:port] [--licencias]
'          port defaults to 1433; MariaDB to 127.0.0.1:3306 (or the environment variable PRINEREX_MARIADB).
' Logins:  SQL authentication only. The login (User ID / Password) is the MariaDB account, so MariaDB needs
'          a user with the name and password in the program's connection settings, e.g. for sa / x:
'            CREATE USER 'sa'@'localhost' IDENTIFIED BY 'x'; GRANT ALL PRIVILEGES ON *.* TO 'sa'@'localhost';
'          The login's catalog (Initial Catalog) and USE pick the MariaDB database of the same name; an
'          empty catalog or master means no database (the server level).
' MariaDB: comparisons as SQL Server's Modern_Spanish_CI_AS (case-insensitive, trailing blanks ignored)
'          need the server started with
'            lower_case_table_names=1  character_set_server=utf8mb4  collation_server=utf8mb4_uca1400_spanish_as_ci
'          Each session sets its own sql_mode and connection collation (Lote.vb, Ejecutor.Abre).

Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Servidor
    Public MariaDbServidor As String = "127.0.0.1"
    Public MariaDbPuerto As Integer = 3306
    ' --licencias: the stand-in of the program's licence server, which refuses every login (so no
    ' licence and no daily key is ever granted, whatever the databases hold).
    Public Licencias As Boolean

    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim Puerto = 1433
        Dim Destino = If(Environment.GetEnvironmentVariable("PRINEREX_MARIADB"), "127.0.0.1:3306")
        Dim i = 0
        While i < args.Length
            If args(i) = "--mariadb" AndAlso i + 1 < args.Length Then
                i += 1
                Destino = args(i)
            ElseIf args(i) = "--licencias" Then
                Licencias = True
            Else
                Puerto = CInt(args(i))
            End If
            i += 1
        End While
        Dim Partes = Destino.Split(":"c)
        MariaDbServidor = Partes(0)
        If Partes.Length > 1 Then MariaDbPuerto = CInt(Partes(1))

        Dim Escucha As New TcpListener(IPAddress.Loopback, Puerto)
        Escucha.Start()
        Console.WriteLine("SQL Server (sustituto) en 127.0.0.1:" & Puerto & ", MariaDB en " & MariaDbServidor & ":" & MariaDbPuerto)
        Do
            Dim S As New Sesion(Escucha.AcceptTcpClient())
            Dim Hilo As New Thread(AddressOf S.Atiende) With {.IsBackground = True}
            Hilo.Start()
        Loop
    End Sub
End Module

' One client connection. A reader thread takes the client's messages (so that an attention can stop
' the statement that runs); this thread answers them in order.
Friend Class Sesion
    Private Class Mensaje
        Public Tipo As Byte
        Public Estado As Byte
        Public Datos As Byte()
    End Class

    Private Const PRELOGIN As Byte = &H12, LOGIN7 As Byte = &H10, SQLBATCH As Byte = 1, RPC As Byte = 3
    Private Const ATENCION As Byte = 6, TRANSACCION As Byte = &HE

    Private ReadOnly Cliente As TcpClient
    Private ReadOnly Red As NetworkStream
    Private ReadOnly Cola As New BlockingCollection(Of Mensaje)
    Private ReadOnly E As New Ejecutor
    Private TamPaquete As Integer = 4096
    Private Ocupado As Boolean
    Private Atendida As Boolean         ' an attention came while a request ran

    Sub New(c As TcpClient)
        Cliente = c
        Cliente.NoDelay = True
        Red = c.GetStream()
    End Sub

    Sub Atiende()
        Try
            Dim Lectora As New Thread(AddressOf Lee) With {.IsBackground = True}
            Lectora.Start()
            For Each M In Cola.GetConsumingEnumerable()
                Dim Datos = If(M.Tipo = ATENCION, Nothing, Procesa(M))
                Dim Cancelada As Boolean
                SyncLock Me
                    Ocupado = False
                    Cancelada = Atendida OrElse M.Tipo = ATENCION
                    Atendida = False
                    E.FinPeticion()
                End SyncLock
                If Cancelada Then
                    Dim R As New Respuesta
                    R.Done(Respuesta.DONE_ATTN, 0, 0)
                    Datos = R.Bytes()
                End If
                If Datos IsNot Nothing Then Envia(Datos)
            Next
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            ' the client went away
        Catch ex As Exception
            Console.WriteLine("Conexión cerrada por un error del servidor sustituto: " & ex.ToString())
        Finally
            E.Cierra()
            Cliente.Close()
        End Try
    End Sub

    Private Sub Lee()
        Try
            Do
                Dim M = LeeMensaje()
                If M Is Nothing Then Exit Do
                SyncLock Me
                    If M.Tipo = ATENCION AndAlso Ocupado Then
                        Atendida = True
                        E.Cancela()
                    Else
                        Ocupado = M.Tipo <> ATENCION
                        Cola.Add(M)
                    End If
                End SyncLock
            Loop
        Catch ex As Exception
        Finally
            Cola.CompleteAdding()
            E.Cancela()
        End Try
    End Sub

    ' A whole message: packets up to the one marked end of message.
    Private Function LeeMensaje() As Mensaje
        Dim M As Mensaje = Nothing
        Dim Ms As New MemoryStream
        Dim Cabecera(7) As Byte
        Do
            If Not LeeExacto(Cabecera, 8) Then Return Nothing
            Dim Largo = Cabecera(2) * 256 + Cabecera(3) - 8
            Dim Datos(Largo - 1) As Byte
            If Not LeeExacto(Datos, Largo) Then Return Nothing
            If M Is Nothing Then M = New Mensaje With {.Tipo = Cabecera(0), .Estado = Cabecera(1)}
            Ms.Write(Datos, 0, Largo)
            If (Cabecera(1) And 1) <> 0 Then Exit Do
        Loop
        M.Datos = Ms.ToArray()
        Return M
    End Function

    Private Function LeeExacto(b As Byte(), n As Integer) As Boolean
        Dim Pos = 0
        While Pos < n
            Dim k = Red.Read(b, Pos, n - Pos)
            If k <= 0 Then Return False
            Pos += k
        End While
        Return True
    End Function

    ' A reply (packet type 4), cut into packets of the agreed size.
    Private Sub Envia(datos As Byte())
        Dim Max = TamPaquete - 8
        Dim Pos = 0
        Dim Id = 1
        Do
            Dim n = Math.Min(Max, datos.Length - Pos)
            Dim Ultimo = Pos + n >= datos.Length
            Dim Cabecera As Byte() = {4, CByte(If(Ultimo, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(Id And 255), 0}
            Red.Write(Cabecera, 0, 8)
            Red.Write(datos, Pos, n)
            Pos += n
            Id += 1
            If Ultimo Then Exit Do
        Loop
    End Sub

    Private Function Procesa(M As Mensaje) As Byte()
        Select Case M.Tipo
            Case PRELOGIN : Return RespuestaPrelogin()
            Case LOGIN7 : Return Login(M.Datos)
        End Select
        Dim R As New Respuesta With {.EnProc = M.Tipo = RPC}
        E.R = R
        Dim L As New Lector(M.Datos)
        Try
            If (M.Estado And &H18) <> 0 Then E.Reinicia()        ' RESETCONNECTION on a pooled connection
            Select Case M.Tipo
                Case SQLBATCH
                    L.SaltaCabeceras()
                    E.EjecutaLote(Encoding.Unicode.GetString(M.Datos, L.Pos, M.Datos.Length - L.Pos))
                    R.Done(If(E.Transacciones > 0, Respuesta.DONE_INXACT, 0), 0, 0)
                Case RPC
                    L.SaltaCabeceras()
                    Dim Largo = L.U16()
                    Dim Nombre = If(Largo = &HFFFF, If(L.U16() = 10, "sp_executesql", "?"), L.Ucs2(Largo))
                    L.U16()
                    Dim Ps As New List(Of Parametro)
                    While Not L.Fin AndAlso L.Datos(L.Pos) <> &H80 AndAlso L.Datos(L.Pos) <> &HFF
                        Dim P As New Parametro With {.Nombre = L.BVarchar()}
                        P.Salida = (L.Byte1() And 1) <> 0
                        P.Tipo = TipoTds.Lee(L)
                        P.Valor = P.Tipo.LeeValor(L)
                        Ps.Add(P)
                    End While
                    If Nombre = "?" Then Throw New ErrorSql(50000, "Este servidor solo admite sp_executesql entre los procedimientos por número.")
                    E.EjecutaRpc(Nombre, Ps)
                    R.Done(0, 0, 0, &HFE)
                Case TRANSACCION
                    L.SaltaCabeceras()
                    Select Case L.U16()
                        Case 5
                            Dim Nivel = L.Byte1()
                            E.Empieza(Nivel)
                        Case 7
                            E.Confirma()
                        Case 8
                            E.Deshace(L.BVarchar())
                        Case Else
                            Throw New ErrorSql(50000, "Petición de transacción no admitida por este servidor.")
                    End Select
                    R.Done(0, 0, 0)
                Case Else
                    Throw New ErrorSql(50000, "Mensaje TDS de tipo " & M.Tipo & " no admitido.")
            End Select
        Catch ex As Cancelacion
        Catch ex As ErrorSql
            R.ErrorTds(ex.Numero, ex.Clase, ex.Message)
            If ex.Extra IsNot Nothing Then R.ErrorTds(3621, 0, ex.Extra)
            R.Done(Respuesta.DONE_ERROR, 0, 0, If(M.Tipo = RPC, CByte(&HFE), CByte(&HFD)))
        Catch ex As Exception
            R.ErrorTds(50000, 16, "Error del servidor sustituto: " & ex.Message)
            R.Done(Respuesta.DONE_ERROR, 0, 0, If(M.Tipo = RPC, CByte(&HFE), CByte(&HFD)))
        End Try
        Return R.Bytes()
    End Function

    ' PRELOGIN: version 11.0, no encryption (the client then sends its login in the clear), no MARS.
    Private Function RespuestaPrelogin() As Byte()
        Dim Opciones = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim Ms As New MemoryStream
        Dim Pos = Opciones.Length * 5 + 1
        For k = 0 To Opciones.Length - 1
            Ms.Write({CByte(k), CByte(Pos >> 8), CByte(Pos And 255), 0, CByte(Opciones(k).Length)}, 0, 5)
            Pos += Opciones(k).Length
        Next
        Ms.WriteByte(&HFF)
        For Each o In Opciones
            Ms.Write(o, 0, o.Length)
        Next
        Return Ms.ToArray()
    End Function

    ' LOGIN7: SQL authentication against MariaDB, then LOGINACK and the session's settings.
    Private Function Login(d As Byte()) As Byte()
        Dim Campo = Function(pos As Integer) Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, pos), 2 * BitConverter.ToUInt16(d, pos + 2))
        Dim Paquete = CInt(BitConverter.ToUInt32(d, 8))
        Dim ClaveCifrada = New Byte(2 * BitConverter.ToUInt16(d, 46) - 1) {}
        Array.Copy(d, BitConverter.ToUInt16(d, 44), ClaveCifrada, 0, ClaveCifrada.Length)
        For k = 0 To ClaveCifrada.Length - 1
            Dim b = ClaveCifrada(k) Xor &HA5
            ClaveCifrada(k) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        E.Equipo = Campo(36)
        E.Aplicacion = Campo(48)
        Dim Base = Campo(68)
        Dim R As New Respuesta
        If BitConverter.ToUInt16(d, 80) > 0 Then
            R.ErrorTds(18452, 14, "Error de inicio de sesión. El inicio de sesión procede de un dominio que no es de confianza. Este servidor solo admite autenticación de SQL Server.")
            R.Done(Respuesta.DONE_ERROR, 0, 0)
            Return R.Bytes()
        End If
        Dim Fallo = If(Licencias, New ErrorSql(18456, "Error de inicio de sesión del usuario '" & Campo(40) & "'.", 14), E.Conecta(Campo(40), Encoding.Unicode.GetString(ClaveCifrada), Base))
        If Fallo IsNot Nothing Then
            R.ErrorTds(Fallo.Numero, Fallo.Clase, Fallo.Message)
            R.Done(Respuesta.DONE_ERROR, 0, 0)
            Return R.Bytes()
        End If
        If Paquete < 512 OrElse Paquete > 32767 Then Paquete = 4096
        R.EnvChange(1, E.Base, "master")
        R.EnvChangeBytes(7, TipoTds.ColacionServidor, {})
        R.EnvChange(2, "Español", "us_english")
        R.LoginAck()
        R.EnvChange(4, Paquete.ToString(), "4096")
        R.Done(0, 0, 0)
        Envia(R.Bytes())
        TamPaquete = Paquete
        Return Nothing          ' sent already, in packets of the old size
    End Function
End Class
