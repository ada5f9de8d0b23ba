Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cuarto grupo de instrucciones FUN- de los guiones: SQL y datos. La SQL que lleva una instrucción es
    ''' la del diseñador de la pantalla y se ejecuta tal cual, tras traducir sus referencias @ y !.
    ''' También los bucles sobre datos, la lectura y escritura de registros, filtros, configuración, ficheros,
    ''' programas externos y trasvases. Igual que Procesa_Funcion_01.
    ''' </summary>
    Private Function Procesa_Funcion_04(ByVal LParametros_Llamada As String, ByVal Parametros As String, ByVal Funcion As String, ByRef Funcion_Procesada As Boolean) As String

        Dim LFuncion As String
        Dim LCadena As String
        Dim LCampos() As String
        Dim LPartes() As String
        Dim LDestinos() As String
        Dim LPos_Grid As Short
        Dim LDs As DataSet
        Dim LFila As DataRow
        Dim LOk As Boolean
        Dim LValor As Object

        ' Todo Case que coincide cuenta como procesado; sólo Case Else lo pone a False.
        Funcion_Procesada = True

        LFuncion = ""

        Select Case Funcion

            '   FUN-INSTRUCSQL=UPDATE ART SET PV4ART = PV3ART   Ejecuta una instrucción SQL
            Case "INSTRUCSQL="

                Sql(Sql_Funcion(Parametros), Cnn, LOk, True)

            '   FUN-SELECCIONA=SELECT NOMCLI FROM CLI WHERE CODCLI = 1   Devuelve el primer dato
            Case "SELECCIONA="

                LDs = Sel(Sql_Funcion(Parametros), "", Cnn)
                If LDs.Tables.Count > 0 AndAlso LDs.Tables(0).Rows.Count > 0 Then
                    LFuncion = Cadena(LDs.Tables(0).Rows(0).Item(0))
                End If

            '   FUN-ASIGNASELE=SELECT ...|CAMPO1|CAMPO2...   Pone en los textos de esos nombres las
            '   columnas de la primera fila (en blanco si no hay)
            Case "ASIGNASELE="

                LCampos = Get_Campos(Parametros)
                LDs = Sel(Sql_Funcion(LCampos(1)), "", Cnn)
                If LDs.Tables.Count = 0 Then GoTo Salir_Funcion

                For LPos_Grid = 2 To UBound(LCampos)
                    If Existe_Texto(LCampos(LPos_Grid)) Then
                        If LDs.Tables(0).Rows.Count > 0 AndAlso LDs.Tables(0).Columns.IndexOf(LCampos(LPos_Grid)) <> -1 Then
                            Asigna_y_Edita(Texto(LCampos(LPos_Grid)), LDs.Tables(0).Rows(0).Item(LCampos(LPos_Grid)))
                        Else
                            Texto(LCampos(LPos_Grid)).Text = ""
                        End If
                    End If
                Next

            '   FUN-CALCULAMAX=DFC|LINDFC|CONDICION   Máximo valor de un campo de un fichero
            Case "CALCULAMAX="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(3)
                LFuncion = CStr(Datos.Max_Campo(LCampos(1), LCampos(2), Cadena(LCampos(3))))

            '   FUN-LEER-REGIS=CLI;CODCLI|NOMCLI|TELCLI;CODCLI=30;#CODIGO|#NOMBRE|#TELEFONO
            '   Lee esos campos del fichero y los pone en esos textos o variables, en orden
            '   FUN-GRAB-REGIS=CLI;CODCLI|NOMCLI|TELCLI;CODCLI=30;#CODIGO|#NOMBRE|#TELEFONO
            '   Escribe en esos campos del fichero lo que tienen esos textos, en orden
            Case "LEER-REGIS=", "GRAB-REGIS="

                ' Las partes son fichero;campos;condición;textos. Los campos pueden ir separados por | o por comas,
                ' y con sólo tres partes la condición es el último campo de la segunda parte.
                LPartes = Split(Parametros, ";")
                If UBound(LPartes) < 2 Then
                    MsgBox("Error en la instrucción: " & LParametros_Llamada, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                    GoTo Salir_Funcion
                End If
                LCampos = Get_Campos(Replace(LPartes(1), ",", "|"))
                If UBound(LPartes) >= 3 Then
                    LCadena = LPartes(2)
                Else
                    LCadena = LCampos(UBound(LCampos))
                    ReDim Preserve LCampos(UBound(LCampos) - 1)
                End If
                LDestinos = Get_Campos(LPartes(UBound(LPartes)))

                LDs = Sel(Traduce_Campos("SELECT * FROM " & Trim(LPartes(0)) & " WHERE " & LCadena, False), "", Cnn)
                If LDs.Tables.Count = 0 Then GoTo Salir_Funcion

                If Funcion = "LEER-REGIS=" Then

                    For LPos_Grid = 1 To Math.Min(UBound(LCampos), UBound(LDestinos))
                        If LDs.Tables(0).Rows.Count > 0 Then LValor = LDs.Tables(0).Rows(0).Item(Trim(LCampos(LPos_Grid))) Else LValor = ""
                        If Existe_Texto(LDestinos(LPos_Grid)) Then
                            Asigna_y_Edita(Texto(LDestinos(LPos_Grid)), LValor)
                        Else
                            ' Las variables (#T-01, #N-01, #D-...) pasan por la propia asignación.
                            Procesa_Funcion("(FUN-ASIGNACION=" & LDestinos(LPos_Grid) & "|" & Cadena(LValor) & ")")
                        End If
                    Next

                Else

                    ' Un registro que existe se modifica; si no, se da de alta uno nuevo.
                    If LDs.Tables(0).Rows.Count > 0 Then
                        LFila = LDs.Tables(0).Rows(0)
                        LCadena = "M"
                    Else
                        LFila = LDs.Tables(0).NewRow
                        LCadena = "A"
                    End If

                    For LPos_Grid = 1 To Math.Min(UBound(LCampos), UBound(LDestinos))
                        ' Un texto de la pantalla da su texto; #T-01 y los demás dan la variable.
                        If Existe_Texto(LDestinos(LPos_Grid)) Then
                            LValor = Texto(LDestinos(LPos_Grid)).Text
                        Else
                            LValor = Procesa_Funcion(Replace(LDestinos(LPos_Grid), "#", "!"))
                        End If
                        Select Case LFila.Table.Columns(Trim(LCampos(LPos_Grid))).DataType.ToString
                            Case "System.Double", "System.Int32", "System.Int16", "System.Int64", "System.Single", "System.Decimal", "System.Byte"
                                LValor = Valor(LValor)
                            Case "System.DateTime"
                                If IsDate(mk_fec(LValor)) Then LValor = CDate(mk_fec(LValor)) Else LValor = DBNull.Value
                        End Select
                        LFila.Item(Trim(LCampos(LPos_Grid))) = LValor
                    Next

                    Graba(Trim(LPartes(0)), LFila, LCadena, Cnn)

                End If

            '   FUN-GRABA-FILA=      Graba la fila de un bucle (FUN-BUCLEDATOS)
            Case "GRABA-FILA="

                ' En un bucle dentro de otro, la fila actual es la del bucle de dentro.
                If Fila_Comu2 IsNot Nothing Then LFila = Fila_Comu2 Else LFila = Fila_Comun
                If LFila IsNot Nothing Then Graba(LFila.Table.TableName, LFila, "M", Cnn)

            '   FUN-BUCLEDATOS=SELECT * FROM CLI|(ACCIONES)   Ejecuta las acciones para cada fila
            Case "BUCLEDATOS="

                ' La selección puede ser una consulta, LISTA (los datos comunes) o una tabla de los datos
                ' comunes; las acciones leen cada fila con !D-. Un bucle que empieza dentro de otro
                ' guarda su fila aparte, así que se pueden leer las dos filas.
                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(2)
                LCadena = Traduce_Campos(Cadena(LCampos(1)), False)

                If InStr(UCase(LCadena), "SELECT") = 0 AndAlso LCadena <> "LISTA" AndAlso Ds_Comun IsNot Nothing AndAlso Ds_Comun.Tables.Contains(LCadena) Then
                    XML_Ds_Comun_Tabla_Bucledatos(LCadena, LCampos(2))
                ElseIf Procesando_Bucle Then
                    Procesa_Bucle2(LCadena, LCampos(2))
                Else
                    Procesa_Bucle(LCadena, LCampos(2))
                End If

            '   FUN-CONSTRUYE-=N|CODCLI|1:10|N|NOMCLI|A*|A|...   Construye un filtro: S o N (si es
            '   para un listado) y luego campo|valor|tipo. También FUN-CONSTRUYE=N|...
            Case "CONSTRUYE-=", "CONSTRUYE=N", "CONSTRUYE=S"

                If Mid(Funcion, 10, 1) = "=" Then LCadena = Mid(Funcion, 11, 1) & Parametros Else LCadena = Parametros
                LCampos = Get_Campos(LCadena)

                For LPos_Grid = 2 To UBound(LCampos) - 2 Step 3
                    LCadena = LCampos(LPos_Grid)
                    ' Un listado nombra el campo como {TABLA.CAMPO}, y la tabla es el código con el que
                    ' acaba el nombre del campo (CODCLI es {CLI.CODCLI}).
                    If LCampos(1) = "S" And InStr(LCadena, "{") = 0 Then LCadena = "{" & Mid(LCadena, 4) & "." & LCadena & "}"
                    LFuncion = LFuncion & Construct(Procesa_Funcion(LCampos(LPos_Grid + 1)), LCadena, LCampos(LPos_Grid + 2), LCampos(1) = "S")
                Next

                LFuncion = Quita_and(LFuncion)

            '   FUN-CARGA-CONF=      Carga de nuevo la configuración (FUN-CARGA-CONF=M-ART: la de
            '   esa pantalla)
            Case "CARGA-CONF="

                LCadena = Traduce_Campos(Parametros, False)
                If LCadena = "" Then
                    Carga_Cfg(False, LOk)
                Else
                    ' Como al empezar: se quitan las filas que la pantalla ya tenía en memoria y se
                    ' leen de nuevo, con sus preferencias.
                    For Each LValor In Split(LCadena, "|")
                        For Each LDs In {DsFRM, DsTXT, DsLBL, DsBOT, DsLIS, DsCUA, DsGRA}
                            For Each LFila In LDs.Tables(0).Select(LDs.Tables(0).Columns(0).ColumnName & " = '" & Replace(LValor, "'", "''") & "'")
                                LDs.Tables(0).Rows.Remove(LFila)
                            Next
                        Next
                        Carga_Panta_Config(LValor, False)
                        For Each LFila In DsCFGPRE.Tables(0).Select("CLACFGPRE LIKE '%." & Replace(LValor, "'", "''") & ".%'")
                            Carga_Cfg_Fila(LFila, False)
                        Next
                    Next
                End If

            '   FUN-COPIARPANT=      Copia una pantalla
            Case "COPIARPANT="

                Copiar_Una_Pantalla()

            '   FUN-COPIARFICH=C:\FIC1.TXT|C:\FIC2.TXT   Copia un fichero
            Case "COPIARFICH="

                LCampos = Get_Campos(Parametros)
                FileCopy(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)))

            '   FUN-COPIAR-ESC=ARTICULO1|ARTICULO2   Copia el escandallo de un artículo a otro
            Case "COPIAR-ESC="

                LCampos = Get_Campos(Parametros)
                LDs = Sel_Valores("", "SELECT * FROM DES WHERE ARTDES = @P1", Procesa_Funcion(LCampos(1)))
                If LDs.Tables.Count = 0 Then GoTo Salir_Funcion
                LCadena = Procesa_Funcion(LCampos(2))
                For Each LFila In LDs.Tables(0).Rows
                    LFila.Item("ARTDES") = LCadena
                    Graba("DES", LFila, "A", Cnn)
                Next

            '   FUN-EJECUTAPRG=C:\PRUEBA.EXE   Ejecuta un programa externo
            Case "EJECUTAPRG="

                Shell(Procesa_Funcion(Parametros), AppWinStyle.NormalFocus)

            '   FUN-ABRE-EXPLO=DIRECCION   Abre una dirección en el navegador
            Case "ABRE-EXPLO="

                Process.Start(Par("NAVEGADOR"), Procesa_Funcion(Parametros))

            '   FUN-ISQL------=SELECT * FROM ART   Abre la consola SQL (iSql), con la consulta si se indica
            Case "ISQL------="

                Comm_Par1 = Parametros : Comm_Par2 = "SELECT"
                Dim LConsola As New iSql
                LConsola.Show()

            '   FUN-PROCESATRA=ENVIODATOS|CONDICION   Procesa una configuración CFGTRA
            Case "PROCESATRA="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                LFuncion = Procesa_Traspaso(LCampos(1), Cadena(LCampos(2)), "", "", "", "", "", "", "", "", "")

            '   FUN-COMPROBAR-=      Comprueba la base de datos (tras un traspaso)
            Case "COMPROBAR-="

                Version7.Comprobacion("S", "N", "S", "N", "N", "", IdPantalla)

            '   FUN-TRASACCSQL=   Trasvasa a esta empresa de SQL Server los datos de una de Access
            '   FUN-TRASACCSQ2=   Trasvasa los datos de esta empresa de Access a una de SQL Server
            '   FUN-TRASSQLSQL=   Trasvasa a esta empresa los datos de otra de SQL Server
            Case "TRASACCSQL=", "TRASACCSQ2=", "TRASSQLSQL="

                If Funcion = "TRASACCSQL=" Then Trasvase_Access_Sql(IdPantalla)
                If Funcion = "TRASACCSQ2=" Then Trasvase_Access_Sql2(IdPantalla)
                If Funcion = "TRASSQLSQL=" Then Trasvase_Sql_Sql(IdPantalla)

            '   FUN-TRASLOCDES=SQLSERVER|SERVIDOR|BASE|USUARIO|PASSWORD|ART,FAM   Copia tablas de esta empresa
            '   a la base de datos de ese servidor (todas si no se indican)
            '   FUN-TRASDESLOC=SQLSERVER|SERVIDOR|BASE|USUARIO|PASSWORD|ART,FAM   Copia a esta empresa las
            '   tablas de esa base de datos
            Case "TRASLOCDES=", "TRASDESLOC="

                Dim LBarra As Integer
                LCadena = Traduce_Campos(Parametros, False)
                LBarra = InStrRev(LCadena, "|")
                If Funcion = "TRASLOCDES=" Then Trasvase_Sql_Sql_Automatico_Loc_Dest(IdPantalla, Mid(LCadena, 1, LBarra - 1), Mid(LCadena, LBarra + 1))
                If Funcion = "TRASDESLOC=" Then Trasvase_Sql_Sql_Automatico_Dest_Loc(IdPantalla, Mid(LCadena, 1, LBarra - 1), Mid(LCadena, LBarra + 1))

            '   FUN-RECALC-PRE=FECHAINI|FECHAFIN|...   Recalcula los precios de esas fechas
            Case "RECALC-PRE="

                ' Todos los artículos, como los recalcula la carga de los datos de demostración.
                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(2)
                Version7.Recalcula_Precios(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)), "", "", IdPantalla)

            '   FUN-RECOGE-XLS=C:\ART_NUEVOS.XLS|ART|HOJA1|NOAVISA   Carga en una tabla las filas de una hoja de Excel
            Case "RECOGE-XLS="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(4)
                Recoge_Fichero_Xls(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)), Procesa_Funcion(LCampos(3)), Procesa_Funcion(LCampos(4)))

            '   FUN-RECOGE-CLA=C:\CONDICIONES.XLS|S   Carga las condiciones (CLA) de una hoja de Excel; S actualiza las que existan
            Case "RECOGE-CLA="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(2)
                Recoge_Fichero_Xls_CLA(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)))

            '   FUN-RECOGEDXLS=C:\LINEAS.XLS|DPC|@CLICPC   Carga en las líneas del documento las filas de una hoja de Excel
            Case "RECOGEDXLS="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(3)
                Recoge_Detalle_Xls(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)), Procesa_Funcion(LCampos(3)))

            '   FUN-CELDA-XLS-=B7|C:\LIBRO.XLS   Devuelve el valor de una celda de una hoja de Excel
            Case "CELDA-XLS-="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(2)
                LFuncion = Celda_Xls(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)))

            '   FUN-RECOGE-DPL=PED|0|@NUMCPL|C:\PEDIDOS.XLS   Pone los bultos de la hoja PEDIDOS en las líneas del documento
            Case "RECOGE-DPL="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(4)
                Recoge_DPL_Xls(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)), Procesa_Funcion(LCampos(3)), Procesa_Funcion(LCampos(4)))

            '   FUN-NOMINAS-LC=C:\NOMINAS.XLS|@MES   Carga las nóminas del mes de una hoja de Logic Control
            '   FUN-NOMINAS-A3=C:\NOMINAS.XLS|@MES   Carga las nóminas del mes de una hoja de A3 Asesor
            Case "NOMINAS-LC=", "NOMINAS-A3="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(2)
                If Funcion = "NOMINAS-LC=" Then
                    Recoge_Nominas_Logic_Control(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)))
                Else
                    Recoge_Nominas_A3_Asesor(Procesa_Funcion(LCampos(1)), Procesa_Funcion(LCampos(2)))
                End If

            '   FUN-RECOGE-IPA=   Carga las facturas de iPartner de un libro de Excel que se elige
            '   FUN-RECOGE-WEB=   Carga las ventas web de un libro de Excel que se elige
            '   FUN-REGULA-XLS=   Regulariza el stock del almacén 2 con un libro de Excel que se elige
            Case "RECOGE-IPA=", "RECOGE-WEB=", "REGULA-XLS="

                If Funcion = "RECOGE-IPA=" Then Recoge_Ipartner_Dorvarix()
                If Funcion = "RECOGE-WEB=" Then Recoge_VentasWeb_Dorvarix()
                If Funcion = "REGULA-XLS=" Then Dorvarix_Regulariza_Almacen()

            '   FUN-RECOGE-STO=   Recoge del terminal portátil el recuento en las líneas (DAP) del recuento
            '   FUN-RECOGE-MOV=   Recoge del terminal portátil las líneas (DMO) del traspaso entre almacenes
            '   FUN-RECOGE-EGA=   Recoge del terminal portátil las líneas (DEN) de la entrega
            '   FUN-CAPTUR-XLS=   Vuelca lo recogido por el terminal portátil en CAPTURADOR.XLS
            '   FUN-ENVIA-CAPT=   Envía al terminal portátil los clientes y los artículos
            Case "RECOGE-STO=", "RECOGE-MOV=", "RECOGE-EGA=", "CAPTUR-XLS=", "ENVIA-CAPT="

                If Funcion = "RECOGE-STO=" Then Recoge_Sto()
                If Funcion = "RECOGE-MOV=" Then Recoge_Mov()
                If Funcion = "RECOGE-EGA=" Then Recoge_Entrega()
                If Funcion = "CAPTUR-XLS=" Then Capturador_Excel()
                If Funcion = "ENVIA-CAPT=" Then Envia_Datos_Capturador()

            '   FUN-REGULA-STO=   Aplica a las existencias el recuento de la pantalla (M-STO)
            Case "REGULA-STO="

                Regulariza_Recuento()

            '   FUN-RECOGE-DET=DAC   Recoge del terminal portátil líneas del documento (de la lista DAC)
            '   FUN-RECOGE-ENT=DAP   Recoge del terminal portátil las entradas (código, descripción y
            '   cantidad) en líneas del documento; crea los artículos que no existan
            '   FUN-RECOGE-ENL=DAC   Recoge del terminal portátil las líneas y las enlaza a un documento nuevo
            Case "RECOGE-DET=", "RECOGE-ENT=", "RECOGE-ENL="

                LCadena = Traduce_Campos(Parametros, False)
                If Funcion = "RECOGE-DET=" Then Recoge_Det(LCadena)
                If Funcion = "RECOGE-ENT=" Then Recoge_Entradas(LCadena)
                If Funcion = "RECOGE-ENL=" Then Recoge_Det_Enlace(LCadena)

            '   FUN-RECIBE-BRA=S   Descarga la actualización del programa (S: completa, con listados)
            Case "RECIBE-BRA="

                FtpBraletro.Recibe_Braletro(Procesa_Funcion(Parametros) = "S", IdPantalla)

            '   FUN-ENVIA-BRA-=N   Publica la actualización del programa (S: sólo los listados)
            Case "ENVIA-BRA-="

                FtpBraletro.Envia_Braletro(Procesa_Funcion(Parametros) = "S", IdPantalla)

            '   FUN-VERSIONANT=   Instala una de las versiones anteriores guardadas (ZACT7.aammdd)
            Case "VERSIONANT="

                Instalar_Version_Anterior()

            '   FUN-ENVIADATOS=*.*   Envía por FTP los ficheros de la empresa (comprimidos con ARJ)
            Case "ENVIADATOS="

                FtpBraletro.Envia_Datos7(Procesa_Funcion(Parametros))

            '   FUN-RECIBDATOS=   Recibe por FTP los ficheros de la empresa y los descomprime en su carpeta
            Case "RECIBDATOS="

                FtpBraletro.Recibe_Datos7()

            '   FUN-CARPETAFTP=http://servidor/carpeta|SUBE|C:\FICHERO.PDF   Sube el fichero a esa carpeta del
            '   servidor (la del documento exportado en FR_IMPRIMIR)
            Case "CARPETAFTP="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(3)
                If Cadena(LCampos(2)) = "SUBE" Then
                    LCadena = Replace(Cadena(LCampos(1)), "http://", "") & "/"
                    FtpBraletro.Envia_1_Fichero_ftp(Cadena(LCampos(3)), Mid(LCadena, 1, InStr(LCadena, "/") - 1), "jalmera@braletro.example", "<FTP_PASSWORD>", Mid(LCadena, InStr(LCadena, "/"), Len(LCadena) - InStr(LCadena, "/")), LOk)
                End If

            '   FUN-DATOS-DEMO=   Genera los datos de demostración de una empresa DEMO
            Case "DATOS-DEMO="

                Datos_Demo(IdPantalla)

            '   FUN-EPELSA-ENV=B|S|N|N|N|N|T1|T9|N   Envía a las balanzas Epelsa los artículos con ese
            '   estado (borra estados, países, animales, clientes, vendedores, balanzas, borra artículos)
            Case "EPELSA-ENV="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(9)
                Using Balanzas As New Epelsa
                    Balanzas.Epelsa_Enviar_Datos(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)), IdPantalla, Cadena(LCampos(7)), Cadena(LCampos(8)), Cadena(LCampos(9)))
                End Using

            '   FUN-EPELSA-REC=N|||T1|T9|N   Recoge los tickets de las balanzas Epelsa (borra totales,
            '   fecha, hora, balanzas, comprueba ficheros ya recogidos); FUN-EPELSA-ALL= con el listado
            '   de tickets de la balanza
            Case "EPELSA-REC=", "EPELSA-ALL="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(6)
                Using Balanzas As New Epelsa
                    If Funcion = "EPELSA-REC=" Then
                        Balanzas.Epelsa_Recoger_Tickets(IdPantalla, Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)))
                    Else
                        Balanzas.Epelsa_Recoger_All_Tickets(IdPantalla, Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)))
                    End If
                End Using

            '   FUN-EPELSA-DEN=@TICKET|DEN   Recoge un ticket de la balanza Epelsa en la entrega (DEN)
            '   o la recepción (DRR) de la pantalla
            Case "EPELSA-DEN="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                Using Balanzas As New Epelsa
                    Balanzas.Epelsa_Recoger_Den_Drr(Cadena(LCampos(1)), Cadena(LCampos(2)), IdPantalla)
                End Using

            '   FUN-DIBAL-ENVI=B|S|D1|D9   Envía a las balanzas Dibal (DFS) los artículos con ese
            '   estado (borra estados, balanzas); FUN-BIZERBA-EN= a las Bizerba
            Case "DIBAL-ENVI=", "BIZERBA-EN="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(4)
                If Funcion = "DIBAL-ENVI=" Then
                    Dibal.Dibal_Enviar_Datos(IdPantalla, Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                Else
                    Bizerba.Bizerba_Enviar_Datos(IdPantalla, Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                End If

            '   FUN-DIBAL-DFS-=SERVIDOR   Envía los artículos a la base de datos DFS de Dibal
            Case "DIBAL-DFS-="

                Dibal.Enviar_Datos_DFS_MySQL(Traduce_Campos(Parametros, False))

            '   FUN-DIBAL-RECO=D1|D9|E|ALB|0|123|45   Recoge los tickets de las balanzas Dibal (DFS); con
            '   documento y ticket, ese ticket en ese documento. Devuelve SI si cogió alguno
            Case "DIBAL-RECO="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(7)
                Dibal.Dibal_Recoger_Tickets(IdPantalla, Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)), Cadena(LCampos(7)), LOk)
                If LOk Then LFuncion = "SI" Else LFuncion = "NO"

            '   FUN-BIZERBA-PR=B1|B9   Recoge los artículos de las balanzas Bizerba;
            '   FUN-BIZERBA-TI=B1|B9|N sus tickets (comprueba ficheros ya recogidos)
            Case "BIZERBA-PR=", "BIZERBA-TI="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(3)
                If Funcion = "BIZERBA-PR=" Then
                    Bizerba.Bizerba_Recoger_Productos(IdPantalla, Cadena(LCampos(1)), Cadena(LCampos(2)))
                Else
                    Bizerba.Bizerba_Recoger_Tickets(IdPantalla, Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)))
                End If

            '   FUN-LEE-PESO--=      Devuelve el peso de la báscula de pesaje (PESAJECOM / PESAJEPAR)
            Case "LEE-PESO--="

                Get_Peso(LValor, LOk, LCadena, "N", IdPantalla)
                If LOk Then LFuncion = LValor

            '   FUN-EPELSABALP=51|0|0||N|127.0.0.1|5000   Manda una orden a la balanza PC Epelsa
            '   (orden, cantidad, precio, descripción, avisos con mensaje; la primera vez, su dirección
            '   y puerto). Devuelve lo que contesta la balanza
            '   FUN-ENVIAVISOR=TEXTO|127.0.0.1|5000   Manda un texto al visor y devuelve su lectura
            Case "EPELSABALP=", "ENVIAVISOR="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(7)
                ' La conexión de ComTcpiP se abre la primera vez con la dirección de Comm_Par1 y Comm_Par2.
                If Funcion = "EPELSABALP=" Then
                    If Cadena(LCampos(6)) <> "" Then Comm_Par1 = LCampos(6) : Comm_Par2 = LCampos(7)
                    LFuncion = EpelsaBalPC(Valor(LCampos(1)), Valor(LCampos(2)), Valor(LCampos(3)), Cadena(LCampos(4)), False, 0, 0, 0, 0, 0, "", IdPantalla, Cadena(LCampos(5)))
                Else
                    If Cadena(LCampos(2)) <> "" Then Comm_Par1 = LCampos(2) : Comm_Par2 = LCampos(3)
                    LFuncion = Envia_Msg_Visor(Cadena(LCampos(1)))
                End If

            Case Else

                Funcion_Procesada = False

        End Select

Salir_Funcion:

        If LCampos IsNot Nothing Then LCampos = Nothing
        If LPartes IsNot Nothing Then LPartes = Nothing
        If LDs IsNot Nothing Then LDs = Nothing

        Procesa_Funcion_04 = LFuncion

    End Function

    ''' <summary>
    ''' La SQL de una instrucción con sus referencias @ y ! y las FUN- que lleve dentro cambiadas por
    ''' sus valores.
    ''' </summary>
    Private Function Sql_Funcion(ByVal Instruccion As String) As String

        Instruccion = Traduce_Campos(Instruccion, False)
        If InStr(Instruccion, "FUN-") > 0 Then Instruccion = Traduce_Funciones(Instruccion)
        Return Instruccion

    End Function

End Class
