Imports System.Drawing.Imaging

Partial Module Dibal

    ''' <summary>
    ''' Dibuja el ticket del documento Ds (sus filas son las líneas, con los datos de cabecera en
    ''' cada una) en el mapa de bits Fichero, según la plantilla de texto Plantilla (en la carpeta
    ''' de la empresa, o en WSOFYS-7 si allí no está). En la plantilla, #CAMPO# es el valor de esa
    ''' columna; las líneas que empiezan por "*" se repiten para cada fila y las demás toman la
    ''' primera.
    ''' </summary>
    Public Sub Crea_Bmp_DibalPC(ByVal Ds As DataSet, ByVal Fichero As String, ByVal Plantilla As String)
        Dim Lineas As New Collection
        Dim Ruta As String = Glo_Path & Plantilla
        Dim Tabla As DataTable = Ds.Tables(0)

        If Not Existe_fic(Ruta, False) Then Ruta = WsofysPath & "\" & Plantilla
        If Not Existe_fic(Ruta, True) Or Tabla.Rows.Count = 0 Then Exit Sub

        For Each Texto As String In IO.File.ReadAllLines(Ruta, System.Text.Encoding.Default)
            If Mid(Texto, 1, 1) = "*" Then
                For Each Fila As DataRow In Tabla.Rows
                    Lineas.Add(Rellena_Plantilla(Mid(Texto, 2), Fila))
                Next
            Else
                Lineas.Add(Rellena_Plantilla(Texto, Tabla.Rows(0)))
            End If
        Next

        Dim Fuente As New Font("COURIER NEW", 8, FontStyle.Regular)
        Dim Alto As Integer = Fuente.Height
        Dim Mapa As New Bitmap(384, Math.Max(1, Lineas.Count) * Alto)
        Using G As Graphics = Graphics.FromImage(Mapa)
            G.Clear(Color.White)
            For I As Integer = 0 To Lineas.Count - 1
                G.DrawString(CStr(Lineas(I + 1)), Fuente, Brushes.Black, 0, I * Alto)
            Next
        End Using
        Mapa.Save(Fichero, ImageFormat.Bmp)
        Mapa.Dispose()
        Fuente.Dispose()
    End Sub

    Private Function Rellena_Plantilla(ByVal Texto As String, ByVal Fila As DataRow) As String
        For Each Col As DataColumn In Fila.Table.Columns
            If InStr(Texto, "#" & Col.ColumnName & "#", CompareMethod.Text) > 0 Then
                Texto = Replace(Texto, "#" & Col.ColumnName & "#", Trim(Comun_Publico.Cadena(Fila(Col))), , , CompareMethod.Text)
            End If
        Next
        Return Texto
    End Function

    ''' <summary>
    ''' Ticket final ticketok.bmp de la carpeta de la empresa: la cabecera CabBalPc, el ticket.bmp
    ''' que deja Crea_Bmp_DibalPC y el pie PieBalPc, uno debajo de otro (los que haya).
    ''' </summary>
    Public Sub Crea_Ticket_Bmp_Ok()
        Dim Partes As New Collection
        Dim Ticket As Image
        Dim Ancho As Integer = 0
        Dim Alto As Integer = 0
        Dim Y As Integer = 0

        If Not Existe_fic(Glo_Path & "ticket.bmp", True) Then Exit Sub
        Ticket = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(Glo_Path & "ticket.bmp")))
        If CabBalPc IsNot Nothing Then Partes.Add(CabBalPc)
        Partes.Add(Ticket)
        If PieBalPc IsNot Nothing Then Partes.Add(PieBalPc)
        For Each Parte As Image In Partes
            Ancho = Math.Max(Ancho, Parte.Width)
            Alto = Alto + Parte.Height
        Next

        Dim Mapa As New Bitmap(Ancho, Alto)
        Using G As Graphics = Graphics.FromImage(Mapa)
            G.Clear(Color.White)
            For Each Parte As Image In Partes
                G.DrawImage(Parte, 0, Y, Parte.Width, Parte.Height)
                Y = Y + Parte.Height
            Next
        End Using
        Mapa.Save(Glo_Path & "ticketok.bmp", ImageFormat.Bmp)
        Mapa.Dispose()
        Ticket.Dispose()
    End Sub

End Module
