' Runs the form's periodic timer work, choosing what to do from the current screen code in
' Pantalla. It first may flash the last edited field and the cancel and save buttons after 30
' minutes without activity, then runs pending timer actions and per-screen work: reading scale
' weights into fields, cycling grid rows, counting down, refreshing lists, and driving a
' race-timing display with spoken announcements. It then runs any startup tasks once and walks the
' scheduled task rows in DsTAR, testing date range, weekday, time window, recurrence and day of
' month before running a task's action text and saving its last run date, time and counter.
' Ejecutando_Tarea is shared state, raised while a task runs and checked on entry, so a tick
' delivered during Application.DoEvents returns at once instead of starting a second task. Several
' screen branches leave the sub early, so the scheduler at the end runs only on ticks that reach
' it.
Partial Public Class FR_MANT
    Inherits Form

    Private Sub Reloj_Tick(sender As Object, e As EventArgs)
        Dim Temp1 As String
        Dim Ds1, Ds2 As DataSet
        Dim Dr1 As DataRow
        Dim Marca1 As Boolean
        Dim Tabla() As DataRow
        Dim Fecha As Date
        Dim Acabar As Boolean
        Dim Campo As Short
        Dim HORAJCFGTAR, HORAACFGTAR, HFINCFGTAR As Double
        Dim FeUsuCfgTar As Double
        Dim Minutos As Double
        Dim Peso As Double

        Dim HoraIniMar As DateTime
        Dim DatosTemp As TimeSpan

        Dim Dtemp As TimeSpan
        Dim Error1 As Boolean

        Dim TextoRow As String
        Dim Minuto As Integer
        Dim i As Short

        ' Guard against re-entry: task and function processing call Application.DoEvents, which
        ' can deliver another tick while this one is still running, and that tick must not start
        ' screen work or a task in parallel.
        If Ejecutando_Tarea Then Exit Sub

        ' The inactivity reminder applies only when Version11(EstFrm) is true.
        If Version11(EstFrm) Then

            ' Marca1 stays true only when HER-GRA exists and is enabled and HER-MOD exists and is
            ' disabled; any other combination turns the reminder off for this tick.
            Marca1 = True
            If Existe_Boton("HER-GRA") = False Then
                Marca1 = False
            ElseIf Boton("HER-GRA").Enabled = False Then
                Marca1 = False
            End If
            If Existe_Boton("HER-MOD") = False Then
                Marca1 = False
            ElseIf Boton("HER-MOD").Enabled Then
                Marca1 = False
            End If

            If Marca1 Then
                ' After 30 minutes or more, Last_Hora_Actividad is reset to now, so the animation
                ' repeats at most once every 30 minutes rather than on every following tick.
                Dtemp = DateTime.Now.Subtract(Last_Hora_Actividad)
                If Dtemp.TotalMinutes >= 30 Then

                    Last_Hora_Actividad = DateTime.Now

                    ' Ultimo_Txt is preferred as the field to animate, with Last_Texto_Tecleado as
                    ' the fallback when it is empty; the field and its label are animated only if
                    ' the field exists and is not read-only.
                    Temp1 = Ultimo_Txt
                    If Temp1 = "" Then
                        Temp1 = Last_Texto_Tecleado
                    End If

                    If Existe_Texto(Temp1) Then
                        If Texto(Temp1).ReadOnly = False Then
                            If Existe_Label(Temp1) Then Animacion_Label(Temp1)
                            If Existe_Texto(Temp1) Then Animacion_Texto(Temp1)
                        End If
                    End If

                    ' The HER-CAN and HER-GRA buttons are animated as well, each only when it
                    ' exists and is enabled.
                    If Existe_Boton("HER-CAN") Then
                        If Boton("HER-CAN").Enabled Then Animacion_Boton("HER-CAN")
                    End If
                    If Existe_Boton("HER-GRA") Then
                        If Boton("HER-GRA").Enabled Then Animacion_Boton("HER-GRA")
                    End If
                End If
            End If
        End If

        ' Acciones_Temporizador is not cleared here, so its actions run again on every tick until
        ' something else empties it.
        If Acciones_Temporizador <> "" Then
            Procesa_Acciones(Acciones_Temporizador)
        End If

        ' Comprobamos si se deben ejecutar tareas o si alguien ya lo está haciendo
        If Pantalla = "U-M_TAREAS" And Ejecutando_Tarea = False Then

            ' The flag is raised around the function so the guard at the top skips nested ticks.
            ' The sub then returns, so on this screen no other screen handling or scheduled task
            ' runs.
            Ejecutando_Tarea = True
            Procesa_Funcion("(FUN-TARMARCHAS=)")

            Ejecutando_Tarea = False

            Exit Sub

        End If
        ' CONTADOR counts ticks. At 1 the grid is refreshed with ACTUALIZ and moved to its first
        ' line; otherwise it advances one line, wrapping to the first after the last row. With
        ' MAXCONTA 5 the values run 1, 2, 3, 4 and then reset to 1, so a refresh happens every
        ' fourth tick.
        If Pantalla = "U-CPC-EST" Then
            If TextoText("CONTADOR") = 1 Then
                Boton("ACTUALIZ").PerformClick()
                Procesa_Funcion("(FUN-PRIMER-LIN=CPC)")
            Else
                If Grid(Gi("CPC")).CurrentRowIndex = GridDs(Gi("CPC")).Tables(0).Rows.Count - 1 Then
                    Procesa_Funcion("(FUN-PRIMER-LIN=CPC)")
                Else
                    Procesa_Funcion("(FUN-PROXIM-LIN=CPC)")
                End If

            End If
            Texto("CONTADOR").Text = Texto("CONTADOR").Text + 1
            If TextoText("CONTADOR") = TextoText("MAXCONTA") Then Texto("CONTADOR").Text = 1
        End If
        ' The next three screens each re-run one function per tick: refocusing CODDPC, running
        ' BOT-ACTUALIZA, and refreshing the lists.
        If Pantalla = "U-PED-PREF" Then
            Procesa_Funcion("(FUN-ENFOCA-TXT=CODDPC)")
        End If
        If Pantalla = "U-CON-DOMI" Then
            Procesa_Funcion("(BOT-ACTUALIZA)")
        End If
        If Pantalla = "U-PRI-CPC" Then
            Procesa_Funcion("(FUN-ACTULISTAS=)")
        End If
        ' Label screens read the scale only when a tab exists, the selected tab is ETIQUETAS and
        ' LEERPESO is "S". Peso and Marca1 are read after the call as the weight and the success
        ' flag, and PESOBRU is written only on success.
        If Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2" Or Pantalla = "U-ETI-CPC3" Or Pantalla = "U-ETI-DPC" Then
            If Tabs > 0 AndAlso Trim(Tab.SelectedTab.Text) = "ETIQUETAS" And Texto("LEERPESO").Text = "S" Then
                Temp1 = ""
                Get_Peso(Peso, Marca1, Temp1, "N", IdPantalla)
                If Marca1 Then Texto("PESOBRU").Text = Peso

                ' For users 101, 102 and 103 on U-ETI-DPC, the label shows the seconds since the
                ' last activity once 5 seconds have passed; 12.7 seconds shows "PESAJE PESOS
                ' GRANDES 12". From 20 seconds on, ACEPTAR is run when the DPC grid has no table
                ' or its first table has no rows.
                If Pantalla = "U-ETI-DPC" And (Glo_Usu = "101" Or Glo_Usu = "102" Or Glo_Usu = "103") Then
                    Dim Tiempo As TimeSpan

                    Tiempo = DateTime.Now.Subtract(Last_Hora_Actividad)

                    If Tiempo.TotalSeconds < 5 Then
                        Procesa_Acciones("(FUN-TEXTOLABEL=TEXTO|PESAJE PESOS GRANDES)")
                    Else
                        Procesa_Acciones("(FUN-TEXTOLABEL=TEXTO|PESAJE PESOS GRANDES " & Int(Tiempo.TotalSeconds) & ")")
                    End If
                    If Tiempo.TotalSeconds >= 20 Then
                        If GridDs(Gi("DPC")).Tables.Count = 0 Then
                            Procesa_Acciones("(FUN-EJECUTABOT=ACEPTAR)")
                        Else
                            If GridDs(Gi("DPC")).Tables(0).Rows.Count = 0 Then
                                Procesa_Acciones("(FUN-EJECUTABOT=ACEPTAR)")
                            End If
                        End If


                    End If
                End If

            End If

        End If

        If Pantalla = "U-PED-PES" Then
            If TextoText("AUTOMATICO") = "S" Then

                ' Peso starts at 0 and Marca1 at True, so when the pending line's unit code is not
                ' "K" no scale is read and the tick goes on as a zero weight.
                Peso = 0
                Marca1 = True
                If Traduce_Campos("@L-DPCPEN-KOUDPC", False) = "K" Then
                    ' The Lordatec reader is used only when ParPesaje is not "1", the company is
                    ' LORDATEC, and neither development mode is on.
                    If ParPesaje <> "1" And Empresa("LORDATEC") And Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                        Temp1 = ""
                        Get_Peso_Lordatec(Peso, Marca1, Temp1, "N", IdPantalla)
                    Else
                        Temp1 = ""
                        Get_Peso(Peso, Marca1, Temp1, "N", IdPantalla)
                    End If
                End If
                ' If the read fails, the message shows progress with the current second and the
                ' sub exits, which also skips the task scheduler for this tick.
                If Not Marca1 Then
                    Msg1.Text = "Leyendo peso... " & DateTime.Now.Second
                    Exit Sub
                End If

                ' DebePasarPorCero is raised after each automatic capture and cleared only when
                ' the scale reads zero or less. Until then PesoEstable is forced false, so the
                ' same load is not captured twice.
                If DebePasarPorCero And Peso <= 0 Then DebePasarPorCero = False

                If DebePasarPorCero Then
                    PesoEstable = False
                    Msg1.Text = "*** DEBE PASAR POR PESO 0 *** " & DateTime.Now.Second
                ElseIf Peso <> 0 Then
                    Msg1.Text = "Peso:" & Peso & " *** PESO ESTABLE ***"
                Else
                    Msg1.Text = "Peso cero"
                End If

                ' PesoEstable is set true only here and false only in the zero-pass branch above,
                ' so it keeps its value on ticks that reach neither.
                If Peso > 0 And Not DebePasarPorCero Then
                    PesoEstable = True
                End If

                If PesoEstable Then
                    ' PESDPC is the net weight when TARA is not empty according to Nada. For
                    ' example, a reading of 12.5 with TARA 0.5 gives 12.
                    If Nada(TextoText("TARA"), True) = False Then
                        Texto("PESDPC").Text = Peso - Valor(TextoText("TARA"))
                    Else
                        Texto("PESDPC").Text = Peso
                    End If
                End If

                ' Two capture modes. With LOTEFIJO set and EANAUT empty, the fixed lot is copied
                ' into EANAUT and the field's Acm actions run. With EANAUT filled and no LOTEFIJO,
                ' the actions run once 500 ms have passed since the last activity. Both store
                ' PESOULT and require a pass through zero before the next capture.
                If PesoEstable And TextoText("EANAUT") = "" And TextoText("LOTEFIJO") <> "" And Valor(TextoText("PESDPC")) > 0 Then
                    DebePasarPorCero = True
                    Texto("PESOULT").Text = TextoText("PESDPC")
                    Texto("EANAUT").Text = Texto("LOTEFIJO").Text
                    Procesa_Acciones(Texto("EANAUT").Acm)
                    Texto("EANAUT").Focus()
                End If

                If PesoEstable And TextoText("EANAUT") <> "" And TextoText("LOTEFIJO") = "" And Valor(TextoText("PESDPC")) > 0 Then
                    Dtemp = DateTime.Now.Subtract(Last_Hora_Actividad)
                    ' Needs at least half a second since the last activity.
                    If Dtemp.TotalMilliseconds >= 500 Then
                        DebePasarPorCero = True
                        Texto("PESOULT").Text = TextoText("PESDPC")
                        Procesa_Acciones(Texto("EANAUT").Acm)
                    End If
                End If

            ElseIf ParPesaje <> "" And TextoText("KOUART") = "K" And Not Glo_PesoManual Then

                ' This branch covers manual mode when ParPesaje is set, the article unit is "K"
                ' and manual weight entry is off. It only shows the net weight in PESDPC and does
                ' no capture. Unlike the automatic branch, the Lordatec choice here ignores
                ' development mode, and its outcome is written with Depura.
                Temp1 = ""
                If ParPesaje <> "1" And Empresa("LORDATEC") Then
                    Get_Peso_Lordatec(Peso, Marca1, Temp1, "N", IdPantalla)
                    If Marca1 Then
                        Depura("Peso = " & Peso, False)
                    Else
                        Depura("Peso = error", False)
                    End If
                Else
                    Get_Peso(Peso, Marca1, Temp1, "N", IdPantalla)
                End If

                If Marca1 Then
                    If Nada(TextoText("TARA"), True) = False Then
                        Texto("PESDPC").Text = Peso - Valor(TextoText("TARA"))
                    Else
                        Texto("PESDPC").Text = Peso
                    End If
                End If
            End If
        End If
        ' Uses the same read-then-subtract-TARA pattern as above, writing to PESO. It runs only
        ' when ParPesaje is set and manual weight entry is off.
        If Pantalla = "U-JAM-PAL" Then
            If ParPesaje <> "" And Not Glo_PesoManual Then
                Temp1 = ""
                If ParPesaje <> "1" And Empresa("LORDATEC") Then
                    Get_Peso_Lordatec(Peso, Marca1, Temp1, "N", IdPantalla)
                Else
                    Get_Peso(Peso, Marca1, Temp1, "N", IdPantalla)
                End If
                If Marca1 Then
                    If Nada(TextoText("TARA"), True) = False Then
                        Texto("PESO").Text = Peso - Valor(TextoText("TARA"))
                    Else
                        Texto("PESO").Text = Peso
                    End If
                End If
            End If
        End If
        ' A successful read is shown in PESBAL. When parameter PESAJEBAL is set, the weight is
        ' also stored in BAL for that code, with single quotes doubled so the SQL literal stays
        ' intact.
        If Pantalla = "U-PESBAL" Then
            If Texto("LEERPESO").Text = "S" Then
                Temp1 = ""
                Get_Peso(Peso, Marca1, Temp1, "N", IdPantalla)
                If Marca1 Then
                    Texto("PESBAL").Text = Peso
                    If Par("PESAJEBAL") <> "" Then
                        Sql("UPDATE BAL SET PESBAL = " & Valor_Str(Peso) & " WHERE CODBAL = '" & Replace(Par("PESAJEBAL"), "'", "''") & "'", "", False, True)
                    End If
                End If
            End If
        End If
        ' While LEERPESO is "S", the PESAR button is hidden. The CYDAREL company uses its own
        ' reader, which takes no IdPantalla.
        If Pantalla = "U-PES-TAC" Then
            If Texto("LEERPESO").Text = "S" Then
                Boton("PESAR").Visible = False
                Temp1 = ""
                If Empresa("CYDAREL") = True Then Get_Peso_Cydarel(Peso, Marca1, Temp1, "N") Else Get_Peso(Peso, Marca1, Temp1, "N", IdPantalla)
                If Marca1 Then Texto("PESOACT").Text = Peso
            End If
        End If
        ' After BOT-LEEPESO, PESOOK follows whether PESO is nonzero: it flips to "N" for a zero
        ' weight and to "S" for a nonzero one.
        If Pantalla = "U-IMPETI" Then
            If TextoText("LEEPESO") = "S" Then
                Procesa_Funcion("(BOT-LEEPESO)")
                If TextoText("PESOOK") = "S" And Valor(TextoText("PESO")) = 0 Then Texto("PESOOK").Text = "N"
                If TextoText("PESOOK") = "N" And Valor(TextoText("PESO")) <> 0 Then Texto("PESOOK").Text = "S"
            End If
        End If

        ' Time and date are refreshed on every tick and kept read-only, with the adjust buttons
        ' hidden, before FUN-FICHAR-VER runs. DoEvents lets the form repaint.
        If Pantalla = "U-PIST-CLU" Then
            Texto("HORA").Text = Dato_Especial("!HORAPUN", "", "", True, "", "", "", "", 0)
            Texto("FECHA").Text = Date.Today
            Texto("HORA").ReadOnly = True
            Texto("FECHA").ReadOnly = True
            Boton("HORAMEN").Visible = False
            Boton("HORAMAS").Visible = False

            Procesa_Acciones("(FUN-FICHAR-VER=)")
            Application.DoEvents()

        End If


        If Pantalla = "PRIN-TPV" And Empresa("ALVADEX") Then
            Ds1 = Sel("SELECT CODART FROM ART WHERE CODART = '-'", "", "", False, False, "", "", False)
        End If
        ' Counts down one per tick. At zero or below HER-SAL is clicked; otherwise FUN-FICHAR-CLU
        ' runs. Starting at 3, the function runs at 2 and 1, and the exit happens when the counter
        ' reaches 0.
        If Pantalla = "U-TAC-CLU" Then

            Texto("CONTADOR").Text = Valor(Texto("CONTADOR").Text) - 1
            If Valor(Texto("CONTADOR").Text) <= 0 Then
                Boton("HER-SAL").PerformClick()
            Else
                Procesa_Funcion("(FUN-FICHAR-CLU=)")
            End If
        End If

        If Pantalla = "U-M_CRONO" Then

            ' When 0INICIO is "0" the screen falls through to the rest of the sub. Otherwise its
            ' characters 1-2, 4-5 and 7-8 are taken as hours, minutes and seconds of today's start
            ' time, so a value such as 09:30:00 is expected.
            If Par("0INICIO") <> "0" Then

                HoraIniMar = New Date(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, Mid(Par("0INICIO"), 1, 2), Mid(Par("0INICIO"), 4, 2), Mid(Par("0INICIO"), 7, 2))
                DatosTemp = DateTime.Now.Subtract(HoraIniMar)

                Dim dias As Integer = DatosTemp.Days
                Dim horas As Integer = DatosTemp.Hours
                Dim minutos2 As Integer = DatosTemp.Minutes
                Dim segundos As Integer = DatosTemp.Seconds

                ' Days are left out. An elapsed time of 1:02:05 gives 3600 + 120 + 5 = 3725.
                Dim TotalSegundosTiempo As Integer = (horas * 3600) + (minutos2 * 60) + segundos


                ' segundos is the seconds part of the elapsed time, not of the clock. The refresh
                ' runs only on ticks that fall on a multiple of 5 elapsed seconds.
                If segundos Mod 5 = 0 Then ' Actualiza la info cada 5 seg
                    Ds1 = Sel("SELECT MAX(POSM_CLA) AS PUESTO, COUNT(*) AS TOTAL FROM M_CLA WHERE MARM_CLA = '" & Replace(TextoText("MARCHA"), "'", "''") & "' AND POSM_CLA >= 0", "", "", False, False, "", "", False)
                    If Ds1.Tables(0).Rows.Count > 0 Then
                        ' PUESTO is the highest non-negative position for the race in MARCHA, and
                        ' FALTAN is the row count minus that. For example, 40 rows with a top
                        ' position of 25 gives FALTAN 15.
                        Texto("PUESTO").Text = Valor(Ds1.Tables(0).Rows(0).Item("PUESTO"))
                        Texto("FALTAN").Text = Valor(Ds1.Tables(0).Rows(0).Item("TOTAL")) - Valor(Ds1.Tables(0).Rows(0).Item("PUESTO"))

                        ' 0SPEAKER selects the mode: "N" turns announcements off, "P" announces
                        ' positions only, and any other value also announces names and category
                        ' podium calls.
                        If Par("0SPEAKER") <> "N" Then ' Si se ha indicado que se quiere hacer speaker
                            Temp1 = "" ' Si cada 60 seg le toca decir algo, se hará al principio
                            If TotalSegundosTiempo Mod 60 = 0 And Valor(Texto("PUESTO").Text) <> 0 Then ' Cada min le toca decir algo
                                Error1 = False
                                For i = 1 To GridDs(Gi("SPEAKER")).Tables(0).Rows.Count - 1
                                    If GridDs(Gi("SPEAKER")).Tables(0).Rows(i).Item(0) <> "" Then Error1 = True
                                Next
                            End If
                            If Temp1 <> "" Then
                                Inserta_Linea(Gi("SPEAKER"))
                                GridDs(Gi("SPEAKER")).Tables(0).Rows(GridDs(Gi("SPEAKER")).Tables(0).Rows.Count - 1).Item(0) = Temp1
                            End If

                            ' Selects runners of the two races named by 0MARCHA and 0MARCHA2 with
                            ' a positive position that are not yet marked SPEM_CLA = 'S', in
                            ' position order. Each one is marked 'S' after being queued, so it is
                            ' announced only once.
                            Ds1 = Sel("SELECT CORM_CLA, NOMM_COR, CLUXM_COR, POBM_COR, POSM_CLA, CATM_CLA, DORM_CLA, MARM_CLA FROM M_CLA INNER JOIN M_COR ON CORM_CLA = CODM_COR WHERE MARM_CLA IN (DBO.FN_PAR('0MARCHA'),DBO.FN_PAR('0MARCHA2')) AND POSM_CLA > 0 AND SPEM_CLA <> 'S' ORDER BY POSM_CLA", "", "", False, False, "", "", False)

                            For Each Dr1 In Ds1.Tables(0).Rows

                                If Par("0SPEAKER") <> "P" Then ' Dice las categorías disponibles
                                    ' Podium calls are made only while the M_CLA grid has fewer
                                    ' than 3 × NUMCAT rows. When FN_POSICION_EDAD returns 1, 2 or
                                    ' 3 for the runner and race, a token such as "0at_2_" plus the
                                    ' category without spaces is queued.
                                    If GridDs(Gi("M_CLA")).Tables(0).Rows.Count < (3 * Valor(TextoText("NUMCAT"))) Then

                                        Ds2 = Sel("SELECT DBO.FN_POSICION_EDAD(" & Dr1("CORM_CLA") & ",'" & Replace(Cadena(Dr1("MARM_CLA")), "'", "''") & "')", "", "", False, False, "", "", False)

                                        If Ds2.Tables(0).Rows(0).Item(0) >= 1 And Ds2.Tables(0).Rows(0).Item(0) <= 3 Then

                                            TextoRow = ""
                                            If Ds2.Tables(0).Rows(0).Item(0) = 1 Then TextoRow = "0at_1_" & Replace(Cadena(Dr1("CATM_CLA")), " ", "")
                                            If Ds2.Tables(0).Rows(0).Item(0) = 2 Then TextoRow = "0at_2_" & Replace(Cadena(Dr1("CATM_CLA")), " ", "")
                                            If Ds2.Tables(0).Rows(0).Item(0) = 3 Then TextoRow = "0at_3_" & Replace(Cadena(Dr1("CATM_CLA")), " ", "")

                                            Inserta_Linea(Gi("SPEAKER"))
                                            GridDs(Gi("SPEAKER")).Tables(0).Rows(GridDs(Gi("SPEAKER")).Tables(0).Rows.Count - 1).Item(0) = TextoRow

                                        End If
                                    End If
                                End If

                                If Par("0SPEAKER") = "P" Then
                                    TextoRow = ""
                                Else
                                    TextoRow = "/*" & Cadena(Dr1("NOMM_COR")) & "*/"
                                End If
                                If Dr1("POSM_CLA") > 99 Then
                                    Minuto = (Int(Dr1("POSM_CLA") / 100)) * 100
                                    If Dr1("POSM_CLA") Mod 100 = 0 Then
                                        TextoRow = TextoRow & " 0pos 0_x" & Minuto
                                    Else
                                        TextoRow = TextoRow & " 0pos 0_x" & Minuto & " 0_" & (Dr1("POSM_CLA") Mod 100)
                                    End If
                                Else
                                    TextoRow = TextoRow & " 0pos 0_" & Cadena(Dr1("POSM_CLA"))
                                End If

                                Inserta_Linea(Gi("SPEAKER"))
                                GridDs(Gi("SPEAKER")).Tables(0).Rows(GridDs(Gi("SPEAKER")).Tables(0).Rows.Count - 1).Item(0) = TextoRow

                                ' Pone la llamada en la categoria a S
                                Sql("UPDATE M_CLA SET SPEM_CLA = 'S' WHERE DORM_CLA = " & Dr1("DORM_CLA") & " AND MARM_CLA = '" & Replace(Cadena(Dr1("MARM_CLA")), "'", "''") & "'", "", False, True)

                            Next

                            ' Rows whose TEXTO is empty are removed, so only queued tokens are
                            ' played. Select returns a separate array, which lets the rows be
                            ' removed while looping over it.
                            Tabla = GridDs(Gi("SPEAKER")).Tables(0).Select("TEXTO=''")
                            For i = 0 To UBound(Tabla)
                                GridDs(Gi("SPEAKER")).Tables(0).Rows.Remove(Tabla(i))
                            Next
                        End If

                        If Par("0SPEAKER") <> "N" Then
                            ' Each queued row is passed through Traduce_Campos in lower case,
                            ' played, and then blanked. The blank rows are removed on a later
                            ' 5-second refresh.
                            For i = 0 To GridDs(Gi("SPEAKER")).Tables(0).Rows.Count - 1
                                TextoRow = Traduce_Campos(LCase(GridDs(Gi("SPEAKER")).Tables(0).Rows(i).Item(0)), False)
                                Reproducir_Palabras_Marchas(TextoRow)
                                GridDs(Gi("SPEAKER")).Tables(0).Rows(i).Item(0) = ""
                            Next
                        End If ' Si se ha indicado que se quiere hacer speaker

                    End If
                End If

                ' Every 60 elapsed seconds the M_CLA grid is reloaded, under the same row limit
                ' and only once PUESTO is nonzero.
                If segundos Mod 60 = 0 Then ' Actualiza la info cada 60 seg
                    If GridDs(Gi("M_CLA")).Tables(0).Rows.Count < (3 * Valor(TextoText("NUMCAT"))) Then
                        If Valor(Texto("PUESTO").Text) <> 0 Then
                            Actualiza_Grid(Gi("M_CLA"), False, "", False)
                        End If
                    End If
                End If

                ' With SELEC "A", the display alternates. Every multiple of 20 is also a multiple
                ' of 10, so the grid block runs last and wins. At 10, 30 and 50 seconds the timing
                ' fields show; at 0, 20 and 40 the grid shows.
                If segundos Mod 10 = 0 And TextoText("SELEC") = "A" Then
                    Texto("TIEMPO").Visible = True
                    Texto("PUESTO").Visible = True
                    Texto("FALTAN").Visible = True
                    Texto("MARCHA").Visible = True
                    Texto("INICIO").Visible = True
                    Texto("HORA").Visible = True
                    Label("PUESTO").Visible = True
                    Label("FALTAN").Visible = True
                    Label("INICIO").Visible = True
                    Label("HORA").Visible = True
                    Label("PUBLI").Visible = True
                    Label("PUBLI1").Visible = True
                    Grid(Gi("M_CLA")).Visible = False
                    Texto("HORA").Focus()
                End If


                If segundos Mod 20 = 0 And TextoText("SELEC") = "A" Then
                    Texto("TIEMPO").Visible = False
                    Texto("PUESTO").Visible = False
                    Texto("FALTAN").Visible = False
                    Texto("MARCHA").Visible = False
                    Texto("INICIO").Visible = False
                    Texto("HORA").Visible = False
                    Label("PUESTO").Visible = False
                    Label("FALTAN").Visible = False
                    Label("INICIO").Visible = False
                    Label("HORA").Visible = False
                    Label("PUBLI").Visible = False
                    Label("PUBLI1").Visible = False
                    Grid(Gi("M_CLA")).Visible = True
                    Grid(Gi("M_CLA")).Focus()
                End If


                ' The elapsed time is shown as h:mm:ss without days. HORA gets a leading zero when
                ' it is shorter than 8 characters, so "9:05:03" becomes "09:05:03". The sub then
                ' exits, so the scheduler does not run on this screen while timing.
                Texto("TIEMPO").Text = horas & ":" & Format(minutos2, "00") & ":" & Format(segundos, "00")
                Texto("HORA").Text = DateTime.Now.ToLongTimeString
                If Len(Texto("HORA").Text) < 8 Then Texto("HORA").Text = "0" & Texto("HORA").Text
                Texto("INICIO").Text = Par("0INICIO")
                Exit Sub
            End If

        End If

        ' A separate flag, Ejecutando_Acciones_Reloj, keeps a nested tick from re-entering the
        ' box-exit review and the ACTUALIZAR refresh.
        If Pantalla = "U-CINTA" And Ejecutando_Acciones_Reloj = False Then
            Ejecutando_Acciones_Reloj = True
            RevisaSalidasCajas_CINCAJ_AlbaranaPedidos(IdPantalla)
            Procesa_Funcion("(FUN-EJECUTABOT=ACTUALIZAR)")

            Ejecutando_Acciones_Reloj = False
        End If

        ' Matches every screen code that begins with "U-BALPC".
        If Mid(Pantalla, 1, 7) = "U-BALPC" Then
            Muestra_Publi_BalanzaPc_General()
        End If

        ' Proceso de tareas automáticas

        If Glo_Primeras_Tareas <> "" Then
            ' The startup tasks in Glo_Primeras_Tareas run once: the form title shows them, the
            ' actions run through Forms(1).Panta, and the variable is cleared so later ticks skip
            ' this step.
            Text = "(" & Glo_Catalogo & " - " & Glo_Usu & ") > Ejecutando Tareas " & Glo_Primeras_Tareas & "   Iniciada: " & Date.Today & " " &
                Replace(formato(MiHora(), "00.00", 0), ",", ":") & "   Prinerex"
            Application.DoEvents()
            Forms(1).Panta.Procesa_Acciones(Glo_Primeras_Tareas)
            Glo_Primeras_Tareas = ""
        End If

        If DsTAR.Tables(0).Rows.Count > 0 Then
            ' Today's date goes through a string and IsDate before use as Fecha in the date
            ' comparisons.
            Temp1 = Date.Today
            If IsDate(Temp1) Then
                Fecha = Temp1

                For Each Dr1 In DsTAR.Tables(0).Rows()
                    ' QuitarNulos is applied to each row before its fields are compared.
                    QuitarNulos(Dr1, True, False, "")
                    Acabar = False

                    ' A row without valid start and end dates shows a message box and is skipped.
                    ' Nothing changes such a row, so the box appears on every tick.
                    If IsDate(Dr1("FEICFGTAR")) = False Or IsDate(Dr1("FEFCFGTAR")) = False Then
                        MsgBox("AVISO: Tarea " & Trim(Dr1("NOMCFGTAR")) & " fecha inicial y final incorrectas")
                        Acabar = True
                    End If

                    If Acabar = False Then

                        ' 1º PASO. Miramos si cumple la fecha.

                        Marca1 = True

                        ' Dates are compared as yyyymmdd strings, where text order matches date
                        ' order.
                        If formato(mk_fec(Fecha), "yyyymmdd", 0) < formato(mk_fec(Dr1("FEICFGTAR")), "yyyymmdd", 0) Or formato(mk_fec(Fecha), "yyyymmdd", 0) > formato(mk_fec(Dr1("FEFCFGTAR")), "yyyymmdd", 0) Then Marca1 = False

                        If Marca1 Then
                            ' SEMCFGTAR "0" or "T" allows any weekday; any other value must equal
                            ' Dia_Semana_Letra for today.
                            If Dr1("SEMCFGTAR") <> "0" And Dr1("SEMCFGTAR") <> "T" Then
                                If Dr1("SEMCFGTAR") <> Dia_Semana_Letra(Date.Today) Then Marca1 = False
                            End If
                        End If

                        ' Times are held as hours plus minutes/100 plus seconds/10000, so 14:35:20
                        ' is 14.352; Segundos turns that form into seconds since midnight.
                        ' CADCFGTAR is divided by 100 to fit the same form, so 30 becomes 0.30,
                        ' meaning 30 minutes.
                        HORAACFGTAR = DateTime.Now.Hour + (DateTime.Now.Minute / 100) + (DateTime.Now.Second / 10000)
                        FeUsuCfgTar = Segundos(HORAACFGTAR)
                        HORAJCFGTAR = Segundos(Dr1("HULCFGTAR")) 'Segundos desde las 00:00 de esta misma fecha en la que se ejecuto la tarea por ultima vez
                        HFINCFGTAR = Segundos(Dr1("CADCFGTAR") / 100)

                        If Marca1 Then
                            ' 2º PASO. Vamos a ver si entra en el marco horario, miramos si cumple la hora.
                            If MiHora() < Dr1("HINCFGTAR") Or MiHora() > Dr1("HFICFGTAR") Then Marca1 = False

                            ' 3º PASO. Si no tiene seleccionada la opción de recurrir, vemos si la ha ejecutado hoy
                            If Marca1 And Dr1("CADCFGTAR") = 0 Then
                                ' A task without recurrence (CADCFGTAR 0) is held back when it
                                ' last ran today and no more than 60 seconds ago.
                                If IsDate(Dr1("FULCFGTAR")) Then
                                    If Dr1("FULCFGTAR") = Fecha And (Segundos(HORAACFGTAR) - HORAJCFGTAR) <= 60 Then Marca1 = False
                                End If
                            End If
                        End If

                        If Marca1 Then
                            ' 4º PASO. Si es recurrente, miramos si ha pasado el tiempo
                            Minutos = ((HFINCFGTAR - (FeUsuCfgTar - HORAJCFGTAR)) / 60)

                            ' The remaining minutes are turned into minutes.seconds form. With an
                            ' interval of 1800 seconds and 1350 seconds since the last run, (1800
                            ' - 1350) / 60 = 7.5, which becomes 7 + 30/100 = 7.30 and is shown as
                            ' "07:30".
                            Minutos = Int(Minutos) + ((60 * (Minutos - Int(Minutos))) / 100)

                            ' Across rows, the smallest remaining time is kept in
                            ' Minutos_Faltan_Tarea with its task in Proxima_Tarea. Zero means
                            ' nothing is recorded yet, so the first candidate is always taken.
                            If Minutos < Minutos_Faltan_Tarea Or Minutos_Faltan_Tarea = 0 Then

                                Minutos_Faltan_Tarea = Minutos
                                Proxima_Tarea = Dr1("NOMCFGTAR")
                                Titulo_Pantalla("")
                                Application.DoEvents()

                            End If

                            ' A recurring task waits until its interval has passed since the last
                            ' run time. Those seconds count from midnight, so a last run on an
                            ' earlier day lets the task go.
                            If FeUsuCfgTar - HORAJCFGTAR < HFINCFGTAR Then
                                Marca1 = False
                                ' Comprueba si se ha salido de la pantalla por accidente, ya que si ha pasado día, volverá a ejecutar la tarea
                                If IsDate(Dr1("FULCFGTAR")) Then
                                    If Dr1("FULCFGTAR") <> Date.Today Then Marca1 = True
                                End If
                            End If
                        End If


                        If Marca1 = True Then
                            ' A nonzero DIACFGTAR limits the task to that day of the month.
                            If Dr1("DIACFGTAR") <> 0 And Dr1("DIACFGTAR") <> DateTime.Today.Day Then Marca1 = False
                        End If

                        If Marca1 Then


                            ' Only one task runs at a time. If another is already running, the
                            ' attempt is only logged with Controla_Braletro.
                            If Ejecutando_Tarea = False Then

                                Check_UltUsu()
                                Ejecutando_Tarea = True
                                ' When the task being run is the one shown as next, the countdown
                                ' is cleared so the title does not keep pointing at it.
                                Tarea_Actual = Dr1("NOMCFGTAR")

                                ' Si coincide con la más cercana, limpiamos Minutos_Faltan_Tarea y Proxima_Tarea
                                If Tarea_Actual = Proxima_Tarea Then
                                    Minutos_Faltan_Tarea = 0
                                    Proxima_Tarea = ""
                                End If

                                ' The form title shows the running task and its start time. Msg2
                                ' shows the next task, its remaining minutes and the current
                                ' second before "(act)".
                                Text = "(" & Glo_Catalogo & " - " & Glo_Usu & ") > Ejecutando Tarea " & Tarea_Actual & "   Iniciada: " & Date.Today & " " &
                                Replace(formato(MiHora(), "00.00", 0), ",", ":") & "   Prinerex"
                                Msg2.Text = "  Próxima Tarea   " & Proxima_Tarea & "  en  " & Replace(formato(Minutos_Faltan_Tarea, "00.00", 0), ",", ":") & "  " & Format(DateTime.Now.Second, "00") & "(act)"
                                Application.DoEvents()

                                ' Si la tarea es de control o tiene recurrencia mayor de 10, guardamos en log
                                If Dr1("CADCFGTAR") = 0 Or Dr1("CADCFGTAR") > 10 Then Controla_Braletro("Tareas. Inicia tarea " & Tarea_Actual, "")


                                ' Ejecuta la acción
                                Temp1 = Dr1("ACCCFGTAR")

                                ' The word FULCFGTAR in the action text is replaced by the last
                                ' run date. If the text holds "SELECT FULCFGTAR FROM", it is left
                                ' as is. With no last run date, it is always replaced by the
                                ' date-time one day before now.
                                If IsDate(Dr1("FULCFGTAR")) = True Then
                                    If InStr(Temp1, "SELECT FULCFGTAR FROM") = 0 Then Temp1 = Replace(Temp1, "FULCFGTAR", Dr1("FULCFGTAR"))
                                Else
                                    Temp1 = Replace(Temp1, "FULCFGTAR", DateTime.Now.AddDays(-1))
                                End If
                                ' If Comm_Par5 holds "TAREA NO REALIZADA" after the actions, the
                                ' run is not recorded, so the task stays due on later ticks.
                                Procesa_Acciones(Temp1)
                                ' Guarda la última vez que se ejecutó la tarea
                                If Comm_Par5 <> "TAREA NO REALIZADA" Then
                                    ' The last run date, the time in hours.minutes form and the
                                    ' incremented run counter are saved. Graba is given the list
                                    ' of exactly these three fields.
                                    Dr1("FULCFGTAR") = Date.Today
                                    Dr1("HULCFGTAR") = DateTime.Now.Hour + (DateTime.Now.Minute / 100) + (DateTime.Now.Second / 10000)
                                    Dr1("CONCFGTAR") = Dr1("CONCFGTAR") + 1
                                    Graba("CFGTAR", Dr1, "S", "", True, "", "FULCFGTAR,HULCFGTAR,CONCFGTAR", "", "", "")
                                End If

                                ' BRALETRO-TAR is not counted and does not replace the last-task
                                ' status.
                                If Tarea_Actual <> "BRALETRO-TAR" Then
                                    Ultima_Hora_Tarea = MiHora()
                                    Ultima_Fecha_Tarea = Date.Today
                                    Ultima_Tarea = Tarea_Actual
                                    Num_Tareas = Num_Tareas + 1
                                    Minutos_Faltan_Tarea = 0
                                    Proxima_Tarea = ""
                                End If

                                Titulo_Pantalla("")

                                Application.DoEvents()

                                ' The flag is lowered only after the title refresh and DoEvents,
                                ' so a tick delivered during them still returns at the guard.
                                Ejecutando_Tarea = False

                                If Dr1("CADCFGTAR") = 0 Or Dr1("CADCFGTAR") > 10 Then Controla_Braletro("Tareas. Finaliza tarea " & Tarea_Actual, "")

                            Else
                                Controla_Braletro("Tareas. Intenta ejecutar tarea " & Dr1("NOMCFGTAR") & " mientras hacía " & Tarea_Actual, "")
                            End If

                        Else
                            ' Muestra cuando se ha realizado la última tarea

                            Campo = InStr(Msg2.Text, "(act)")
                            ' The idle status updates the two second digits just before "(act)" in
                            ' Msg2, keeping everything before them, when "(act)" is found past
                            ' position 4. Otherwise the whole text is replaced with a waiting
                            ' message.
                            If Campo > 4 Then Msg2.Text = Mid(Msg2.Text, 1, Campo - 3) & Format(DateTime.Now.Second, "00") & "(act)" Else Msg2.Text = "  En espera.... " & Format(DateTime.Now.Second, "00") & "(act)"

                            Application.DoEvents()

                        End If

                    End If
                Next
            End If

        End If
    End Sub
End Class
