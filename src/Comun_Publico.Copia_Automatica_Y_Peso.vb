Partial Module Comun_Publico

    ' Tabla de teclas: Carga_Teclado (FR_INICIO) añade una columna por tecla y cada FR_MANT la copia
    Public Teclado As New DataTable

    ' Puerto serie de la báscula que lee Get_Peso (PESAJECOM / PESAJEPAR)
    Private Puerto_Peso As IO.Ports.SerialPort

    ''' <summary>
    ''' True cuando en la carpeta no se puede escribir (se prueba creando y borrando un fichero).
    ''' Una carpeta que no existe no es de sólo lectura.
    ''' </summary>
    Public Function Solo_Lectura(ByVal Carpeta As String, Optional ByVal Avisa As Boolean = False) As Boolean
        Dim Prueba As String
        Solo_Lectura = False
        If Not Existe_dir(Carpeta, False) Then Exit Function
        If Mid(Carpeta, Len(Carpeta), 1) <> "\" Then Carpeta = Carpeta & "\"
        Prueba = Carpeta & "SOLO_LECTURA_" & Process.GetCurrentProcess.Id & ".TMP"
        Try
            IO.File.WriteAllText(Prueba, "")
            IO.File.Delete(Prueba)
        Catch ex As Exception
            Depura("Solo_Lectura " & Carpeta & ": " & ex.Message, False)
            Solo_Lectura = True
            If Avisa Then MsgBox("AVISO: La carpeta " & Carpeta & " es de sólo lectura." & vbCrLf & vbCrLf & "Prinerex necesita permiso de escritura en ella. Contacte con el servicio técnico.", MsgBoxStyle.Critical)
        End Try
    End Function

    ''' <summary>
    ''' Licencia de la pantalla. Sin número de licencia (LicenciaBRALETRO, que Graba_Odbc lee y
    ''' comprueba contra CONFIG..LICEN), con la clave ClaveBraletro por defecto (todo ceros) o sin
    ''' que el servidor de licencias tenga activos ese número y esa clave, la pantalla no está
    ''' autorizada.
    ''' </summary>
    Public Function Check_Licen(ByVal Pantalla As String) As Boolean
        Dim Clave As String
        Check_Licen = False
        If Nada(Glo_Licencia, False) Then
            Depura("Check_Licen " & Pantalla & ": sin licencia", False)
            Exit Function
        End If
        Clave = Cadena(Lee_Clave_Odbc())
        If Replace(Clave, "0", "") = "" Then
            Depura("Check_Licen " & Pantalla & ": clave de licencia no grabada", False)
            Exit Function
        End If
        ' La licencia y su clave solo valen si el servidor de licencias las tiene activas.
        Dim Avisa_Ant As Boolean = Avisa_Error
        Avisa_Error = False
        Dim Ds As DataSet = Sel_Valores(Licen_ConnSql, "SELECT LICLICEN FROM CONFIG..LICEN WHERE ACTLICEN = 'A' AND LICLICEN = @P1 AND CLVLICEN = @P2", Glo_Licencia, Clave)
        Avisa_Error = Avisa_Ant
        Check_Licen = Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0
    End Function

    ''' <summary>
    ''' Registro del puesto (PTOS): una fila por equipo y clave corta de licencia, con la primera
    ''' y la última entrada, la hora y el usuario de la última y el número de accesos.
    ''' </summary>
    Public Sub Actualiza_Pto(Optional ByVal Cnn As String = "")
        Dim Clave As String = Mid(Cadena(Glo_ClaveCorta), 1, 10)
        Dim Avisa_Ant As Boolean = Avisa_Error
        Avisa_Error = False
        Sql_Valores(Cnn, "UPDATE PTOS SET FEUPTOS = @P3, HOUPTOS = @P4, USUPTOS = @P5, NUMPTOS = ISNULL(NUMPTOS,0) + 1 WHERE NPCPTOS = @P1 AND CLVPTOS = @P2" & vbCr &
                    " IF @@ROWCOUNT = 0 INSERT INTO PTOS (NPCPTOS, CLVPTOS, FEIPTOS, FEUPTOS, HOUPTOS, USUPTOS, NUMPTOS, ACTPTOS) VALUES (@P1, @P2, @P3, @P3, @P4, @P5, 1, 'S')",
                    Mid(Environment.MachineName, 1, 20), Clave, Date.Today, Hora(), Mid(Cadena(Glo_Usu), 1, 10))
        Avisa_Error = Avisa_Ant
    End Sub

    ''' <summary>
    ''' Con BRALETRO-USU (o un usuario TAREAS) el inicio anota en USU.ULTUSU la marca de su
    ''' sesión. Si otra entrada del mismo usuario la ha cambiado, esta sesión termina.
    ''' </summary>
    Public Sub Check_UltUsu()
        Dim Ds As DataSet
        Dim Avisa_Ant As Boolean = Avisa_Error
        If Nada(Glo_UltUsu, False) Or Not SqlServer Then Exit Sub
        Avisa_Error = False
        Ds = Sel_Valores("", "SELECT ULTUSU FROM USU WHERE CODUSU = @P1", Glo_Usu)
        Avisa_Error = Avisa_Ant
        If Ds.Tables.Count = 0 Then Exit Sub
        If Ds.Tables(0).Rows.Count = 0 Then Exit Sub
        If Cadena(Ds.Tables(0).Rows(0)("ULTUSU")) <> Glo_UltUsu Then
            Depura("Check_UltUsu: el usuario " & Glo_Usu & " ha entrado en otra sesión (" & Cadena(Ds.Tables(0).Rows(0)("ULTUSU")) & ")", False)
            If Not Ejecutando_Tarea And Mid(Glo_Usu, 1, 6) <> "TAREAS" Then
                MsgBox("AVISO: El usuario " & Glo_Usu & " ha entrado en Prinerex desde otra sesión. Se cerrará esta sesión.", MsgBoxStyle.Critical)
            End If
            End
        End If
    End Sub

    ''' <summary>
    ''' Pantallas_No (FUN-PANTALLA-N=, "*" todas) y Pantallas_Si (FUN-PANTALLA-S=) de CFGPRE: una
    ''' pantalla de la lista Si siempre está autorizada, una de la lista No (o todas con "*") no.
    ''' La pantalla inicial del usuario siempre lo está.
    ''' </summary>
    Public Function Pantalla_Autorizada(ByVal Pantalla As String) As Boolean
        Pantalla = UCase(Trim(Pantalla))
        If Pantalla = "" Or Pantalla = UCase(Pantalla_Inicial) Then Return True
        If InStr(Pantallas_Si & ",", "," & Pantalla & ",") > 0 Then Return True
        If Pantallas_No = "*" Then Return False
        Return InStr(Pantallas_No & ",", "," & Pantalla & ",") = 0
    End Function

    ''' <summary>
    ''' Posición en Forms() de la pantalla con ese nombre (desde 1; 0 es "sin pantalla"), o -1.
    ''' </summary>
    Public Function IForm(ByVal Pantalla As String) As Integer
        If Forms Is Nothing Then Return -1
        For I As Integer = 1 To UBound(Forms)
            If Forms(I).Nombre = Pantalla Then Return I
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Abre la pantalla ejecutando al cargarse las acciones indicadas.
    ''' </summary>
    Public Sub Abre_Pantalla(ByVal Pantalla As String, ByVal Acciones As String, Optional ByVal CargaSiempre As Boolean = False, Optional ByVal Modal As Boolean = False)
        Comm_Pantalla = Pantalla
        Comm_Pantalla_Acciones = Acciones
        Abre_Form(Pantalla, CargaSiempre, Modal)
    End Sub

    ' Graba el parámetro, creándolo si no existe
    Private Sub Anota_Par(ByVal Parametro As String, ByVal WValor As String, ByVal Nombre As String)
        If Par_Tab Is Nothing OrElse Par_Tab.Columns.IndexOf(Parametro) = -1 Then
            Nuevo_Par(Parametro, WValor, Nombre)
            Get_Par(True)
        Else
            Graba_Par(Parametro, WValor)
        End If
    End Sub

    ' Carpeta de las copias: la de la última copia (BRALETRO-COP2) o la de la empresa
    Private Function Carpeta_Copias() As String
        Dim Ultima As String = Par("BRALETRO-COP2")
        If Nada(Ultima, False) Or InStr(UCase(Ultima), "VACIA") > 0 Or InStr(Ultima, "\") = 0 Then Return Glo_PathSin
        Return Replace(Ultima, "\" & Nombre_Fichero(Ultima), "")
    End Function

    ''' <summary>
    ''' Copia de seguridad automática (parámetro COP1: días entre copias). La copia se hace cuando
    ''' desde la última (BRALETRO-COP3) han pasado COP1 días o más, y se anotan el fichero
    ''' (BRALETRO-COP2) y el día (BRALETRO-COP3).
    ''' </summary>
    Public Sub Haz_Copia_Automatica()
        Dim Dias As Integer = Valor(Par("COP1"))
        Dim Ultima As String = Trim(Par("BRALETRO-COP3"))
        Dim Fichero As String
        If Dias <= 0 Then Exit Sub
        If IsDate(Ultima) Then
            If DateDiff(DateInterval.Day, CDate(Ultima), Date.Today) < Dias Then Exit Sub
        End If
        If SqlServer Then
            Fichero = Carpeta_Copias() & "\" & Glo_Catalogo & "_" & Format(Now, "yyyyMMdd_HHmm") & ".BAK"
        Else
            Fichero = Carpeta_Copias() & "\" & Glo_EmpDir & "_" & Format(Now, "yyyyMMdd_HHmm") & ".MDB"
        End If
        Depura("Copia de seguridad automática en " & Fichero, False)
        If SqlServer Then
            If Not Sql_Valores("", "BACKUP DATABASE @P1 TO DISK = @P2 WITH INIT", Glo_Catalogo, Fichero) Then Exit Sub
        Else
            FileCopy(Glo_Path_Braletro, Fichero)
        End If
        Anota_Par("BRALETRO-COP2", Fichero, "Última copia de seguridad")
        Anota_Par("BRALETRO-COP3", Format(Date.Today, "dd/MM/yyyy"), "Fecha última copia de seguridad")
    End Sub

    ''' <summary>
    ''' Borra de la carpeta (la de las copias si no se indica) las copias de la empresa (patrón,
    ''' por defecto CATALOGO_*.BAK) con más días (por defecto el parámetro COP4). La última copia
    ''' (BRALETRO-COP2) no se borra.
    ''' </summary>
    Public Sub Borra_Copias_Seg(ByVal Carpeta As String, ByVal Patron As String, ByVal Dias As Integer)
        If Nada(Carpeta, False) Then Carpeta = Carpeta_Copias()
        If Nada(Patron, False) Then
            If SqlServer Then Patron = Glo_Catalogo & "_*.BAK" Else Patron = Glo_EmpDir & "_*.MDB"
        End If
        If Dias <= 0 Then Dias = Valor(Par("COP4"))
        If Dias <= 0 Or Not Existe_dir(Carpeta, False) Then Exit Sub
        ' Las copias se buscan con Dir, como las demás rutas de la empresa (C:\SOFYSDAT\...)
        Dim Copias() As String = Lista_Ficheros(Carpeta & "\" & Patron)
        For I As Integer = 1 To UBound(Copias)
            Dim Copia As String = Carpeta & "\" & Copias(I)
            Try
                If DateDiff(DateInterval.Day, IO.File.GetLastWriteTime(Copia), Date.Today) > Dias And UCase(Copias(I)) <> UCase(Nombre_Fichero(Par("BRALETRO-COP2"))) Then
                    Depura("Borra copia de seguridad " & Copia, False)
                    Kill(Copia)
                End If
            Catch ex As Exception
                Depura("No se pudo borrar " & Copia & ": " & ex.Message, False)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Al entrar, los documentos que el usuario dejó bloqueados (BLQ) en una sesión que no terminó
    ''' quedan libres. Caja "0": en cualquier caja; otra: sólo los de esa caja.
    ''' </summary>
    Public Sub Documentos_Bloqueados(ByVal Caja As String, ByRef Hay_Bloqueados As Boolean)
        Dim Ds As DataSet
        Dim Donde As String = " WHERE USUBLQ = @P1"
        If Caja <> "0" Then Donde = Donde & " AND CAJBLQ = @P2"
        Dim Avisa_Ant As Boolean = Avisa_Error
        Hay_Bloqueados = False
        Avisa_Error = False
        Ds = Sel_Valores("", "SELECT FICBLQ, DOCBLQ, TIPBLQ, NUMBLQ FROM BLQ" & Donde, Glo_Usu, Valor(Caja))
        If Ds.Tables.Count > 0 Then
            For Each Fila As DataRow In Ds.Tables(0).Rows
                Hay_Bloqueados = True
                Depura("Desbloquea " & Cadena(Fila("FICBLQ")) & " " & Cadena(Fila("DOCBLQ")) & "-" & Cadena(Fila("TIPBLQ")) & "-" & Cadena(Fila("NUMBLQ")) & " del usuario " & Glo_Usu, False)
            Next
            If Hay_Bloqueados Then Sql_Valores("", "DELETE FROM BLQ" & Donde, Glo_Usu, Valor(Caja))
        End If
        Avisa_Error = Avisa_Ant
    End Sub

    ''' <summary>
    ''' Avisa de las tareas programadas diarias (CFGTAR activas, sin día del mes) en vigor que
    ''' llevan más de un día sin ejecutarse.
    ''' </summary>
    Public Sub Comprueba_Tareas_Criticas()
        Dim Ds As DataSet
        Dim Lista As String = ""
        If Mid(Glo_Usu, 1, 6) = "TAREAS" Or Ejecutando_Tarea Then Exit Sub
        Dim Avisa_Ant As Boolean = Avisa_Error
        Avisa_Error = False
        Ds = Sel_Valores("", "SELECT NOMCFGTAR, FULCFGTAR FROM CFGTAR WHERE ACTCFGTAR = 'S' AND ISNULL(DIACFGTAR,0) = 0 " &
                         "AND (USUCFGTAR = 'XTODOS' OR USUCFGTAR LIKE 'TAREAS%') " &
                         "AND (FEICFGTAR IS NULL OR FEICFGTAR <= @P1) AND (FEFCFGTAR IS NULL OR FEFCFGTAR >= @P1) " &
                         "AND (FULCFGTAR IS NULL OR FULCFGTAR < @P2)", Date.Today, Date.Today.AddDays(-1))
        Avisa_Error = Avisa_Ant
        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Fila As DataRow In Ds.Tables(0).Rows
            If IsDate(Fila("FULCFGTAR")) Then
                Lista = Lista & vbCrLf & Cadena(Fila("NOMCFGTAR")) & "   (última: " & Format(CDate(Fila("FULCFGTAR")), "dd/MM/yyyy") & ")"
            Else
                Lista = Lista & vbCrLf & Cadena(Fila("NOMCFGTAR")) & "   (nunca ejecutada)"
            End If
        Next
        If Lista <> "" Then
            Depura("Tareas sin ejecutar:" & Lista, False)
            MsgBox("AVISO: Hay tareas programadas que no se están ejecutando:" & vbCrLf & Lista & vbCrLf & vbCrLf & "Compruebe que el equipo de tareas está en marcha.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Lee el peso de la báscula: por TCP/IP (PESAJEPAR con dirección) o por el puerto serie
    ''' PESAJECOM. Toma el número de la línea que manda la báscula; Is_Ok indica si se leyó. Si la
    ''' báscula no contesta, el aviso queda en Msg y en la línea de mensajes (Msg2) de la pantalla IdPanta.
    ''' Con Prueba = "PRUEBA" se muestra la línea leída.
    ''' </summary>
    Public Sub Get_Peso(ByRef Peso As Double, ByRef Is_Ok As Boolean, ByRef Msg As String, ByVal Prueba As String, Optional ByVal IdPanta As Integer = 0)
        Dim Linea As String = ""
        Dim Numero As String = ""
        Dim Codigo As Integer
        Dim Limite As Date
        Peso = 0 : Is_Ok = False : Msg = ""
        Leyendo_Peso = True
        Try
            If ParPesajecom = "" And ParPesajeTcpIp <> "" Then
                Comm_Par1 = ParPesajeTcpIp : Comm_Par2 = ParPesajePuerto
                Linea = Lee_Peso_TCPIP("")
            ElseIf ParPesajecom <> "" Then
                If Puerto_Peso Is Nothing Then
                    Puerto_Peso = My.Computer.Ports.OpenSerialPort(ParPesajecom)
                    Puerto_Peso.BaudRate = ParBaudrate
                    If ParParity = "E" Then Puerto_Peso.Parity = IO.Ports.Parity.Even
                    If ParParity = "O" Then Puerto_Peso.Parity = IO.Ports.Parity.Odd
                    If ParParity = "N" Then Puerto_Peso.Parity = IO.Ports.Parity.None
                    Puerto_Peso.DataBits = ParDataBits
                    Puerto_Peso.StopBits = ParStopBits
                    Puerto_Peso.ReadTimeout = 100
                End If
                Limite = Now.AddMilliseconds(Math.Max(Valor(ParPesajeComTimeout), 100) * 10)
                Do
                    Application.DoEvents()
                    Try
                        Codigo = Puerto_Peso.ReadChar()
                    Catch ex As TimeoutException
                        Codigo = 0
                    End Try
                    If (Codigo = 10 Or Codigo = 13) And Len(Linea) > 0 Then Exit Do
                    If Codigo >= 32 Then Linea = Linea & Chr(Codigo)
                Loop Until Now > Limite
            End If
        Catch ex As Exception
            Msg = "Error en lectura del peso: " & ex.Message
            Depura("Get_Peso: " & ex.Message, False)
            If IdPanta <> 0 Then Forms(IdPanta).Panta.Msg2.Text = Msg
        End Try
        ' El peso es el primer número de la línea ("ST,GS,+  1.250kg" da 1.250), con su signo.
        For Pos As Integer = 1 To Len(Linea)
            Dim Fin As Integer = Pos
            If Mid(Linea, Fin, 1) = "-" Then
                Fin = Fin + 1
                Do While Fin <= Len(Linea) AndAlso Char.IsWhiteSpace(Linea, Fin - 1)
                    Fin = Fin + 1
                Loop
            End If
            If Fin <= Len(Linea) AndAlso Char.IsDigit(Linea, Fin - 1) Then
                Do While Fin <= Len(Linea) AndAlso Char.IsDigit(Linea, Fin - 1)
                    Fin = Fin + 1
                Loop
                If Fin < Len(Linea) AndAlso (Mid(Linea, Fin, 1) = "." Or Mid(Linea, Fin, 1) = ",") AndAlso Char.IsDigit(Linea, Fin) Then
                    Fin = Fin + 1
                    Do While Fin <= Len(Linea) AndAlso Char.IsDigit(Linea, Fin - 1)
                        Fin = Fin + 1
                    Loop
                End If
                Numero = Mid(Linea, Pos, Fin - Pos)
                Exit For
            End If
        Next
        If Prueba = "PRUEBA" Then MsgBox("Línea báscula >" & Linea & "<  Peso: " & Numero)
        If Numero <> "" Then
            Peso = Val(Replace(Numero, ",", "."))
            Is_Ok = True
        End If
        Leyendo_Peso = False
    End Sub

End Module
