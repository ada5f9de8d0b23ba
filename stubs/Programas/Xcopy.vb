' Windows' XCOPY, which the program runs to keep copies of its files before an update (FtpBraletro.vb:
' XCOPY source destination /SY): the files the source names (one file, or a pattern such as *.exe, whose
' case does not matter) go into the destination folder, made if missing, replacing those there (/Y); with
' /S also those of the subfolders, into the same subfolders.
Imports System.IO

Partial Module Programas

    Function Xcopy(Args As String()) As Integer
        Dim Opciones As String = UCase(String.Join("", Args.Where(Function(A) A Like "/[A-Za-z]*" And Not A.Contains("\") And A.Length <= 5)))
        Dim Rutas() As String = Args.Where(Function(A) Not (A Like "/[A-Za-z]*" And Not A.Contains("\") And A.Length <= 5)).ToArray()
        Dim Origen As String = Ruta(Rutas(0))
        Dim Copiados As Integer = Copia(Path.GetDirectoryName(Origen), Path.GetFileName(Origen), Ruta(Rutas(1)), Opciones.Contains("S"))
        Console.WriteLine(Copiados & " archivo(s) copiado(s)")
        Return If(Copiados = 0, 1, 0)
    End Function

    Private Function Copia(Carpeta As String, Patron As String, Destino As String, Subcarpetas As Boolean) As Integer
        Dim Copiados As Integer = 0
        If Not Directory.Exists(Carpeta) Then Return 0
        For Each Fichero As String In Directory.GetFiles(Carpeta).Where(Function(F) UCase(Path.GetFileName(F)) Like UCase(Patron))
            Directory.CreateDirectory(Destino)
            File.Copy(Fichero, Path.Combine(Destino, Path.GetFileName(Fichero)), True)
            Copiados += 1
        Next
        If Subcarpetas Then
            For Each Sub_Carpeta As String In Directory.GetDirectories(Carpeta)
                Copiados += Copia(Sub_Carpeta, Patron, Path.Combine(Destino, Path.GetFileName(Sub_Carpeta)), True)
            Next
        End If
        Return Copiados
    End Function

End Module
