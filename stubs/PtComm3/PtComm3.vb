' Stand-in for ptcomm3.exe, the program that moves files between the PC and the hand-held terminal (a
' data collector on a serial port), a device that can't be had here. Called as src/ calls it
' (FR_MANT.Etiquetadora_EtxTC.vb, FR_MANT.Recoge_Det_Entradas.vb, FR_MANT.Capturador_Recoge_Entrega.vb,
' FR_MANT.Recoge_Sto_Recuento.vb, FR_MANT.Recoge_Mov_Xls_CLA.vb):
'     ptcomm3 [/exit] /comport:N /ptaddr:A /batch:<file>
' The terminal on port N is the folder COM<N> of the folder that PRINEREX_CAPTURADOR names (environment
' variable): the files it holds. Each line of the batch file moves one file:
'     RECIBE <file of the terminal> <file of the PC>     from the terminal to the PC
'     ENVIA <file of the PC> <file of the terminal>      from the PC to the terminal
' a PC file being in the batch file's folder. Names are found without regard to case, as on Windows.
' Ends with 0 when every file has moved, 1 when the terminal or a file to move is not there (what is
' moved by then stays moved).
Imports System.IO

Module PtComm3

    Function Main(ByVal Argumentos() As String) As Integer
        Dim Puerto As String = "", Lote As String = ""
        For Each Argumento As String In Argumentos
            If Argumento.StartsWith("/comport:", StringComparison.OrdinalIgnoreCase) Then Puerto = Argumento.Substring(9)
            If Argumento.StartsWith("/batch:", StringComparison.OrdinalIgnoreCase) Then Lote = Ruta(Argumento.Substring(7))
        Next
        Dim Terminal As String = Ruta(Path.Combine(If(Environment.GetEnvironmentVariable("PRINEREX_CAPTURADOR"), ""), "COM" & Puerto))
        If Not Directory.Exists(Terminal) Then
            Console.Error.WriteLine("No hay terminal en el puerto COM" & Puerto)
            Return 1
        End If
        For Each Linea As String In File.ReadAllLines(Lote)
            Dim Partes() As String = Linea.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If Partes.Length <> 3 Then Continue For
            Dim Origen As String, Destino As String
            Select Case Partes(0).ToUpperInvariant()
                Case "RECIBE" : Origen = Ruta(Path.Combine(Terminal, Partes(1))) : Destino = Ruta(Path.Combine(Path.GetDirectoryName(Lote), Partes(2)))
                Case "ENVIA" : Origen = Ruta(Path.Combine(Path.GetDirectoryName(Lote), Partes(1))) : Destino = Ruta(Path.Combine(Terminal, Partes(2)))
                Case Else : Continue For
            End Select
            If Not File.Exists(Origen) Then
                Console.Error.WriteLine("No está el fichero " & Origen)
                Return 1
            End If
            File.Delete(Destino)
            File.Move(Origen, Destino)
        Next
        Return 0
    End Function

    ''' <summary>The path (with \ or /) of the file or folder that has it, each name matched without regard to case.</summary>
    Private Function Ruta(ByVal Camino As String) As String
        Dim Partes() As String = Camino.Split({"\"c, "/"c})
        Dim Hallado As String = Partes(0) & Path.DirectorySeparatorChar
        For I As Integer = 1 To Partes.Length - 1
            Dim Nombre As String = Partes(I)
            If Directory.Exists(Hallado) Then
                Nombre = If(Directory.GetFileSystemEntries(Hallado).Select(Function(E) Path.GetFileName(E)).FirstOrDefault(Function(E) String.Equals(E, Nombre, StringComparison.OrdinalIgnoreCase)), Nombre)
            End If
            Hallado = Path.Combine(Hallado, Nombre)
        Next
        Return Hallado
    End Function

End Module
