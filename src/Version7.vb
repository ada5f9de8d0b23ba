Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Microsoft.Win32

Module Version7

    '------------------------------------------------------------------------------------------------------------
    '-- FILAS: NULOS, VALORES POR DEFECTO Y ALTAS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Deja sin nulos las columnas de la fila antes de leerla o grabarla: los textos en blanco
    ''' ("" o, con Blancos False, el " " que Graba escribe por un texto vacío), los números a 0 y
    ''' los lógicos a False. Las fechas, imágenes y demás tipos siguen nulos (Graba no los escribe).
    ''' Campos, columnas separadas por comas que se dejan como están. Hay_Error queda True si alguna
    ''' columna no se pudo asignar.
    ''' </summary>
    Public Sub QuitarNulos(ByVal Fila As DataRow, Optional ByVal Blancos As Boolean = True, Optional ByRef Hay_Error As Boolean = False, Optional ByVal Campos As String = "")
        Dim Col As DataColumn

        Hay_Error = False
        If Fila Is Nothing Then Exit Sub
        If Fila.RowState = DataRowState.Deleted Then Exit Sub

        For Each Col In Fila.Table.Columns
            If InStr("," & UCase(Campos) & ",", "," & UCase(Col.ColumnName) & ",") > 0 Then Continue For
            If Not Fila(Col) Is DBNull.Value Then Continue For
            If Col.ReadOnly Or Col.Expression <> "" Then Continue For
            Try
                Select Case Type.GetTypeCode(Col.DataType)
                    Case TypeCode.String
                        If Blancos Then Fila(Col) = "" Else Fila(Col) = " "
                    Case TypeCode.Char
                        Fila(Col) = " "c
                    Case TypeCode.Boolean
                        Fila(Col) = False
                    Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                         TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                        Fila(Col) = Convert.ChangeType(0, Col.DataType)
                End Select
            Catch ex As Exception
                Hay_Error = True
                Depura("QuitarNulos " & Col.ColumnName & ": " & ex.Message, False)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Pone en las columnas nulas de una fila nueva los valores por defecto que su tabla tiene en la
    ''' base de datos (los DEFAULT de la columna y los DEF_... enlazados con sp_bindefault), para que
    ''' QuitarNulos no los tape con blancos y ceros. La tabla es la de New_row; si la fila no la
    ''' dice, la de las tres últimas letras de su primera columna. Devuelve la misma fila.
    ''' </summary>
    Public Function Valores_Defecto_Fic(ByVal Fila As DataRow) As DataRow
        Dim Fic As String
        Dim Ds As DataSet
        Dim Dr As DataRow
        Dim Col As DataColumn
        Dim Defecto As Object

        If Fila Is Nothing Then Return Fila
        Fic = UCase(Trim(Fila.Table.TableName))
        If (Fic = "" Or Fic = "TABLE") And Fila.Table.Columns.Count > 0 Then
            Fic = UCase(Mid(Fila.Table.Columns(0).ColumnName, 4))
        End If
        If Fic = "" Then Return Fila

        Ds = Sel_Valores("", "SELECT COLUMN_NAME, COLUMN_DEFAULT FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @P1 AND COLUMN_DEFAULT IS NOT NULL", Fic)
        If Ds.Tables.Count = 0 Then Return Fila

        For Each Dr In Ds.Tables(0).Rows
            If Fila.Table.Columns.IndexOf(Cadena(Dr("COLUMN_NAME"))) = -1 Then Continue For
            Col = Fila.Table.Columns(Cadena(Dr("COLUMN_NAME")))
            If Not Fila(Col) Is DBNull.Value Then Continue For
            Defecto = Valor_Defecto(Cadena(Dr("COLUMN_DEFAULT")))
            If Defecto Is Nothing Then Continue For
            Try
                If Col.DataType Is GetType(String) Then
                    Fila(Col) = CStr(Defecto)
                ElseIf Col.DataType Is GetType(Date) Then
                    If IsDate(Defecto) Then Fila(Col) = CDate(Defecto)
                Else
                    Fila(Col) = Convert.ChangeType(Valor(Replace(CStr(Defecto), ".", ",")), Col.DataType)
                End If
            Catch ex As Exception
                Depura("Valores_Defecto_Fic " & Fic & "." & Col.ColumnName & ": " & ex.Message, False)
            End Try
        Next

        Return Fila
    End Function

    ' Valor de un DEFAULT tal como lo guarda el servidor: "((0))", "('N')", "(N'ABC')", "(getdate())"
    ' o, si es un DEF_ enlazado, "CREATE DEFAULT DEF_CERO AS '0'". Nothing si no es un valor.
    Private Function Valor_Defecto(ByVal Texto As String) As Object
        Dim P As Integer

        Texto = Trim(Texto)
        If UCase(Mid(Texto, 1, 14)) = "CREATE DEFAULT" Then
            P = InStr(UCase(Texto), " AS ")
            If P = 0 Then Return Nothing
            Texto = Trim(Mid(Texto, P + 4))
        End If
        Do While Len(Texto) >= 2 And Mid(Texto, 1, 1) = "(" And Right(Texto, 1) = ")"
            Texto = Trim(Mid(Texto, 2, Len(Texto) - 2))
        Loop
        If UCase(Mid(Texto, 1, 2)) = "N'" Then Texto = Mid(Texto, 2)
        If Len(Texto) >= 2 And Mid(Texto, 1, 1) = "'" And Right(Texto, 1) = "'" Then
            Return Replace(Mid(Texto, 2, Len(Texto) - 2), "''", "'")
        End If
        If UCase(Texto) = "GETDATE()" Or UCase(Texto) = "CURRENT_TIMESTAMP" Or UCase(Texto) = "CURRENT_TIMESTAMP()" Then Return Now
        If IsNumeric(Replace(Texto, ".", ",")) Then Return Texto
        Return Nothing
    End Function

    ''' <summary>
    ''' Alta de un cliente: la fila (New_row("CLI") con Valores_Defecto_Fic) se graba sin nulos, con la
    ''' cuenta 43 de su código cuando no trae CUECLI, y su cuenta se da de alta en contabilidad.
    ''' </summary>
    Public Sub Crea_Cli(ByVal Fila As DataRow)
        Dim Nombre As String

        If Fila Is Nothing Then Exit Sub
        If Fila.Table.Columns.IndexOf("CUECLI") <> -1 Then
            If Nada(Fila("CUECLI"), False) Then Fila("CUECLI") = Puntet("43." & Cadena(Fila("CODCLI")))
        End If
        QuitarNulos(Fila, True, False, "")
        Datos.Graba("CLI", Fila, "A", "", False, "", "", "", "", "")

        If Fila.Table.Columns.IndexOf("CUECLI") <> -1 Then
            Nombre = ""
            If Fila.Table.Columns.IndexOf("RZSCLI") <> -1 Then Nombre = Cadena(Fila("RZSCLI"))
            If Nombre = "" And Fila.Table.Columns.IndexOf("NOMCLI") <> -1 Then Nombre = Cadena(Fila("NOMCLI"))
            If Fila.Table.Columns.IndexOf("CIFCLI") <> -1 Then
                Datos.Crea_Mae(Fila("CUECLI"), Nombre, Fila("CIFCLI"))
            Else
                Datos.Crea_Mae(Fila("CUECLI"), Nombre, "")
            End If
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------------
    '-- CONSTANTES DE LAS PANTALLAS (!HOY, !HORA...) Y TEXTOS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Valor de una constante "!" de las acciones y parámetros: !HOY (dd/MM/yyyy; !HOYSEL entre
    ''' comillas, para la condición de una SQL), !HORA (10,30),
    ''' !HORASQL (10.30, para el texto de una SQL), !HORAPUN (10:30), !DIR y !DIRSIN (carpeta de la
    ''' empresa con y sin la barra final), !USUARIO, !PANTALLA, !ULTTXT (último campo
    ''' tecleado) y !TITFRM, !FI1FRM, !FI2FRM de la pantalla. Con SQL Server la fecha y la hora son
    ''' las del servidor. Encontrado queda False (y vuelve el nombre) si no es una de ellas.
    ''' </summary>
    Public Function Dato_Especial(ByVal Nombre As String, Optional ByVal Last_Texto_Tecleado As String = "", Optional ByVal Ultimo_Txt As String = "",
                                  Optional ByRef Encontrado As Boolean = True, Optional ByVal Pantalla As String = "", Optional ByVal Fi1Frm As String = "",
                                  Optional ByVal Fi2Frm As String = "", Optional ByVal TitFrm As String = "", Optional ByVal IdPantalla As Integer = 0) As String
        Dim Momento As Date

        Encontrado = True
        Select Case UCase(Trim(Nombre))
            Case "!HOY"
                Return Format(Ahora(), "dd/MM/yyyy")
            Case "!HOYSEL"
                Return "'" & Format(Ahora(), "dd/MM/yyyy") & "'"
            Case "!HORA"
                Momento = Ahora()
                Return Format(Momento.Hour, "00") & "," & Format(Momento.Minute, "00")
            Case "!HORASQL"
                Momento = Ahora()
                Return Format(Momento.Hour, "00") & "." & Format(Momento.Minute, "00")
            Case "!HORAPUN"
                Momento = Ahora()
                Return Format(Momento.Hour, "00") & ":" & Format(Momento.Minute, "00")
            Case "!DIR"
                Return Glo_Path
            Case "!DIRSIN"
                Return Glo_PathSin
            Case "!USUARIO"
                Return Glo_Usu
            Case "!PANTALLA"
                Return Pantalla
            Case "!ULTTXT"
                Return Last_Texto_Tecleado
            Case "!TITFRM"
                Return TitFrm
            Case "!FI1FRM"
                Return Fi1Frm
            Case "!FI2FRM"
                Return Fi2Frm
        End Select
        Encontrado = False
        Return Nombre
    End Function

    ' Fecha y hora del servidor de la empresa (las mismas para todos los puestos), o las del equipo.
    Private Function Ahora() As Date
        Dim Ds As DataSet
        Dim Avisa_Ant As Boolean = Avisa_Error

        If SqlServer Then
            Avisa_Error = False
            Ds = Datos.Sel("SELECT GETDATE()", "", "", False, False, "", "", False)
            Avisa_Error = Avisa_Ant
            If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 AndAlso IsDate(Ds.Tables(0).Rows(0)(0)) Then
                Return CDate(Ds.Tables(0).Rows(0)(0))
            End If
        End If
        Return Now
    End Function

    ''' <summary>
    ''' Dato "!M-CAMPO" de las acciones: el campo de la primera fila de Ds_Comun, con los números
    ''' editados si Edita_Numeros_Ds_Comun. Sin datos o sin el campo vuelve vacío.
    ''' </summary>
    Public Function XML_Ds_Comun_Dato(ByVal Nombre As String) As String
        Dim Campo As String = Replace(Nombre, "!M-", "")
        Dim Dato As Object

        If Ds_Comun Is Nothing OrElse Ds_Comun.Tables.Count = 0 OrElse Ds_Comun.Tables(0).Rows.Count = 0 Then Return ""
        If Ds_Comun.Tables(0).Columns.IndexOf(Campo) = -1 Then Return ""
        Dato = Ds_Comun.Tables(0).Rows(0)(Campo)
        If Dato Is DBNull.Value Then Return ""
        If Edita_Numeros_Ds_Comun Then
            Select Case Dato.GetType().ToString()
                Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Byte"
                    Return mk_edit("1", Dato, False)
            End Select
        End If
        Return CStr(Dato)
    End Function

    ''' <summary>
    ''' Quita los saltos de línea de un texto de configuración (listas de campos, operaciones).
    ''' </summary>
    Public Function Quita_Intros(ByVal Texto As Object) As String
        Return Replace(Replace(Replace(Cadena(Texto), vbCrLf, ""), vbCr, ""), vbLf, "")
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- COLORES Y PANTALLAS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Color de un código de los diseños de pantalla (COLTXT, COFBOT, COLLIS...): los 50x son los de
    ''' los campos (501 letra, 502 fondo, 503 selección, 504-507 campo desactivado/activado, 508-511
    ''' campo enfocado), 512 los botones del TPV, 520 y 560 los botones, y los 80x los de la pantalla
    ''' (801 paneles y títulos, 802 dibujo, 803 fondo de la pantalla y de las pestañas, 805 pestaña
    ''' elegida). El resto de 500 a 599 es una paleta por decenas. También vale un nombre de color
    ''' ("RED"), "#RRGGBB" o un número ARGB. Nombre y Pantalla dicen de qué objeto es.
    ''' </summary>
    Public Function MiColor(ByVal Codigo As Object, Optional ByVal Nombre As String = "", Optional ByVal Pantalla As String = "") As Color
        Dim Txt As String = UCase(Trim(Cadena(Codigo)))
        Dim N As Integer

        Select Case Txt
            Case "501" : Return Color.Black
            Case "502" : Return Color.White
            Case "503" : Return Color.SteelBlue
            Case "504" : Return Color.DimGray
            Case "505" : Return Color.Gainsboro
            Case "506" : Return Color.Black
            Case "507" : Return Color.White
            Case "508" : Return Color.Black
            Case "509" : Return Color.LightYellow
            Case "510" : Return Color.Navy
            Case "511" : Return Color.LightCyan
            Case "512" : Return Color.LightSteelBlue
            Case "520", "560" : Return SystemColors.Control
            Case "801" : Return Color.SteelBlue
            Case "802" : Return Color.LightSteelBlue
            Case "803" : Return Color.AliceBlue
            Case "804" : Return Color.LightGray
            Case "805" : Return Color.LightSkyBlue
        End Select

        If Txt = "" Then Return SystemColors.Control
        If Mid(Txt, 1, 1) = "#" And Len(Txt) = 7 Then
            Try
                Return ColorTranslator.FromHtml(Txt)
            Catch ex As Exception
                Return SystemColors.Control
            End Try
        End If
        If Not IsNumeric(Txt) Then
            If Color.FromName(Txt).IsKnownColor Then Return Color.FromName(Txt)
            Return SystemColors.Control
        End If
        N = CInt(Valor(Txt))
        If N >= 500 And N <= 599 Then Return Color_Paleta(N - 500)
        If N >= 800 And N <= 899 Then Return Color_Paleta(N - 800)
        If N > 999 Or N < 0 Then Return Color.FromArgb(255, Color.FromArgb(N))
        Return Color_Paleta(N Mod 100)
    End Function

    ' Decenas: tono de la rueda de color (0 grises); unidades: de oscuro a claro.
    Private Function Color_Paleta(ByVal Indice As Integer) As Color
        Dim Tono As Integer = Indice \ 10
        Dim Luz As Double = 0.25 + (Indice Mod 10) * 0.07
        Dim C As Double, X As Double, M As Double
        Dim R As Double, G As Double, B As Double
        Dim H As Double

        If Tono = 0 Then
            Return Color.FromArgb(CInt(Luz * 255), CInt(Luz * 255), CInt(Luz * 255))
        End If
        H = (Tono - 1) * 40
        C = (1 - Math.Abs(2 * Luz - 1)) * 0.8
        X = C * (1 - Math.Abs((H / 60) Mod 2 - 1))
        M = Luz - C / 2
        Select Case CInt(Math.Floor(H / 60)) Mod 6
            Case 0 : R = C : G = X : B = 0
            Case 1 : R = X : G = C : B = 0
            Case 2 : R = 0 : G = C : B = X
            Case 3 : R = 0 : G = X : B = C
            Case 4 : R = X : G = 0 : B = C
            Case Else : R = C : G = 0 : B = X
        End Select
        Return Color.FromArgb(CInt((R + M) * 255), CInt((G + M) * 255), CInt((B + M) * 255))
    End Function

    ''' <summary>
    ''' Estado de la pantalla en Forms: "M" editando, "-" consultando y "X" cerrada (Abre_Form reutiliza
    ''' los huecos en "X").
    ''' </summary>
    Public Sub Cambia_Estado_Pantalla(ByVal IdPantalla As Integer, ByVal Estado As String)
        If Comun_Publico.Forms Is Nothing Then Exit Sub
        If IdPantalla < 0 Or IdPantalla > UBound(Comun_Publico.Forms) Then Exit Sub
        Comun_Publico.Forms(IdPantalla).Estado = Estado
    End Sub

    ''' <summary>
    ''' True si el usuario ya ha fichado hoy el inicio de jornada: una anotación FICHAJE suya de hoy
    ''' en el registro de control CTR (Controla_Braletro(..., "FICHAJE")).
    ''' </summary>
    Public Function Fichado_Inicio() As Boolean
        Dim Ds As DataSet

        Ds = Sel_Valores("", "SELECT COUNT(*) FROM CTR WHERE USUCTR = @P1 AND TXTCTR LIKE @P2 AND HORCTR LIKE @P3",
                         Mid(Glo_Usu, 1, 8), "FICHAJE%", Format(Ahora(), "dd/MM/yyyy") & "%")
        If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then Return False
        Return Valor(Ds.Tables(0).Rows(0)(0)) > 0
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- TOTALES DE LÍNEAS Y DOCUMENTOS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Total de una línea de documento, la misma regla que la restricción _RESTRICCIONES_TOTLINEA
    ''' (Version8.Crea_Restricciones): por unidades CAN × (UNI, o 1 si es 0) × PRE × (1-DT1/100) ×
    ''' (1-DT2/100) × (1-DT3/100) + CAN × TASA; por kilos (KOU "K") PES en lugar de CAN × UNI. Las
    ''' líneas de DMO son CAN × UPC o PES × UPC. Fic es la tabla de la línea (DAC, DFP...); sin él se
    ''' toma de la columna COD... de la fila. Redondea a Decimales.
    ''' </summary>
    Public Function Total_Linea(ByVal Fila As DataRow, Optional ByVal Fic As String = "", Optional ByVal Decimales As Integer = 2) As Double
        Dim Cantidad As Double, Unidades As Double, Dtos As Double, Total As Double
        Dim Col As DataColumn

        If Fila Is Nothing Then Return 0
        If Fic = "" Then
            For Each Col In Fila.Table.Columns
                If UCase(Mid(Col.ColumnName, 1, 3)) = "COD" And Len(Col.ColumnName) > 3 Then
                    Fic = UCase(Mid(Col.ColumnName, 4))
                    Exit For
                End If
            Next
        End If

        If UCase(Fic) = "DMO" Then
            If Cadena(Campo_Fila(Fila, "KOU" & Fic)) = "K" Then
                Total = Num_Fila(Fila, "PES" & Fic) * Num_Fila(Fila, "UPC" & Fic)
            Else
                Total = Num_Fila(Fila, "CAN" & Fic) * Num_Fila(Fila, "UPC" & Fic)
            End If
            Return Redondea(Total, Decimales)
        End If

        Dtos = (1 - Num_Fila(Fila, "DT1" & Fic) / 100) * (1 - Num_Fila(Fila, "DT2" & Fic) / 100) * (1 - Num_Fila(Fila, "DT3" & Fic) / 100)
        If Cadena(Campo_Fila(Fila, "KOU" & Fic)) = "K" Then
            Cantidad = Num_Fila(Fila, "PES" & Fic)
            Unidades = 1
        Else
            Cantidad = Num_Fila(Fila, "CAN" & Fic)
            Unidades = Num_Fila(Fila, "UNI" & Fic)
            If Unidades = 0 Then Unidades = 1
        End If
        Total = Cantidad * Unidades * Num_Fila(Fila, "PRE" & Fic) * Dtos + Cantidad * Num_Fila(Fila, "TASA" & Fic)

        Return Redondea(Total, Decimales)
    End Function

    ''' <summary>
    ''' Prendas de una línea de tallas y colores (DDCTC, DDPTC): la suma de sus tallas C01 a C20.
    ''' </summary>
    Public Function Cantidad_Linea_Tyc(ByVal Fila As DataRow, ByVal Fic As String) As Double
        Dim Talla As Integer
        Dim Suma As Double = 0

        If Fila Is Nothing Then Return 0
        For Talla = 1 To 20
            Suma += Num_Fila(Fila, "C" & Format(Talla, "00") & Fic)
        Next
        Return Suma
    End Function

    ''' <summary>
    ''' Total de una línea de tallas y colores: sus prendas × PRE con sus descuentos, a dos decimales.
    ''' </summary>
    Public Function Total_Linea_Tyc(ByVal Fila As DataRow, ByVal Fic As String) As Double
        Dim Dtos As Double

        If Fila Is Nothing Then Return 0
        Dtos = (1 - Num_Fila(Fila, "DT1" & Fic) / 100) * (1 - Num_Fila(Fila, "DT2" & Fic) / 100) * (1 - Num_Fila(Fila, "DT3" & Fic) / 100)
        Return Redondea(Cantidad_Linea_Tyc(Fila, Fic) * Num_Fila(Fila, "PRE" & Fic) * Dtos, 2)
    End Function

    ''' <summary>
    ''' Suma de la columna Campo en las filas de la lista (DataSet o tabla) que cumplen Condicion
    ''' (expresión de DataTable.Select; vacía, todas), redondeada a Decimales.
    ''' </summary>
    Public Function Total_Ds(ByVal Lista As Object, ByVal Campo As String, Optional ByVal Condicion As String = "", Optional ByVal Decimales As Integer = 2) As Double
        Dim Tabla As DataTable
        Dim Fila As DataRow
        Dim Suma As Double = 0

        If TypeOf Lista Is DataSet Then
            If CType(Lista, DataSet).Tables.Count = 0 Then Return 0
            Tabla = CType(Lista, DataSet).Tables(0)
        ElseIf TypeOf Lista Is DataTable Then
            Tabla = CType(Lista, DataTable)
        Else
            Return 0
        End If
        If Tabla.Columns.IndexOf(Campo) = -1 Then Return 0

        For Each Fila In Tabla.Select(Cadena(Condicion))
            Suma += Num_Fila(Fila, Campo)
        Next
        Return Redondea(Suma, Decimales)
    End Function

    ''' <summary>
    ''' Recalcula y graba los totales de la cabecera de un documento (CRC, CPC, CAC, CFC y los de
    ''' proveedor) a partir de los totales de sus líneas (ver Totales_Documento). Eor "E" clientes,
    ''' "R" proveedores. Devuelve la cabecera con los totales, o Nothing si el documento no está.
    ''' Vd2, No_Hagas_Activated y Menor_90 llegan de las pantallas; los totales no dependen de ellos.
    ''' </summary>
    Public Function Actualiza_Totales_Doc(ByVal Eor As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String,
                                          Optional ByVal Vd2 As Double = -1, Optional ByRef No_Hagas_Activated As Boolean = False,
                                          Optional ByVal Menor_90 As Boolean = False) As DataRow
        Dim Cab As String = Set_Fic_Cab(Doc, Eor)
        Dim Det As String = Set_Fic_Det(Doc, Eor)
        Dim Enlace As String
        If Eor = "E" Or Eor = "6" Then Enlace = "CDC" & Det Else Enlace = "CDP" & Det
        Dim Ds_Cab As DataSet, Ds_Lin As DataSet

        Ds_Cab = Sel_Valores("", "SELECT * FROM " & Cab & " WHERE DOC" & Cab & " = @P1 AND TIP" & Cab & " = @P2 AND NUM" & Cab & " = @P3", Doc, Tip, Num)
        If Ds_Cab.Tables.Count = 0 OrElse Ds_Cab.Tables(0).Rows.Count = 0 Then Return Nothing

        Ds_Lin = Sel_Valores("", "SELECT L.*, A.IVAART AS IVA_ART FROM " & Det & " L LEFT OUTER JOIN ART A ON L.COD" & Det & " = A.CODART " &
                             "WHERE L.DOC" & Det & " = @P1 AND L.TIP" & Det & " = @P2 AND L." & Enlace & " = @P3", Doc, Tip, Num)
        If Ds_Lin.Tables.Count = 0 Then Return Nothing

        Return Graba_Totales(Eor, Ds_Cab.Tables(0).Rows(0), Cab, Ds_Lin.Tables(0), Det, 0,
                             " WHERE DOC" & Cab & " = @P1 AND TIP" & Cab & " = @P2 AND NUM" & Cab & " = @P3", Doc, Tip, Num)
    End Function

    ''' <summary>
    ''' Lo mismo para los documentos de tallas y colores (CDCTC/DDCTC, CDPTC/DDPTC, con serie): la clase
    ''' de IVA de cada línea es la de su modelo, y SumaPortes se suma a la primera clase.
    ''' </summary>
    Public Function Actualiza_Totales_Doc_Tyc(ByVal Eor As String, ByVal Doc As String, ByVal Tip As String, ByVal Ser As String, ByVal Num As String,
                                              Optional ByVal Vd3 As Double = 0, Optional ByVal SumaPortes As Double = 0, Optional ByVal Avisa As Boolean = False) As DataRow
        Dim Cab As String = Set_Fic_Cab_Tyc(Doc, Eor)
        Dim Det As String = "D" & Mid(Cab, 2)
        Dim Ds_Cab As DataSet, Ds_Lin As DataSet

        If Cab <> "CDCTC" And Cab <> "CDPTC" Then Return Nothing

        Ds_Cab = Sel_Valores("", "SELECT * FROM " & Cab & " WHERE DOC" & Cab & " = @P1 AND TIP" & Cab & " = @P2 AND SER" & Cab & " = @P3 AND NUM" & Cab & " = @P4", Doc, Tip, Ser, Num)
        If Ds_Cab.Tables.Count = 0 OrElse Ds_Cab.Tables(0).Rows.Count = 0 Then Return Nothing

        Ds_Lin = Sel_Valores("", "SELECT L.*, M.IVAMODE AS IVA_ART FROM " & Det & " L LEFT OUTER JOIN MODE M ON L.MOD" & Det & " = M.CODMODE " &
                             "WHERE L.DOC" & Det & " = @P1 AND L.TIP" & Det & " = @P2 AND L.SER" & Det & " = @P3 AND L.NUM" & Det & " = @P4", Doc, Tip, Ser, Num)
        If Ds_Lin.Tables.Count = 0 Then Return Nothing

        Return Graba_Totales(Eor, Ds_Cab.Tables(0).Rows(0), Cab, Ds_Lin.Tables(0), Det, SumaPortes,
                             " WHERE DOC" & Cab & " = @P1 AND TIP" & Cab & " = @P2 AND SER" & Cab & " = @P3 AND NUM" & Cab & " = @P4", Doc, Tip, Ser, Num)
    End Function

    ' Calcula los totales en la cabecera y graba las columnas calculadas con la condición dada.
    Private Function Graba_Totales(ByVal Eor As String, ByVal Fila_Cab As DataRow, ByVal Cab As String, ByVal Lineas As DataTable, ByVal Det As String,
                                   ByVal Portes As Double, ByVal Donde As String, ByVal ParamArray Claves() As Object) As DataRow
        Dim Columnas() As String
        Dim Valores(-1) As Object
        Dim Sentencia As String = ""
        Dim I As Integer

        Columnas = Split(Totales_Documento(Eor, Fila_Cab, Cab, Lineas, Det, Portes), ",")
        For I = 0 To UBound(Claves)
            Añade_Valor(Valores, Claves(I))
        Next
        For I = 0 To UBound(Columnas)
            If Columnas(I) = "" Then Continue For
            Añade_Valor(Valores, Fila_Cab(Columnas(I)))
            Sentencia = Sentencia & "," & Columnas(I) & " = @P" & (UBound(Valores) + 1)
        Next
        If Sentencia <> "" Then
            Sql_Valores("", "UPDATE " & Cab & " SET " & Mid(Sentencia, 2) & Donde, Valores)
        End If
        Return Fila_Cab
    End Function

    ''' <summary>
    ''' Totales de la cabecera Fila_Cab (tabla Cab) desde el total TOT de sus Lineas (tabla Det). Cada
    ''' línea va a su clase de IVA (su IVA..., o la del artículo en IVA_ART, o la 1): BRU es la suma;
    ''' los descuentos de cabecera se encadenan, IDC = BRU × DCO%, IDP = (BRU-IDC) × DPP%, IDE =
    ''' (BRU-IDC-IDP) × DES%; cada base BAn es su importe con esos descuentos, con su IVn y RQn (los de
    ''' la cabecera o, a 0, los parámetros IVn/RQn; IVA "N" sin IVA, REQ distinto de "S" sin recargo).
    ''' Con IVA "I" los precios llevan el IVA: el total de cada clase se queda y la base se saca de
    ''' él. BAI, IIV, IRE y TOT son las sumas. Devuelve las columnas asignadas, separadas por comas.
    ''' </summary>
    Public Function Totales_Documento(ByVal Eor As String, ByVal Fila_Cab As DataRow, ByVal Cab As String, ByVal Lineas As DataTable, ByVal Det As String,
                                      Optional ByVal Portes As Double = 0) As String
        Dim Importe(6) As Double
        Dim Clase As Integer
        Dim Linea As DataRow
        Dim Bru As Double, Idc As Double, Idp As Double, Ide As Double, Factor As Double
        Dim Tipo_Iva As String, Req As String
        Dim Tasa_Iva As Double, Tasa_Req As Double
        Dim Total_Clase As Double, Base As Double, Cuota_Iva As Double, Cuota_Req As Double
        Dim Bai As Double = 0, Iiv As Double = 0, Ire As Double = 0, Tot As Double = 0
        Dim Hechas As String = ""
        Dim K As Integer

        For Each Linea In Lineas.Rows
            If Linea.RowState = DataRowState.Deleted Then Continue For
            Clase = CInt(Val(Cadena(Campo_Fila(Linea, "IVA" & Det))))
            If Clase < 1 Or Clase > 6 Then Clase = CInt(Val(Cadena(Campo_Fila(Linea, "IVA_ART"))))
            If Clase < 1 Or Clase > 6 OrElse Fila_Cab.Table.Columns.IndexOf("BA" & Clase & Cab) = -1 Then Clase = 1
            If Lineas.Columns.IndexOf("TOT" & Det) <> -1 Then
                Importe(Clase) += Num_Fila(Linea, "TOT" & Det)
            Else
                Importe(Clase) += Total_Linea_Tyc(Linea, Det)
            End If
        Next
        Importe(1) += Portes

        For K = 1 To 6
            Bru += Importe(K)
        Next
        Bru = Redondea(Bru, 2)
        Idc = Redondea(Bru * Num_Fila(Fila_Cab, "DCO" & Cab) / 100, 2)
        Idp = Redondea((Bru - Idc) * Num_Fila(Fila_Cab, "DPP" & Cab) / 100, 2)
        Ide = Redondea((Bru - Idc - Idp) * Num_Fila(Fila_Cab, "DES" & Cab) / 100, 2)
        Factor = (1 - Num_Fila(Fila_Cab, "DCO" & Cab) / 100) * (1 - Num_Fila(Fila_Cab, "DPP" & Cab) / 100) * (1 - Num_Fila(Fila_Cab, "DES" & Cab) / 100)

        Tipo_Iva = UCase(Cadena(Campo_Fila(Fila_Cab, "IVA" & Cab)))
        Req = UCase(Cadena(Campo_Fila(Fila_Cab, "REQ" & Cab)))

        For K = 1 To 6
            If Fila_Cab.Table.Columns.IndexOf("BA" & K & Cab) = -1 Then Continue For

            Tasa_Iva = 0
            Tasa_Req = 0
            If Tipo_Iva <> "N" Then
                Tasa_Iva = Num_Fila(Fila_Cab, "IV" & K & Cab)
                If Tasa_Iva = 0 Then Tasa_Iva = Valor(Replace(Par("IV" & K), ".", ","))
                If Req = "S" Then
                    Tasa_Req = Num_Fila(Fila_Cab, "RQ" & K & Cab)
                    If Tasa_Req = 0 Then Tasa_Req = Valor(Replace(Par("RQ" & K), ".", ","))
                End If
            End If

            If Tipo_Iva = "I" Then
                Total_Clase = Redondea(Importe(K) * Factor, 2)
                Base = Redondea(Total_Clase / (1 + (Tasa_Iva + Tasa_Req) / 100), 2)
                If Tasa_Iva + Tasa_Req <> 0 Then
                    Cuota_Iva = Redondea((Total_Clase - Base) * Tasa_Iva / (Tasa_Iva + Tasa_Req), 2)
                Else
                    Cuota_Iva = 0
                End If
                Cuota_Req = Redondea(Total_Clase - Base - Cuota_Iva, 2)
            Else
                Base = Redondea(Importe(K) * Factor, 2)
                Cuota_Iva = Redondea(Base * Tasa_Iva / 100, 2)
                Cuota_Req = Redondea(Base * Tasa_Req / 100, 2)
            End If

            Asigna_Total(Fila_Cab, "BA" & K & Cab, Base, Hechas)
            Asigna_Total(Fila_Cab, "IV" & K & Cab, Tasa_Iva, Hechas)
            Asigna_Total(Fila_Cab, "RQ" & K & Cab, Tasa_Req, Hechas)
            Bai += Base
            Iiv += Cuota_Iva
            Ire += Cuota_Req
        Next

        Bai = Redondea(Bai, 2)
        Iiv = Redondea(Iiv, 2)
        Ire = Redondea(Ire, 2)
        Tot = Redondea(Bai + Iiv + Ire, 2)

        Asigna_Total(Fila_Cab, "BRU" & Cab, Bru, Hechas)
        Asigna_Total(Fila_Cab, "IDC" & Cab, Idc, Hechas)
        Asigna_Total(Fila_Cab, "IDP" & Cab, Idp, Hechas)
        Asigna_Total(Fila_Cab, "IDE" & Cab, Ide, Hechas)
        Asigna_Total(Fila_Cab, "BAI" & Cab, Bai, Hechas)
        Asigna_Total(Fila_Cab, "IIV" & Cab, Iiv, Hechas)
        Asigna_Total(Fila_Cab, "IRE" & Cab, Ire, Hechas)
        Asigna_Total(Fila_Cab, "TOT" & Cab, Tot, Hechas)

        Return Mid(Hechas, 2)
    End Function

    Private Sub Asigna_Total(ByVal Fila As DataRow, ByVal Columna As String, ByVal Importe As Double, ByRef Hechas As String)
        If Fila.Table.Columns.IndexOf(Columna) = -1 Then Exit Sub
        Fila(Columna) = Convert.ChangeType(Importe, Fila.Table.Columns(Columna).DataType)
        Hechas = Hechas & "," & Columna
    End Sub

    ''' <summary>
    ''' Pasa el documento a la serie Serie (la R de las facturas rectificativas): su SER de cabecera.
    ''' El número no cambia; Otro_Dnum_I y Otro_Dnum_F lo devuelven.
    ''' </summary>
    Public Sub Cambia_Serie(ByVal Eor As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByVal Serie As String,
                            ByRef Otro_Dnum_I As Integer, ByRef Otro_Dnum_F As Integer, Optional ByVal IdPantalla As Integer = 0)
        Dim Cab As String = Set_Fic_Cab(Doc, Eor)

        If Sql_Valores("", "UPDATE " & Cab & " SET SER" & Cab & " = @P1 WHERE DOC" & Cab & " = @P2 AND TIP" & Cab & " = @P3 AND NUM" & Cab & " = @P4",
                       Serie, Doc, Tip, Num) Then
            Otro_Dnum_I = CInt(Valor(Num))
            Otro_Dnum_F = Otro_Dnum_I
            Mensaje_Pantalla(IdPantalla, "Documento " & Doc & "-" & Tip & "-" & Num & " pasado a la serie " & Serie)
        End If
    End Sub

    ''' <summary>
    ''' Lo mismo en tallas y colores, donde la serie es parte de la clave: cabecera y líneas pasan a
    ''' la serie nueva, salvo que en ella ya haya un documento con ese número.
    ''' </summary>
    Public Sub Cambia_Serie_Tyc(ByVal Eor As String, ByVal Doc As String, ByVal Tip As String, ByVal Ser As String, ByVal Num As String, ByVal Serie As String,
                                ByRef Otro_Dnum_I As Integer, ByRef Otro_Dnum_F As Integer)
        Dim Cab As String = Set_Fic_Cab_Tyc(Doc, Eor)
        Dim Det As String = "D" & Mid(Cab, 2)
        Dim Ds As DataSet

        If Cab <> "CDCTC" And Cab <> "CDPTC" Then Exit Sub
        If Ser = Serie Then Exit Sub

        Ds = Sel_Valores("", "SELECT COUNT(*) FROM " & Cab & " WHERE DOC" & Cab & " = @P1 AND TIP" & Cab & " = @P2 AND SER" & Cab & " = @P3 AND NUM" & Cab & " = @P4", Doc, Tip, Serie, Num)
        If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then Exit Sub
        If Valor(Ds.Tables(0).Rows(0)(0)) > 0 Then
            If Not Ejecutando_Tarea Then MsgBox("AVISO: Ya existe el documento " & Doc & "-" & Tip & "-" & Serie & "-" & Num & ". No se cambia de serie.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If Sql_Valores("", "UPDATE " & Det & " SET SER" & Det & " = @P1 WHERE DOC" & Det & " = @P2 AND TIP" & Det & " = @P3 AND SER" & Det & " = @P4 AND NUM" & Det & " = @P5",
                       Serie, Doc, Tip, Ser, Num) Then
            Sql_Valores("", "UPDATE " & Cab & " SET SER" & Cab & " = @P1 WHERE DOC" & Cab & " = @P2 AND TIP" & Cab & " = @P3 AND SER" & Cab & " = @P4 AND NUM" & Cab & " = @P5",
                        Serie, Doc, Tip, Ser, Num)
            Otro_Dnum_I = CInt(Valor(Num))
            Otro_Dnum_F = Otro_Dnum_I
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------------
    '-- PRECIOS, COSTES Y LOTES
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Precio y descuentos de un artículo para un cliente ("E") o un proveedor ("R").
    ''' Ventas: la tarifa del cliente (TARCLI 1 a 6, si no la 1) da PVn; el DT1 del artículo se aplica
    ''' siempre si no tiene fechas de oferta, o sólo entre IOFART y FOFART (Ofertado True). Sobre eso
    ''' mandan las condiciones de CLA que cubren al artículo, su familia y proveedor, al cliente o a su
    ''' cliente de tarifa (TTACLI), la cantidad, la fecha, el código postal y el almacén, por este
    ''' orden de preferencia: tramo de cantidad, oferta (OF4CLA), artículo suelto, rango; con NETCLA
    ''' (si no es 0) y DT1CLA a DT3CLA. Por último el neto pactado del cliente en CLN si está vigente.
    ''' Compras: el neto (o precio) de PRM del proveedor, o el coste UNCART, con sus DT1PRM a DT3PRM.
    ''' </summary>
    Public Sub Precios(ByVal Eor As String, ByVal Articulo As Object, ByVal Cantidad As Object, ByVal Cliente As Object, ByVal Fecha As Object,
                       ByVal Codigo_Postal As Object, ByVal Fic As String, ByVal Dato8 As Object, ByVal Proveedor As Object, ByVal Familia As Object,
                       ByVal Pv1 As Object, ByVal Pv2 As Object, ByVal Pv3 As Object, ByVal Pv4 As Object, ByVal Pv5 As Object, ByVal Pv6 As Object,
                       ByVal Iva As Object, ByVal Coste As Object, ByVal Dto_Articulo As Object, ByVal Tarifa As Object, ByVal Cliente_Tarifa As Object,
                       ByRef Precio As Object, ByRef Dto1 As Object, ByRef Dto2 As Object, ByRef Dto3 As Object, ByRef Oferta As Object, ByRef Ofertado As Object,
                       ByVal Observaciones As String, ByVal Inicio_Oferta As Object, ByVal Fin_Oferta As Object,
                       Optional ByVal Direccion As Object = "", Optional ByVal IdPantalla As Integer = -1, Optional ByVal Sin_Aviso As Boolean = False,
                       Optional ByVal Linea As Object = 0, Optional ByVal Lote As String = "", Optional ByVal Almacen As Object = "")
        Dim Dia As Date = Date.Today
        Dim Pvs() As Object = {Pv1, Pv1, Pv2, Pv3, Pv4, Pv5, Pv6}
        Dim Nivel As Integer
        Dim Ds As DataSet
        Dim Condicion As DataRow

        If IsDate(Fecha) Then Dia = CDate(Fecha)
        Oferta = 0
        Ofertado = False
        Dto1 = 0 : Dto2 = 0 : Dto3 = 0

        If Eor <> "E" And Eor <> "6" Then
            Precio = Num_Valor(Coste)
            Ds = Sel_Valores("", "SELECT * FROM PRM WHERE ARTPRM = @P1 AND PROPRM = @P2", Cadena(Articulo), Cadena(Cliente))
            If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then
                Condicion = Ds.Tables(0).Rows(0)
                If Vigente(Condicion, "FEIPRM", "FEFPRM", Dia) And Num_Fila(Condicion, "NETPRM") <> 0 Then
                    Precio = Num_Fila(Condicion, "NETPRM")
                ElseIf Num_Fila(Condicion, "PREPRM") <> 0 Then
                    Precio = Num_Fila(Condicion, "PREPRM")
                ElseIf Num_Fila(Condicion, "UPCPRM") <> 0 Then
                    Precio = Num_Fila(Condicion, "UPCPRM")
                End If
                Dto1 = Num_Fila(Condicion, "DT1PRM")
                Dto2 = Num_Fila(Condicion, "DT2PRM")
                Dto3 = Num_Fila(Condicion, "DT3PRM")
            End If
            Exit Sub
        End If

        ' Tarifa del cliente y descuento (de oferta) del artículo
        Nivel = CInt(Val(Cadena(Tarifa)))
        If Nivel < 1 Or Nivel > 6 Then Nivel = 1
        Precio = Num_Valor(Pvs(Nivel))
        If Precio = 0 Then Precio = Num_Valor(Pv1)
        If IsDate(Inicio_Oferta) And IsDate(Fin_Oferta) Then
            If Dia >= CDate(Inicio_Oferta) And Dia <= CDate(Fin_Oferta) Then
                Dto1 = Num_Valor(Dto_Articulo)
                Ofertado = Dto1 <> 0
            End If
        Else
            Dto1 = Num_Valor(Dto_Articulo)
        End If

        ' Condiciones de venta
        Condicion = Condicion_Cla(Cadena(Articulo), Cliente, Cliente_Tarifa, Proveedor, Familia, Num_Valor(Cantidad), Dia, Cadena(Codigo_Postal), Almacen)
        If Condicion IsNot Nothing Then
            If Num_Fila(Condicion, "NETCLA") <> 0 Then Precio = Num_Fila(Condicion, "NETCLA")
            If Num_Fila(Condicion, "DT1CLA") <> 0 Or Num_Fila(Condicion, "DT2CLA") <> 0 Or Num_Fila(Condicion, "DT3CLA") <> 0 Or Num_Fila(Condicion, "NETCLA") <> 0 Then
                Dto1 = Num_Fila(Condicion, "DT1CLA")
                Dto2 = Num_Fila(Condicion, "DT2CLA")
                Dto3 = Num_Fila(Condicion, "DT3CLA")
            End If
            If Num_Fila(Condicion, "OF4CLA") <> 0 Then
                Oferta = Num_Fila(Condicion, "OF4CLA")
                Ofertado = True
            End If
        End If

        ' Neto pactado con el cliente
        Ds = Sel_Valores("", "SELECT * FROM CLN WHERE ARTCLN = @P1 AND CLICLN = @P2", Cadena(Articulo), Cadena(Cliente))
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then
            Condicion = Ds.Tables(0).Rows(0)
            If Num_Fila(Condicion, "NETCLN") <> 0 And Vigente(Condicion, "FEICLN", "FEFCLN", Dia) Then
                Precio = Num_Fila(Condicion, "NETCLN")
                Dto1 = Num_Fila(Condicion, "DT1CLN")
                Dto2 = Num_Fila(Condicion, "DT2CLN")
                Dto3 = Num_Fila(Condicion, "DT3CLN")
            End If
        End If
    End Sub

    ' La condición de CLA que se aplica, o Nothing.
    Private Function Condicion_Cla(ByVal Articulo As String, ByVal Cliente As Object, ByVal Cliente_Tarifa As Object, ByVal Proveedor As Object,
                                   ByVal Familia As Object, ByVal Cantidad As Double, ByVal Dia As Date, ByVal Codigo_Postal As String, ByVal Almacen As Object) As DataRow
        Dim Ds As DataSet
        Dim Fila As DataRow
        Dim Mejor As DataRow = Nothing
        Dim Puntos As Integer, Mejores As Integer = -1
        Dim Tta As Double = Num_Valor(Cliente_Tarifa)

        If Nada(Articulo, False) Then Return Nothing
        Ds = Sel_Valores("", "SELECT * FROM CLA WHERE ARICLA <= @P1 AND ARFCLA >= @P1 AND FEICLA <= @P2 AND FEFCLA >= @P2 " &
                         "AND ((CLICLA <= @P3 AND CLFCLA >= @P3) OR (@P4 <> 0 AND CLICLA <= @P4 AND CLFCLA >= @P4))",
                         Articulo, Dia, Num_Valor(Cliente), Tta)
        If Ds.Tables.Count = 0 Then Return Nothing

        For Each Fila In Ds.Tables(0).Rows
            If Not Dentro(Fila, "FAICLA", "FAFCLA", Num_Valor(Familia)) Then Continue For
            If Not Dentro(Fila, "PRICLA", "PRFCLA", Num_Valor(Proveedor)) Then Continue For
            If Not Dentro(Fila, "CAICLA", "CAFCLA", Cantidad) Then Continue For
            ' Almacenes 0 a 0, los de antes de ALICLA y ALFCLA: todos (así los lee la carga de CLA).
            If Not Nada(Almacen, False) AndAlso Not (Num_Fila(Fila, "ALICLA") = 0 And Num_Fila(Fila, "ALFCLA") = 0) AndAlso
                Not Dentro(Fila, "ALICLA", "ALFCLA", Num_Valor(Almacen)) Then Continue For
            If Codigo_Postal <> "" And Fila.Table.Columns.IndexOf("CPICLA") <> -1 Then
                If Not Nada(Fila("CPICLA"), False) AndAlso String.Compare(Codigo_Postal, Cadena(Fila("CPICLA")), True) < 0 Then Continue For
                If Not Nada(Fila("CPFCLA"), False) AndAlso String.Compare(Codigo_Postal, Cadena(Fila("CPFCLA")), True) > 0 Then Continue For
            End If

            Puntos = 0
            If Num_Fila(Fila, "CAICLA") > -99999999 Or Num_Fila(Fila, "CAFCLA") < 99999999 Then Puntos += 8
            If Num_Fila(Fila, "OF4CLA") <> 0 Then Puntos += 4
            If Cadena(Fila("ARICLA")) = Cadena(Fila("ARFCLA")) Then Puntos += 2
            If Num_Fila(Fila, "CLICLA") = Num_Valor(Cliente) And Num_Fila(Fila, "CLFCLA") = Num_Valor(Cliente) Then Puntos += 1
            If Puntos > Mejores Then
                Mejores = Puntos
                Mejor = Fila
            End If
        Next
        Return Mejor
    End Function

    Private Function Dentro(ByVal Fila As DataRow, ByVal Desde As String, ByVal Hasta As String, ByVal Dato As Double) As Boolean
        If Fila.Table.Columns.IndexOf(Desde) = -1 Or Fila.Table.Columns.IndexOf(Hasta) = -1 Then Return True
        If Fila(Desde) Is DBNull.Value Or Fila(Hasta) Is DBNull.Value Then Return True
        Return Dato >= Num_Fila(Fila, Desde) And Dato <= Num_Fila(Fila, Hasta)
    End Function

    Private Function Vigente(ByVal Fila As DataRow, ByVal Desde As String, ByVal Hasta As String, ByVal Dia As Date) As Boolean
        Dim Ini As Object = Campo_Fila(Fila, Desde), Fin As Object = Campo_Fila(Fila, Hasta)
        If IsDate(Ini) AndAlso Dia < CDate(Ini) Then Return False
        If IsDate(Fin) AndAlso Dia > CDate(Fin) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Lote de una línea de un artículo con lotes, con las reglas de los parámetros de lote:
    ''' el prefijo LOTFABART del artículo y la fecha yymmdd; con LOTAUTOCOM "E" y una pantalla, la
    ''' semana y el año de la fecha; con LOTAUTOFAB "S", si queda vacío o igual al de origen, el
    ''' contador de lotes 35.
    ''' </summary>
    Public Function Calcula_Lote(ByVal Cab As String, ByVal Det As String, ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object,
                                 ByVal Articulo As Object, ByVal Proveedor As Object, Optional ByVal Lote_Origen As String = "", Optional ByVal Fecha As Object = "",
                                 Optional ByVal Dato10 As String = "", Optional ByVal Dato11 As String = "", Optional ByVal Dato12 As String = "",
                                 Optional ByVal Dato13 As String = "", Optional ByVal Dato14 As String = "", Optional ByVal Dato15 As String = "",
                                 Optional ByVal IdPantalla As Integer = -1) As String
        Dim Dia As Date = Date.Today
        Dim Ds As DataSet
        Dim No_Existe As Boolean
        Dim Prefijo As String = ""
        Dim Lote As String
        Dim Err As Boolean

        If IsDate(Fecha) Then Dia = CDate(Fecha)

        Ds = Datos.Get_Art(No_Existe, Articulo, "*", False)
        If Not No_Existe AndAlso Ds.Tables(0).Columns.IndexOf("LOTFABART") <> -1 Then
            Prefijo = Cadena(Ds.Tables(0).Rows(0)("LOTFABART"))
        End If

        If Prefijo <> "" Then Lote = Prefijo & "-" & Format(Dia, "yyMMdd") Else Lote = Format(Dia, "yyMMdd")

        If Par("LOTAUTOCOM") = "E" And IdPantalla > 0 Then
            If Comun_Publico.Forms IsNot Nothing AndAlso IdPantalla <= UBound(Comun_Publico.Forms) AndAlso Comun_Publico.Forms(IdPantalla).Panta IsNot Nothing Then
                Lote = Comun_Publico.Forms(IdPantalla).Panta.Procesa_Funcion("(FUN-CONCATENAR=(FUN-SEMANA-AÑO=" & Format(Dia, "dd/MM/yyyy") &
                                                                           ")|(FUN-AÑO-FECHA2=" & Format(Dia, "dd/MM/yyyy") & "))")
            End If
        End If

        If Par("LOTAUTOFAB") = "S" And (Lote = Lote_Origen Or Lote = "") Then
            Lote = CStr(Contador_Acu(Err, "", "G", 35, "", "", "", "", "", "", ""))
        End If

        Return Lote
    End Function

    ''' <summary>
    ''' Recalcula con las compras de las fechas dadas (albaranes de proveedor) el último precio de
    ''' coste UPCART de los artículos (de ArtIni a ArtFin, vacíos todos) y, con él, sus precios de
    ''' venta por márgenes (Calcula_Margenes).
    ''' </summary>
    Public Sub Recalcula_Precios(ByVal FecIni As String, ByVal FecFin As String, ByVal ArtIni As String, ByVal ArtFin As String, Optional ByVal IdPanta As Integer = 0)
        Dim Ds As DataSet, Ds_Art As DataSet
        Dim Fila As DataRow
        Dim No_Existe As Boolean
        Dim Ultimo As String = ""
        Dim Neto As Double

        If ArtFin = "" Then ArtFin = "ZZZZZZZZZZZZZZZ"
        Ds = Sel_Valores("", "SELECT CODDAP, PREDAP, DT1DAP, DT2DAP, DT3DAP FROM DAP INNER JOIN CAP ON DOCCAP = DOCDAP AND TIPCAP = TIPDAP AND NUMCAP = CDPDAP " &
                         "WHERE FECCAP >= @P1 AND FECCAP <= @P2 AND CODDAP >= @P3 AND CODDAP <= @P4 AND CODDAP <> '-' AND PREDAP <> 0 " &
                         "ORDER BY CODDAP, FECCAP DESC, NUMCAP DESC, LINDAP DESC", Fecha_Sql(FecIni), Fecha_Sql(FecFin), ArtIni, ArtFin)
        If Ds.Tables.Count = 0 Then Exit Sub

        For Each Fila In Ds.Tables(0).Rows
            If Cadena(Fila("CODDAP")) = Ultimo Then Continue For
            Ultimo = Cadena(Fila("CODDAP"))
            Mensaje_Pantalla(IdPanta, "Recalculando precios " & Ultimo)

            Ds_Art = Datos.Get_Art(No_Existe, Ultimo, "*", False)
            If No_Existe Then Continue For
            QuitarNulos(Ds_Art.Tables(0).Rows(0), True, False, "")
            Neto = Num_Fila(Fila, "PREDAP") * (1 - Num_Fila(Fila, "DT1DAP") / 100) * (1 - Num_Fila(Fila, "DT2DAP") / 100) * (1 - Num_Fila(Fila, "DT3DAP") / 100)
            Ds_Art.Tables(0).Rows(0)("UPCART") = Redondea(Neto, 4)
            Ds_Art = Calcula_Margenes(Ds_Art, Num_Fila(Fila, "PREDAP"))
            Datos.Graba("ART", Ds_Art.Tables(0).Rows(0), "S", "", False, "", "UPCART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,ESTART", "", "", "")
        Next
    End Sub

    ''' <summary>
    ''' Rehace lo pendiente de servir a clientes (PSC) y de recibir de proveedores (PSP) de cada
    ''' artículo, almacén y lote (ARA) y de cada artículo (ART), desde las líneas de los pedidos
    ''' abiertos (ESTC.. menor que X): unidades CAN - CA1 y kilos PES - PE1.
    ''' </summary>
    Public Sub Recalcula_PSC_PSP()
        Datos.Sql("UPDATE ARA SET PSCARA = 0, PSPARA = 0, PSCPARA = 0, PSPPARA = 0", "", False, True)
        Datos.Sql("UPDATE ARA SET PSCARA = X.CAN, PSCPARA = X.PES FROM ARA INNER JOIN " &
                  "(SELECT CODDPC AS ART, ALMDPC AS ALM, ISNULL(LOTDPC,'') AS LOT, SUM(ISNULL(CANDPC,0) - ISNULL(CA1DPC,0)) AS CAN, SUM(ISNULL(PESDPC,0) - ISNULL(PE1DPC,0)) AS PES " &
                  "FROM DPC INNER JOIN CPC ON DOCCPC = DOCDPC AND TIPCPC = TIPDPC AND NUMCPC = CDCDPC " &
                  "WHERE ESTCPC < 'X' AND (ISNULL(CANDPC,0) > ISNULL(CA1DPC,0) OR ISNULL(PESDPC,0) > ISNULL(PE1DPC,0)) GROUP BY CODDPC, ALMDPC, ISNULL(LOTDPC,'')) X " &
                  "ON ARTARA = X.ART AND ALMARA = X.ALM AND ISNULL(LOTARA,'') = X.LOT", "", False, True)
        Datos.Sql("UPDATE ARA SET PSPARA = X.CAN, PSPPARA = X.PES FROM ARA INNER JOIN " &
                  "(SELECT CODDPP AS ART, ALMDPP AS ALM, ISNULL(LOTDPP,'') AS LOT, SUM(ISNULL(CANDPP,0) - ISNULL(CA1DPP,0)) AS CAN, SUM(ISNULL(PESDPP,0) - ISNULL(PE1DPP,0)) AS PES " &
                  "FROM DPP INNER JOIN CPP ON DOCCPP = DOCDPP AND TIPCPP = TIPDPP AND NUMCPP = CDPDPP " &
                  "WHERE ESTCPP < 'X' AND (ISNULL(CANDPP,0) > ISNULL(CA1DPP,0) OR ISNULL(PESDPP,0) > ISNULL(PE1DPP,0)) GROUP BY CODDPP, ALMDPP, ISNULL(LOTDPP,'')) X " &
                  "ON ARTARA = X.ART AND ALMARA = X.ALM AND ISNULL(LOTARA,'') = X.LOT", "", False, True)
        Datos.Sql("UPDATE ART SET PSCART = 0, PSPART = 0", "", False, True)
        Datos.Sql("UPDATE ART SET PSCART = X.CAN FROM ART INNER JOIN " &
                  "(SELECT CODDPC AS ART, SUM(ISNULL(CANDPC,0) - ISNULL(CA1DPC,0)) AS CAN FROM DPC INNER JOIN CPC ON DOCCPC = DOCDPC AND TIPCPC = TIPDPC AND NUMCPC = CDCDPC " &
                  "WHERE ESTCPC < 'X' AND ISNULL(CANDPC,0) > ISNULL(CA1DPC,0) GROUP BY CODDPC) X ON CODART = X.ART", "", False, True)
        Datos.Sql("UPDATE ART SET PSPART = X.CAN FROM ART INNER JOIN " &
                  "(SELECT CODDPP AS ART, SUM(ISNULL(CANDPP,0) - ISNULL(CA1DPP,0)) AS CAN FROM DPP INNER JOIN CPP ON DOCCPP = DOCDPP AND TIPCPP = TIPDPP AND NUMCPP = CDPDPP " &
                  "WHERE ESTCPP < 'X' AND ISNULL(CANDPP,0) > ISNULL(CA1DPP,0) GROUP BY CODDPP) X ON CODART = X.ART", "", False, True)
    End Sub

    ''' <summary>
    ''' Rehace los datos económicos del año Ano: por artículo y mes las unidades e importes
    ''' comprados y vendidos (M01), por cliente las ventas (M02) y por proveedor las compras (M03).
    ''' Cuentan los albaranes y tickets y las líneas de factura que no vienen de un albarán. Con Borra
    ''' "S" se vacía antes el año; si no, se rehacen sólo los que tienen movimientos. Bloqueo queda
    ''' True mientras se rehace.
    ''' </summary>
    Public Sub Recalcula_Datos_Economicos(ByVal Ano As Object, ByVal Borra As String, Optional ByRef Bloqueo As Boolean = False)
        Dim Anyo As Integer = CInt(Valor(Ano))
        ' Cada elemento es {código, importes}, con el código por clave.
        Dim Articulos As New Collection
        Dim Clientes As New Collection
        Dim Proveedores As New Collection
        Dim Fila As DataRow
        Dim Mes As Integer, I As Integer
        Dim Valores() As Object
        Dim Sentencia As String

        If Anyo = 0 Then Exit Sub
        Bloqueo = True

        ' Tipos de M01: 0 UC, 1 UV, 2 IC, 3 IV
        Acumula_Economicos(Sel_Valores("", "SELECT CODDAC AS ART, CLICAC AS CLI, MONTH(FECCAC) AS MES, SUM(CASE KOUDAC WHEN 'K' THEN PESDAC ELSE CANDAC END) AS UNI, SUM(TOTDAC) AS IMP " &
                                       "FROM DAC INNER JOIN CAC ON DOCCAC = DOCDAC AND TIPCAC = TIPDAC AND NUMCAC = CDCDAC WHERE YEAR(FECCAC) = @P1 GROUP BY CODDAC, CLICAC, MONTH(FECCAC)", Anyo),
                           1, 3, Articulos, Clientes)
        Acumula_Economicos(Sel_Valores("", "SELECT CODDFC AS ART, CLICFC AS CLI, MONTH(FECCFC) AS MES, SUM(CASE KOUDFC WHEN 'K' THEN PESDFC ELSE CANDFC END) AS UNI, SUM(TOTDFC) AS IMP " &
                                       "FROM DFC INNER JOIN CFC ON DOCCFC = DOCDFC AND TIPCFC = TIPDFC AND NUMCFC = CDCDFC WHERE YEAR(FECCFC) = @P1 AND ISNULL(VDLDFC,'') NOT LIKE 'ALB%' " &
                                       "GROUP BY CODDFC, CLICFC, MONTH(FECCFC)", Anyo),
                           1, 3, Articulos, Clientes)
        Acumula_Economicos(Sel_Valores("", "SELECT CODDAP AS ART, PROCAP AS CLI, MONTH(FECCAP) AS MES, SUM(CASE KOUDAP WHEN 'K' THEN PESDAP ELSE CANDAP END) AS UNI, SUM(TOTDAP) AS IMP " &
                                       "FROM DAP INNER JOIN CAP ON DOCCAP = DOCDAP AND TIPCAP = TIPDAP AND NUMCAP = CDPDAP WHERE YEAR(FECCAP) = @P1 GROUP BY CODDAP, PROCAP, MONTH(FECCAP)", Anyo),
                           0, 2, Articulos, Proveedores)
        Acumula_Economicos(Sel_Valores("", "SELECT CODDFP AS ART, PROCFP AS CLI, MONTH(FECCFP) AS MES, SUM(CASE KOUDFP WHEN 'K' THEN PESDFP ELSE CANDFP END) AS UNI, SUM(TOTDFP) AS IMP " &
                                       "FROM DFP INNER JOIN CFP ON DOCCFP = DOCDFP AND TIPCFP = TIPDFP AND NUMCFP = CDPDFP WHERE YEAR(FECCFP) = @P1 AND ISNULL(VDLDFP,'') NOT LIKE 'ALB%' " &
                                       "GROUP BY CODDFP, PROCFP, MONTH(FECCFP)", Anyo),
                           0, 2, Articulos, Proveedores)

        If Borra = "S" Then
            Sql_Valores("", "DELETE FROM M01 WHERE ANOM01 = @P1", Anyo)
            Sql_Valores("", "DELETE FROM M02 WHERE ANOM02 = @P1", Anyo)
            Sql_Valores("", "DELETE FROM M03 WHERE ANOM03 = @P1", Anyo)
        End If

        For Each Par_Art As Object() In Articulos
            Valores = New Object() {Anyo, Par_Art(0)}
            If Borra <> "S" Then Sql_Valores("", "DELETE FROM M01 WHERE ANOM01 = @P1 AND ARTM01 = @P2", Anyo, Par_Art(0))
            Sentencia = "INSERT INTO M01 (ANOM01, ARTM01"
            For Each Prefijo In {"UC", "UV", "IC", "IV"}
                For Mes = 1 To 12
                    Sentencia = Sentencia & ", " & Prefijo & Format(Mes, "00") & "M01"
                Next
            Next
            Sentencia = Sentencia & ") VALUES (@P1, @P2"
            For I = 0 To 3
                For Mes = 1 To 12
                    Añade_Valor(Valores, Redondea(Par_Art(1)(I, Mes), 2))
                    Sentencia = Sentencia & ", @P" & (UBound(Valores) + 1)
                Next
            Next
            Sql_Valores("", Sentencia & ")", Valores)
        Next
        Graba_Economicos("M02", "CLIM02", "IV", Anyo, Clientes, Borra)
        Graba_Economicos("M03", "PROM03", "IC", Anyo, Proveedores, Borra)

        Controla_Braletro("AÑO " & Anyo & " BORRA " & Borra, "RECALC-ECO")
        Bloqueo = False
    End Sub

    Private Sub Acumula_Economicos(ByVal Ds As DataSet, ByVal Tipo_Uni As Integer, ByVal Tipo_Imp As Integer,
                                   ByVal Articulos As Collection, ByVal Terceros As Collection)
        Dim Fila As DataRow
        Dim Art As String, Ter As String
        Dim Mes As Integer
        Dim Importes_Art(,), Importes_Ter() As Double

        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Fila In Ds.Tables(0).Rows
            Mes = CInt(Num_Fila(Fila, "MES"))
            If Mes < 1 Or Mes > 12 Then Continue For
            Art = Cadena(Fila("ART"))
            If Art <> "" And Art <> "-" Then
                If Not Articulos.Contains(Art) Then Articulos.Add(New Object() {Art, New Double(3, 12) {}}, Art)
                Importes_Art = Articulos(Art)(1)
                Importes_Art(Tipo_Uni, Mes) += Num_Fila(Fila, "UNI")
                Importes_Art(Tipo_Imp, Mes) += Num_Fila(Fila, "IMP")
            End If
            Ter = Cadena(Fila("CLI"))
            If Ter <> "" Then
                If Not Terceros.Contains(Ter) Then Terceros.Add(New Object() {Ter, New Double(12) {}}, Ter)
                Importes_Ter = Terceros(Ter)(1)
                Importes_Ter(Mes) += Num_Fila(Fila, "IMP")
            End If
        Next
    End Sub

    Private Sub Graba_Economicos(ByVal Tabla As String, ByVal Campo As String, ByVal Prefijo As String, ByVal Anyo As Integer, ByVal Terceros As Collection,
                                 ByVal Borra As String)
        Dim Sentencia As String
        Dim Valores() As Object
        Dim Mes As Integer

        For Each Tercero As Object() In Terceros
            If Borra <> "S" Then Sql_Valores("", "DELETE FROM " & Tabla & " WHERE ANO" & Tabla & " = @P1 AND " & Campo & " = @P2", Anyo, Tercero(0))
            Valores = New Object() {Anyo, Tercero(0)}
            Sentencia = "INSERT INTO " & Tabla & " (ANO" & Tabla & ", " & Campo
            For Mes = 1 To 12
                Sentencia = Sentencia & ", " & Prefijo & Format(Mes, "00") & Tabla
            Next
            Sentencia = Sentencia & ") VALUES (@P1, @P2"
            For Mes = 1 To 12
                Añade_Valor(Valores, Redondea(Tercero(1)(Mes), 2))
                Sentencia = Sentencia & ", @P" & (UBound(Valores) + 1)
            Next
            Sql_Valores("", Sentencia & ")", Valores)
        Next
    End Sub

    ''' <summary>
    ''' Costes de una orden de fabricación (CFA): lo consumido (DF2, unidades o kilos × PREDF2) es el
    ''' coste COSCFA, y se reparte en el precio PREDF1 de lo obtenido (DF1): primero los costes fijos
    ''' DESCOSDF1 de sus líneas, luego los porcentajes DESPORDF1 del resto, y lo que queda por kilos (o
    ''' unidades si no hay kilos) entre las demás líneas.
    ''' </summary>
    Public Sub Actualiza_Cfa(ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object, Optional ByVal IdPantalla As Integer = 0)
        Dim Ds_Ent As DataSet, Ds_Sal As DataSet
        Dim Fila As DataRow
        Dim Coste As Double = 0, Resto As Double, Reparto As Double = 0
        Dim Cantidad As Double
        Dim Coste_Linea As Double

        Mensaje_Pantalla(IdPantalla, "Costes de la orden " & Cadena(Num))

        Ds_Ent = Sel_Valores("", "SELECT D.*, A.KOUART FROM DF2 D LEFT OUTER JOIN ART A ON D.CODDF2 = A.CODART WHERE D.DOCDF2 = @P1 AND D.TIPDF2 = @P2 AND D.CFADF2 = @P3", Doc, Tip, Num)
        Ds_Sal = Sel_Valores("", "SELECT D.*, A.KOUART FROM DF1 D LEFT OUTER JOIN ART A ON D.CODDF1 = A.CODART WHERE D.DOCDF1 = @P1 AND D.TIPDF1 = @P2 AND D.CFADF1 = @P3", Doc, Tip, Num)
        If Ds_Ent.Tables.Count = 0 Or Ds_Sal.Tables.Count = 0 Then Exit Sub

        For Each Fila In Ds_Ent.Tables(0).Rows
            Coste += Cantidad_Fabricacion(Fila, "DF2") * Num_Fila(Fila, "PREDF2")
        Next
        Coste = Redondea(Coste, 2)
        Resto = Coste

        For Each Fila In Ds_Sal.Tables(0).Rows
            Resto -= Num_Fila(Fila, "DESCOSDF1") * Cantidad_Fabricacion(Fila, "DF1")
        Next
        Dim Base_Porcentajes As Double = Resto
        For Each Fila In Ds_Sal.Tables(0).Rows
            Resto -= Base_Porcentajes * Num_Fila(Fila, "DESPORDF1") / 100
        Next
        For Each Fila In Ds_Sal.Tables(0).Rows
            If Num_Fila(Fila, "DESCOSDF1") = 0 And Num_Fila(Fila, "DESPORDF1") = 0 Then Reparto += Cantidad_Fabricacion(Fila, "DF1")
        Next

        For Each Fila In Ds_Sal.Tables(0).Rows
            Cantidad = Cantidad_Fabricacion(Fila, "DF1")
            If Num_Fila(Fila, "DESCOSDF1") <> 0 Then
                Coste_Linea = Num_Fila(Fila, "DESCOSDF1") * Cantidad
            ElseIf Num_Fila(Fila, "DESPORDF1") <> 0 Then
                Coste_Linea = Base_Porcentajes * Num_Fila(Fila, "DESPORDF1") / 100
            ElseIf Reparto <> 0 Then
                Coste_Linea = Resto * Cantidad / Reparto
            Else
                Coste_Linea = 0
            End If
            If Cantidad <> 0 Then
                Sql_Valores("", "UPDATE DF1 SET PREDF1 = @P1 WHERE DOCDF1 = @P2 AND TIPDF1 = @P3 AND CFADF1 = @P4 AND LINDF1 = @P5",
                            Redondea(Coste_Linea / Cantidad, 4), Doc, Tip, Num, Fila("LINDF1"))
            End If
        Next

        Sql_Valores("", "UPDATE CFA SET COSCFA = @P1 WHERE DOCCFA = @P2 AND TIPCFA = @P3 AND NUMCFA = @P4", Coste, Doc, Tip, Num)
    End Sub

    ' Kilos de la línea si el artículo va por kilos (o la línea sólo tiene kilos), unidades si no.
    Private Function Cantidad_Fabricacion(ByVal Fila As DataRow, ByVal Fic As String) As Double
        If Cadena(Campo_Fila(Fila, "KOUART")) = "K" Or (Num_Fila(Fila, "CAN" & Fic) = 0 And Num_Fila(Fila, "PES" & Fic) <> 0) Then
            Return Num_Fila(Fila, "PES" & Fic)
        End If
        Return Num_Fila(Fila, "CAN" & Fic)
    End Function

    ''' <summary>
    ''' Prendas pendientes de servir (C menos S de cada talla) de las líneas de los documentos Doc de
    ''' tallas y colores abiertos dentro de los rangos dados, por cliente, modelo, color y talla, en
    ''' la tabla L55: CLIL55, NOMCLI, ARTL55, DESART, COLL55, DESCOLI, TALL55, TOTL55.
    ''' </summary>
    Public Function Resumen_Documentos_Tallas_Colores_Cli(ByVal Doc As String, ByVal Tip As String, ByVal Dato3 As String, ByVal SerIni As String, ByVal SerFin As String,
                                                          ByVal NumIni As Object, ByVal NumFin As Object, ByVal FecIni As String, ByVal FecFin As String,
                                                          ByVal FeeIni As String, ByVal FeeFin As String, ByVal CliIni As Object, ByVal CliFin As Object,
                                                          ByVal DieIni As Object, ByVal DieFin As Object, ByVal ModIni As String, ByVal ModFin As String,
                                                          ByVal ColIni As String, ByVal ColFin As String, ParamArray Otros() As Object) As DataSet
        Dim Resumen As New DataSet
        Dim Tabla As New DataTable("L55")
        Dim Ds As DataSet
        Dim Fila As DataRow, Nueva As DataRow
        Dim Talla As Integer
        Dim Pendiente As Double
        Dim Series As String = ""
        Dim Agentes As String = ""
        Dim Donde As String

        Tabla.Columns.Add("CLIL55", GetType(Double))
        Tabla.Columns.Add("NOMCLI", GetType(String))
        Tabla.Columns.Add("ARTL55", GetType(String))
        Tabla.Columns.Add("DESART", GetType(String))
        Tabla.Columns.Add("COLL55", GetType(String))
        Tabla.Columns.Add("DESCOLI", GetType(String))
        Tabla.Columns.Add("TALL55", GetType(Integer))
        Tabla.Columns.Add("TOTL55", GetType(Double))
        Resumen.Tables.Add(Tabla)

        ' Las series y los agentes (listas separadas por comas) son los argumentos 33 y 34.
        If UBound(Otros) >= 14 Then Series = Cadena(Otros(13)) : Agentes = Cadena(Otros(14))

        If Nada(NumIni, False) Then NumIni = 0
        If Nada(NumFin, False) Then NumFin = 999999999
        If Nada(SerFin, False) Then SerFin = "ZZZ"
        If Nada(ModFin, False) Then ModFin = "ZZZZZZZZZZZZZZZ"
        If Nada(ColFin, False) Then ColFin = "ZZZZ"
        If Nada(CliFin, False) Then CliFin = 999999999
        If Nada(DieFin, False) Then DieFin = 999999999

        Donde = "C.ESTCDCTC < 'X' AND C.DOCCDCTC = @P1 AND C.SERCDCTC >= @P2 AND C.SERCDCTC <= @P3 AND C.NUMCDCTC >= @P4 AND C.NUMCDCTC <= @P5 " &
                "AND C.CLICDCTC >= @P6 AND C.CLICDCTC <= @P7 AND ISNULL(C.DIECDCTC,0) >= @P8 AND ISNULL(C.DIECDCTC,0) <= @P9 " &
                "AND L.MODDDCTC >= @P10 AND L.MODDDCTC <= @P11 AND ISNULL(L.COLDDCTC,'') >= @P12 AND ISNULL(L.COLDDCTC,'') <= @P13"
        If Tip <> "" Then Donde = Donde & " AND C.TIPCDCTC = @P14"
        Ds = Sel_Valores("", "SELECT C.CLICDCTC, C.FECCDCTC, C.FEECDCTC, C.AGECDCTC, CL.NOMCLI, M.DESMODE, M.CSEMODE, R.NOMCLR, L.* " &
                         "FROM CDCTC C INNER JOIN DDCTC L ON L.DOCDDCTC = C.DOCCDCTC AND L.TIPDDCTC = C.TIPCDCTC AND L.SERDDCTC = C.SERCDCTC AND L.NUMDDCTC = C.NUMCDCTC " &
                         "LEFT OUTER JOIN CLI CL ON CL.CODCLI = C.CLICDCTC LEFT OUTER JOIN MODE M ON M.CODMODE = L.MODDDCTC LEFT OUTER JOIN CLR R ON R.CODCLR = L.COLDDCTC " &
                         "WHERE " & Donde & " ORDER BY C.CLICDCTC, L.MODDDCTC, L.COLDDCTC",
                         Doc, SerIni, SerFin, Num_Valor(NumIni), Num_Valor(NumFin), Num_Valor(CliIni), Num_Valor(CliFin), Num_Valor(DieIni), Num_Valor(DieFin),
                         ModIni, ModFin, ColIni, ColFin, Tip)
        If Ds.Tables.Count = 0 Then Return Resumen

        For Each Fila In Ds.Tables(0).Rows
            If Not Entre_Fechas(Fila("FECCDCTC"), FecIni, FecFin) Then Continue For
            If Not Entre_Fechas(Fila("FEECDCTC"), FeeIni, FeeFin) Then Continue For
            If Series <> "" AndAlso InStr("," & Series & ",", "," & Cadena(Fila("CSEMODE")) & ",") = 0 Then Continue For
            If Agentes <> "" AndAlso InStr("," & Agentes & ",", "," & Cadena(Fila("AGECDCTC")) & ",") = 0 Then Continue For
            For Talla = 1 To 20
                Pendiente = Num_Fila(Fila, "C" & Format(Talla, "00") & "DDCTC") - Num_Fila(Fila, "S" & Format(Talla, "00") & "DDCTC")
                If Pendiente <= 0 Then Continue For
                Dim Ya() As DataRow = Tabla.Select("CLIL55 = " & Num_Fila(Fila, "CLICDCTC") & " AND ARTL55 = '" & Replace(Cadena(Fila("MODDDCTC")), "'", "''") &
                                                    "' AND COLL55 = '" & Replace(Cadena(Fila("COLDDCTC")), "'", "''") & "' AND TALL55 = " & Talla)
                If UBound(Ya) <> -1 Then
                    Ya(0)("TOTL55") = Ya(0)("TOTL55") + Pendiente
                Else
                    Nueva = Tabla.NewRow
                    Nueva("CLIL55") = Num_Fila(Fila, "CLICDCTC")
                    Nueva("NOMCLI") = Cadena(Fila("NOMCLI"))
                    Nueva("ARTL55") = Cadena(Fila("MODDDCTC"))
                    Nueva("DESART") = Cadena(Fila("DESMODE"))
                    Nueva("COLL55") = Cadena(Fila("COLDDCTC"))
                    Nueva("DESCOLI") = Cadena(Fila("NOMCLR"))
                    Nueva("TALL55") = Talla
                    Nueva("TOTL55") = Pendiente
                    Tabla.Rows.Add(Nueva)
                End If
            Next
        Next
        Return Resumen
    End Function

    Private Function Entre_Fechas(ByVal Dato As Object, ByVal Desde As String, ByVal Hasta As String) As Boolean
        If Not IsDate(Dato) Then Return True
        If IsDate(Desde) AndAlso CDate(Dato) < CDate(Desde) Then Return False
        If IsDate(Hasta) AndAlso CDate(Dato) > CDate(Hasta) Then Return False
        Return True
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- CÓDIGOS CON DÍGITO DE CONTROL
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' EAN-13 de los doce primeros dígitos de Codigo (ceros a la izquierda si tiene menos) con su
    ''' dígito de control. Un código que no es numérico vuelve como estaba.
    ''' </summary>
    Public Function Ean13(ByVal Codigo As Object) As String
        Dim Txt As String = Trim(Cadena(Codigo))

        If Txt = "" Or Not Son_Digitos(Txt) Then Return Txt
        If Len(Txt) < 12 Then Txt = New String("0"c, 12 - Len(Txt)) & Txt
        Txt = Mid(Txt, 1, 12)
        Return Txt & Digito_Gs1(Txt)
    End Function

    ''' <summary>
    ''' True si Codigo es un GS1-128 (EAN-128) que empieza por el identificador 01 o 02 y un GTIN-14
    ''' con su dígito de control bien; los paréntesis de los identificadores se admiten.
    ''' </summary>
    Public Function Es_Ean128(ByVal Codigo As Object) As Boolean
        Dim Txt As String = Replace(Replace(Trim(Cadena(Codigo)), "(", ""), ")", "")
        Dim Gtin As String

        If Len(Txt) < 16 Then Return False
        If Mid(Txt, 1, 2) <> "01" And Mid(Txt, 1, 2) <> "02" Then Return False
        Gtin = Mid(Txt, 3, 14)
        If Not Son_Digitos(Gtin) Then Return False
        Return Digito_Gs1(Mid(Gtin, 1, 13)) = Mid(Gtin, 14, 1)
    End Function

    ' Dígito de control GS1 (EAN-8, EAN-13, GTIN-14): pesos 3 y 1 desde la derecha.
    Private Function Digito_Gs1(ByVal Digitos As String) As String
        Dim Suma As Integer = 0
        Dim I As Integer
        Dim Peso As Integer = 3

        For I = Len(Digitos) To 1 Step -1
            Suma += CInt(Mid(Digitos, I, 1)) * Peso
            If Peso = 3 Then Peso = 1 Else Peso = 3
        Next
        Return CStr((10 - Suma Mod 10) Mod 10)
    End Function

    Private Function Son_Digitos(ByVal Txt As String) As Boolean
        If Txt = "" Then Return False
        For Each C As Char In Txt
            If C < "0"c Or C > "9"c Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Dígitos de control de una cuenta bancaria española (CCC): el primero de "00" + entidad +
    ''' oficina, el segundo de la cuenta, con los pesos 1, 2, 4, 8, 5, 10, 9, 7, 3, 6 (11 menos el
    ''' resto entre 11; 11 es 0 y 10 es 1). Sin los dígitos completos vuelve vacío.
    ''' </summary>
    Public Function Bco_Dig(ByVal Entidad As Object, ByVal Oficina As Object, ByVal Cuenta As Object) As String
        Dim Ent As String = Trim(Cadena(Entidad)), Ofi As String = Trim(Cadena(Oficina)), Cue As String = Trim(Cadena(Cuenta))

        If Len(Ent) > 4 Or Len(Ofi) > 4 Or Len(Cue) > 10 Then Return ""
        Ent = Right("0000" & Ent, 4)
        Ofi = Right("0000" & Ofi, 4)
        Cue = Right("0000000000" & Cue, 10)
        If Not Son_Digitos(Ent & Ofi & Cue) Then Return ""
        Return Digito_Ccc("00" & Ent & Ofi) & Digito_Ccc(Cue)
    End Function

    Private Function Digito_Ccc(ByVal Diez As String) As String
        Dim Pesos() As Integer = {1, 2, 4, 8, 5, 10, 9, 7, 3, 6}
        Dim Suma As Integer = 0
        Dim I As Integer
        Dim Digito As Integer

        For I = 0 To 9
            Suma += CInt(Mid(Diez, I + 1, 1)) * Pesos(I)
        Next
        Digito = 11 - Suma Mod 11
        If Digito = 11 Then Digito = 0
        If Digito = 10 Then Digito = 1
        Return CStr(Digito)
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- BASE DE DATOS: DISPARADORES, RESTRICCIONES, COMPROBACIÓN, SERVIDOR
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Activa (True) o desactiva los disparadores de las tablas de la base de datos de Cnn (la
    ''' empresa si va vacía), uno a uno. TR_DAP_AFT_COSTE se queda desactivado al activar, como lo
    ''' da por bueno la comprobación del arranque.
    ''' </summary>
    Public Sub Triggers(ByVal Activar As Boolean, Optional ByVal Cnn As String = "")
        Dim Ds As DataSet
        Dim Fila As DataRow

        If Not SqlServer And InStr(Cnn, "Catalog=") = 0 Then Exit Sub
        Ds = Datos.Sel("SELECT NAME, OBJECT_NAME(PARENT_OBJ) AS TABLA FROM SYSOBJECTS WHERE XTYPE = 'TR'", "", Cnn, False, False, "", "", False)
        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Fila In Ds.Tables(0).Rows
            If Activar And UCase(Cadena(Fila("NAME"))) = "TR_DAP_AFT_COSTE" Then Continue For
            If Activar Then
                Datos.Sql("ALTER TABLE [" & Cadena(Fila("TABLA")) & "] ENABLE TRIGGER [" & Cadena(Fila("NAME")) & "]", Cnn, False, False)
            Else
                Datos.Sql("ALTER TABLE [" & Cadena(Fila("TABLA")) & "] DISABLE TRIGGER [" & Cadena(Fila("NAME")) & "]", Cnn, False, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Activa (True) o desactiva las restricciones CHECK de las tablas de la base de datos de Cnn (la
    ''' empresa si va vacía); con Claves también las claves ajenas. Al activar no se revisan las filas
    ''' que ya están, como al crearlas WITH NOCHECK.
    ''' </summary>
    Public Sub Restricciones(ByVal Activar As Boolean, Optional ByVal Claves As Boolean = False, Optional ByVal Cnn As String = "")
        Dim Ds As DataSet
        Dim Query As String
        Dim Fila As DataRow

        If Not SqlServer And InStr(Cnn, "Catalog=") = 0 Then Exit Sub
        Query = "SELECT NAME, OBJECT_NAME(PARENT_OBJ) AS TABLA FROM SYSOBJECTS WHERE XTYPE = 'C'"
        If Claves Then Query = Query & " OR XTYPE = 'F'"
        Ds = Datos.Sel(Query, "", Cnn, False, False, "", "", False)
        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Fila In Ds.Tables(0).Rows
            If Activar Then
                Datos.Sql("ALTER TABLE [" & Cadena(Fila("TABLA")) & "] CHECK CONSTRAINT [" & Cadena(Fila("NAME")) & "]", Cnn, False, False)
            Else
                Datos.Sql("ALTER TABLE [" & Cadena(Fila("TABLA")) & "] NOCHECK CONSTRAINT [" & Cadena(Fila("NAME")) & "]", Cnn, False, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Comprobación de la base de datos de la empresa. Estructura "S": tipos, índices, valores por
    ''' defecto y permisos (Version8.Comprobaciones_V8), las restricciones creadas de nuevo
    ''' (Version8.Crea_Restricciones, con RESTOTLIN) y los disparadores y restricciones activados.
    ''' Pendientes "S": lo pendiente de servir y recibir. Avisa "S": lo dice al acabar. IdPanta, la
    ''' pantalla que enseña por dónde va.
    ''' </summary>
    Public Sub Comprobacion(ByVal Estructura As String, ByVal Avisa As String, ByVal Pendientes As String, ByVal Dato4 As String, ByVal Dato5 As String,
                            Optional ByVal Dato6 As String = "", Optional ByVal IdPanta As Integer = 0)
        Dim Cursor_Ant As Cursor = Cursor.Current

        Cursor.Current = Cursors.WaitCursor
        If Estructura = "S" Then
            Mensaje_Pantalla(IdPanta, "Comprobando estructura de la base de datos")
            Version8.Comprobaciones_V8()
            Mensaje_Pantalla(IdPanta, "Creando restricciones de la base de datos")
            Version8.Crea_Restricciones()
            Triggers(True, "")
            Restricciones(True, True, "")
        End If
        If Pendientes = "S" Then
            Mensaje_Pantalla(IdPanta, "Recalculando pendientes de servir y recibir")
            Recalcula_PSC_PSP()
        End If
        Mensaje_Pantalla(IdPanta, "Comprobación de base de datos finalizada")
        Cursor.Current = Cursor_Ant
        If Avisa = "S" And Not Ejecutando_Tarea Then MsgBox("Comprobación de base de datos finalizada (" & Glo_Catalogo & ")")
    End Sub

    ''' <summary>
    ''' Reduce el registro de transacciones de la base de datos de la empresa y, con Datos True,
    ''' también sus ficheros de datos.
    ''' </summary>
    Public Sub Reduce_Log_Mdf(ByVal Datos_Tambien As Boolean)
        Dim Ds As DataSet
        Dim Fila As DataRow

        If Not SqlServer Then Exit Sub
        Datos.Sql("CHECKPOINT", "", False, False)
        Ds = Datos.Sel("SELECT FILEID, NAME FROM SYSFILES", "", "", False, False, "", "", False)
        If Ds.Tables.Count > 0 Then
            For Each Fila In Ds.Tables(0).Rows
                If Num_Fila(Fila, "FILEID") = 2 Or Datos_Tambien Then
                    Datos.Sql("DBCC SHRINKFILE (N'" & Replace(Trim(Cadena(Fila("NAME"))), "'", "''") & "')", "", False, False)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' True si el servidor de Cnn es SQL Server 2017 o posterior (versión 14).
    ''' </summary>
    Public Function Sql2017(Optional ByVal Cnn As String = "") As Boolean
        Return Version_Servidor(Cnn) >= 14
    End Function

    ''' <summary>
    ''' Password de SQL de una línea de SOFYSSQL.TXT al leerla. Pasa tal cual.
    ''' </summary>
    Public Function Des_Catalogo_Usuario_Password(ByVal Catalogo As String, ByVal Password As String) As String
        Return Password
    End Function

    ''' <summary>
    ''' Password de SQL para escribirla en una línea de SOFYSSQL.TXT. Pasa tal cual, así que
    ''' Des_Catalogo_Usuario_Password la lee igual.
    ''' </summary>
    Public Function Mod_Catalogo_Usuario_Password(ByVal Catalogo As String, ByVal Password As String) As String
        Return Password
    End Function

    ''' <summary>
    ''' Calendario del año: una fila de CAL por día (FECCAL, DIACAL letra del día L M X J V S D,
    ''' SEMCAL semana, FIECAL "S" los domingos) y una de SEM por semana con su primer y último día.
    ''' Con Rehacer "S" se borran antes las del año; si no, sólo se añaden las que faltan.
    ''' </summary>
    Public Sub Genera_Cal(ByVal Ano As Object, ByVal Rehacer As String)
        Dim Anyo As Integer = CInt(Valor(Ano))
        Dim Dia As Date
        Dim Semana As Integer
        Dim Ds As DataSet
        Dim Hechos As New Collection
        Dim Semanas As New Collection
        Dim Dias() As Date
        Dim Festivo As String
        Dim Fila As DataRow
        Dim Letras As String = "DLMXJVS"

        If Anyo < 1900 Then Exit Sub
        If Rehacer = "S" Then
            Sql_Valores("", "DELETE FROM CAL WHERE FECCAL >= @P1 AND FECCAL <= @P2", New Date(Anyo, 1, 1), New Date(Anyo, 12, 31))
            Sql_Valores("", "DELETE FROM SEM WHERE ANOSEM = @P1", Anyo)
        Else
            Ds = Sel_Valores("", "SELECT FECCAL FROM CAL WHERE FECCAL >= @P1 AND FECCAL <= @P2", New Date(Anyo, 1, 1), New Date(Anyo, 12, 31))
            If Ds.Tables.Count > 0 Then
                For Each Fila In Ds.Tables(0).Rows
                    If IsDate(Fila(0)) AndAlso Not Hechos.Contains(CStr(CDate(Fila(0)).Date.Ticks)) Then Hechos.Add(CDate(Fila(0)).Date, CStr(CDate(Fila(0)).Date.Ticks))
                Next
            End If
        End If

        Dia = New Date(Anyo, 1, 1)
        Do While Dia.Year = Anyo
            Semana = DatePart(DateInterval.WeekOfYear, Dia, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)
            If Dia.Month = 1 And Semana > 50 Then Semana = 0
            If Dia.Month = 12 And Semana = 1 Then Semana = 53
            If Not Semanas.Contains(CStr(Semana)) Then Semanas.Add(New Object() {Semana, New Date() {Dia, Dia}}, CStr(Semana))
            Dias = Semanas(CStr(Semana))(1)
            Dias(1) = Dia
            If Not Hechos.Contains(CStr(Dia.Ticks)) Then
                If Dia.DayOfWeek = DayOfWeek.Sunday Then Festivo = "S" Else Festivo = "N"
                Sql_Valores("", "INSERT INTO CAL (FECCAL, FIECAL, SEMCAL, OBSCAL, DIACAL) VALUES (@P1, @P2, @P3, @P4, @P5)",
                            Dia, Festivo, Semana, "", Mid(Letras, Dia.DayOfWeek + 1, 1))
            End If
            Dia = Dia.AddDays(1)
        Loop

        Ds = Sel_Valores("", "SELECT SEMSEM FROM SEM WHERE ANOSEM = @P1", Anyo)
        For Each Semana_Dias As Object() In Semanas
            If Ds.Tables.Count > 0 AndAlso UBound(Ds.Tables(0).Select("SEMSEM = " & Semana_Dias(0))) <> -1 Then Continue For
            Sql_Valores("", "INSERT INTO SEM (ANOSEM, SEMSEM, OBSSEM, DIISEM, DIFSEM) VALUES (@P1, @P2, @P3, @P4, @P5)",
                        Anyo, Semana_Dias(0), "", Semana_Dias(1)(0), Semana_Dias(1)(1))
        Next
    End Sub

    ''' <summary>
    ''' Pasa a contabilidad las facturas de venta (Eor "E") o de compra del tipo Tip, fechas, números y
    ''' clientes (o proveedores) dados que aún no tienen asiento: un asiento (CAS con DOC, EOR y NUM de
    ''' la factura) con el cliente al debe por el total, las ventas (VCO; compras CCO) al haber por
    ''' la base, el IVA de cada clase a su cuenta CCn y el recargo a la CRn. Las cuentas vienen de
    ''' los parámetros de contabilidad; el tipo de asiento de ASI700 (compras ASI600).
    ''' </summary>
    Public Sub Enlace_Conta(ByVal Usuario As String, ByVal Eor As String, ByVal Tip As String, ByVal FecIni As Object, ByVal FecFin As Object,
                            ByVal NumIni As Object, ByVal NumFin As Object, ByVal CliIni As Object, ByVal CliFin As Object, Optional ByVal Automatico As Boolean = False)
        Dim Cab, Ter, Debe, Haber, Ventas, Nombre_Ter, Tipo_Asiento As String
        If Eor = "E" Then
            Cab = "CFC" : Ter = "CLI" : Debe = "D" : Haber = "H" : Ventas = "VCO" : Nombre_Ter = "cliente" : Tipo_Asiento = Par("ASI700")
        Else
            Cab = "CFP" : Ter = "PRO" : Debe = "H" : Haber = "D" : Ventas = "CCO" : Nombre_Ter = "proveedor" : Tipo_Asiento = Par("ASI600")
        End If
        Dim Ds As DataSet, Ds_Ter As DataSet, Ds_Asi As DataSet
        Dim Fila As DataRow
        Dim Asiento As Integer
        Dim Linea As Integer
        Dim Cuenta As String
        Dim Importe As Double
        Dim K As Integer
        Dim Aviso As String = ""

        If Tipo_Asiento = "" Then Tipo_Asiento = Tip
        Ds = Sel_Valores("", "SELECT * FROM " & Cab & " WHERE TIP" & Cab & " = @P1 AND FEC" & Cab & " >= @P2 AND FEC" & Cab & " <= @P3 AND NUM" & Cab & " >= @P4 AND NUM" & Cab & " <= @P5 " &
                         "AND " & Ter & Cab & " >= @P6 AND " & Ter & Cab & " <= @P7 ORDER BY NUM" & Cab,
                         Tip, Fecha_Sql(FecIni), Fecha_Sql(FecFin), Num_Valor(NumIni), Num_Valor(NumFin), Num_Valor(CliIni), Num_Valor(CliFin))
        If Ds.Tables.Count = 0 Then Exit Sub

        For Each Fila In Ds.Tables(0).Rows
            Ds_Asi = Sel_Valores("", "SELECT COUNT(*) FROM CAS WHERE DOCCAS = @P1 AND EORCAS = @P2 AND NUMCAS = @P3 AND TIPCAS = @P4",
                                 Fila("DOC" & Cab), Eor, Fila("NUM" & Cab), Tipo_Asiento)
            If Ds_Asi.Tables.Count = 0 OrElse Valor(Ds_Asi.Tables(0).Rows(0)(0)) > 0 Then Continue For

            Ds_Ter = Sel_Valores("", "SELECT CUE" & Ter & ", NOM" & Ter & " FROM " & Ter & " WHERE COD" & Ter & " = @P1", Fila(Ter & Cab))
            If Ds_Ter.Tables.Count = 0 OrElse Ds_Ter.Tables(0).Rows.Count = 0 OrElse Nada(Ds_Ter.Tables(0).Rows(0)(0), False) Then
                Aviso = Aviso & " " & Cadena(Fila("NUM" & Cab))
                Continue For
            End If

            Ds_Asi = Sel_Valores("", "SELECT ISNULL(MAX(ASICAS),0) FROM CAS WHERE TIPCAS = @P1", Tipo_Asiento)
            If Ds_Asi.Tables.Count = 0 OrElse Ds_Asi.Tables(0).Rows.Count = 0 Then Continue For
            Asiento = CInt(Valor(Ds_Asi.Tables(0).Rows(0)(0))) + 1
            If Not Sql_Valores("", "INSERT INTO CAS (TIPCAS, ASICAS, FECCAS, HOYCAS, USUCAS, DOCCAS, EORCAS, NUMCAS, JUSCAS, DIACAS) VALUES (@P1, @P2, @P3, @P4, @P5, @P6, @P7, @P8, @P9, @P10)",
                               Tipo_Asiento, Asiento, Fila("FEC" & Cab), Date.Today, Usuario, Fila("DOC" & Cab), Eor, Fila("NUM" & Cab), Cadena(Fila("NUM" & Cab)), "FAC") Then Continue For

            Linea = 0
            Cuenta = Cadena(Ds_Ter.Tables(0).Rows(0)(0))
            Apunte(Tipo_Asiento, Asiento, Linea, Fila("FEC" & Cab), Cuenta, Num_Fila(Fila, "TOT" & Cab), Debe, Cadena(Ds_Ter.Tables(0).Rows(0)(1)), Fila("NUM" & Cab))
            Apunte(Tipo_Asiento, Asiento, Linea, Fila("FEC" & Cab), Par(Ventas), Num_Fila(Fila, "BAI" & Cab), Haber, Cadena(Ds_Ter.Tables(0).Rows(0)(1)), Fila("NUM" & Cab))
            For K = 1 To 6
                Importe = Redondea(Num_Fila(Fila, "BA" & K & Cab) * Num_Fila(Fila, "IV" & K & Cab) / 100, 2)
                Apunte(Tipo_Asiento, Asiento, Linea, Fila("FEC" & Cab), Par("CC" & K), Importe, Haber, "IVA " & Num_Fila(Fila, "IV" & K & Cab) & "%", Fila("NUM" & Cab))
                Importe = Redondea(Num_Fila(Fila, "BA" & K & Cab) * Num_Fila(Fila, "RQ" & K & Cab) / 100, 2)
                Apunte(Tipo_Asiento, Asiento, Linea, Fila("FEC" & Cab), Par("CR" & K), Importe, Haber, "RECARGO " & Num_Fila(Fila, "RQ" & K & Cab) & "%", Fila("NUM" & Cab))
            Next
        Next

        If Aviso <> "" And Not Automatico And Not Ejecutando_Tarea Then
            MsgBox("AVISO: Facturas sin cuenta contable de " & Nombre_Ter & ", no se contabilizan:" & Aviso, MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub Apunte(ByVal Tipo As String, ByVal Asiento As Integer, ByRef Linea As Integer, ByVal Fecha As Object, ByVal Cuenta As String,
                       ByVal Importe As Double, ByVal Debe_Haber As String, ByVal Texto As String, ByVal Justificante As Object)
        If Importe = 0 Or Cuenta = "" Then Exit Sub
        Linea += 10
        Sql_Valores("", "INSERT INTO DAS (TIPDAS, ASIDAS, LINDAS, FECDAS, CUEDAS, IMPDAS, COADAS, AMPDAS, JUSDAS, PUNDAS) VALUES (@P1, @P2, @P3, @P4, @P5, @P6, @P7, @P8, @P9, @P10)",
                    Tipo, Asiento, Linea, Fecha, Cuenta, Importe, Debe_Haber, Mid(Texto, 1, 50), Cadena(Justificante), "N")
    End Sub

    '------------------------------------------------------------------------------------------------------------
    '-- FICHEROS, IMPRESORAS Y LISTADOS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Abre Fichero con el programa dado (EXCEL, WORD, ACROBAT) o con el suyo si Programa va vacío; con
    ''' Espera, hasta que se cierra. Ruta_Programa devuelve el ejecutable del programa (con Fichero
    ''' vacío sólo se busca).
    ''' </summary>
    Public Sub Abre_Fichero(ByVal Fichero As String, Optional ByVal Programa As String = "", Optional ByVal Espera As Boolean = False, Optional ByRef Ruta_Programa As String = "")
        Dim Proceso As Process = Nothing

        Ruta_Programa = Ejecutable(Programa)
        If Fichero = "" Then Exit Sub
        Try
            If Ruta_Programa <> "" Then
                Proceso = Process.Start(New ProcessStartInfo(Ruta_Programa, """" & Fichero & """") With {.UseShellExecute = True})
            Else
                Proceso = Process.Start(New ProcessStartInfo(Fichero) With {.UseShellExecute = True})
            End If
            If Espera And Proceso IsNot Nothing Then Proceso.WaitForExit()
        Catch ex As Exception
            Depura("Abre_Fichero " & Fichero & ": " & ex.Message, False)
            If Not Ejecutando_Tarea Then MsgBox("AVISO: No se pudo abrir " & Fichero & vbCr & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ' Ejecutable registrado (App Paths) del programa, o su nombre si no está registrado.
    Private Function Ejecutable(ByVal Programa As String) As String
        Dim Nombres() As String
        Dim Clave As RegistryKey

        Select Case UCase(Programa)
            Case "EXCEL" : Nombres = {"EXCEL.EXE"}
            Case "WORD" : Nombres = {"WINWORD.EXE"}
            Case "ACROBAT" : Nombres = {"AcroRd32.exe", "Acrobat.exe"}
            Case "" : Return ""
            Case Else : Nombres = {Programa}
        End Select
        For Each Nombre In Nombres
            Try
                Clave = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & Nombre)
                If Clave IsNot Nothing AndAlso Cadena(Clave.GetValue("")) <> "" Then Return Cadena(Clave.GetValue(""))
            Catch ex As Exception
            End Try
        Next
        Return Nombres(0)
    End Function

    ''' <summary>
    ''' Impresora instalada que corresponde al nombre configurado: la del mismo nombre, o la primera
    ''' cuyo nombre lo contiene (o está contenido en él). Si no hay ninguna vuelve vacío y, con
    ''' Avisa_Error, lo dice.
    ''' </summary>
    Public Function Busca_Impresora(ByVal Nombre As String) As String
        Dim Impresora As String

        Nombre = Trim(Cadena(Nombre))
        If Nombre = "" Then Return ""
        Try
            For Each Impresora In PrinterSettings.InstalledPrinters
                If String.Compare(Impresora, Nombre, True) = 0 Then Return Impresora
            Next
            For Each Impresora In PrinterSettings.InstalledPrinters
                If InStr(UCase(Impresora), UCase(Nombre)) > 0 Or InStr(UCase(Nombre), UCase(Impresora)) > 0 Then Return Impresora
            Next
        Catch ex As Exception
            Depura("Busca_Impresora " & Nombre & ": " & ex.Message, False)
        End Try
        If Avisa_Error And Not Ejecutando_Tarea Then MsgBox("AVISO: No existe la impresora " & Nombre, MsgBoxStyle.Exclamation)
        Return ""
    End Function

    ''' <summary>
    ''' True si el usuario puede sacar el listado (ruta o nombre del fichero): lo está si está en sus
    ''' LISTADOS-S, o si no está en sus LISTADOS-N (o LISTADOS-N no tiene "*"). Si no, lo dice.
    ''' </summary>
    Public Function Listado_Autorizado(ByVal Listado As String) As Boolean
        Dim Nombre As String = UCase(Trim(Nombre_Fichero(Cadena(Listado))))
        Dim Sin_Extension As String = Nombre
        Dim Si As String = UCase(Cadena(Listados_Si)) & ","
        Dim No As String = "," & UCase(Cadena(Listados_No)) & ","

        If Nombre = "" Then Return True
        If InStr(Nombre, ".") > 0 Then Sin_Extension = Mid(Nombre, 1, InStrRev(Nombre, ".") - 1)
        If InStr(Si, "," & Nombre & ",") > 0 Or InStr(Si, "," & Sin_Extension & ",") > 0 Then Return True
        If InStr(No, ",*,") = 0 And InStr(No, "," & Nombre & ",") = 0 And InStr(No, "," & Sin_Extension & ",") = 0 Then Return True

        If Not Ejecutando_Tarea Then MsgBox("Listado " & Nombre & " no autorizado para el usuario " & Glo_Usu, MsgBoxStyle.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' True si la tabla de un listado es XML (L y dos cifras: toma los datos de Ds_Comun); la misma
    ''' regla que Listado_Es_Xml.
    ''' </summary>
    Public Function Tabla_Es_Xml(ByVal Tabla As String) As Boolean
        Return Listado_Es_Xml(Tabla)
    End Function

    ''' <summary>
    ''' Unidad de una ruta: "X:" de "X:\...", "\\servidor\recurso" de una ruta de red.
    ''' </summary>
    Public Function Drive(ByVal Ruta As String) As String
        Dim Partes() As String

        Ruta = Cadena(Ruta)
        If Mid(Ruta, 1, 2) = "\\" Then
            Partes = Split(Mid(Ruta, 3), "\")
            If UBound(Partes) >= 1 Then Return "\\" & Partes(0) & "\" & Partes(1)
            Return Ruta
        End If
        Return UCase(Mid(Ruta, 1, 2))
    End Function

    ''' <summary>
    ''' True si la última carpeta de la ruta sirve de nombre de empresa para los ARJ: de 1 a 8 letras
    ''' o cifras, sin espacios ni signos. Si no, lo dice.
    ''' </summary>
    Public Function Arj_Compatible(ByVal Ruta As String) As Boolean
        Dim Partes() As String = Split(Replace(Cadena(Ruta), "/", "\"), "\")
        Dim Carpeta As String = ""
        Dim I As Integer

        For I = UBound(Partes) To 0 Step -1
            If Trim(Partes(I)) <> "" Then Carpeta = Partes(I) : Exit For
        Next
        If Carpeta <> "" And Len(Carpeta) <= 8 Then
            Dim Vale As Boolean = True
            For Each C As Char In UCase(Carpeta)
                If Not ((C >= "A"c And C <= "Z"c) Or (C >= "0"c And C <= "9"c)) Then Vale = False
            Next
            If Vale Then Return True
        End If
        If Not Ejecutando_Tarea Then MsgBox("AVISO: La carpeta " & Carpeta & " debe tener 8 carácteres como máximo, sin espacios ni signos de puntuación", MsgBoxStyle.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' True si la dirección de una balanza es un nombre (DNS dinámico) y no una dirección IP.
    ''' </summary>
    Public Function Es_Dyndns(ByVal Direccion As Object) As Boolean
        Dim Host As String = Trim(Cadena(Direccion))
        Dim Ip As Net.IPAddress = Nothing

        If InStr(Host, ":") > 0 And InStr(Host, ".") > 0 Then Host = Mid(Host, 1, InStr(Host, ":") - 1)
        If Host = "" Then Return False
        Return Not Net.IPAddress.TryParse(Host, Ip)
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- AUXILIARES
    '------------------------------------------------------------------------------------------------------------

    Private Function Campo_Fila(ByVal Fila As DataRow, ByVal Columna As String) As Object
        If Fila Is Nothing OrElse Fila.Table.Columns.IndexOf(Columna) = -1 Then Return DBNull.Value
        Return Fila(Columna)
    End Function

    Private Function Num_Fila(ByVal Fila As DataRow, ByVal Columna As String) As Double
        Return Num_Valor(Campo_Fila(Fila, Columna))
    End Function

    Private Function Num_Valor(ByVal Dato As Object) As Double
        If Dato Is Nothing OrElse Dato Is DBNull.Value Then Return 0
        If TypeOf Dato Is String Then Return Valor(Dato)
        If TypeOf Dato Is Boolean Then
            If CBool(Dato) Then Return 1 Else Return 0
        End If
        Try
            Return CDbl(Dato)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function Redondea(ByVal Importe As Double, ByVal Decimales As Integer) As Double
        If Decimales < 0 Then Decimales = 0
        If Decimales > 15 Then Decimales = 15
        Return CDbl(Math.Round(CDec(Importe), Decimales, MidpointRounding.AwayFromZero))
    End Function

    ' Fecha de un texto dd/mm/yyyy como parámetro de SQL.
    Private Function Fecha_Sql(ByVal Fecha As Object) As Object
        If IsDate(Fecha) Then Return CDate(Fecha)
        Return DBNull.Value
    End Function

    Private Sub Mensaje_Pantalla(ByVal IdPantalla As Integer, ByVal Texto As String)
        If IdPantalla <= 0 OrElse Comun_Publico.Forms Is Nothing OrElse IdPantalla > UBound(Comun_Publico.Forms) Then Exit Sub
        If Comun_Publico.Forms(IdPantalla).Panta Is Nothing Then Exit Sub
        Comun_Publico.Forms(IdPantalla).Panta.Msg1.Text = Texto
        Application.DoEvents()
    End Sub

End Module
