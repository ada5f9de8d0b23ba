Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tercer grupo de instrucciones FUN- de los guiones: mensajes y preguntas, condiciones que eligen
    ''' qué acciones se ejecutan, y las funciones que calculan un valor (números, fechas, textos). Igual
    ''' que Procesa_Funcion_01. Cada argumento se evalúa con Procesa_Funcion, así que puede
    ''' ser un literal, un texto de la pantalla (@), una variable (!) u otra instrucción FUN-.
    ''' </summary>
    Private Function Procesa_Funcion_03(ByVal LParametros_Llamada As String, ByVal Parametros As String, ByVal Funcion As String, ByRef Funcion_Procesada As Boolean) As String

        Dim LFuncion As String
        Dim LCadena As String
        Dim LCampos() As String
        Dim LPos_Grid As Short
        Dim LNumero As Double
        Dim LOperando As Double
        Dim LFecha As String
        Dim LExiste As Boolean
        Dim LDs As DataSet
        Dim LSi As Boolean
        Dim LTabla As String
        Dim LTitulo As String

        ' Todo Case que coincide cuenta como procesado; sólo Case Else lo pone a False.
        Funcion_Procesada = True

        LFuncion = ""

        Select Case Funcion

            '   FUN-MENSAJE-01=EL MENSAJE QUE DESEE   Muestra un mensaje
            Case "MENSAJE-01="

                Mensaje_Funcion(Procesa_Funcion(Parametros))

            '   FUN-MENSAJE-SN=¿Pregunta?|ACCIONES SI|ACCIONES NO   Por defecto No
            '   FUN-MENSAJE-NS=¿Pregunta?|ACCIONES SI|ACCIONES NO   Por defecto Si
            Case "MENSAJE-SN=", "MENSAJE-NS="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(3)

                ' Mientras se ejecuta una tarea nadie puede contestar, así que se toma la respuesta por defecto.
                LSi = (Funcion = "MENSAJE-NS=")
                If Not Ejecutando_Tarea Then
                    LCadena = Procesa_Funcion(LCampos(1))
                    If InStr(LCadena, "#") > 0 Then LCadena = Traduce_Simbolos(LCadena, True)
                    If LSi Then
                        LSi = MsgBox(LCadena, MsgBoxStyle.YesNo + MsgBoxStyle.SystemModal) = MsgBoxResult.Yes
                    Else
                        LSi = MsgBox(LCadena, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.SystemModal) = MsgBoxResult.Yes
                    End If
                End If

                If LSi Then
                    LFuncion = Procesa_Acciones(LCampos(2))
                Else
                    LFuncion = Procesa_Acciones(LCampos(3))
                End If

            '   FUN-CANCELABOT=AVISO CANCELADO PORQUE LO QUE SEA   Cancela el botón pulsado
            Case "CANCELABOT="

                Cancela_Bot = True
                LCadena = Procesa_Funcion(Parametros)
                If LCadena <> "" Then Mensaje_Funcion(LCadena)

            '   FUN-CANCELA-AC=      Cancela la acción en curso (p.e. grabar una línea)
            Case "CANCELA-AC="

                Cancela_Accion = True

            '   FUN-CONDIC-TAB=1|ACCIONES SI|ACCIONES NO   Según la pestaña activa (la primera es 1)
            Case "CONDIC-TAB="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(3)

                If Val(Traduce_Campos(LCampos(1), False)) = Tab_Act() + 1 Then
                    LFuncion = Procesa_Acciones(LCampos(2))
                Else
                    LFuncion = Procesa_Acciones(LCampos(3))
                End If

            '   FUN-SINUEVALIN=(ACCIONES)   Si la línea que se graba es nueva
            '   FUN-SIMODIFLIN=(ACCIONES)   Si la línea que se graba es una modificación
            Case "SINUEVALIN=", "SIMODIFLIN="

                ' Graba_Detalle pone Nueva_Linea según el estado de alta de la lista antes de ejecutar sus
                ' acciones AAG, que es donde se escriben éstas.
                If Nueva_Linea = (Funcion = "SINUEVALIN=") Then LFuncion = Procesa_Acciones(Parametros)

            '   FUN-FECHA-ESOK=@FECHA|01/01/2002|31/12/2008   SI si la fecha está entre las dos
            Case "FECHA-ESOK="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(3)

                LFecha = mk_fec(Procesa_Funcion(LCampos(1)))
                LCadena = mk_fec(Procesa_Funcion(LCampos(2)))
                LFuncion = "NO"
                If IsDate(LFecha) Then
                    If (Not IsDate(LCadena) OrElse CDate(LFecha) >= CDate(LCadena)) Then
                        LCadena = mk_fec(Procesa_Funcion(LCampos(3)))
                        If Not IsDate(LCadena) OrElse CDate(LFecha) <= CDate(LCadena) Then LFuncion = "SI"
                    End If
                End If

            '   FUN-AVISOS-CLI=@CLICAC / FUN-AVISOS-PRO=@PROCFP   Muestra los avisos del cliente
            '   o del proveedor
            Case "AVISOS-CLI=", "AVISOS-PRO="

                LCadena = Trim(Procesa_Funcion(Parametros))
                If Nada(LCadena, True) Then GoTo Salir_Funcion

                ' El aviso es la columna AVI del fichero, y se muestra como el de un cliente bloqueado.
                If Funcion = "AVISOS-CLI=" Then
                    LDs = Datos.Get_Cli(LExiste, LCadena, "*", False)
                    LTabla = "CLI"
                    LTitulo = "Cliente "
                Else
                    LDs = Datos.Get_Pro(LExiste, LCadena, "*", False)
                    LTabla = "PRO"
                    LTitulo = "Proveedor "
                End If

                If LDs.Tables.Count > 0 AndAlso LDs.Tables(0).Rows.Count > 0 AndAlso Not Nada(LDs.Tables(0).Rows(0).Item("AVI" & LTabla), False) Then
                    Mensaje_Funcion("AVISO: " & LTitulo & LCadena & ":" & Cadena(LDs.Tables(0).Rows(0).Item("NOM" & LTabla)) & vbCrLf & LDs.Tables(0).Rows(0).Item("AVI" & LTabla))
                End If

            '   FUN-DEPURA-MEN=      Activa o desactiva los mensajes de depuración (también
            '   FUN-DEPURAMEN=)
            Case "DEPURA-MEN=", "DEPURAMEN="

                Depura_Men = Not Depura_Men
                Depuracion = Depura_Men Or Depura_Fic

            '   FUN-DEPURA-FIC=      Activa o desactiva la escritura en DEPURA.TXT (también
            '   FUN-DEPURAFIC=)
            Case "DEPURA-FIC=", "DEPURAFIC="

                Depura_Fic = Not Depura_Fic
                Depuracion = Depura_Men Or Depura_Fic

            '   FUN-NO-SIGUIEN= / FUN-SI-SIGUIEN=   Impide o permite pasar al siguiente campo
            Case "NO-SIGUIEN="

                No_Enfoque = True

            Case "SI-SIGUIEN="

                No_Enfoque = False
                No_Enfoque1 = False

            '   FUN-TEXTO-ACD-=TEXTO   Procesa las acciones de después del texto (el último
            '   enfocado si no se indica)
            Case "TEXTO-ACD-="

                LCadena = Replace(Replace(Traduce_Campos(Parametros, False), "@", ""), "#", "")
                If LCadena = "" Then LCadena = Ultimo_Txt

                If Existe_Texto(LCadena) AndAlso Texto(LCadena).Acd <> "" Then
                    Procesando_Txt_Acd = True
                    Procesando_Txt_Acd_Nombre = LCadena
                    LFuncion = Procesa_Acciones(Texto(LCadena).Acd)
                    Procesando_Txt_Acd = False
                    Procesando_Txt_Acd_Nombre = ""
                End If

            '   FUN-PIDE-DATOS=PANTALLA|(ACCIONES)|TEXTO   Abre la pantalla de petición y devuelve
            '   lo que se teclea en su texto (DATO si no se indica)
            Case "PIDE-DATOS="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(3)
                If Nada(LCampos(3), False) Then LCampos(3) = "DATO"

                ' La pantalla de petición se abre modal con un envío de vuelta a esta pantalla en
                ' Comm_UCFGACC, como devuelve su texto la consola de acciones.
                LFecha = Comm_UCFGACC
                Comm_UCFGACC = ""
                Comm_Pantalla = LCampos(1)
                Comm_Pantalla_Acciones = Traduce_Campos(Cadena(LCampos(2)), False)
                Comm_Envio = Pantalla & "|" & LCampos(1) & "|0|Comm_UCFGACC|" & LCampos(3)

                Abre_Form(LCampos(1), True, True)

                ' Un envío que esta pantalla aún no ha recogido se lee aquí.
                LCampos = Get_Campos(Cadena(Comm_Envio))
                If UBound(LCampos) >= 5 AndAlso LCampos(1) = Pantalla AndAlso LCampos(3) = "1" Then
                    Comm_UCFGACC = Replace(LCampos(5), "\|", "|")
                    Comm_Envio = ""
                End If

                LFuncion = Comm_UCFGACC
                Comm_UCFGACC = LFecha

            '   FUN-ASIGNACIO1=NOMCLI|@RZSCLI   Asigna si el texto está en blanco
            '   FUN-ASIGNACIO2=CODCLI|33        Asigna si el número es cero
            Case "ASIGNACIO1=", "ASIGNACIO2="

                LCadena = TextoText(Replace(Get_Campos(Parametros)(1), "#", ""))
                If Funcion = "ASIGNACIO1=" Then LSi = Nada(LCadena, False) Else LSi = (Valor(LCadena) = 0)

                If LSi Then LFuncion = Procesa_Funcion("(FUN-ASIGNACION=" & Parametros & ")")

            '   FUN-CALCOPERAC=12|+|32|...   Calcula una operación de izquierda a derecha
            Case "CALCOPERAC="

                LCampos = Get_Campos(Parametros)

                LNumero = Valor(Procesa_Funcion(LCampos(1)))
                For LPos_Grid = 2 To UBound(LCampos) - 1 Step 2
                    LOperando = Valor(Procesa_Funcion(LCampos(LPos_Grid + 1)))
                    Select Case Trim(LCampos(LPos_Grid))
                        Case "+"
                            LNumero = LNumero + LOperando
                        Case "-"
                            LNumero = LNumero - LOperando
                        Case "*"
                            LNumero = LNumero * LOperando
                        Case "/"
                            ' Como en Calcula_Simple, dividir entre cero da 0.
                            If LOperando = 0 Then LNumero = 0 Else LNumero = LNumero / LOperando
                    End Select
                Next

                LFuncion = CStr(LNumero)

            '   FUN-CALC-FECHA=!HOY|-|30   Suma o resta días a una fecha
            Case "CALC-FECHA="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(3)

                LFecha = mk_fec(Procesa_Funcion(LCampos(1)))
                If IsDate(LFecha) Then
                    LNumero = Valor(Procesa_Funcion(LCampos(3)))
                    If Trim(LCampos(2)) = "-" Then LNumero = -LNumero
                    LFuncion = Format(DateAdd(DateInterval.Day, LNumero, CDate(LFecha)), "dd/MM/yyyy")
                End If

            '   FUN-CONCATENAR=DATO1|DATO2|DATO3|...   Une los datos
            Case "CONCATENAR="

                LCampos = Get_Campos(Parametros)
                For LPos_Grid = 1 To UBound(LCampos)
                    LFuncion = LFuncion & Procesa_Funcion(LCampos(LPos_Grid))
                Next

            '   FUN-CALCULANIF=@CIF  Devuelve el NIF con su letra
            Case "CALCULANIF="

                LFuncion = Nif(Trim(Procesa_Funcion(Parametros)))

            '   FUN-CUENTAPUNT=@CUENTA   Rellena con ceros la cuenta tecleada con . o ,
            Case "CUENTAPUNT="

                LFuncion = Puntet(Replace(Trim(Procesa_Funcion(Parametros)), ",", "."))

            '   FUN-MAX-VALORN=@TOTDAC|@WTOT   El mayor de dos números
            Case "MAX-VALORN="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(2)
                LFuncion = CStr(Math.Max(Valor(Procesa_Funcion(LCampos(1))), Valor(Procesa_Funcion(LCampos(2)))))

            '   FUN-REDONDEADO=@VALOR|@REDONDEO   Redondea una cifra
            Case "REDONDEADO="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(2)
                LFuncion = CStr(F_Redon(Valor(Procesa_Funcion(LCampos(1))), Valor(Procesa_Funcion(LCampos(2))), False))

            '   FUN-VARIACION%=@VALOR|@PORCENTAJE   Varía una cifra en un porcentaje
            Case "VARIACION%="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(2)
                LFuncion = CStr(Valor(Procesa_Funcion(LCampos(1))) * (1 + Valor(Procesa_Funcion(LCampos(2))) / 100))

            '   FUN-FECHA-AÑO-=      Devuelve el año actual
            Case "FECHA-AÑO-="

                LFuncion = CStr(Year(Date.Today))

            '   FUN-AÑO-FECHA-=@FECHA   El año de la fecha; FUN-AÑO-FECHA2= sus dos últimas cifras;
            '   FUN-SEMANA-AÑO= la semana del año (dos cifras)
            Case "AÑO-FECHA-=", "AÑO-FECHA2=", "SEMANA-AÑO="

                LFecha = mk_fec(Procesa_Funcion(Parametros))
                If IsDate(LFecha) Then
                    Select Case Funcion
                        Case "AÑO-FECHA-="
                            LFuncion = CStr(Year(CDate(LFecha)))
                        Case "AÑO-FECHA2="
                            LFuncion = Format(CDate(LFecha), "yy")
                        Case Else
                            LFuncion = Format(DatePart(DateInterval.WeekOfYear, CDate(LFecha), FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays), "00")
                    End Select
                End If

            Case Else

                Funcion_Procesada = False

        End Select

Salir_Funcion:

        If LCampos IsNot Nothing Then LCampos = Nothing
        If LDs IsNot Nothing Then LDs = Nothing

        Procesa_Funcion_03 = LFuncion

    End Function

    ''' <summary>
    ''' Muestra un mensaje de un guion. Los símbolos "#" se traducen como en FUN-ASIGNACION. Mientras
    ''' se ejecuta una tarea el mensaje sólo va a la depuración, para que ninguna ventana la pare.
    ''' </summary>
    Private Sub Mensaje_Funcion(ByVal Mensaje As String)

        If InStr(Mensaje, "#") > 0 Then Mensaje = Traduce_Simbolos(Mensaje, True)

        If Ejecutando_Tarea Then
            Depura("     Mensaje: " & Mensaje, False)
        Else
            MsgBox(Mensaje, MsgBoxStyle.SystemModal)
        End If

    End Sub

End Class
