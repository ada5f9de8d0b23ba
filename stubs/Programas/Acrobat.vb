' Acrobat Reader (AcroRd32.exe), which the program runs to print a PDF (PrintPDF: AcroRd32 /p /h "file"):
' the PDF goes to the default CUPS queue through CUPS's lp, whose filters turn it into the printer's
' language; the switches (/p print, /h hidden) are taken as given, no window is shown.
Partial Module Programas

    Function Acrobat(Args As String()) As Integer
        Dim Fichero As String = Ruta(String.Join(" ", Args.Where(Function(A) Not (A.Length = 2 And A.StartsWith("/")))))
        Using P As Process = Process.Start(New ProcessStartInfo("lp", """" & Fichero & """") With {.UseShellExecute = False})
            P.WaitForExit()
            Return P.ExitCode
        End Using
    End Function

End Module
