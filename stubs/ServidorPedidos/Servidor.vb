' Stand-in for the pharmacy wholesaler's order server that Pedido_Farmaceutico (src/JalmeraSockets.vb)
' sends its orders to; the wholesaler's servers can't be reached from here. Usage:
'   ServidorPedidos <port> <folder>      (listens on 127.0.0.1)
' It takes the records the program sends, one a line (0101 login, 1010 header, 1020 a line: EAN in
' characters 5-17 and quantity in 18-21, 1050 totals, 0199 end), serves each line from the stock of
' <folder>/EXISTENCIAS.TXT (lines "EAN;units", taken off as they are served; an EAN not listed has
' none) and, after 0199, answers one record 2015 a line for what it could not serve (EAN, then the
' units missing in 4 digits) and closes the connection, which ends the program's read. Each order
' received is kept in <folder>/PEDIDOS.TXT.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module Servidor

    Private Carpeta As String

    Public Sub Main(Argumentos() As String)
        Carpeta = Argumentos(1)
        Directory.CreateDirectory(Carpeta)
        Dim Escucha As New TcpListener(IPAddress.Loopback, CInt(Argumentos(0)))
        Escucha.Start()
        Do
            Using Cliente As TcpClient = Escucha.AcceptTcpClient()
                Try
                    Atiende(Cliente.GetStream())
                Catch ex As IOException
                    Console.Error.WriteLine("ServidorPedidos: " & ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub Atiende(Canal As NetworkStream)
        Dim Lector As New StreamReader(Canal, Encoding.ASCII)
        Dim Pedido As New StringBuilder
        Dim Faltas As New StringBuilder
        Dim Existencias As Dictionary(Of String, Integer) = Lee_Existencias()
        Dim Linea As String = Lector.ReadLine()
        Do While Linea IsNot Nothing
            Pedido.AppendLine(Linea)
            If Linea.StartsWith("1020") AndAlso Linea.Length >= 21 Then
                Dim Ean As String = Linea.Substring(4, 13)
                Dim Pedidas As Integer = CInt(Linea.Substring(17, 4))
                Dim Hay As Integer = 0
                Existencias.TryGetValue(Ean.Trim(), Hay)
                Dim Servidas As Integer = Math.Min(Hay, Pedidas)
                Existencias(Ean.Trim()) = Hay - Servidas
                If Servidas < Pedidas Then Faltas.Append("2015" & Ean & (Pedidas - Servidas).ToString("0000") & vbCrLf)
            End If
            If Linea.StartsWith("0199") Then Exit Do
            Linea = Lector.ReadLine()
        Loop
        File.AppendAllText(Path.Combine(Carpeta, "PEDIDOS.TXT"), Pedido.ToString())
        File.WriteAllLines(Path.Combine(Carpeta, "EXISTENCIAS.TXT"), Existencias.Select(Function(E) E.Key & ";" & E.Value))
        Dim Respuesta() As Byte = Encoding.ASCII.GetBytes(Faltas.ToString())
        Canal.Write(Respuesta, 0, Respuesta.Length)
    End Sub

    Private Function Lee_Existencias() As Dictionary(Of String, Integer)
        Dim Existencias As New Dictionary(Of String, Integer)
        Dim Fichero As String = Path.Combine(Carpeta, "EXISTENCIAS.TXT")
        If File.Exists(Fichero) Then
            For Each Linea As String In File.ReadAllLines(Fichero)
                Dim Partes() As String = Linea.Split(";"c)
                If Partes.Length = 2 Then Existencias(Partes(0).Trim()) = CInt(Partes(1))
            Next
        End If
        Return Existencias
    End Function

End Module
