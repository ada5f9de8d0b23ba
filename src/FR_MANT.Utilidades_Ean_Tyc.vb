Imports System.IO

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "FECHAS Y HORAS"

    ' Letra del día de la semana (L M X J V S D), la de SEMCFGTAR en las tareas.
    Private Function Dia_Semana_Letra(ByVal Fecha As Date) As String
        Return Mid("DLMXJVS", Fecha.DayOfWeek + 1, 1)
    End Function

    Private Function Nombre_Mes(ByVal Mes As Integer) As String
        Dim Meses() As String = {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}
        If Mes < 1 Or Mes > 12 Then Return ""
        Return Meses(Mes - 1)
    End Function

    ' Segundos desde las 00:00 de una hora escrita H.MMSS (14:05:30 es 14.053).
    Private Function Segundos(ByVal Hora_HMMSS As Object) As Double
        Dim Total As Long = CLng(Math.Round(Valor(Hora_HMMSS) * 10000))
        Return (Total \ 10000) * 3600 + ((Total \ 100) Mod 100) * 60 + (Total Mod 100)
    End Function

    ' Una hora H.MM (la de Hora()) en horas con decimales: 14.30 es 14.5.
    Private Function Hora_Decimal(ByVal Hora_HMM As Double) As Double
        Dim Minutos As Long = CLng(Math.Round(Hora_HMM * 100))
        Return (Minutos \ 100) + (Minutos Mod 100) / 60
    End Function

#End Region

