' Stand-in for the weighing scale on the network that the weighing screens read (Get_Peso in
' src/Comun_Publico.Copia_Automatica_Y_Peso.vb through Lee_Peso_TCPIP, src/ComTcpiP.vb, when the company's parameters say
' PESAJE = T, PESAJEPAR = its address, PESAJECOM = its port); a device that can't be had here. Usage:
'   Bascula <port> <folder>      (listens on 127.0.0.1)
' The weight on its plate is the number (kilos, with a decimal point) of <folder>/PESO.TXT; no file,
' nothing on the plate. The program asks nothing: each connection gets the scale's line, as
' "ST,GS,+   1.250kg" and CR LF, and is closed.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module Bascula

    Public Sub Main(Argumentos() As String)
        Dim Plato As String = Path.Combine(Argumentos(1), "PESO.TXT")
        Directory.CreateDirectory(Argumentos(1))
        Dim Escucha As New TcpListener(IPAddress.Loopback, CInt(Argumentos(0)))
        Escucha.Start()
        Do
            Using Cliente As TcpClient = Escucha.AcceptTcpClient()
                Try
                    Dim Peso As Double = 0
                    If File.Exists(Plato) Then Peso = Double.Parse(File.ReadAllText(Plato).Trim(), CultureInfo.InvariantCulture)
                    Dim Linea() As Byte = Encoding.ASCII.GetBytes("ST,GS," & If(Peso < 0, "-", "+") & Math.Abs(Peso).ToString("0.000", CultureInfo.InvariantCulture).PadLeft(8) & "kg" & vbCrLf)
                    Cliente.GetStream().Write(Linea, 0, Linea.Length)
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is FormatException
                    Console.Error.WriteLine("Bascula: " & ex.Message)
                End Try
            End Using
        Loop
    End Sub

End Module
