Partial Module Comun_Publico

    '------------------------------------------------------------------------------------------------------------
    '-- ABRIR FICHERO DE PROGRAMA SIN FORMS
    '-- Si tenemos cargado el programa en memoria ram, podemos buscar su frm con la funcion
    '-- IForm()
    '------------------------------------------------------------------------------------------------------------
    Public Sub Abre_Form(ByVal Pantalla As String, ByVal CargaSiempre As Boolean, Optional Modal As Boolean = False)

        ' U-CAL always opens modal, whatever the caller passed.
        If Pantalla = "U-CAL" Then
            Modal = True
        End If

        'Aunque abramos una pantalla que no tenga ACCION asociada
        'Compruebo si mirando en el menuacci esta autorizada para poder ser accedida
        'Los booleanos que permite este tipo de pantallas son CONT COMP AJUS ANU1 ANU2 ANU3 MODI MOR1 MOR2 MOR3
        If Not Pantalla_Autorizada(Pantalla) Then
            ' Pending actions are cleared so they do not carry over to the next screen opened.
            Comm_Pantalla_Acciones = ""
            Depura("Pantalla " + Pantalla + " no autorizada para el usuario " + Glo_Usu, False)
            Exit Sub
        End If

        Depura("ABRE_FORM: " & Pantalla & " - CARGASIEMPRE: " & CargaSiempre, False)

        '20170302 cambio la pantalla por la que en su realidad físicamente existe
        If Susti_Frm And Comm_Pantalla_Acciones <> "NO-SUSTITUYE-PANTA" Then
            Pantalla = Sustituye_Pantalla(Pantalla)

            Comm_Pantalla = Pantalla
        End If

        Dim m As Integer
        m = IForm(Pantalla)

        If Glo_PulsandoTeclaTACTEC = True Then Glo_AbriendoPantaPorTeclaTACTEC = True

        'Si la pantalla esta en Ram y no tiene que cargar siempre ... (Si, en el IForm esta)
        If ((InStr(Pantallas_Ram, Pantalla) > 0) And (CargaSiempre = False) AndAlso (m <> -1)) Then
            ' The default is set only when the caller passed no actions.
            If Comm_Pantalla_Acciones = "" Then Comm_Pantalla_Acciones = "(FUN-REFRES-DAT=NO-LISTAS)"

            If Forms(m).Estado <> "X" Then

                'En ciertos casos hay que cerrar para poder abrir en primer plano
                'Casos conocidos
                'CC-1901-232 Cartera NORMAL, si intentas abrir una pantalla de Recepción de la misma
                'CC-1902-026 Desde consulta de cliente estando abierta consulta compras hay que cerrar y abrir de nuevo

                If Forms(m).Panta.Visible Then Forms(m).Panta.Visible = False
                Forms(m).Panta.Visible = True

                ' TPV-TAC and TAC-TEC keep their current window state.
                If Not (Pantalla = "TPV-TAC" Or Pantalla = "TAC-TEC") Then If Not Forms(m).Panta Is Nothing Then Forms(m).Panta.WindowState = System.Windows.Forms.FormWindowState.Normal

                If Pantalla = "TAC-TEC" Then
                    If Forms(m).Estado <> "X" Then Forms(m).Panta.Visible = True
                End If
            End If
            Exit Sub
        End If

        'Buscamos en 1, ya que 0=SIN PANTALLA
        Dim m1 As Short = 1
        Dim Hueco_Libre As Short = -1
        ' Takes the first slot with Estado "X" and disposes its old form before the slot is
        ' reused.
        While m1 <= UBound(Forms) And Hueco_Libre = -1
            'Cojo la primera que este libre (las poscisiones estan vacias ???)
            If Forms(m1).Estado = "X" Then
                If Not Forms(m1).Panta Is Nothing Then
                    Forms(m1).Panta.Dispose()
                    Forms(m1).Panta = Nothing
                End If
                Hueco_Libre = m1
            End If
            m1 = m1 + 1
        End While

        '20161111 limpio la memoria antes de meter una pantalla no fuera que quedara la instancia del proceso del formulario, que pese tando ocupara memoria.

        If Hueco_Libre = -1 Then
            ' With no free slot the array grows by one and keeps its entries, so the new slot is
            ' the old UBound plus 1.
            Hueco_Libre = UBound(Forms) + 1
            ReDim Preserve Forms(Hueco_Libre)
            Comm_IdPantalla = UBound(Forms)
        Else
            Comm_IdPantalla = Hueco_Libre
        End If

        Forms(Comm_IdPantalla).Nombre = Pantalla
        ' Estado "N" marks the slot as taken, so later searches skip it.
        Forms(Comm_IdPantalla).Estado = "N"
        Forms(Comm_IdPantalla).Panta = New FR_MANT

        If Pantalla = "TAC-TEC" Then
            Forms(Comm_IdPantalla).Panta.Opacity = 0.83
            Forms(Comm_IdPantalla).Panta.TopMost = True
            ' Glo_PantaTacTec records which slot holds TAC-TEC.
            Glo_PantaTacTec = Comm_IdPantalla
        End If

        If Modal = True Then
            ' ShowDialog blocks until the screen is closed.
            Forms(Comm_IdPantalla).Panta.ShowDialog()
        Else
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Forms(Comm_IdPantalla).Panta.Show()
        End If


        Exit Sub

    End Sub

    '20170302 buscamos la pantalla que realmente existe y la sustituimos.
    Public Function Sustituye_Pantalla(ByVal Pantalla As String) As String

        ' M-CFC-REC is returned unchanged, with no replacement applied.
        If Pantalla = "M-CFC-REC" Then
            Sustituye_Pantalla = Pantalla
            Exit Function
        End If

        Dim PantallaSustituida As String = Pantalla

        ' Names containing STD only lose "STD" and the pair table is not applied. The TPV-TAC
        ' fixes below still run.
        If InStr(PantallaSustituida, "STD") > 0 Then
            PantallaSustituida = Replace(PantallaSustituida, "STD", "")
        Else
            'El Indice debe ser el impar
            'El siguiente elemento la pantalla que sí que existe
            For x As Integer = 1 To UBound(Susti_Frms) - 1 Step 2
                If Len(Susti_Frms(x)) > Len(Susti_Frms(x + 1)) Or InStr(PantallaSustituida, Susti_Frms(x + 1)) = 0 Then
                    PantallaSustituida = Replace(PantallaSustituida, Susti_Frms(x), Susti_Frms(x + 1))
                End If
            Next
        End If

        ' These run after the table, so they also fix names the table produced.
        If InStr(PantallaSustituida, "TPV-TAC-FR-VT") > 0 Then
            PantallaSustituida = Replace(PantallaSustituida, "TPV-TAC-FR-VT", "TPV-TAC-VT")
        End If

        If InStr(PantallaSustituida, "TPV-TAC-FR-ME") > 0 Then
            PantallaSustituida = Replace(PantallaSustituida, "TPV-TAC-FR-ME", "TPV-TAC-ME")
        End If

        If InStr(PantallaSustituida, "TPV-TAC-FR-SN") > 0 Then
            PantallaSustituida = Replace(PantallaSustituida, "TPV-TAC-FR-SN", "TPV-TAC-SN")
        End If

        If InStr(PantallaSustituida, "TPV-TAC-FRCLI") > 0 Then
            PantallaSustituida = Replace(PantallaSustituida, "TPV-TAC-FRCLI", "TPV-TACCLI")
        End If

        If InStr(PantallaSustituida, "M-CFC-FRUT-REC") > 0 Then
            PantallaSustituida = Replace(PantallaSustituida, "M-CFC-FRUT-REC", "M-CFC-REC")
        End If

        Sustituye_Pantalla = PantallaSustituida

    End Function

    '20170302 Durante un tiempo vamos a mantener las dos versiones en paralelo
    Public Sub Instalar_Version_Anterior()

        Dim VectorActualizacion() As String = Directorios(Glo_PathSinEmp + "ZACT7*", Glo_PathSinEmp)

        Dim Listado As String = ""
        For i = 1 To UBound(VectorActualizacion)
            ' The bare ZACT7 folder is excluded, and only folders holding wsofys-7\zenvavik.exe
            ' are listed.
            If VectorActualizacion(i) <> Glo_PathSinEmp + "ZACT7" Then
                ' La carpeta se busca con sus mayúsculas (en Mono los nombres las distinguen)
                If Existe_fic(VectorActualizacion(i) & "\wsofys-7\zenvavik.exe", False) Then
                    ' The number shown is the array index, so the typed number indexes
                    ' VectorActualizacion directly.
                    Listado = Listado + "(" + CStr(i) + ") " + LCase(VectorActualizacion(i)) + vbNewLine
                End If
            End If
        Next

        Dim UltimasActualizaciones As String

        UltimasActualizaciones = InputBox(Listado, "Teclee número de actualización para instalar", "0")

        If Nada(UltimasActualizaciones, True) Then Exit Sub

        Dim IndiceActualizacion As Integer
        If Not Integer.TryParse(UltimasActualizaciones, IndiceActualizacion) OrElse IndiceActualizacion < 1 OrElse IndiceActualizacion > UBound(VectorActualizacion) Then Exit Sub

        If Existe_fic(VectorActualizacion(CInt(UltimasActualizaciones)) & "\wsofys-7\zenvavik.exe", False) Then
            ' Uses file number 1, which must not be open elsewhere at this point.
            FileOpen(1, WsofysPath & "\ACTEXEOK.BAT", OpenMode.Output)

            PrintLine(1, "echo off")
            PrintLine(1, "cls")
            PrintLine(1, "rem Realizar ping para generar una pausa y dar tiempo a que finalice el exe")
            PrintLine(1, "echo Actualizando Jalmera 11. Espere...")
            ' The two pings give the closing exe time to exit before the copy.
            PrintLine(1, "ping www.updates.example 1>nul 2>nul")
            PrintLine(1, "ping www.updates.example 1>nul 2>nul")

            PrintLine(1, "copy " + LCase(VectorActualizacion(CInt(UltimasActualizaciones))) & "\wsofys-7\zenvavik.exe " & WsofysPath & "\zenvavik.exe")
            PrintLine(1, "start " & WsofysPath & "\zenvavik.exe")
            ' The batch deletes itself after starting the restored exe.
            PrintLine(1, "del " & WsofysPath & "\ACTEXEOK.BAT")

            FileClose(1)

            MsgBox("*** COMUNICACIÓN FINALIZADA ***" & vbNewLine & vbNewLine &
                "SE CERRARÁ JALMERA AHORA PARA ACTUALIZAR EL PROGRAMA" & vbNewLine)
            ' End follows Shell immediately, so the program closes and the batch can overwrite
            ' zenvavik.exe.
            Shell(WsofysPath & "\ACTEXEOK.BAT", vbMaximizedFocus)

            End
        End If

    End Sub

    Public Function Prox_Reparto(ByVal FechaPedido As String, ByVal DiaSem As String) As String

        Dim FechaPedidoModificada As Date

        If Not IsDate(FechaPedido) Then
            Prox_Reparto = ""
            Exit Function
        End If

        FechaPedidoModificada = CDate(FechaPedido)

        ' A value holding no day letter, including an empty string, returns the
        ' order date itself. Letters L M X J V S D mean Monday to Sunday.
        If InStr(DiaSem, "L") = 0 And InStr(DiaSem, "M") = 0 And InStr(DiaSem, "X") = 0 And InStr(DiaSem, "J") = 0 And InStr(DiaSem, "V") = 0 And InStr(DiaSem, "S") = 0 And InStr(DiaSem, "D") = 0 Then
            ' Takes the first 10 characters of the date's text, which is the date part when the
            ' culture writes dd/MM/yyyy.
            Prox_Reparto = Mid(FechaPedidoModificada.ToString, 1, 10)
            Exit Function
        End If

        ' The search starts the day after the order, so an order placed on a delivery day gets the
        ' next one. For example, a Monday order with DiaSem "LJ" gives Thursday.
        FechaPedidoModificada = FechaPedidoModificada.AddDays(1)

        While 1 = 1
            Select Case FechaPedidoModificada.DayOfWeek
                Case DayOfWeek.Monday
                    If InStr(DiaSem, "L") > 0 Then
                        Prox_Reparto = Mid(FechaPedidoModificada.ToString, 1, 10)
                        Exit While
                    End If

                Case DayOfWeek.Tuesday
                    If InStr(DiaSem, "M") > 0 Then
                        Prox_Reparto = Mid(FechaPedidoModificada.ToString, 1, 10)
                        Exit While
                    End If

                Case DayOfWeek.Wednesday
                    If InStr(DiaSem, "X") > 0 Then
                        Prox_Reparto = Mid(FechaPedidoModificada.ToString, 1, 10)
                        Exit While
                    End If

                Case DayOfWeek.Thursday
                    If InStr(DiaSem, "J") > 0 Then
                        Prox_Reparto = Mid(FechaPedidoModificada.ToString, 1, 10)
                        Exit While
                    End If

                Case DayOfWeek.Friday
                    If InStr(DiaSem, "V") > 0 Then
                        Prox_Reparto = Mid(FechaPedidoModificada.ToString, 1, 10)
                        Exit While
                    End If

                Case DayOfWeek.Saturday
                    If InStr(DiaSem, "S") > 0 Then
                        Prox_Reparto = Mid(FechaPedidoModificada.ToString, 1, 10)
                        Exit While
                    End If

                Case DayOfWeek.Sunday
                    If InStr(DiaSem, "D") > 0 Then
                        Prox_Reparto = Mid(FechaPedidoModificada.ToString, 1, 10)
                        Exit While
                    End If
            End Select
            FechaPedidoModificada = FechaPedidoModificada.AddDays(1)
        End While
    End Function

    'El Indice debe ser el impar
    'El siguiente elemento la pantalla que sí que existe
    Public Susti_Frms(0) As String

End Module
