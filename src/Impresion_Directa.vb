''' <summary>
''' Prints a text string as one page on a named printer. The text sits in a module field that
''' PrintPageHandler draws at 50,50 when Print raises the page event. Nothing prints when the
''' printer lookup returns an empty name.
''' </summary>
Module Impresion_Directa
  Private MiTexto As String
  Public Sub Imprime_Texto_Directamente(ByVal Texto As String, ByVal Impresora As String, ByVal TamX As Integer, ByVal TamY As Integer)
    Dim Imp As New Printing.PrintDocument
    Dim Impresora_Os As String

    MiTexto = Texto

    Avisa_Error = False
    Impresora_Os = Version7.Busca_Impresora(Impresora)
    Avisa_Error = True
    If Impresora_Os <> "" Then
      AddHandler Imp.PrintPage, AddressOf PrintPageHandler

      Imp.PrinterSettings.PrinterName = Impresora_Os

      ' The custom paper size applies only when both sizes are non-zero; otherwise the printer's
      ' default paper stays.
      If TamX <> 0 And TamY <> 0 Then
        Imp.DefaultPageSettings.PaperSize = New Printing.PaperSize("MiPapel", TamX, TamY)
      End If

      Imp.Print()

      RemoveHandler Imp.PrintPage, AddressOf PrintPageHandler
    End If
  End Sub

  Private Sub PrintPageHandler(ByVal sender As Object, ByVal args As System.Drawing.Printing.PrintPageEventArgs)

    Using fuente As New Font("Microsoft San Serif", 10)
      Using fuenteNormal As New Font(fuente, FontStyle.Regular)
        args.Graphics.DrawString(MiTexto, fuenteNormal, Brushes.Black, 50, 50)
      End Using
    End Using

  End Sub
End Module
