Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Module Datos

    ' Sólo consultas: Sql y Graba no escriben (Comun_Publico.Carga_Cfg_Fila.vb, FR_INICIO.Empresa_Ok.vb lo activan).
    Public Permiso_Solo_Consultas As Boolean
    ' Filas vacías de cada tabla (New_row, Graba), cargadas por Carga_Row_Vacia.
    Public Ds_Fic As New DataSet

#Region "Conexiones"

    ''' <summary>
    ''' Cadena de conexión de una línea de conexión:
    ''' "SQLSERVER|servidor[,puerto]|catálogo|usuario|password[|descripción]" da la de SqlClient, siempre
    ''' con "Initial Catalog=" (vacío: conexión al servidor); "" la de la empresa actual; "BRALETRO.MDB",
    ''' "CONFIG.MDB" o la ruta de un .MDB la de Jet sobre Cnn_Std. Compartida = "S" (la conexión a
    ''' CONFIG.MDB que queda abierta) abre el .MDB sin bloquearlo a los demás puestos.
    ''' </summary>
    Public Function Genera_Cnn(Optional ByVal Linea As String = "", Optional ByVal Compartida As String = "") As String
        Dim Campos() As String
        Dim Catalogo As String
        Dim Usuario As String
        Dim Password As String
        Dim Cnn As String

        Linea = Trim(Linea)

        If UCase(Mid(Linea, 1, 10)) = "SQLSERVER|" Then
            Campos = Get_Campos(Linea)
            ReDim Preserve Campos(5)
            Catalogo = Cadena(Campos(3))
            Usuario = Cadena(Campos(4))
            Password = Cadena(Campos(5))
            If InStr(Password, "##") > 0 Then Password = Des_Catalogo_Usuario_Password(Catalogo, Password)
            Cnn = "Data Source=" & Servidor_Ok(Cadena(Campos(2))) & ";"
            Cnn = Cnn & "Initial Catalog=" & Catalogo & ";"
            If Usuario <> "" Then Cnn = Cnn & "User ID=" & Usuario & ";"
            If Password <> "" Then Cnn = Cnn & "Password=" & Password & ";"
            If Glo_Usu <> "" Then Cnn = Cnn & "Workstation ID=" & Glo_Usu
            Return Cnn
        End If

        If Linea = "" Then
            If SqlServer Then Return SqlDatos
            Linea = Glo_Path & "BRALETRO.MDB"
        ElseIf UCase(Linea) = "BRALETRO.MDB" Then
            Linea = Glo_Path & "BRALETRO.MDB"
        ElseIf UCase(Linea) = "CONFIG.MDB" Then
            If Config_Sql Then Return Config_ConnSql
            Linea = Config_Path & "CONFIG.MDB"
        End If

        ' Sel, Sql y Conecta distinguen el .MDB por la extensión en mayúsculas.
        If UCase(Right(Linea, 4)) = ".MDB" Then Linea = Mid(Linea, 1, Len(Linea) - 4) & ".MDB"

        Cnn = Replace(Cnn_Std, "Data Source=MY.MDB;", "Data Source=" & Linea & ";")
        If Compartida = "S" Then Cnn = Replace(Cnn, "Mode=ReadWrite;", "Mode=ReadWrite|Share Deny None;")
        Return Cnn

    End Function

#End Region

#Region "Lecturas con parámetros"

    ' Los códigos van como texto: el servidor lo convierte al tipo de la columna.
    Private Function Valor_Parametro(ByVal Dato As Object) As Object
        If Dato Is Nothing OrElse Dato Is DBNull.Value Then Return DBNull.Value
        Return CStr(Dato)
    End Function

    ' Filas de Fic cuyas columnas Claves ("CODCLI" o "DOCCAC,TIPCAC,NUMCAC") valen Valores.
    ' No_Existe queda True si no hay ninguna; con Avisa se dice al usuario.
    Friend Function Lee_Fic(ByRef No_Existe As Boolean, ByVal Fic As String, ByVal Campos As String,
                             ByVal Claves As String, ByVal Valores() As Object, ByVal Avisa As Boolean,
                             Optional ByVal Union As String = "", Optional ByVal Orden As String = "") As DataSet
        Dim Ds As DataSet
        Dim Columnas() As String = Split(Claves, ",")
        Dim Donde As String = ""
        Dim Texto As String = ""
        Dim I As Integer

        If Nada(Campos, False) Then Campos = "*"
        For I = 0 To UBound(Columnas)
            Donde = Donde & " AND " & Columnas(I) & " = @P" & (I + 1)
            Texto = Texto & " " & Cadena(Valores(I))
        Next

        Ds = Sel_Valores("", "SELECT " & Campos & " FROM " & Fic & Union & " WHERE " & Quita_and(Donde) & Orden, Array.ConvertAll(Valores, AddressOf Valor_Parametro))

        No_Existe = (Ds.Tables.Count = 0)
        If Not No_Existe Then No_Existe = (Ds.Tables(0).Rows.Count = 0)

        If No_Existe And Avisa And Not Ejecutando_Tarea Then
            MsgBox("AVISO: No existe en " & Fic & " " & Nombre_Tabla(Fic) & ":" & Texto, MsgBoxStyle.Exclamation)
        End If

        Return Ds

    End Function

#End Region

#Region "Maestros"

    Public Function Get_Cli(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CLI", Campos, "CODCLI", {Codigo}, Avisa)
    End Function

    Public Function Get_Pro(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "PRO", Campos, "CODPRO", {Codigo}, Avisa)
    End Function

    Public Function Get_Art(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "ART", Campos, "CODART", {Codigo}, Avisa)
    End Function

    Public Function Get_Fpa(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "FPA", Campos, "CODFPA", {Codigo}, Avisa)
    End Function

    Public Function Get_Tal(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*") As DataSet
        Return Lee_Fic(No_Existe, "TAL", Campos, "CODTAL", {Codigo}, False)
    End Function

    Public Function Get_Clr(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*") As DataSet
        Return Lee_Fic(No_Existe, "CLR", Campos, "CODCLR", {Codigo}, False)
    End Function

    Public Function Get_Mode(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*") As DataSet
        Return Lee_Fic(No_Existe, "MODE", Campos, "CODMODE", {Codigo}, False)
    End Function

    ' Precio y referencia del artículo para el proveedor.
    Public Function Get_Prm(ByRef No_Existe As Boolean, ByVal Articulo As Object, ByVal Proveedor As Object) As DataSet
        Return Lee_Fic(No_Existe, "PRM", "*", "ARTPRM,PROPRM", {Articulo, Proveedor}, False)
    End Function

    Public Function Existe_Cli(ByVal Codigo As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "CLI", "CODCLI", "CODCLI", {Codigo}, False)
        Return Not No_Existe
    End Function

    Public Function Existe_Art(ByVal Codigo As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "ART", "CODART", "CODART", {Codigo}, False)
        Return Not No_Existe
    End Function

    Public Function Existe_Alm(ByVal Codigo As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "ALM", "CODALM", "CODALM", {Codigo}, False)
        Return Not No_Existe
    End Function

    Public Function Existe_Fam(ByVal Codigo As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "FAM", "CODFAM", "CODFAM", {Codigo}, False)
        Return Not No_Existe
    End Function

    ' Dirección de envío Codigo del cliente.
    Public Function Existe_Die(ByVal Cliente As Object, ByVal Codigo As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "DIE", "CLIDIE", "CLIDIE,CODDIE", {Cliente, Codigo}, False)
        Return Not No_Existe
    End Function

    ''' <summary>
    ''' El artículo por cualquiera de sus códigos: CODART, EANART, el EAN de AEA (Cantidad recibe las
    ''' unidades de ese EAN, CANAEA), CO1ART y, con Proveedor, su referencia SREPRM.
    ''' </summary>
    Public Function Get_Art_Codigos(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByRef Cantidad As Double = 0,
                                    Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True,
                                    Optional ByVal Proveedor As Double = 0) As DataSet
        Dim Ds As DataSet
        Dim Aux As DataSet

        Ds = Lee_Fic(No_Existe, "ART", Campos, "CODART", {Codigo}, False)
        If No_Existe Then Ds = Lee_Fic(No_Existe, "ART", Campos, "EANART", {Codigo}, False)
        If No_Existe Then
            Aux = Lee_Fic(No_Existe, "AEA", "ARTAEA, CANAEA", "EANAEA", {Codigo}, False)
            If Not No_Existe Then
                Cantidad = Valor(Aux.Tables(0).Rows(0).Item("CANAEA"))
                Ds = Lee_Fic(No_Existe, "ART", Campos, "CODART", {Aux.Tables(0).Rows(0).Item("ARTAEA")}, False)
            End If
        End If
        If No_Existe Then Ds = Lee_Fic(No_Existe, "ART", Campos, "CO1ART", {Codigo}, False)
        If No_Existe And Proveedor <> 0 Then
            Aux = Lee_Fic(No_Existe, "PRM", "ARTPRM", "SREPRM,PROPRM", {Codigo, Proveedor}, False)
            If Not No_Existe Then Ds = Lee_Fic(No_Existe, "ART", Campos, "CODART", {Aux.Tables(0).Rows(0).Item("ARTPRM")}, False)
        End If

        If No_Existe And Avisa And Not Ejecutando_Tarea Then
            MsgBox("AVISO: Código de artículo no encontrado: " & Cadena(Codigo), MsgBoxStyle.Exclamation)
        End If

        Return Ds

    End Function

    ' Crea la cuenta contable si no existe.
    Public Sub Crea_Mae(ByVal Cuenta As Object, ByVal Nombre As Object, ByVal Cif As Object, Optional ByVal Cpo As Object = "")
        Dim No_Existe As Boolean
        Dim Fila As DataRow

        Lee_Fic(No_Existe, "MAE", "CLVMAE", "CLVMAE", {Cuenta}, False)
        If Not No_Existe Then Exit Sub

        Fila = Valores_Defecto_Fic(New_row("MAE"))
        Fila("CLVMAE") = Cuenta
        Fila("NOMMAE") = Nombre
        Fila("CIFMAE") = Cif
        If Not Nada(Cpo, False) Then Fila("CPOMAE") = Cpo
        QuitarNulos(Fila, True, False, "")
        Graba("MAE", Fila, "A")

    End Sub

#End Region

#Region "Existencias y escandallos"

    Public Function Get_Ara(ByRef No_Existe As Boolean, ByVal Articulo As Object, ByVal Almacen As Object, ByVal Lote As Object,
                            Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "ARA", Campos, "ARTARA,ALMARA,LOTARA", {Articulo, Almacen, Lote}, Avisa)
    End Function

    Public Function Existe_Ara(ByVal Articulo As Object, ByVal Almacen As Object, ByVal Lote As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "ARA", "ARTARA", "ARTARA,ALMARA,LOTARA", {Articulo, Almacen, Lote}, False)
        Return Not No_Existe
    End Function

    ' Fila de existencias del artículo en el almacén y lote.
    Public Sub Crea_Ara(ByVal Articulo As Object, ByVal Almacen As Object, ByVal Lote As Object)
        Dim Fila As DataRow

        Fila = Valores_Defecto_Fic(New_row("ARA"))
        Fila("ARTARA") = Articulo
        Fila("ALMARA") = Almacen
        Fila("LOTARA") = Lote
        QuitarNulos(Fila, True, False, "")
        Graba("ARA", Fila, "A")

    End Sub

    Public Function Tiene_Escandallo(ByVal Articulo As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "DES", "ARTDES", "ARTDES", {Articulo}, False)
        Return Not No_Existe
    End Function

    ' Cabecera del escandallo del artículo para el cliente (0: el general) y el tipo.
    Public Function Get_Ces(ByRef No_Existe As Boolean, ByVal Articulo As Object, ByVal Cliente As Object, ByVal Tipo As Object,
                            Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CES", Campos, "ARTCES,CLICES,TIPCES", {Articulo, Cliente, Tipo}, Avisa)
    End Function

    ''' <summary>
    ''' Todas las líneas del escandallo del artículo para el cliente y el tipo, por LINDES.
    ''' Articulo_Ces recibe el artículo de la cabecera (CES) de esas líneas.
    ''' </summary>
    Public Function Get_Des_All(ByRef No_Existe As Boolean, ByVal Articulo As Object, ByVal Cliente As Object, ByVal Tipo As Object,
                                ByRef Articulo_Ces As String, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Articulo_Ces = Cadena(Articulo)
        Return Lee_Fic(No_Existe, "DES", Campos, "ARTDES,CLIDES,TIPDES", {Articulo, Cliente, Tipo}, Avisa, "", " ORDER BY LINDES")
    End Function

#End Region

#Region "Documentos"

    ' Cabecera del documento: Doc y Eor dan la tabla (ALB y E: CAC; FAC y R: CFP...).
    Public Function Get_Cab(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object,
                            Optional ByVal Eor As String = "E", Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Dim Cab As String = Set_Fic_Cab(Cadena(Doc), Eor)
        Return Lee_Fic(No_Existe, Cab, Campos, "DOC" & Cab & ",TIP" & Cab & ",NUM" & Cab, {Doc, Tip, Num}, Avisa)
    End Function

    Public Function Existe_Cab(ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object, Optional ByVal Eor As String = "E") As Boolean
        Dim No_Existe As Boolean
        Dim Cab As String = Set_Fic_Cab(Cadena(Doc), Eor)
        Lee_Fic(No_Existe, Cab, "NUM" & Cab, "DOC" & Cab & ",TIP" & Cab & ",NUM" & Cab, {Doc, Tip, Num}, False)
        Return Not No_Existe
    End Function

    ' Cabecera de tallas y colores (CDCTC / CDPTC); sin serie, la de cualquier serie.
    Public Function Get_Cab_Tyc(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Ser As Object, ByVal Num As Object,
                                Optional ByVal Eor As String = "E", Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Dim Cab As String = Set_Fic_Cab_Tyc(Cadena(Doc), Eor)
        If Cadena(Ser) = "" Then
            Return Lee_Fic(No_Existe, Cab, Campos, "DOC" & Cab & ",TIP" & Cab & ",NUM" & Cab, {Doc, Tip, Num}, Avisa)
        End If
        Return Lee_Fic(No_Existe, Cab, Campos, "DOC" & Cab & ",TIP" & Cab & ",SER" & Cab & ",NUM" & Cab, {Doc, Tip, Ser, Num}, Avisa)
    End Function

    ' Claves de las líneas del documento: DOCDAC, TIPDAC, CDCDAC (CDPDAP en los de proveedor).
    Private Function Claves_Det(ByVal Det As String, ByVal Eor As String) As String
        Return "DOC" & Det & ",TIP" & Det & "," & Set_Cdc_Cdp(Eor) & Det
    End Function

    Public Function Get_Det(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object, ByVal Lin As Object,
                            Optional ByVal Eor As String = "E", Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        If Eor = "6" Then Eor = "E"
        Dim Det As String = Set_Fic_Det(Cadena(Doc), Eor)
        Return Lee_Fic(No_Existe, Det, Campos, Claves_Det(Det, Eor) & ",LIN" & Det, {Doc, Tip, Num, Lin}, Avisa)
    End Function

    Public Function Get_Det_All(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object,
                                Optional ByVal Eor As String = "E", Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        If Eor = "6" Then Eor = "E"
        Dim Det As String = Set_Fic_Det(Cadena(Doc), Eor)
        Return Lee_Fic(No_Existe, Det, Campos, Claves_Det(Det, Eor), {Doc, Tip, Num}, Avisa, "", " ORDER BY LIN" & Det)
    End Function

    ' Las líneas con los datos de su artículo.
    Public Function Get_Det_Art_All(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object,
                                    Optional ByVal Eor As String = "E", Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        If Eor = "6" Then Eor = "E"
        Dim Det As String = Set_Fic_Det(Cadena(Doc), Eor)
        Return Lee_Fic(No_Existe, Det, Campos, Claves_Det(Det, Eor), {Doc, Tip, Num}, Avisa, " INNER JOIN ART ON COD" & Det & " = CODART", " ORDER BY LIN" & Det)
    End Function

    ' Recibo de cliente (CAR).
    Public Function Get_Car(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Cdc As Object, ByVal Nrc As Object,
                            Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CAR", Campos, "DOCCAR,TIPCAR,CDCCAR,NRCCAR", {Doc, Tip, Cdc, Nrc}, Avisa)
    End Function

    ' Recibo de proveedor (CPR).
    Public Function Get_Cpr(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Cdp As Object, ByVal Nrc As Object,
                            Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CPR", Campos, "DOCCPR,TIPCPR,CDPCPR,NRCCPR", {Doc, Tip, Cdp, Nrc}, Avisa)
    End Function

    ' Cabecera de fabricación (CFA).
    Public Function Get_Cfa(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object,
                            Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CFA", Campos, "DOCCFA,TIPCFA,NUMCFA", {Doc, Tip, Num}, Avisa)
    End Function

    ''' <summary>
    ''' El mayor valor de Campo en Tabla (con la condición dada), 0 si no hay filas.
    ''' </summary>
    Public Function Max_Campo(ByVal Tabla As String, ByVal Campo As String, Optional ByVal Condicion As String = "",
                              Optional ByVal ConnStr As String = "") As Double
        Dim Ds As DataSet
        Dim Query As String = "SELECT MAX(" & Campo & ") FROM " & Tabla

        If Not Nada(Condicion, False) Then Query = Query & " WHERE " & Condicion
        Ds = Sel(Query, "", ConnStr)
        If Ds.Tables.Count = 0 Then Return 0
        If Ds.Tables(0).Rows.Count = 0 Then Return 0
        If Ds.Tables(0).Rows(0).Item(0) Is DBNull.Value Then Return 0
        If TypeOf Ds.Tables(0).Rows(0).Item(0) Is String Then Return Valor(Ds.Tables(0).Rows(0).Item(0))
        Return CDbl(Ds.Tables(0).Rows(0).Item(0))

    End Function

