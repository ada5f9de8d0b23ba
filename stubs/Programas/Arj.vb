' ARJ, the archiver that the program runs to pack and unpack its downloads and a company's data
' (FtpBraletro.vb: ARJ A archive files, ARJ E archive folder): Debian's arj does the work. An archive named
' without extension is name.ARJ, as ARJ names it; the paths are those of this machine (Ruta). Unpacking
' (E, X) answers yes to replacing the files there (-y), as the user does in ARJ's window, which has no
' console here.
Imports System.IO

Partial Module Programas

    Function Arj(Args As String()) As Integer
        Dim Argumentos As New List(Of String)
        For I As Integer = 0 To Args.Length - 1
            Dim A As String = Args(I)
            If I > 0 And Not A.StartsWith("-") Then A = Ruta(A)
            If I = 1 And Path.GetExtension(A) = "" Then A = Ruta(A & ".ARJ")
            Argumentos.Add(A)
        Next
        If Args.Length > 0 AndAlso "EeXx".Contains(Args(0)) AndAlso Not Argumentos.Contains("-y") Then Argumentos.Add("-y")
        Dim Inicio As New ProcessStartInfo("arj") With {.UseShellExecute = False}
        For Each A As String In Argumentos
            Inicio.Arguments &= " """ & A & """"
        Next
        Using P As Process = Process.Start(Inicio)
            P.WaitForExit()
            Return P.ExitCode
        End Using
    End Function

End Module
