' Windows' Notepad, which the program runs to show its reports (NOTEPAD <folder>\INFORME.TXT): a window
' with the text of the file, which the user reads and closes.
Imports System.IO
Imports System.Windows.Forms

Partial Module Programas

    Function Notepad(Args As String()) As Integer
        Dim Fichero As String = Ruta(String.Join(" ", Args))
        Dim Ventana As New Form With {.Text = Path.GetFileName(Fichero) & " - Bloc de notas", .Width = 800, .Height = 600}
        Ventana.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill,
                                               .Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 10), .Lines = File.ReadAllLines(Fichero)})
        Application.Run(Ventana)
        Return 0
    End Function

End Module
