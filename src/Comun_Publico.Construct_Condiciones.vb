Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization

Partial Module Comun_Publico

    '------------------------------------------------------------------------------------------------------------
    '-- CONDICIONES DE BÚSQUEDA
    '------------------------------------------------------------------------------------------------------------

    ' Activo con la preferencia SOLO-MISDO= del usuario: sólo ve y toca sus documentos.
    Public Permiso_Solo_Mis_Documentos As Boolean

    ''' <summary>
    ''' Condición " AND ..." para Campo según el patrón tecleado en una búsqueda:
    ''' valor (igual), =valor, &lt;&gt;valor, &gt;valor, &gt;=valor, &lt;valor, &lt;=valor,
    ''' desde:hasta (cualquiera de los dos puede faltar), * y ? comodines, y varios patrones
    ''' separados por | (cualquiera de ellos). Tipo: A/M texto, N número, F fecha.
    ''' Con Crystal la condición es una fórmula de selección ({FIC.CAMPO}, "texto", Date (a,m,d)).
    ''' Un número o una fecha que no se entiende da una condición que no se cumple (1=0).
    ''' Sin texto no hay condición.
    ''' </summary>
    Public Function Construct(ByVal Texto As Object, ByVal Campo As String, Optional ByVal Tipo As String = "A",
                              Optional ByVal Crystal As Boolean = False) As String
        Dim Tira As String = Cadena(Texto)
        Dim Condiciones(-1) As String
        Dim Parte As String

        If Tira = "" Then Return ""
        Tipo = UCase(Cadena(Tipo))

        For Each Parte In Split(Tira, "|")
            Parte = Trim(Parte)
            If Parte <> "" Then
                ReDim Preserve Condiciones(UBound(Condiciones) + 1)
                Condiciones(UBound(Condiciones)) = Construct_Parte(Parte, Campo, Tipo, Crystal)
            End If
        Next

        If UBound(Condiciones) = -1 Then Return ""
        If UBound(Condiciones) = 0 Then Return " AND " & Condiciones(0)
        If Crystal Then Return " AND (" & Join(Condiciones, " or ") & ")" Else Return " AND (" & Join(Condiciones, " OR ") & ")"
    End Function

    Private Function Construct_Parte(ByVal Parte As String, ByVal Campo As String, ByVal Tipo As String, ByVal Crystal As Boolean) As String
        Dim Operador As String = ""
        Dim Desde As String, Hasta As String
        Dim Pos As Integer

        ' Rango desde:hasta
        Pos = InStr(Parte, ":")
        If Pos > 0 And Not (Tipo = "F" And IsDate(Parte)) Then
            Desde = Trim(Mid(Parte, 1, Pos - 1))
            Hasta = Trim(Mid(Parte, Pos + 1))
            If Desde <> "" Then Desde = Literal_Construct(Desde, Tipo, Crystal)
            If Hasta <> "" Then Hasta = Literal_Construct(Hasta, Tipo, Crystal)
            If Desde Is Nothing Or Hasta Is Nothing Then Return "1=0"
            If Desde <> "" And Hasta <> "" Then
                If Crystal Then Return Campo & " in " & Desde & " to " & Hasta
                Return Campo & " BETWEEN " & Desde & " AND " & Hasta
            End If
            If Desde <> "" Then Return Campo & " >= " & Desde
            If Hasta <> "" Then Return Campo & " <= " & Hasta
            Return "1=1"
        End If

        ' Operador al principio
        For Each Op As String In {"<>", ">=", "<=", ">", "<", "="}
            If Mid(Parte, 1, Len(Op)) = Op Then
                Operador = Op
                Parte = Trim(Mid(Parte, Len(Op) + 1))
                Exit For
            End If
        Next

        ' Comodines
        If Operador = "" And (InStr(Parte, "*") > 0 Or InStr(Parte, "?") > 0) Then
            If Crystal Then Return Campo & " like " & Chr(34) & Replace(Parte, Chr(34), Chr(34) & Chr(34)) & Chr(34)
            Return Campo & " LIKE '" & Replace(Replace(Replace(Parte, "'", "''"), "*", "%"), "?", "_") & "'"
        End If

        If Operador = "" Then Operador = "="
        Parte = Literal_Construct(Parte, Tipo, Crystal)
        If Parte Is Nothing Then Return "1=0"
        Return Campo & " " & Operador & " " & Parte
    End Function

    ' El valor escrito como literal del tipo dado; Nothing si no es un número o una fecha válida.
    Private Function Literal_Construct(ByVal Valor As String, ByVal Tipo As String, ByVal Crystal As Boolean) As String
        Dim Numero As Double
        Dim Fecha As Date

        Select Case Tipo
            Case "N"
                If Not Double.TryParse(Valor_Str(Valor), NumberStyles.Float, CultureInfo.InvariantCulture, Numero) Then Return Nothing
                Return Numero.ToString(CultureInfo.InvariantCulture)
            Case "F"
                If Not IsDate(Valor) Then Valor = mk_fec(Valor)
                If Not IsDate(Valor) Then Return Nothing
                Fecha = CDate(Valor)
                If Crystal Then Return "Date (" & Fecha.ToString("yyyy,MM,dd", CultureInfo.InvariantCulture) & ")"
                If SqlServer Then Return "'" & Fecha.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                Return "#" & Fecha.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture) & "#"
            Case Else
                If Crystal Then Return Chr(34) & Replace(Valor, Chr(34), Chr(34) & Chr(34)) & Chr(34)
                Return "'" & Replace(Valor, "'", "''") & "'"
        End Select
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- CONTADORES (TABLA ACU)
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Contador de ACU: el de número DRNACU = Drn_Acu o, con Serie (o un nombre en Drn_Acu), el de
    ''' DESACU = Serie. Operacion G: suma uno y devuelve el nuevo número; L: lo lee sin tocarlo;
    ''' R: devuelve Ult_Numero al contador si sigue siendo el último dado (el documento se borró).
    ''' Sin contador, Err queda True y devuelve 0.
    ''' </summary>
    Public Function Contador_Acu(ByRef Err As Boolean, Optional ByVal Cnn As String = "", Optional ByVal Operacion As String = "G",
                                 Optional ByVal Drn_Acu As Object = 0, Optional ByVal Ult_Numero As String = "",
                                 Optional ByVal Eor As String = "", Optional ByVal Doc As String = "", Optional ByVal Tip As String = "",
                                 Optional ByVal Num As String = "", Optional ByVal Serie As String = "", Optional ByVal Caja As String = "") As Long
        Dim Columna As String
        Dim Clave As Object
        Dim Ds As DataSet
        Dim Actual As Long
        Dim Nuevo As Long

        Err = True
        If Not Nada(Serie, False) Then
            Columna = "DESACU" : Clave = Cadena(Serie)
        ElseIf IsNumeric(Drn_Acu) Then
            Columna = "DRNACU" : Clave = CInt(Drn_Acu)
        Else
            Columna = "DESACU" : Clave = Cadena(Drn_Acu)
        End If

        ' Se lee y se escribe sólo si nadie lo ha movido entretanto; si otro puesto se adelanta, se repite.
        For Intento As Integer = 1 To 100
            Ds = Sel_Valores(Cnn, "SELECT NUMACU FROM ACU WHERE " & Columna & " = @P1", Clave)
            If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then Return 0
            Actual = CLng(Valor(Ds.Tables(0).Rows(0).Item(0)))

            Select Case UCase(Operacion)
                Case "L"
                    Nuevo = Actual
                Case "G"
                    Nuevo = Actual + 1
                Case "R"
                    If Actual <> Val(Ult_Numero) Then
                        Err = False
                        Return Actual
                    End If
                    Nuevo = Actual - 1
                Case Else
                    Return 0
            End Select

            If Nuevo = Actual Then
                Err = False
                Return Actual
            End If
            Select Case Ejecuta_Filas(Cnn, "UPDATE ACU SET NUMACU = @P1 WHERE " & Columna & " = @P2 AND NUMACU = @P3", Nuevo, Clave, Actual)
                Case 1
                    Err = False
                    Return Nuevo
                Case Is < 0
                    Return 0
            End Select
        Next
        Return 0
    End Function

    ' Ejecuta una instrucción con los valores como @P1, @P2... y devuelve las filas tocadas (-1 si falla).
    Private Function Ejecuta_Filas(ByVal Cnn As String, ByVal Query As String, ByVal ParamArray Valores() As Object) As Integer
        Dim Cmd As System.Data.Common.DbCommand
        Dim Filas As Integer

        If Cnn = "" Then Cnn = Genera_Cnn("", "")
        If (SqlServer And InStr(UCase(Cnn), ".MDB") = 0) Or InStr(Cnn, "Catalog=") > 0 Then
            Cmd = New SqlCommand(Query, New SqlConnection(Cnn))
        Else
            Cmd = New OleDbCommand(Query, New OleDbConnection(Cnn))
        End If
        For I As Integer = 0 To UBound(Valores)
            Dim P As System.Data.Common.DbParameter = Cmd.CreateParameter()
            P.ParameterName = "@P" & (I + 1)
            If Valores(I) Is Nothing Then P.Value = DBNull.Value Else P.Value = Valores(I)
            Cmd.Parameters.Add(P)
        Next
        Depura("AccesoDatos: " & Query, False)
        Try
            Cmd.Connection.Open()
            Filas = Cmd.ExecuteNonQuery()
        Catch ex As Exception
            Depura("### Error SQL ### " & Query & " " & ex.Message, False)
            If Not Ejecutando_Tarea Then MsgBox(ex.ToString & " en " & vbLf & Query, MsgBoxStyle.Critical, "AVISO IMPORTANTE")
            Filas = -1
        Finally
            Cmd.Connection.Close()
        End Try
        Return Filas
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- CONTROL DE OPERACIONES, CLAVE DIARIA, FICHEROS, COLORES
    '------------------------------------------------------------------------------------------------------------

    ' Con el parámetro CTR = S, cada operación del usuario queda anotada en CTR.
    Public Sub Controla(ByVal Operacion As String)
        Dim Ds As DataSet
        Dim Codigo As Double = 0

        If Not Control Then Exit Sub
        Ds = Sel_Valores("", "SELECT MAX(CODCTR) FROM CTR")
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then Codigo = Valor(Ds.Tables(0).Rows(0).Item(0))
        Sql_Valores("", "INSERT INTO CTR (CODCTR, USUCTR, HORCTR, TXTCTR) VALUES (@P1, @P2, @P3, @P4)",
                    Codigo + 1, Mid(Cadena(Glo_Usu), 1, 8), Format(Now, "dd/MM/yyyy HH:mm:ss"), Mid(Cadena(Operacion), 1, 250))
    End Sub

    ''' <summary>
    ''' Pide la clave del día del servicio técnico. La clave la da Braletro y sólo su servidor de
    ''' licencias sabe si vale: aquí no se calcula ninguna clave. Sin respuesta de ese servidor, no vale.
    ''' </summary>
    Public Function Clave_Diaria(ByVal Mensaje As String) As Boolean
        Dim Clave As String
        Dim Ds As DataSet

        Clave = InputBox(Mensaje, "Clave diaria")
        If Nada(Clave, False) Then Return False
        If Nada(Licen_ConnSql, False) Then Return False

        Ds = Sel_Valores(Licen_ConnSql, "SELECT CONFIG.DBO.FN_CLAVE_DIARIA(@P1, @P2, @P3)", Clave, Cadena(Glo_Catalogo), Date.Today)
        If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then Return False
        Return Valor(Ds.Tables(0).Rows(0).Item(0)) = 1
    End Function

    ' Pide un fichero; "" si se cancela.
    Public Function Buscar_Fic(ByVal Titulo As String, ByVal Filtro As String, ByVal Carpeta As String,
                               Optional ByVal Descripcion As String = "") As String
        Dim Dialogo As New OpenFileDialog

        Dialogo.Title = Titulo
        If Nada(Descripcion, False) Then Descripcion = Titulo
        ' Mono distingue mayúsculas en el filtro y no entiende las "\" de la carpeta (ver MkDir)
        Dialogo.Filter = Descripcion & " (" & Filtro & ")|" & Filtro & ";" & LCase(Filtro)
        Dialogo.InitialDirectory = Replace(Carpeta, "\", "/")
        Dialogo.CheckFileExists = True
        If Dialogo.ShowDialog() = DialogResult.OK Then Return Dialogo.FileName
        Return ""
    End Function

    ' Brocha del color Codigo (ver MiColor).
    Public Function MiBrocha(ByVal Codigo As String, ByVal Descripcion As String, ByVal Pantalla As String) As Brush
        Return New SolidBrush(MiColor(Codigo, Descripcion, Pantalla))
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- IMPRESIÓN DIRECTA DE UN LISTADO
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Imprime el listado sin pasar por la pantalla de impresión, con el papel, márgenes, copias e
    ''' impresora de su CFGLIS. Un nombre con * o con varios listados abre la pantalla de impresión
    ''' para elegir. Con Ram usa el listado ya cargado en memoria si lo está.
    ''' </summary>
    Public Sub Imprime(ByVal Listado As String, Optional ByVal Condiciones_Crystal As String = "", Optional ByVal Condiciones_Sql As String = "",
                       Optional ByVal Impresora As String = "", Optional ByVal Formulas As String = "", Optional ByVal Ordenacion As String = "",
                       Optional ByVal Copias As String = "", Optional ByVal Modal As Boolean = False, Optional ByVal PagIni As String = "",
                       Optional ByVal PagFin As String = "", Optional ByVal View_Change As String = "", Optional ByVal Ram As Boolean = False,
                       Optional ByVal IdPantalla As Short = -1)
        Dim Nombre_Listado As String = Nombre_Fichero(Listado)
        Dim DrTmp() As DataRow
        Dim Pap As Short, Ori, Miz, Mde, Msu, Min As Double

        If InStr(Listado, "*") > 0 Or InStr(Listado, ",") > 0 Then
            Imprimir(Listado, Condiciones_Crystal, Condiciones_Sql, Impresora, Formulas, Copias, Modal)
            Exit Sub
        End If

        ' Un nombre sin carpeta se busca donde lo busca Imprimir: la empresa y las carpetas de listados.
        If InStr(Listado, "\") = 0 Then
            Dim Carpetas() As String = {Glo_Path, AppDrive & "\WSOFYS-7\", AppDrive & "\WSOFYS-7\"}
            If SqlServer Then Carpetas = New String() {Glo_Path, AppDrive & "\BRALETRO-S7\", AppDrive & "\BRALETRO-10\"}
            For Each Carpeta As String In Carpetas
                If Existe_fic(Carpeta & Listado) Then Listado = Carpeta & Listado : Exit For
            Next
        End If

        If Ram AndAlso Rpts_Ram_Imprime(Listado, Condiciones_Crystal, Formulas, Ordenacion, Copias, Impresora, "", PagIni, PagFin) Then Exit Sub

        Añade_Cfglis(Nombre_Listado)
        DrTmp = Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Listado, "'", "''") & "'")
        If UBound(DrTmp) <> -1 Then
            If Cadena(DrTmp(0)("VISCFGLIS")) = "N" Then
                MsgBox("Tiene desactivada la visualización de este listado.")
                Exit Sub
            End If
            If Nada(Impresora, False) Then Impresora = Cadena(DrTmp(0)("IMPCFGLIS"))
            If Valor(Copias) = 0 Then Copias = Cadena(DrTmp(0)("COPCFGLIS"))
            Pap = Valor(DrTmp(0)("PAPCFGLIS"))
            Ori = Valor(DrTmp(0)("ORICFGLIS"))
            Miz = Valor(DrTmp(0)("MIZCFGLIS"))
            Mde = Valor(DrTmp(0)("MDECFGLIS"))
            Msu = Valor(DrTmp(0)("MSUCFGLIS"))
            Min = Valor(DrTmp(0)("MINCFGLIS"))
        End If
        If Valor(Copias) = 0 Then Copias = "1"

        Sql_Imprime(Listado, Condiciones_Crystal, Condiciones_Sql, Impresora, Formulas, "", Ordenacion, Pap, Ori, Miz, Mde, Msu, Min,
                    Copias, PagIni, PagFin, View_Change, IdPantalla)
    End Sub

    '------------------------------------------------------------------------------------------------------------
    '-- LOTES Y ESCANDALLOS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Lotes del artículo con existencias (unidades o peso) en el almacén, el más antiguo primero.
    ''' Ds trae LOTARA, EXIS (unidades) y PESO. Con Cantidad o Peso, sólo los que llegan; con Lote, sólo
    ''' ése; con Fecha, los que ya habían entrado ese día.
    ''' </summary>
    Public Sub Busca_Lotes_Disponibles(ByVal Articulo As Object, ByVal Almacen As Object, ByVal Cantidad As Double, ByVal Peso As Double,
                                       ByVal Lote As String, ByRef Ds As DataSet, Optional ByVal Cliente As String = "",
                                       Optional ByVal Fecha As Object = "", Optional ByVal Hora As Object = "", Optional ByVal Documento As String = "",
                                       Optional ByVal Fabricacion As String = "N", Optional ByVal Linea As String = "")
        Dim Query As String
        Dim Valores() As Object

        Query = "SELECT LOTARA, ENTARA - SALARA AS EXIS, PESARA AS PESO FROM ARA WHERE ARTARA = @P1 AND ALMARA = @P2 AND LOTARA <> '' AND (ENTARA > SALARA OR PESARA > 0)"
        Valores = New Object() {Cadena(Articulo), Almacen}
        If Cantidad > 0 Then Añade_Valor(Valores, Cantidad) : Query &= " AND ENTARA - SALARA >= @P" & (UBound(Valores) + 1)
        If Peso > 0 Then Añade_Valor(Valores, Peso) : Query &= " AND PESARA >= @P" & (UBound(Valores) + 1)
        If Not Nada(Lote, False) Then Añade_Valor(Valores, Lote) : Query &= " AND LOTARA = @P" & (UBound(Valores) + 1)
        If IsDate(Fecha) Then Añade_Valor(Valores, CDate(Fecha)) : Query &= " AND FECEARA <= @P" & (UBound(Valores) + 1)
        Ds = Sel_Valores("", Query & " ORDER BY FECEARA, LOTARA", Valores)
        If Ds.Tables.Count = 0 Then Ds.Tables.Add(New DataTable)
    End Sub

    ''' <summary>
    ''' Rehace las líneas de consumo (DF2) de la orden de fabricación con el escandallo de cada
    ''' producto a fabricar (DF1): cada material del escandallo (DES) por la cantidad fabricada, a su
    ''' coste (PREDF2: UPCART o PMCART, según el parámetro COSTE-ESC).
    ''' Se usa el escandallo del cliente y, si no tiene, el general. Sin Tipo, el tipo 0.
    ''' </summary>
    Public Sub Df1_Df2_Carga_Escandallo(ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object, ByVal Almacen As Object,
                                        ByVal Cliente As Object, Optional ByVal Tipo As String = "", Optional ByVal IdPantalla As Short = -1)
        Dim Lineas As DataSet, Escandallo As DataSet, Art As DataSet
        Dim Df1 As DataRow, Des As DataRow, Df2 As DataRow
        Dim No_Existe As Boolean
        Dim Articulo_Ces As String = ""
        Dim N As Integer

        If Nada(Tipo, False) Then Tipo = "0"
        Sql_Valores("", "DELETE FROM DF2 WHERE DOCDF2 = @P1 AND TIPDF2 = @P2 AND CFADF2 = @P3", Doc, Tip, Num)
        Lineas = Sel_Valores("", "SELECT * FROM DF1 WHERE DOCDF1 = @P1 AND TIPDF1 = @P2 AND CFADF1 = @P3 AND CODDF1 <> '-' ORDER BY LINDF1", Doc, Tip, Num)
        If Lineas.Tables.Count = 0 Then Exit Sub

        For Each Df1 In Lineas.Tables(0).Rows
            QuitarNulos(Df1, True, False, "")
            Escandallo = Datos.Get_Des_All(No_Existe, Df1("CODDF1"), Valor(Cliente), Tipo, Articulo_Ces, "*", False)
            If No_Existe Then Escandallo = Datos.Get_Des_All(No_Existe, Df1("CODDF1"), 0, Tipo, Articulo_Ces, "*", False)
            If No_Existe Then Continue For
            N = 0
            For Each Des In Escandallo.Tables(0).Rows
                QuitarNulos(Des, True, False, "")
                N += 1
                Df2 = Datos.New_row("DF2")
                QuitarNulos(Df2, True, False, "")
                Df2("DOCDF2") = Doc
                Df2("TIPDF2") = Tip
                Df2("CFADF2") = Num
                Df2("LINDF2") = Valor(Df1("LINDF1")) * 1000 + N
                Df2("CODDF2") = Des("MATDES")
                Art = Datos.Get_Art(No_Existe, Des("MATDES"), "DESART," & Par("COSTE-ESC") & "ART", False)
                If Not No_Existe Then Df2("DESDF2") = Cadena(Art.Tables(0).Rows(0)("DESART")) : Df2("PREDF2") = Art.Tables(0).Rows(0)(Par("COSTE-ESC") & "ART")
                Df2("DF1DF2") = Df1("CODDF1")
                If Not Nada(Des("ALMDES"), True) Then Df2("ALMDF2") = Des("ALMDES") Else Df2("ALMDF2") = Almacen
                Df2("FECDF2") = Date.Today
                Df2("CANDF2") = Valor(Df1("CANDF1")) * Valor(Des("CANDES"))
                Df2("PESDF2") = Valor(Df1("CANDF1")) * Valor(Des("PESDES"))
                Datos.Graba("DF2", Df2, "A", "", False, "", "", "", "", "")
            Next
        Next
    End Sub

End Module
