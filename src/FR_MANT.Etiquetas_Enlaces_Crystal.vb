Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "LÍNEA DE MENSAJES, IDIOMA, MONITORES, TECLAS"

    ' Valor que se pone en las casillas numéricas antes de rellenarlas.
    Private Const Cero As String = "0"

    ' Msg2 con un aviso: en rojo.
    Private Sub Resalta_Msg2()
        Msg2.BackColor = Color.Red
        Msg2.ForeColor = Color.White
    End Sub

    ' Msg2 como la deja el diseñador.
    Private Sub Normal_Msg2()
        Msg2.BackColor = SystemColors.ActiveBorder
        Msg2.ForeColor = SystemColors.WindowText
    End Sub

    ''' <summary>
    ''' El texto en el idioma del parámetro IDIOMA: cada traducción de IDITRA (ORIIDITRA por
    ''' FINIDITRA) se aplica en el orden ORDIDITRA.
    ''' </summary>
    Public Function Idioma(ByVal Texto As String) As String
        If Nada(Texto, False) Or DsIDITRA Is Nothing Then Return Texto
        If DsIDITRA.Tables.Count = 0 Then Return Texto
        For Each Fila As DataRow In DsIDITRA.Tables(0).Rows
            If Not Nada(Fila("ORIIDITRA"), False) Then Texto = Replace(Texto, Trim(Fila("ORIIDITRA")), Cadena(Fila("FINIDITRA")))
        Next
        Return Texto
    End Function

    Private Function Monitores() As Integer
        Return Screen.AllScreens.Length
    End Function

    ' Arrastrar la barra superior (panel, logo o mensaje) con el botón izquierdo mueve la pantalla.
    Private Sub ObjetoMouseMove(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left And (Loc.X <> 0 Or Loc.Y <> 0) And
           (sender.name = "MIPANEL" Or sender.name = "NUEVOLOGO" Or sender.name = "LBL_MENSOFYS") Then
            Me.Location = New Point(Me.Location.X + e.X - Loc.X, Me.Location.Y + e.Y - Loc.Y)
        End If
    End Sub

    ' Al pinchar un objeto con el botón derecho se dice cuál es y dónde está (para moverlo).
    Private Sub Mensaje_Objeto(ByVal Objeto As Object, ByVal Punto As Point)
        Dim Nombre As String = Objeto.Name
        Try
            Nombre = Objeto.Nombre
        Catch ex As Exception
        End Try
        ToolTip1.Show(Nombre & " X:" & Resolu_Real(Objeto.Location.X, CInt(PantaOriginalX), "X") &
                      " Y:" & Resolu_Real(Objeto.Location.Y, CInt(PantaOriginalX), "Y"), Objeto, Punto, 3000)
    End Sub

    ''' <summary>
    ''' Antes de cerrar la pantalla inicial: si queda otra pantalla abierta a la vista, se avisa y
    ''' no se cierra.
    ''' </summary>
    Private Function Check_Pantallas() As Boolean
        Dim Abiertas As String = ""

        If Forms Is Nothing Then Return True
        For I As Integer = 1 To UBound(Forms)
            If Forms(I).Estado <> "X" AndAlso Forms(I).Panta IsNot Nothing AndAlso Forms(I).Panta IsNot Me AndAlso
               Not Forms(I).Panta.IsDisposed AndAlso Forms(I).Panta.Visible Then
                Abiertas &= vbCrLf & Forms(I).Nombre
            End If
        Next
        If Abiertas = "" Then Return True
        MsgBox("AVISO: Cierre antes las pantallas abiertas:" & Abiertas, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal)
        Return False
    End Function

    ' Las teclas 1 a 9 (arriba o teclado numérico) pasan a esa pestaña.
    Private Sub Activa_Tab_Tecla(ByVal Tecla As Integer)
        Dim Num As Integer

        If Tecla >= Keys.NumPad1 And Tecla <= Keys.NumPad9 Then Num = Tecla - Keys.NumPad0 Else Num = Tecla - Keys.D0
        If Tab Is Nothing Or Num < 1 Or Num > Tabs Then Exit Sub
        If Num <= Tab.TabPages.Count Then Tab.SelectedIndex = Num - 1
    End Sub

    ' Pitido, o el sonido Fichero (en la carpeta del programa) si se da.
    Private Sub MiBeep(Optional ByVal Frecuencia As Integer = 0, Optional ByVal Duracion As Integer = 0, Optional ByVal Fichero As String = "")
        If Not Nada(Fichero, False) Then
            If InStr(Fichero, "\") = 0 Then Fichero = WsofysPath & "\" & Fichero
            If Existe_fic(Fichero) Then
                Try
                    Call New System.Media.SoundPlayer(Fichero).Play()
                    Exit Sub
                Catch ex As Exception
                End Try
            End If
        End If
        Beep()
    End Sub

#End Region

#Region "LABELS"

    ''' <summary>
    ''' Crea los labels de la pantalla (filas de LBL) en la pantalla o en su pestaña, como AddTextos
    ''' con los textos. Cada label se llama LBL más NOMLBL y queda en MLbl e ILbl.
    ''' </summary>
    Private Sub AddLabels()
        Dim Filas() As DataRow
        Dim Fila As DataRow
        Dim Lbl As MiLabel
        Dim Num As Integer = -1
        Dim Tab_Lbl As Integer
        Dim Estilo As FontStyle
        Dim Tamaño As Single
        Dim Fuente As String

        ReDim MLbl(0 To Num)
        Filas = DsLBL.Tables(0).Select("FRMLBL = '" & Replace(Pantalla, "'", "''") & "'", "TABLBL,ORDLBL,NOMLBL")

        For Each Fila In Filas
            Lbl = New MiLabel
            Lbl.Nombre = "LBL" & Cadena(Fila("NOMLBL"))
            Lbl.Name = Lbl.Nombre
            Lbl.Text = Traduce_Campos(Cadena(Fila("TXTLBL")), False)
            If Glo_Idioma Then Lbl.Text = Idioma(Lbl.Text)
            Lbl.Location = New Point(Resolu(Fila("POXLBL"), "X", PantaOriginalX, PantaOriginalY, "LBLLOCATION"), Resolu(Fila("POYLBL"), "Y", PantaOriginalX, PantaOriginalY, "LBLLOCATION"))
            Lbl.Size = New Size(Resolu(Fila("TAXLBL"), "X", PantaOriginalX, PantaOriginalY, "LBLSIZE"), Resolu(Fila("TAYLBL"), "Y", PantaOriginalX, PantaOriginalY, "LBLSIZE"))

            'Posible borde
            Select Case Cadena(Fila("BORLBL"))
                Case "1" : Lbl.BorderStyle = BorderStyle.Fixed3D
                Case "2" : Lbl.BorderStyle = BorderStyle.FixedSingle
                Case "3" : Lbl.BorderStyle = BorderStyle.None
            End Select
            Select Case Cadena(Fila("AJULBL"))
                Case "1" : Lbl.TextAlign = ContentAlignment.MiddleLeft
                Case "2" : Lbl.TextAlign = ContentAlignment.MiddleCenter
                Case "3" : Lbl.TextAlign = ContentAlignment.MiddleRight
            End Select

            'FNOLBL,FTILBL,FTALBL como en los textos
            Tamaño = Valor(Fila("FTALBL"))
            If Tamaño = 0 Then Tamaño = Lbl.Font.Size
            If LblFontSize <> 0 Then Tamaño = Tamaño * (1 + LblFontSize / 100)
            Select Case Cadena(Fila("FTILBL"))
                Case "1" : Estilo = FontStyle.Bold
                Case "2" : Estilo = FontStyle.Italic
                Case "4" : Estilo = FontStyle.Strikeout
                Case "5" : Estilo = FontStyle.Underline
                Case "6" : Estilo = FontStyle.Bold Or FontStyle.Underline
                Case "7" : Estilo = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
                Case "8" : Estilo = FontStyle.Italic Or FontStyle.Underline
                Case "9" : Estilo = FontStyle.Bold Or FontStyle.Italic
                Case Else : Estilo = FontStyle.Regular
            End Select
            If Nada(Fila("FNOLBL"), False) Then Fuente = Lbl.Font.Name Else Fuente = Cadena(Fila("FNOLBL"))
            Lbl.Font = New Font(Fuente, Resolu(Tamaño, "X", PantaOriginalX, PantaOriginalY, "LBLFONTSIZE"), Estilo)
            Lbl.Fno = Cadena(Fila("FNOLBL"))
            Lbl.Fti = Cadena(Fila("FTILBL"))
            Lbl.Fta = Tamaño

            Lbl.Col = Cadena(Fila("COLLBL"))
            Lbl.Cof = Cadena(Fila("COFLBL"))
            If Lbl.Col <> "" Then Lbl.ForeColor = MiColor(Lbl.Col, "LABEL " & Lbl.Nombre, Pantalla)
            If Lbl.Cof <> "" Then Lbl.BackColor = MiColor(Lbl.Cof, "LABEL " & Lbl.Nombre, Pantalla)
            If Fila.Table.Columns.IndexOf("AMED") <> -1 Then Lbl.Amed = CBool(Valor(Fila("AMED")) <> 0)

            Lbl.VisSN = (Cadena(Fila("VISLBL")) <> "N")
            Lbl.Visible = Lbl.VisSN

            Tab_Lbl = Val(Cadena(Fila("TABLBL")))
            If Tab_Lbl > Tabs Then
                If Tabs > 0 Then Tab_Lbl = 1 Else Tab_Lbl = 0
            End If
            If Tab_Lbl = 0 Then
                Me.Controls.Add(Lbl)
                Lbl.Caption = Campos_Caption(0, Me.Controls.IndexOf(Lbl), "", "0")
            Else
                Me.Tab.TabPages(Tab_Lbl - 1).Controls.Add(Lbl)
                Lbl.Caption = Campos_Caption(Tab_Lbl, Me.Tab.TabPages(Tab_Lbl - 1).Controls.IndexOf(Lbl), "", "0")
            End If

            If Not ILbl.Contains(Lbl.Nombre) Then
                Num += 1
                ReDim Preserve MLbl(0 To Num)
                MLbl(Num) = Lbl
                ILbl.Add(Num, Lbl.Nombre)
            End If
        Next
    End Sub

#End Region

#Region "ENLACES Y BÚSQUEDAS"

    ' El botón de búsqueda Wi1 del texto, si existe y se puede pulsar.
    Private Function Cumple_Wi1(ByVal Wi1 As String, ByRef Boton_Busqueda As String) As Boolean
        If Nada(Wi1, False) Then Return False
        If Not Existe_Boton(Wi1) Then Return False
        If Not Boton(Wi1).Enabled Then Return False
        Boton_Busqueda = Wi1
        Return True
    End Function

    ''' <summary>
    ''' Enlaces del texto. Cada parte de En1 es (CAMPO-CLAVE|COLUMNA=valor...): se busca en la tabla
    ''' del campo clave (CODCLI: CLI) la fila cuyo campo clave vale lo tecleado y las columnas dadas
    ''' valen lo indicado (@campos de la pantalla). La parte de En3 añade una condición (su primer
    ''' campo). El texto oculto ENL_ de la parte queda en 1 si existe y en 0 si no. Sin Solo_Marca, los
    ''' textos que pide la parte de En2 (TEXTO o TEXTO=COLUMNA) toman los datos de la fila.
    ''' </summary>
    Private Sub Haz_Enlazas(ByVal Txt As MiTextbox, Optional ByVal Forzado As Boolean = True, Optional ByVal Solo_Marca As Boolean = False)
        Dim Partes1(), Partes2(), Partes3() As String
        Dim Campos_Enl(), Campos_Des(), Condicion() As String
        Dim Tabla, Query, Destino, Columna As String
        Dim Valores() As Object
        Dim Ds As DataSet
        Dim Existe As Boolean
        Dim Pos As Integer

        If Txt Is Nothing Then Exit Sub
        If Nada(Txt.En1, False) Or Buscando Then Exit Sub
        If wilcard(Txt.Text) Then Exit Sub

        Partes1 = Get_Partes(Txt.En1)
        Partes2 = Get_Partes(Txt.En2)
        Partes3 = Get_Partes(Txt.En3)

        For J As Integer = 1 To UBound(Partes1)
            If Nada(Partes1(J), False) Then Continue For
            Campos_Enl = Get_Campos(Quita_Parentesis(Partes1(J)))
            If UBound(Campos_Enl) < 1 OrElse Mid(Campos_Enl(1), 1, 1) = "=" Then Continue For
            Tabla = Mid(Campos_Enl(1), 4)

            Existe = False
            Ds = Nothing
            If Not Nada(Txt.Text, False) And Tabla <> "" Then
                Valores = New Object() {Trim(Txt.Text)}
                Query = "SELECT * FROM " & Tabla & " WHERE " & Campos_Enl(1) & " = @P1"
                For K As Integer = 2 To UBound(Campos_Enl)
                    Pos = InStr(Campos_Enl(K), "=")
                    If Pos > 1 Then
                        Añade_Valor(Valores, Traduce_Campos(Mid(Campos_Enl(K), Pos + 1), False))
                        Query &= " AND " & Trim(Mid(Campos_Enl(K), 1, Pos - 1)) & " = @P" & (UBound(Valores) + 1)
                    End If
                Next
                If J <= UBound(Partes3) AndAlso Not Nada(Partes3(J), False) Then
                    Condicion = Get_Campos(Quita_Parentesis(Partes3(J)))
                    If UBound(Condicion) >= 1 AndAlso Not Nada(Condicion(1), False) AndAlso InStr(Condicion(1), "NO-OBLIGA") = 0 Then
                        Query &= " AND (" & Traduce_Campos(Condicion(1), False) & ")"
                    End If
                End If
                Ds = Sel_Valores(Cnn, Query, Valores)
                Existe = Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0
            End If

            If Existe_Texto("ENL_" & J & Campos_Enl(1) & "_" & Txt.Nombre) Then
                If Existe Then Texto("ENL_" & J & Campos_Enl(1) & "_" & Txt.Nombre).Text = "1" Else Texto("ENL_" & J & Campos_Enl(1) & "_" & Txt.Nombre).Text = "0"
            End If

            If Solo_Marca Or J > UBound(Partes2) Then Continue For
            If Nada(Partes2(J), False) Then Continue For
            Campos_Des = Get_Campos(Quita_Parentesis(Partes2(J)))
            For K As Integer = 1 To UBound(Campos_Des)
                Pos = InStr(Campos_Des(K), "=")
                If Pos > 1 Then
                    Destino = Trim(Mid(Campos_Des(K), 1, Pos - 1)) : Columna = Trim(Mid(Campos_Des(K), Pos + 1))
                Else
                    Destino = Trim(Campos_Des(K)) : Columna = Destino
                End If
                If Destino = "" Or Destino = Txt.Nombre Then Continue For
                If Existe AndAlso Ds.Tables(0).Columns.IndexOf(Columna) <> -1 Then
                    Pon_Enlace(Destino, Ds.Tables(0).Rows(0)(Columna))
                Else
                    Pon_Enlace(Destino, "")
                End If
            Next
        Next
    End Sub

    ' Pone el dato enlazado en el texto o label Destino de la pantalla.
    Private Sub Pon_Enlace(ByVal Destino As String, ByVal Dato As Object)
        If Dato Is DBNull.Value Then Dato = ""
        If Existe_Texto(Destino) Then
            Texto(Destino).Text = CStr(Dato)
            Edita_Texto(Texto(Destino))
        ElseIf Existe_Label(Destino) Then
            Label(Destino).Text = CStr(Dato)
        End If
    End Sub

    ''' <summary>
    ''' Una condición SQL como fórmula de selección de Crystal: columnas de las tablas de la pantalla
    ''' entre llaves ({FIC.CAMPO}), textos entre comillas dobles, % como *, fechas 'dd/mm/aaaa' como
    ''' Date (aaaa,mm,dd) y BETWEEN a AND b como in a to b.
    ''' </summary>
    Private Function Condicion_Sql_Crystal(ByVal Condicion As String) As String
        Dim Trozos() As String
        Dim Resultado As New System.Text.StringBuilder
        Dim Tablas(-1) As String
        Dim Trozo, Palabra, Antes, Despues, Texto As String
        Dim Pos, Fin As Integer

        If Nada(Condicion, False) Then Return Condicion
        If Clv IsNot Nothing Then
            For Each T As DataTable In Clv.Tables
                ReDim Preserve Tablas(UBound(Tablas) + 1)
                Tablas(UBound(Tablas)) = T.TableName
            Next
        End If
        If Fic <> "" And Array.IndexOf(Tablas, Fic) = -1 Then
            ReDim Preserve Tablas(UBound(Tablas) + 1)
            Tablas(UBound(Tablas)) = Fic
        End If

        ' Los trozos pares quedan fuera de comillas; los impares son los textos.
        Trozos = Split(Condicion, "'")
        For I As Integer = 0 To UBound(Trozos)
            Trozo = Trozos(I)
            If I Mod 2 = 1 Then
                If Trozo Like "##/##/####" Then
                    Resultado.Append("Date (" & Mid(Trozo, 7, 4) & "," & Mid(Trozo, 4, 2) & "," & Mid(Trozo, 1, 2) & ")")
                Else
                    Resultado.Append(Chr(34) & Replace(Replace(Trozo, Chr(34), Chr(34) & Chr(34)), "%", "*") & Chr(34))
                End If
            Else
                Pos = InStr(UCase(Trozo), "BETWEEN")
                Do While Pos > 0
                    If (Pos = 1 OrElse Not Es_Letra_Palabra(Mid(Trozo, Pos - 1, 1))) And Not Es_Letra_Palabra(Mid(Trozo, Pos + 7, 1)) Then
                        Trozo = Mid(Trozo, 1, Pos - 1) & "in" & Mid(Trozo, Pos + 7)
                        Pos = InStr(Pos + 2, UCase(Trozo), "BETWEEN")
                    Else
                        Pos = InStr(Pos + 1, UCase(Trozo), "BETWEEN")
                    End If
                Loop
                ' Cada palabra en mayúsculas que no va tras { o . ni ante }, . o ( puede ser una columna.
                Pos = 1
                Do While Pos <= Len(Trozo)
                    Fin = Pos
                    Do While Es_Letra_Palabra(Mid(Trozo, Fin, 1))
                        Fin = Fin + 1
                    Loop
                    If Fin = Pos Then
                        Resultado.Append(Mid(Trozo, Pos, 1))
                        Fin = Pos + 1
                    Else
                        Palabra = Mid(Trozo, Pos, Fin - Pos)
                        Antes = "" : Despues = Mid(Trozo, Fin, 1)
                        If Pos > 1 Then Antes = Mid(Trozo, Pos - 1, 1)
                        If Palabra Like "[A-Z]*" And Not Palabra Like "*[!A-Z0-9_]*" And Antes <> "{" And Antes <> "." And
                           Despues <> "}" And Despues <> "." And Despues <> "(" Then Palabra = Columna_Crystal(Palabra, Tablas)
                        Resultado.Append(Palabra)
                    End If
                    Pos = Fin
                Loop
            End If
        Next
        ' El AND que cierra un BETWEEN es el "to" del rango: tras " in " un texto, una fecha o un número.
        Texto = Resultado.ToString
        Pos = InStr(UCase(Texto), " IN ")
        Do While Pos > 0
            Fin = Pos + 4
            If Mid(Texto, Fin, 1) = Chr(34) Then
                Fin = InStr(Fin + 1, Texto, Chr(34))
            ElseIf UCase(Mid(Texto, Fin, 6)) = "DATE (" Then
                Fin = InStr(Fin + 6, Texto, ")")
            Else
                Do While Fin <= Len(Texto) AndAlso (Char.IsDigit(Texto, Fin - 1) Or Mid(Texto, Fin, 1) = "." Or Mid(Texto, Fin, 1) = "-")
                    Fin = Fin + 1
                Loop
                Fin = Fin - 1
                If Fin < Pos + 4 Then Fin = 0
            End If
            If Fin > 0 AndAlso UCase(Mid(Texto, Fin + 1, 5)) = " AND " Then
                Texto = Mid(Texto, 1, Fin) & " to " & Mid(Texto, Fin + 6)
                Pos = InStr(Fin + 5, UCase(Texto), " IN ")
            Else
                Pos = InStr(Pos + 1, UCase(Texto), " IN ")
            End If
        Loop
        Return Texto
    End Function

    ' Letra, cifra, marca o _ (lo que va dentro de una palabra de la condición).
    Private Function Es_Letra_Palabra(ByVal Letra As String) As Boolean
        If Letra = "" Then Return False
        If Char.IsLetterOrDigit(Letra, 0) Then Return True
        Return Char.GetUnicodeCategory(Letra, 0) = Globalization.UnicodeCategory.NonSpacingMark Or
               Char.GetUnicodeCategory(Letra, 0) = Globalization.UnicodeCategory.ConnectorPunctuation
    End Function

    Private Function Columna_Crystal(ByVal Nombre As String, ByVal Tablas() As String) As String
        For Each T As String In Tablas
            If Len(Nombre) > Len(T) AndAlso Nombre.EndsWith(T) AndAlso Clv.Tables.IndexOf(T) <> -1 AndAlso
               Clv.Tables(T).Columns.IndexOf(Nombre) <> -1 Then
                Return "{" & T & "." & Nombre & "}"
            End If
        Next
        Return Nombre
    End Function

    ''' <summary>
    ''' Lee las filas de la lista: SELECT Campos FROM Tablas WHERE Condicion Orden, con las tablas
    ''' lógicas de Fic_Logicos (ORIGEN|DESTINO|...) sustituidas. Ultima_Select guarda la consulta.
    ''' </summary>
    Private Function Lee_Datos(ByVal Tablas As String, ByVal Campos As String, ByVal Condicion As String, ByVal Parametros As String,
                               ByVal Orden As String, ByVal Cnn_Datos As String, ByVal Fic_Logicos As String, ByRef Ultima_Select As String) As DataSet
        Dim Partes() As String
        Dim Query As String

        If Not Nada(Fic_Logicos, False) Then
            Partes = Get_Campos(Fic_Logicos)
            For X As Integer = 1 To UBound(Partes) - 1 Step 2
                Tablas = Replace(Tablas, Partes(X), Partes(X + 1))
            Next
        End If
        If Nada(Campos, False) Then Campos = "*"
        Query = "SELECT " & Campos & " FROM " & Tablas
        If Not Nada(Condicion, False) Then Query &= " WHERE " & Condicion
        Query &= Orden
        Ultima_Select = Query
        Return Sel(Query, Parametros, Cnn_Datos, False, False, "", "", False)
    End Function

    ' Tipo (N número, F fecha, A texto) de la columna, según el texto de la pantalla o la tabla.
    Private Function Tipo_Dato_Campo(ByVal Columna As String) As String
        Dim Tabla As DataTable

        If Existe_Texto(Columna) Then
            If Texto(Columna).Tip = "M" Then Return "A"
            Return Texto(Columna).Tip
        End If
        Tabla = New_row(Mid(Columna, 4)).Table
        If Tabla.Columns.IndexOf(Columna) = -1 Then Return "A"
        Select Case Type.GetTypeCode(Tabla.Columns(Columna).DataType)
            Case TypeCode.DateTime
                Return "F"
            Case TypeCode.Decimal, TypeCode.Double, TypeCode.Single, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Byte
                Return "N"
            Case Else
                Return "A"
        End Select
    End Function

#End Region

End Class