#Region "TEXTOS Y CAMPOS"

    ' Los paréntesis de un texto quedan escapados (\( \)) para que Get_Campos no los tome por grupos.
    Private Sub Pon_Barras(ByRef Texto_Campos As String)
        Texto_Campos = Replace(Replace(Cadena(Texto_Campos), "(", "\("), ")", "\)")
    End Sub

    ' Deshace Pon_Barras en cada campo.
    Private Sub Quita_Barras_Campos(ByRef Campos() As String)
        If Campos Is Nothing Then Exit Sub
        For I As Integer = 0 To UBound(Campos)
            If Campos(I) IsNot Nothing Then Campos(I) = Replace(Replace(Campos(I), "\(", "("), "\)", ")")
        Next
    End Sub

    ' Una lista de columnas sin los caracteres que no pueden ir en una SELECT (marcas, comillas...).
    Private Function Quita_Especiales(ByVal Texto_Campos As String) As String
        Dim Resultado As New System.Text.StringBuilder
        For Each C As Char In Cadena(Texto_Campos)
            If Char.IsLetterOrDigit(C) Or C = "_"c Or C = ","c Or C = "."c Or C = "*"c Or C = " "c Then Resultado.Append(C)
        Next
        Return Resultado.ToString
    End Function

    ' Texto con referencias !D-COLUMNA a los datos de la fila; lo demás se traduce como en pantalla.
    Private Function Traduce_Campos_Row(ByVal Tira As String, ByVal Fila As DataRow) As String
        Dim Pos As Integer = InStr(Tira, "!D-")
        Dim Fin As Integer
        Dim Columna, Dato As String
        Do While Pos > 0
            Fin = Pos + 3
            Do While Fin <= Len(Tira) AndAlso InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789_", Mid(Tira, Fin, 1)) > 0
                Fin = Fin + 1
            Loop
            Columna = Mid(Tira, Pos + 3, Fin - Pos - 3)
            If Columna <> "" And Fila IsNot Nothing AndAlso Fila.Table.Columns.IndexOf(Columna) <> -1 Then
                Dato = Cadena(Fila(Columna))
                Tira = Mid(Tira, 1, Pos - 1) & Dato & Mid(Tira, Fin)
                Pos = InStr(Pos + Len(Dato), Tira, "!D-")
            Else
                Pos = InStr(Pos + 1, Tira, "!D-")
            End If
        Loop
        Return Traduce_Campos(Tira, False)
    End Function

    ''' <summary>
    ''' Texto para la impresora Godex con negrita: la línea sin las marcas &lt;b&gt; &lt;/b&gt; y, debajo,
    ''' la misma orden un punto a la derecha con sólo lo que iba en negrita (se imprime dos veces).
    ''' La orden es la de texto de EZPL: letra de fuente, x, y, ... y el texto tras la última coma.
    ''' </summary>
    Private Function Separa_Negrita_Godex(ByVal Linea As String) As String
        Dim Limpia As String = Replace(Replace(Linea, "<b>", ""), "</b>", "")
        Dim Partes() As String = Split(Limpia, ",")
        Dim Pos_Texto As Integer = InStrRev(Limpia, ",")
        Dim Negrita As New System.Text.StringBuilder
        Dim En_Negrita As Boolean = False
        Dim I As Integer = 1

        If UBound(Partes) < 2 Or Pos_Texto = 0 OrElse Not IsNumeric(Partes(1)) Then Return Limpia
        Do While I <= Len(Linea)
            If Mid(Linea, I, 3) = "<b>" Then
                En_Negrita = True : I += 3
            ElseIf Mid(Linea, I, 4) = "</b>" Then
                En_Negrita = False : I += 4
            Else
                If En_Negrita Then Negrita.Append(Mid(Linea, I, 1)) Else Negrita.Append(" ")
                I += 1
            End If
        Loop
        Partes(1) = CStr(Val(Partes(1)) + 1)
        Return Limpia & vbCrLf & Mid(Join(Partes, ","), 1, Pos_Texto) & Mid(Negrita.ToString, Pos_Texto + 1)
    End Function

#End Region

#Region "FICHEROS Y DISPOSITIVOS"

    ' Espera (hasta 30 segundos) a que el programa del terminal deje el fichero completo.
    Private Sub Espera_Archivo(ByVal Fichero As String)
        Dim Limite As Date = Now.AddSeconds(30)
        Dim Tamaño As Long = -1

        Do While Now < Limite
            If File.Exists(Fichero) Then
                If New FileInfo(Fichero).Length = Tamaño Then Exit Do
                Tamaño = New FileInfo(Fichero).Length
            End If
            Application.DoEvents()
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    ' Las básculas de estos clientes se leen por el puerto configurado, como las demás.
    Private Sub Get_Peso_Lordatec(ByRef Peso As Double, ByRef Is_Ok As Boolean, ByRef Msg As String, ByVal Prueba As String, Optional ByVal IdPanta As Integer = 0)
        Get_Peso(Peso, Is_Ok, Msg, Prueba, IdPanta)
    End Sub

    Private Sub Get_Peso_Cydarel(ByRef Peso As Double, ByRef Is_Ok As Boolean, ByRef Msg As String, ByVal Prueba As String, Optional ByVal IdPanta As Integer = 0)
        Get_Peso(Peso, Is_Ok, Msg, Prueba, IdPanta)
    End Sub

    ' Dice el texto por los altavoces: cada palabra que tiene su sonido (palabra.WAV en la carpeta del programa).
    Private Sub Reproducir_Palabras_Marchas(ByVal Texto_Palabras As String)
        Dim Fichero As String
        For Each Palabra As String In Split(Cadena(Texto_Palabras), " ")
            If Palabra = "" Or InStr(Palabra, "/*") > 0 Or InStr(Palabra, "*/") > 0 Then Continue For
            Fichero = WsofysPath & "\" & Palabra & ".WAV"
            If Not File.Exists(Fichero) Then Continue For
            Try
                Call New System.Media.SoundPlayer(Fichero).PlaySync()
            Catch ex As Exception
                Depura("Sonido " & Fichero & ": " & ex.Message, False)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Cinta de cajas: cuando todas las cajas de un pedido han salido de la cinta (SALCINCAJ), el
    ''' pedido pasa a albarán (FUN-ENLACE-C-A) y sus cajas quedan cerradas (ESTCINCAJ = X).
    ''' </summary>
    Private Sub RevisaSalidasCajas_CINCAJ_AlbaranaPedidos(ByVal IdPanta As Integer)
        Dim Ds As DataSet

        Ds = Sel_Valores("", "SELECT DISTINCT PEDCINCAJ FROM CINCAJ C WHERE ESTCINCAJ <> 'X' AND ISNULL(SALCINCAJ,'') <> '' " &
                         "AND NOT EXISTS (SELECT PEDCINCAJ FROM CINCAJ P WHERE P.PEDCINCAJ = C.PEDCINCAJ AND ISNULL(P.SALCINCAJ,'') = '')")
        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Fila As DataRow In Ds.Tables(0).Rows
            Glo_Automatico = True
            Procesa_Funcion("(FUN-ENLACE-C-A=CPC|PED|0|CAC|ALB|0|" & Fila("PEDCINCAJ") & "|" & Fila("PEDCINCAJ") & "||||||||||||||E||||N||!HOY|0|0|0|A|0||)")
            Glo_Automatico = False
            Sql_Valores("", "UPDATE CINCAJ SET ESTCINCAJ = 'X' WHERE PEDCINCAJ = @P1", Fila("PEDCINCAJ"))
        Next
    End Sub

    ' Trasvase de tipo S: las instrucciones SQL del trasvase (EN3CFGTRA) sobre su base de origen (EN1CFGTRA).
    Private Sub Procesa_Traspaso_SqlInstruc(ByVal Trasvase As DataRow, ByVal Cond As String)
        Dim Origen As String = Traduce_Campos(Cadena(Trasvase("EN1CFGTRA")), False)
        If Nada(Origen, False) Then Origen = "" Else Origen = Genera_Cnn(Origen)
        Ejecuta_Instrucciones_Sql(Traduce_Campos(Cadena(Trasvase("EN3CFGTRA")), False), Origen)
    End Sub

    ''' <summary>
    ''' Deja en el fichero Fichero las filas de Tabla (con la condición) para mandarlas: la primera
    ''' línea con los nombres de las columnas y una línea por fila, separadas por tabuladores.
    ''' </summary>
    Private Sub Envia_1_Fichero(ByVal Tabla As String, ByVal Campos As String, ByVal Cond As String, ByVal Fichero As String, ByVal IdPanta As Integer)
        Dim Ds As DataSet
        If Nada(Campos, False) Then Campos = "*"
        Dim Query As String = "SELECT " & Campos & " FROM " & Tabla
        If Not Nada(Cond, False) Then Query &= " WHERE " & Cond
        Ds = Sel(Query, "", "", False, False, "", "", False)
        If Ds.Tables.Count = 0 Then Exit Sub
        Using Salida As New StreamWriter(Fichero, False, System.Text.Encoding.UTF8)
            Dim Datos_Linea(Ds.Tables(0).Columns.Count - 1) As String
            For C As Integer = 0 To UBound(Datos_Linea)
                Datos_Linea(C) = Ds.Tables(0).Columns(C).ColumnName
            Next
            Salida.WriteLine(Join(Datos_Linea, vbTab))
            For Each Fila As DataRow In Ds.Tables(0).Rows
                For C As Integer = 0 To UBound(Datos_Linea)
                    Datos_Linea(C) = Replace(Replace(Cadena(Fila(C)), vbTab, " "), vbCrLf, " ")
                Next
                Salida.WriteLine(Join(Datos_Linea, vbTab))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Carga en Tabla el fichero recibido que hizo Envia_1_Fichero (cabecera con las columnas y
    ''' filas separadas por tabuladores). Con Borra = S se vacía antes la tabla.
    ''' </summary>
    Private Sub Recibe_1_Fic_Asc(ByVal Tabla As String, ByVal Saltar As Integer, ByVal Avisa As Boolean, ByVal Borra As String, ByVal Fichero As String,
                                 ByVal Solo_Nuevas As String, ByVal IdPanta As Integer)
        Dim Lineas() As String
        Dim Columnas(), Datos_Linea() As String
        Dim Fila As DataRow

        If Not File.Exists(Fichero) Then
            If Avisa Then MsgBox("AVISO: No se ha recibido el fichero " & Fichero)
            Exit Sub
        End If
        Lineas = File.ReadAllLines(Fichero, System.Text.Encoding.UTF8)
        If UBound(Lineas) < Saltar Then Exit Sub
        Columnas = Split(Lineas(Saltar), vbTab)
        If Borra = "S" Then Sql_Valores("", "DELETE FROM " & Tabla)
        For L As Integer = Saltar + 1 To UBound(Lineas)
            If Lineas(L) = "" Then Continue For
            Datos_Linea = Split(Lineas(L), vbTab)
            Fila = New_row(Tabla)
            For C As Integer = 0 To Math.Min(UBound(Columnas), UBound(Datos_Linea))
                If Fila.Table.Columns.IndexOf(Columnas(C)) <> -1 AndAlso Datos_Linea(C) <> "" Then Fila(Columnas(C)) = Datos_Linea(C)
            Next
            QuitarNulos(Fila, True, False, "")
            If Solo_Nuevas = "S" Then Graba(Tabla, Fila, "A") Else Graba(Tabla, Fila, "")
        Next
    End Sub

#End Region

#Region "CÓDIGOS DE ARTÍCULO, TALLAS Y COLORES"

    ''' <summary>
    ''' Un código leído en el terminal que sea GS1-128 (EAN-128) se separa en sus datos: 00 palé,
    ''' 01/02 artículo (GTIN; el EAN-13 si empieza por 0), 10 lote (salvo con No_Lote = 1), 21
    ''' serie, 30/37 cantidad y 310n peso. Cualquier otro código queda como está.
    ''' </summary>
    Private Sub Traduce_Codigo_Articulo(ByRef Codigo As String, ByRef Palet As String, ByRef Lote As String, ByRef Serie As String,
                                        ByRef Cantidad As Double, ByRef Peso As Double, ByVal Modo As Integer, ByVal No_Lote As Integer)
        Dim Txt As String = Replace(Replace(Trim(Cadena(Codigo)), "(", ""), ")", "")
        Dim Gs As String = Chr(29)
        Dim Ai As String, Dato As String
        Dim Pos As Integer = 1
        Dim Fin As Integer

        If Not Version7.Es_Ean128(Txt) And Not (Mid(Txt, 1, 2) = "00" And Len(Txt) >= 20) Then Exit Sub
        Do While Pos <= Len(Txt)
            Ai = Mid(Txt, Pos, 2)
            Select Case Ai
                Case "00" : Dato = Mid(Txt, Pos + 2, 18) : Pos += 20 : Palet = Dato
                Case "01", "02"
                    Dato = Mid(Txt, Pos + 2, 14) : Pos += 16
                    If Mid(Dato, 1, 1) = "0" Then Codigo = Mid(Dato, 2) Else Codigo = Dato
                Case "11", "13", "15", "17" : Pos += 8
                Case "31"
                    Dato = Mid(Txt, Pos + 4, 6)
                    If Mid(Txt, Pos + 2, 1) = "0" Then Peso = Val(Dato) / 10 ^ Val(Mid(Txt, Pos + 3, 1))
                    Pos += 10
                Case "10", "21", "30", "37"
                    Fin = InStr(Pos + 2, Txt, Gs)
                    If Fin = 0 Then Fin = Len(Txt) + 1
                    Dato = Mid(Txt, Pos + 2, Fin - Pos - 2)
                    Pos = Fin + 1
                    Select Case Ai
                        Case "10" : If No_Lote <> 1 Then Lote = Mid(Dato, 1, 20)
                        Case "21" : Serie = Dato
                        Case Else : Cantidad = Val(Dato)
                    End Select
                Case Else
                    Exit Do
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Etiqueta EAN-13 de peso de las básculas (empieza por 2): dígitos 3 a 7 el artículo, 8 a 12
    ''' el peso en gramos. Existe dice si el artículo se reconoció; Lote no viene en estas etiquetas.
    ''' </summary>
    Private Sub Articulo_Ean13_Campos(ByVal Ean As String, ByRef Codigo As String, ByRef Lote As String, ByRef Peso As Double, ByRef Existe As Boolean)
        Dim No_Existe As Boolean
        Dim Ds As DataSet
        Dim Plu As String

        Existe = False
        Ean = Trim(Cadena(Ean))
        If Len(Ean) <> 13 Or Mid(Ean, 1, 1) <> "2" Or Not IsNumeric(Ean) Then Exit Sub
        Plu = Mid(Ean, 3, 5)
        Ds = Datos.Get_Art_Codigos(No_Existe, Plu, 0, "CODART", False)
        If No_Existe And Val(Plu) <> 0 Then Ds = Datos.Get_Art_Codigos(No_Existe, CStr(Val(Plu)), 0, "CODART", False)
        If No_Existe Then Exit Sub
        Codigo = Cadena(Ds.Tables(0).Rows(0)("CODART"))
        Peso = Val(Mid(Ean, 8, 5)) / 1000
        Existe = True
    End Sub

    ' Anchos de modelo, color y talla del código de tallas y colores (parámetro ETIQTYC: MMMMCCTT).
    Private Sub Anchos_Tyc(ByRef Ancho_Modelo As Integer, ByRef Ancho_Color As Integer, ByRef Ancho_Talla As Integer)
        Dim Formato As String = Par("ETIQTYC")
        Ancho_Modelo = Len(Formato) - Len(Replace(Formato, "M", ""))
        Ancho_Color = Len(Formato) - Len(Replace(Formato, "C", ""))
        Ancho_Talla = Len(Formato) - Len(Replace(Formato, "T", ""))
        If Ancho_Talla = 0 Then Ancho_Talla = 2
    End Sub

    ''' <summary>
    ''' Código de barras de un modelo, color y talla: modelo, color y número de talla con los anchos
    ''' de ETIQTYC (ceros a la izquierda); si todo son dígitos, EAN-13 con su dígito de control.
    ''' </summary>
    Private Function Genera_Ean13_TYC(ByVal Modelo As Object, ByVal Color_Mod As Object, ByVal Talla As Integer) As String
        Dim Am, Ac, At As Integer
        Dim Codigo As String

        Anchos_Tyc(Am, Ac, At)
        Codigo = Pon_Ceros(Trim(Cadena(Modelo)), Am) & Pon_Ceros(Trim(Cadena(Color_Mod)), Ac) & Format(Talla, New String("0"c, At))
        Return Version7.Ean13(Codigo)
    End Function

    ' El código del terminal para el modelo, color y talla: el mismo que lleva la etiqueta.
    Private Function Modelo_Color_Talla_Ean(ByVal Modelo As Object, ByVal Color_Mod As Object, ByVal Talla As Integer) As String
        Return Genera_Ean13_TYC(Modelo, Color_Mod, Talla)
    End Function

    Private Function Pon_Ceros(ByVal Texto_Codigo As String, ByVal Ancho As Integer) As String
        If Ancho = 0 Or Len(Texto_Codigo) >= Ancho Then Return Texto_Codigo
        Return New String("0"c, Ancho - Len(Texto_Codigo)) & Texto_Codigo
    End Function

    ''' <summary>
    ''' Lo contrario de Genera_Ean13_TYC: del código saca modelo, color y número de talla. No_Resuelto
    ''' si el código no tiene esa forma o el modelo no existe (por CODMODE o por MODEANMODE).
    ''' </summary>
    Private Sub Ean_Modelo_Color_Talla(ByVal Codigo As String, ByRef Modelo As String, ByRef Color_Mod As String, ByRef Talla As Short, ByRef No_Resuelto As Boolean)
        Dim Am, Ac, At As Integer
        Dim Txt As String = Trim(Cadena(Codigo))
        Dim Ds As DataSet

        No_Resuelto = True
        Anchos_Tyc(Am, Ac, At)
        If Len(Txt) = 13 And IsNumeric(Txt) And Am + Ac + At < 13 Then Txt = Mid(Txt, 1, 12)
        If Len(Txt) < Am + Ac + At Or Am = 0 Then Exit Sub
        Txt = Mid(Txt, Len(Txt) - (Am + Ac + At) + 1)
        Modelo = Mid(Txt, 1, Am)
        Color_Mod = Mid(Txt, Am + 1, Ac)
        Talla = Val(Mid(Txt, Am + Ac + 1, At))

        Ds = Sel_Valores("", "SELECT CODMODE FROM MODE WHERE CODMODE = @P1 OR CODMODE = @P2 OR MODEANMODE = @P1 OR MODEANMODE = @P2",
                         Modelo, CStr(Val(Modelo)))
        If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then Exit Sub
        Modelo = Trim(Cadena(Ds.Tables(0).Rows(0)("CODMODE")))
        If IsNumeric(Color_Mod) Then Color_Mod = CStr(Val(Color_Mod))
        No_Resuelto = (Talla < 1 Or Talla > 20)
    End Sub

    ''' <summary>
    ''' Sirve en parte una línea de pedido de tallas y colores: las prendas de cada talla (T01..T20)
    ''' pasan a una línea de albarán (ALB de la serie SER) del cliente, que se abre si no hay uno
    ''' abierto hoy para él (y para su dirección si la ruptura es D, o para ese pedido si es P), y
    ''' se suman a lo servido (S01..S20) de la línea del pedido.
    ''' </summary>
    Private Sub Enlace_Parcial_Tyc(ByVal Doc As Object, ByVal Tip As Object, ByVal Ser As Object, ByVal Num As Object, ByVal Lin As Object,
                                   ByVal Cli As Object, ByVal Die As Object, ByVal Fpa As Object, ByVal Age As Object, ByVal Com As Object,
                                   ByVal T01 As Integer, ByVal T02 As Integer, ByVal T03 As Integer, ByVal T04 As Integer, ByVal T05 As Integer,
                                   ByVal T06 As Integer, ByVal T07 As Integer, ByVal T08 As Integer, ByVal T09 As Integer, ByVal T10 As Integer,
                                   ByVal T11 As Integer, ByVal T12 As Integer, ByVal T13 As Integer, ByVal T14 As Integer, ByVal T15 As Integer,
                                   ByVal T16 As Integer, ByVal T17 As Integer, ByVal T18 As Integer, ByVal T19 As Integer, ByVal T20 As Integer,
                                   ByVal Imprime_Ya As Boolean, ByVal Suma_Servido As Boolean, ByVal Fev As String, ByVal Ruptura As String,
                                   ByVal Eor As String, ByVal Tip_Destino As Object)
        Dim Tallas() As Integer = {0, T01, T02, T03, T04, T05, T06, T07, T08, T09, T10, T11, T12, T13, T14, T15, T16, T17, T18, T19, T20}
        Dim Cab As String
        If Eor = "E" Then Cab = "CDCTC" Else Cab = "CDPTC"
        Dim Det As String
        If Eor = "E" Then Det = "DDCTC" Else Det = "DDPTC"
        Dim Cli_Pro As String
        If Eor = "E" Then Cli_Pro = "CLI" Else Cli_Pro = "PRO"
        Dim Serie As String = Par("SER")
        Dim No_Existe As Boolean
        Dim Ds As DataSet
        Dim Origen, Linea, Cabecera As DataRow
        Dim Query As String
        Dim Valores() As Object
        Dim Numero As Double
        Dim Ultima As Double = 0

        Ds = Lee_Fic(No_Existe, Det, "*", "DOC" & Det & ",TIP" & Det & ",SER" & Det & ",NUM" & Det & ",LIN" & Det, {Doc, Tip, Ser, Num, Lin}, False)
        If No_Existe Then Exit Sub
        Origen = Ds.Tables(0).Rows(0)

        ' Albarán abierto hoy para el cliente (y la dirección o el pedido según la ruptura).
        Valores = New Object() {Serie, Tip_Destino, Cli, Date.Today}
        Query = "SELECT NUM" & Cab & " FROM " & Cab & " WHERE DOC" & Cab & " = 'ALB' AND SER" & Cab & " = @P1 AND TIP" & Cab & " = @P2 AND " &
                Cli_Pro & Cab & " = @P3 AND FEC" & Cab & " = @P4 AND EST" & Cab & " = 'P'"
        If Ruptura = "D" Then Añade_Valor(Valores, Die) : Query &= " AND DIE" & Cab & " = @P" & (UBound(Valores) + 1)
        If Ruptura = "P" Then Añade_Valor(Valores, Cadena(Viene_De_Documento_Tyc(Doc, Tip, Ser, Num, Cli_Pro))) : Query &= " AND NRE" & Cab & " = @P" & (UBound(Valores) + 1)
        Ds = Sel_Valores("", Query & " ORDER BY NUM" & Cab & " DESC", Valores)
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then
            Numero = Valor(Ds.Tables(0).Rows(0)(0))
        Else
            Ds = Datos.Get_Cab_Tyc(No_Existe, Doc, Tip, Ser, Num, Eor, "*", False)
            Cabecera = New_row(Cab)
            If Not No_Existe Then Cabecera.ItemArray = Ds.Tables(0).Rows(0).ItemArray
            Numero = Datos.Max_Campo(Cab, "NUM" & Cab, "DOC" & Cab & " = 'ALB' AND SER" & Cab & " = '" & Replace(Serie, "'", "''") & "'", "") + 1
            Cabecera("DOC" & Cab) = "ALB" : Cabecera("TIP" & Cab) = Tip_Destino : Cabecera("SER" & Cab) = Serie
            Cabecera("NUM" & Cab) = Numero : Cabecera("EST" & Cab) = "P" : Cabecera("FEC" & Cab) = Date.Today
            Cabecera(Cli_Pro & Cab) = Cli : Cabecera("DIE" & Cab) = Die : Cabecera("FPA" & Cab) = Fpa
            Cabecera("AGE" & Cab) = Age : Cabecera("COM" & Cab) = Com
            If IsDate(Fev) Then Cabecera("FEV" & Cab) = CDate(Fev)
            If Ruptura = "P" Then Cabecera("NRE" & Cab) = Viene_De_Documento_Tyc(Doc, Tip, Ser, Num, Cli_Pro)
            QuitarNulos(Cabecera, True, False, "")
            Graba(Cab, Cabecera, "A")
        End If

        Ds = Sel_Valores("", "SELECT MAX(LIN" & Det & ") FROM " & Det & " WHERE DOC" & Det & " = 'ALB' AND TIP" & Det & " = @P1 AND SER" & Det & " = @P2 AND NUM" & Det & " = @P3",
                         Tip_Destino, Serie, Numero)
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then Ultima = Valor(Ds.Tables(0).Rows(0)(0))

        Linea = New_row(Det)
        Linea.ItemArray = Origen.ItemArray
        Linea("DOC" & Det) = "ALB" : Linea("TIP" & Det) = Tip_Destino : Linea("SER" & Det) = Serie
        Linea("NUM" & Det) = Numero : Linea("LIN" & Det) = Ultima + 10
        For Talla As Integer = 1 To 20
            Linea("C" & Format(Talla, "00") & Det) = Tallas(Talla)
            Linea("S" & Format(Talla, "00") & Det) = 0
        Next
        Linea("VDL" & Det) = Viene_De_Linea_TyC(Origen, Cli_Pro)
        Linea("TOT" & Det) = Total_Linea_Tyc(Linea, Det)
        Linea("CAN" & Det) = Cantidad_Linea_Tyc(Linea, Det)
        QuitarNulos(Linea, True, False, "")
        Graba(Det, Linea, "A")
        Actualiza_Totales_Doc_Tyc(Eor, "ALB", Cadena(Tip_Destino), Serie, CStr(Numero))

        If Suma_Servido Then
            For Talla As Integer = 1 To 20
                Origen("S" & Format(Talla, "00") & Det) = Valor(Origen("S" & Format(Talla, "00") & Det)) + Tallas(Talla)
            Next
            QuitarNulos(Origen, True, False, "")
            Graba(Det, Origen, "S")
        End If
    End Sub

    ''' <summary>
    ''' Prepara en ETX las etiquetas de las líneas del documento (Filtros: 3 documento, 4 tipo, 5 y
    ''' 6 números desde y hasta, 7 P de proveedor, el último la tabla de líneas): una fila por
    ''' línea con artículo, descripción, cantidad, lote y peso, para el usuario.
    ''' </summary>
    Private Sub Genera_Etiquetas_Etx(ByVal ParamArray Filtros() As Object)
        Dim Det As String = Cadena(Filtros(UBound(Filtros)))
        Dim Cdx As String
        If Cadena(Filtros(6)) = "P" Then Cdx = "CDP" Else Cdx = "CDC"
        Dim Lineas, Ds As DataSet
        Dim Codigo As Double = 0

        If Det = "" Then Exit Sub
        Lineas = Sel_Valores("", "SELECT * FROM " & Det & " WHERE DOC" & Det & " = @P1 AND TIP" & Det & " = @P2 AND " & Cdx & Det & " >= @P3 AND " & Cdx & Det &
                             " <= @P4 AND COD" & Det & " <> '-' ORDER BY " & Cdx & Det & ", LIN" & Det, Cadena(Filtros(2)), Cadena(Filtros(3)), Valor(Filtros(4)), Valor(Filtros(5)))
        If Lineas.Tables.Count = 0 Then Exit Sub
        Ds = Sel_Valores("", "SELECT MAX(CODETX) FROM ETX")
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then Codigo = Valor(Ds.Tables(0).Rows(0)(0))
        For Each Lin As DataRow In Lineas.Tables(0).Rows
            Codigo += 1
            Sql_Valores("", "INSERT INTO ETX (CODETX, ARTETX, DESETX, CANETX, LOTETX, PESETX, USUETX) VALUES (@P1, @P2, @P3, @P4, @P5, @P6, @P7)",
                        Codigo, Cadena(Lin("COD" & Det)), Mid(Cadena(Columna_Fila(Lin, "DES" & Det)), 1, 65), Valor(Columna_Fila(Lin, "CAN" & Det)),
                        Cadena(Columna_Fila(Lin, "LOT" & Det)), Valor(Columna_Fila(Lin, "PES" & Det)), Glo_Usu)
        Next
    End Sub

#End Region

End Class