#End Region

#Region "Filas"

    ''' <summary>
    ''' Nueva fila de Fic_Des con los datos de Fila; las columnas de Fic_Ori pasan a las de Fic_Des con
    ''' el mismo prefijo (CLICPC a CLICAC).
    ''' </summary>
    Public Function Copy_Row(ByVal Fila As DataRow, ByVal Fic_Ori As String, ByVal Fic_Des As String) As DataRow
        ' La fila va sola en una copia de la tabla: su Table.Rows(0) es ella (Enlace_Doc_Tyc la lee así).
        Dim Nueva As DataRow = New_row(Fic_Des).Table.Clone().NewRow()
        Dim Col As DataColumn
        Dim Nombre As String

        For Each Col In Fila.Table.Columns
            Nombre = Col.ColumnName
            If Len(Nombre) > Len(Fic_Ori) AndAlso UCase(Right(Nombre, Len(Fic_Ori))) = UCase(Fic_Ori) Then
                Nombre = Mid(Nombre, 1, Len(Nombre) - Len(Fic_Ori)) & Fic_Des
            End If
            If Nueva.Table.Columns.IndexOf(Nombre) <> -1 Then Nueva(Nombre) = Fila(Col)
        Next
        Nueva.Table.Rows.Add(Nueva)

        Return Nueva

    End Function

    ' Guarda en Ds_Fic la tabla Fic sin filas, con sus columnas y los valores por defecto que tienen en la
    ' base de datos (los que Graba escribe en las columnas que la fila no trae); las fechas sin él.
    Public Sub Carga_Row_Vacia(ByVal Fic As String)
        Dim Ds As DataSet = Sel("SELECT * FROM " & Fic & " WHERE 1=0")
        Dim Tabla As DataTable
        Dim Fila As DataRow
        Dim Col As DataColumn

        If Ds.Tables.Count = 0 Then Exit Sub
        Tabla = Ds.Tables(0)
        Ds.Tables.Remove(Tabla)
        Tabla.TableName = Fic
        Fila = Version7.Valores_Defecto_Fic(Tabla.NewRow)
        For Each Col In Tabla.Columns
            If Col.DataType IsNot GetType(Date) Then Col.DefaultValue = Fila(Col)
        Next
        If Ds_Fic.Tables.IndexOf(Fic) <> -1 Then Ds_Fic.Tables.Remove(Fic)
        Ds_Fic.Tables.Add(Tabla)

    End Sub

    ' Descripción de la tabla en FIC (CONFIG).
    Public Function Nombre_Tabla(ByVal Fic As String) As String
        Dim Filas() As DataRow

        If DsFIC Is Nothing OrElse DsFIC.Tables.Count = 0 Then Return ""
        Filas = DsFIC.Tables(0).Select("CODFIC = '" & Replace(Fic, "'", "''") & "'")
        If UBound(Filas) = -1 Then Return ""
        Return Cadena(Filas(0).Item("TXTFIC"))

    End Function

