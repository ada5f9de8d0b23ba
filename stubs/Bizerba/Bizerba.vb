' Stand-in for bizerba.exe, the program that exchanges files with the Bizerba scales on the network (a
' device that can't be had here). src/Bizerba.vb runs it through C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT with
' the scale's configuration (BIZERBA<scale>.XML, made from install/BIZERBA_BRALETRO.XML by
' Bizerba_CambiaXML): scripts/start.sh lays it out there under both names.
'     bizerba [-config] <configuration>
' The scale at Direccion:Puerto of the configuration is the folder <PRINEREX_BIZERBA>/<Direccion>_<Puerto>
' (environment variable); without it the scale does not answer (nothing moved). The PC's folders are TO
' BIZERBA and TO HOST beside the configuration, and its Tickets folder. Each order the PC leaves there is
' done and its file removed:
'     TO BIZERBA\enviar.txt            the other files of TO BIZERBA go to the scale
'     TO HOST\recuperardatos.txt       the scale's lists (Department_.txt, Product_.txt, Text_.txt) to TO HOST
'     <Tickets>\recuperartickets.txt   the ticket files of the scale's folder TICKETS go to <Tickets>
' Then, as the scale program's window, it stays open until the PC closes it (CloseMainWindow), twenty
' minutes at most. Windows paths are taken with slashes and found whatever their case.
Imports System.IO
Imports System.Xml.Linq

Module Bizerba

    Function Main(ByVal Argumentos() As String) As Integer
        Dim Resultado As Integer = Intercambia(Ruta(Argumentos.Last()))
        Threading.Thread.Sleep(TimeSpan.FromMinutes(20))
        Return Resultado
    End Function

    Private Function Intercambia(ByVal Config As String) As Integer
        Dim Xml As XElement = XDocument.Load(Config).Root
        Dim Balanza As String = Path.Combine(If(Environment.GetEnvironmentVariable("PRINEREX_BIZERBA"), ""), Xml.Element("Direccion").Value & "_" & Xml.Element("Puerto").Value)
        If Not Directory.Exists(Balanza) Then
            Console.Error.WriteLine("No contesta la balanza " & Balanza)
            Return 1
        End If
        Dim Envio As String = Path.Combine(Path.GetDirectoryName(Config), "TO BIZERBA")
        Dim Host As String = Path.Combine(Path.GetDirectoryName(Config), "TO HOST")
        Dim Tickets As String = Ruta(Xml.Element("Tickets").Value)
        If File.Exists(Path.Combine(Envio, "enviar.txt")) Then
            For Each Fichero As String In Directory.GetFiles(Envio).Where(Function(F) Path.GetFileName(F) <> "enviar.txt")
                Mueve(Fichero, Path.Combine(Balanza, Path.GetFileName(Fichero)))
            Next
            File.Delete(Path.Combine(Envio, "enviar.txt"))
        End If
        If File.Exists(Path.Combine(Host, "recuperardatos.txt")) Then
            For Each Lista As String In {"Department_.txt", "Product_.txt", "Text_.txt"}
                If File.Exists(Path.Combine(Balanza, Lista)) Then File.Copy(Path.Combine(Balanza, Lista), Path.Combine(Host, Lista), True)
            Next
            File.Delete(Path.Combine(Host, "recuperardatos.txt"))
        End If
        If File.Exists(Path.Combine(Tickets, "recuperartickets.txt")) Then
            Directory.CreateDirectory(Path.Combine(Balanza, "TICKETS"))
            For Each Fichero As String In Directory.GetFiles(Path.Combine(Balanza, "TICKETS"))
                Mueve(Fichero, Path.Combine(Tickets, Path.GetFileName(Fichero)))
            Next
            File.Delete(Path.Combine(Tickets, "recuperartickets.txt"))
        End If
        Return 0
    End Function

    Private Sub Mueve(ByVal Origen As String, ByVal Destino As String)
        File.Delete(Destino)
        File.Move(Origen, Destino)
    End Sub

    ''' <summary>A Windows path (from the current folder when it has no leading \), each name as the disk has it in any case.</summary>
    Private Function Ruta(ByVal Camino As String) As String
        Dim Hallado As String = If(Camino.StartsWith("\") OrElse Camino.StartsWith("/"), "/", ".")
        For Each Nombre As String In Camino.Split({"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
            If Directory.Exists(Hallado) Then Nombre = If(Directory.GetFileSystemEntries(Hallado).Select(AddressOf Path.GetFileName).FirstOrDefault(Function(E) String.Equals(E, Nombre, StringComparison.OrdinalIgnoreCase)), Nombre)
            Hallado = Path.Combine(Hallado, Nombre)
        Next
        Return Hallado
    End Function

End Module
