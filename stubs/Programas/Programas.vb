' Stand-ins for the outside programs that the program runs by name through Shell, which are not on this
' machine: osql (SQL Server's client), NOTEPAD and XCOPY (Windows'), ARJ (the archiver, which here hands
' on to Debian's arj) and AcroRd32 (Acrobat Reader's printing, which hands on to CUPS's lp). One program
' laid out under each name (scripts/start.sh: osql, NOTEPAD, XCOPY and AcroRd32.exe in C:\WINDOWS on the
' PATH, ARJ and ARJ.EXE in the program's folder); the name it is run by picks which.
' The program passes Windows paths: backslashes, and a case that need not be the disk's (Windows
' ignores it), so each path is taken with slashes and found whatever its case (Ruta).
Imports System.IO

Module Programas

    Function Main(Args As String()) As Integer
        Select Case UCase(Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()(0)))
            Case "OSQL" : Return Osql(Args)
            Case "NOTEPAD" : Return Notepad(Args)
            Case "XCOPY" : Return Xcopy(Args)
            Case "ARJ" : Return Arj(Args)
            Case "ACRORD32" : Return Acrobat(Args)
        End Select
        Console.Error.WriteLine("Programas: se ejecuta como osql, NOTEPAD, XCOPY, ARJ o AcroRd32")
        Return 1
    End Function

    ''' <summary>
    ''' A Windows path on this machine: "\" is "/", and each folder or file that exists in another case
    ''' is taken as the disk has it; what does not exist stays as given.
    ''' </summary>
    Function Ruta(Texto As String) As String
        Dim Actual As String = If(Texto.StartsWith("/") Or Texto.StartsWith("\"), "/", "")
        For Each Parte As String In Texto.Replace("\", "/").Split("/"c)
            If Parte = "" Then Continue For
            Dim Carpeta As String = If(Actual = "", ".", Actual)
            Dim Nombre As String = Nothing
            If Directory.Exists(Carpeta) AndAlso Not File.Exists(Path.Combine(Carpeta, Parte)) AndAlso Not Directory.Exists(Path.Combine(Carpeta, Parte)) Then
                Nombre = Directory.GetFileSystemEntries(Carpeta).Select(AddressOf Path.GetFileName).FirstOrDefault(Function(N) String.Equals(N, Parte, StringComparison.OrdinalIgnoreCase))
            End If
            Actual = Path.Combine(Actual, If(Nombre, Parte))
        Next
        Return Actual
    End Function

End Module