#End Region

#Region "Tablas en RAM"

    ''' <summary>
    ''' Carga en Ds_Ram las tablas de CFGRAM del usuario marcadas CARCFGRAM = 'S' (Fic = "": todas;
    ''' si no, sólo Fic), con las columnas SELCFGRAM y la condición CONCFGRAM; Filas distinta de "*"
    ''' añade otra condición. Fics_Ram lista las cargadas. No hace nada con No_Carga_Ram.
    ''' </summary>
    Public Sub Carga_Ram(ByVal Fic As String, ByVal Filas As String)
        Dim Fila As DataRow
        Dim Tabla As String
        Dim Columnas As String
        Dim Condicion As String
        Dim Ds As DataSet

        If No_Carga_Ram Then Exit Sub
        If Cfg Is Nothing OrElse Cfg.Tables.IndexOf("CFGRAM") = -1 Then Exit Sub

        If Ds_Ram Is Nothing Or Fic = "" Then
            Ds_Ram = New DataSet
            Fics_Ram = ""
        End If

        For Each Fila In Cfg.Tables("CFGRAM").Rows
            Tabla = Cadena(Fila("FICCFGRAM"))
            If Cadena(Fila("CARCFGRAM")) = "S" And Tabla <> "" And (Fic = "" Or Tabla = Fic) Then
                Columnas = Replace(Cadena(Fila("SELCFGRAM")), "|", ",")
                If Columnas = "" Then Columnas = "*"
                Condicion = Cadena(Fila("CONCFGRAM"))
                If Filas <> "*" And Filas <> "" Then
                    If Condicion = "" Then Condicion = Filas Else Condicion = "(" & Condicion & ") AND (" & Filas & ")"
                End If
                If Condicion <> "" Then Condicion = " WHERE " & Condicion

                Ds = Sel("SELECT " & Columnas & " FROM " & Tabla & Condicion)
                If Ds.Tables.Count > 0 Then
                    Dim Dt As DataTable = Ds.Tables(0)
                    Ds.Tables.Remove(Dt)
                    Dt.TableName = Tabla
                    If Ds_Ram.Tables.IndexOf(Tabla) <> -1 Then Ds_Ram.Tables.Remove(Tabla)
                    Ds_Ram.Tables.Add(Dt)
                    If InStr("," & Fics_Ram & ",", "," & Tabla & ",") = 0 Then
                        Fics_Ram = IIf(Fics_Ram = "", Tabla, Fics_Ram & "," & Tabla)
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Las filas de la tabla en RAM que cumplen Donde (el WHERE de la consulta, con su ORDER BY).
    ''' Si la condición no vale para la tabla en memoria, se lee de la base de datos.
    ''' </summary>
    Public Function Get_Ram(ByVal Tabla As String, ByVal Donde As String) As DataSet
        Dim Ds As New DataSet
        Dim Dt As DataTable
        Dim Orden As String = ""
        Dim Pos As Integer
        Dim Fila As DataRow

        If Ds_Ram Is Nothing OrElse Ds_Ram.Tables.IndexOf(Tabla) = -1 Then
            Ds.Tables.Add(New DataTable(Tabla))
            Return Ds
        End If

        Pos = InStr(UCase(Donde), "ORDER BY")
        If Pos > 0 Then
            Orden = Trim(Mid(Donde, Pos + 8))
            Donde = Trim(Mid(Donde, 1, Pos - 1))
        End If

        Dt = Ds_Ram.Tables(Tabla).Clone
        Try
            For Each Fila In Ds_Ram.Tables(Tabla).Select(Donde, Orden)
                Dt.ImportRow(Fila)
            Next
        Catch ex As Exception
            Depura("Get_Ram " & Tabla & ": " & ex.Message & ". Se lee de la base de datos.", False)
            Return Sel("SELECT * FROM " & Tabla & IIf(Nada(Donde, False), "", " WHERE " & Donde) & IIf(Orden = "", "", " ORDER BY " & Orden))
        End Try

        Ds.Tables.Add(Dt)
        Return Ds

    End Function

#End Region

#Region "Lecturas de un valor"

    ' Primer valor de la consulta, "" si no hay.
    Public Function Sql_Sel_Dr(ByVal Query As String, Optional ByVal ConnStr As String = "") As String
        If (SqlServer And InStr(ConnStr, ".MDB") <= 0 And InStr(ConnStr, ".ACCDB") <= 0) Or InStr(ConnStr, "Catalog=") > 0 Then
            Return Primer_Valor(Sel(Query, "", ConnStr))
        End If
        Return Access_Sql_Sel_Dr(Query, ConnStr)
    End Function

    ' Primer valor de la consulta en la base de datos de ConnStr.
    Public Function Sql_Sel_Dr_CnnStr(ByVal Query As String, ByVal ConnStr As String) As String
        Dim Retorno As String = ""

        If InStr(ConnStr, "Catalog=") > 0 Then Return Primer_Valor(Sel(Query, "", ConnStr))

        Try
            Using Cnn As New OleDbConnection(ConnStr)
                Dim Comando As New OleDbCommand(Query, Cnn)
                Cnn.Open()
                Dim Dato As Object = Comando.ExecuteScalar()
                If Dato IsNot Nothing AndAlso Dato IsNot DBNull.Value Then Retorno = Dato
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString & vbCrLf & Query)
        End Try

        Return Retorno

    End Function

    Private Function Primer_Valor(ByVal Ds As DataSet) As String
        If Ds.Tables.Count = 0 Then Return ""
        If Ds.Tables(0).Rows.Count = 0 Then Return ""
        If Ds.Tables(0).Rows(0).Item(0) Is DBNull.Value Then Return ""
        Return Ds.Tables(0).Rows(0).Item(0)
    End Function

#End Region

    ' Con balanza PC, los avisos de SQL se muestran sobre el TPV.
    Public Sub Activa_Pantalla_Tpv_Tac()
        If Forms Is Nothing Then Exit Sub
        For z As Integer = 1 To UBound(Forms)
            If Forms(z).Nombre = "TPV-TAC" And Forms(z).Estado <> "X" And Forms(z).Panta IsNot Nothing Then
                Forms(z).Panta.Activate()
            End If
        Next
    End Sub

End Module
