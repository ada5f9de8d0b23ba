Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


#Region "Procedimientos Generales"

    ''' <summary>
    ''' Reacts to a new calendar selection according to the current screen. On the
    ''' customer-appointment screen it refreshes the month view and the selected day's visits and
    ''' prepares a new visit. On the U-CAL screen it copies the date into the FECHA box. On any
    ''' other screen it clicks the companion button named after the calendar plus "CAM", if that
    ''' button exists.
    ''' </summary>
    Private Sub Calendario_FechaCambiada(sender As Object, e As System.Windows.Forms.DateRangeEventArgs)

        If Pantalla = "M-CLI-OFTA" Then			' Efecto una nueva seleccion en el calendario de citas de clientes
            ' The month list is limited to days with visits (TOTVIS > 0) in the selected date's
            ' year and month; the date is passed as text and parsed back by Year and Month.
            Procesa_Acciones("(FUN-ACTU-LIS-C=CAL|YEAR(FECCAL)=" & Year(Cal.SelectionStart.ToString) & " AND MONTH(FECCAL) = " & Month(Cal.SelectionStart.ToString) & " AND TOTVIS > 0 )")
            Procesa_Acciones("(FUN-ACTU-LIS-C=VCLITOT|FECVCLI='" & Cal.SelectionStart.ToString & "')")
            ' The new VCLI condition pre-fills FECVCLI with the selected date and moves focus to
            ' the hour field, so the user only has to type the time.
            Procesa_Acciones("(FUN-COND-NUEVA=VCLI|(FUN-ASIGNACION=FECVCLI|" & Cal.SelectionStart.ToString & ")(FUN-ENFOCA-TXT=HORVCLI)|)")
        Else
            If Pantalla = "U-CAL" Then			' Efecto una nueva seleccion en el calendario
                ' The first 10 characters of the date text form the dd/mm/yyyy part, which drops
                ' the time portion of SelectionStart.
                Texto("FECHA").Text = Mid(Cal.SelectionStart.ToString, 1, 10)
            Else
                If Existe_Boton(sender.NAME & "CAM") Then
                    Boton(sender.NAME & "CAM").PerformClick()
                End If
            End If
        End If

    End Sub

    Private Sub Calendario_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        ' Treats two mouse-downs less than 2,000,000 ticks apart as a double click. A tick is 100
        ' ns, so the window is 0.2 s. A double click sends the U-CAL screen's HER-ENV button, or
        ' else clicks the calendar's "DCL" companion button when one exists.
        If Now.Ticks - Last_Calendar_Click < 2000000 Then
            If Pantalla = "U-CAL" Then			' Efecto una nueva seleccion en el calendario
                Boton("HER-ENV").PerformClick()
            Else
                If Existe_Boton(sender.NAME & "DCL") Then
                    Boton(sender.NAME & "DCL").PerformClick()
                End If
            End If
        End If
        ' Updated on every press, so each press measures against the one just before it. A quick
        ' third press fires the double-click action again.
        Last_Calendar_Click = Now.Ticks

    End Sub

    ''' <summary>
    ''' Pulls data from the central database reached through Conexion into this copy. It can refresh
    ''' the families and then the articles, and unless the catalog is D_ORTOXX it can import
    ''' delivery notes that the central holds for Cliente. Each of these steps runs only after the
    ''' user confirms it.
    ''' </summary>
    Private Sub Franquicia_Orto(Cliente As String, Conexion As String)

        Conexion = Traduce_Simbolos(Conexion, True)
        If MsgBoxResult.Yes = MsgBox("¿Desea actualizar ahora los precios y los artículos?", MsgBoxStyle.YesNo) Then
            Cursor.Current = Cursors.WaitCursor
            Procesa_Traspaso("ORTO-FAM", "", Conexion, "", "", "", "", "", "", "", "")
            Procesa_Traspaso("ORTO-ART", "", Conexion, "", "", "", "", "", "", "", "")
        End If

        If UCase(Glo_Catalogo) <> "D_ORTOXX" Then
            Dim MDatCAC As DataSet, MregCAC As DataRow, MDatPRO As DataSet
            Dim Wcentral As Boolean, MDatDAC As DataSet, MregDAC As DataRow, MregCAP As DataRow, MregDAP As DataRow, Leng As Integer, Werr As Boolean, Indice As Integer

            ' The imported notes are stored locally as supplier delivery notes (CAP/DAP), and the
            ' customer code Cliente is used as the supplier code.
            If MsgBoxResult.Yes = MsgBox("¿Desea recibir albaranes de proveedor?", MsgBoxStyle.YesNo) Then
                Cursor.Current = Cursors.WaitCursor

                ' Se buscan albaranes dados de alta en el contador de la central que no están dados de alta en esta copia
                MDatCAC = Sel("SELECT * FROM CAC WHERE CLICAC = " & Cliente & Construct("<" & Date.Today, "FECCAC", "F", False), , Genera_Cnn(Conexion, ""))
                For Each MregCAC In MDatCAC.Tables(0).Rows
                    ' A note counts as already received when a local CAP row for this supplier
                    ' carries the central number in SRECAP, so re-running the import skips it.
                    If Sel("SELECT * FROM CAP WHERE SRECAP = '" & MregCAC("NUMCAC") & "' AND PROCAP = " & Cliente).Tables(0).Rows.Count = 0 Then
                        ' Se desemboca aquí si no existe y habrá que darlo de alta
                        MregCAP = New_row("CAP")
                        ' The supplier record is read again for each new note. If Get_Pro reports
                        ' an error, the method shows a message and returns at once, so the count
                        ' message is never shown.
                        MDatPRO = Get_Pro(Werr, Cliente, "*")
                        If Not Werr Then
                            MregCAP("FPACAP") = MDatPRO.Tables(0).Rows(0)("FPAPRO")
                            MregCAP("AGECAP") = MDatPRO.Tables(0).Rows(0)("AGEPRO")
                            MregCAP("DIECAP") = MDatPRO.Tables(0).Rows(0)("DIXPRO")
                            MregCAP("IVACAP") = MDatPRO.Tables(0).Rows(0)("IVAPRO")
                            MregCAP("REQCAP") = MDatPRO.Tables(0).Rows(0)("REQPRO")
                        Else
                            MsgBox("Debe dar de alta el proveedor " & Cliente)
                            Return
                        End If
                        MregCAP("DOCCAP") = "ALB"
                        MregCAP("TIPCAP") = "0"
                        ' The local note number comes from Contador_Acu; SRECAP keeps the central
                        ' number as the link back to the central note.
                        MregCAP("NUMCAP") = Contador_Acu(Wcentral, , "G", 8)
                        MregCAP("PROCAP") = Cliente
                        MregCAP("ESTCAP") = "P"
                        MregCAP("FECCAP") = MregCAC("FECCAC")
                        MregCAP("SRECAP") = MregCAC("NUMCAC")
                        MregCAP("NRECAP") = "AUTOMÁTICO"
                        MregCAP("EMPCAP") = Glo_Usu
                        MregCAP("DCOCAP") = MregCAC("DCOCAC")
                        MregCAP("DPPCAP") = MregCAC("DPPCAC")
                        MregCAP("DESCAP") = MregCAC("DESCAC")
                        QuitarNulos(MregCAP)
                        Graba("CAP", MregCAP, "A")
                        ' Line numbers restart for each note and go up in steps of 10, so a note
                        ' with three central lines gets LINDAP 10, 20 and 30.
                        Indice = 0
                        ' Leng counts only the notes created in this run and starts from the
                        ' Integer default of 0.
                        Leng = Leng + 1
                        ' The central lines are matched to their header by document type, kind and
                        ' number, and they are read over the same remote connection.
                        MDatDAC = Sel("SELECT * FROM DAC WHERE DOCDAC = '" & MregCAC("DOCCAC") & "' AND TIPDAC = '" & MregCAC("TIPCAC") & "' AND CDCDAC = " & MregCAC("NUMCAC"), , Genera_Cnn(Conexion, ""))
                        For Each MregDAC In MDatDAC.Tables(0).Rows
                            Indice = Indice + 10
                            MregDAP = New_row("DAP")
                            MregDAP("DOCDAP") = MregCAP("DOCCAP")
                            MregDAP("TIPDAP") = MregCAP("TIPCAP")
                            MregDAP("CDPDAP") = MregCAP("NUMCAP")
                            MregDAP("LINDAP") = Indice
                            MregDAP("CODDAP") = MregDAC("CODDAC")
                            ' Every imported line goes to the warehouse given by parameter WAL,
                            ' whatever warehouse it had at the central.
                            MregDAP("ALMDAP") = Par("WAL")
                            MregDAP("LOTDAP") = MregDAC("LOTDAC")
                            MregDAP("CANDAP") = MregDAC("CANDAC")
                            MregDAP("DESDAP") = MregDAC("DESDAC")
                            MregDAP("PREDAP") = MregDAC("PREDAC")
                            MregDAP("TOTDAP") = MregDAC("TOTDAC")
                            QuitarNulos(MregDAP)
                            Graba("DAP", MregDAP, "A")
                        Next
                        ' Header totals are recalculated only after all lines are saved, so they
                        ' reflect the full set of DAP rows.
                        Actualiza_Totales_Doc("R", MregCAP("DOCCAP"), MregCAP("TIPCAP"), MregCAP("NUMCAP"), 0, True, True)
                    End If
                Next
                MsgBox("Se ha recibido " & Leng & " albaranes de la central.")
            End If
            Cursor.Current = Cursors.Arrow
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the cost breakdown for entries of the current year (Par("ANO")) that have a cost
    ''' total in VI_SALDO_COSTE but nothing in DASC. Entries whose DASC sum is nonzero but still
    ''' differs from the cost total are left alone. Genera_Dasc is called once for each distinct
    ''' type and entry pair.
    ''' </summary>
    Private Sub Arregla_Descuadres_Dasc()

        Dim MDat As DataSet, Mreg As DataRow

        MDat = Sel("SELECT DISTINCT X.TIP AS TIPCAS, X.ASI AS ASICAS FROM (SELECT TIPDAS AS TIP, ASIDAS AS ASI, TOTALCOSTE AS TOTALCOSTE FROM VI_SALDO_COSTE) X " &
                    "LEFT OUTER JOIN (SELECT TIPDASC AS TIP, ASIDASC AS ASI, ISNULL(SUM(IMPDASC),0) AS TOTALDASC FROM DASC GROUP BY TIPDASC, ASIDASC) Y ON X.TIP = Y.TIP AND X.ASI = Y.ASI " &
                    "INNER JOIN CAS ON X.TIP = TIPCAS AND X.ASI = ASICAS  WHERE YEAR(FECCAS) = " & Par("ANO") &
                    " AND X.TOTALCOSTE <> ISNULL(Y.TOTALDASC,0) AND ISNULL(Y.TOTALDASC,0) = 0")
        For Each Mreg In MDat.Tables(0).Rows
            Genera_Dasc(Mreg("TIPCAS"), Mreg("ASICAS"))
        Next

    End Sub

    ''' <summary>
    ''' Lays out a 6-week grid of 42 day buttons starting on the Monday on or before FechaIni. The
    ''' buttons are placed seven to a row, and a month label sits to the right of each Sunday. With
    ''' Crear = "N" nothing is created: the existing buttons are looked up by date and their stored
    ''' appearance actions are re-run.
    ''' </summary>
    Private Sub Dibuja_Calendario(Crear As String, FechaIni As String, Pox As Integer, Poy As Integer, Tax As Integer, Tay As Integer, AccionesBoton As String, AccionesApariencia As String)

        Dim fecha As Date, IDia As Short, Da As Short, y As Short, Ia As Short, MBoton As MiButton, MLabel As MiLabel, Semana As String
        Dim Trozos() As String, JustificacionBoton As String, Info As String = ""

        fecha = FechaIni
        Do Until fecha.DayOfWeek = DayOfWeek.Monday
            fecha = fecha.AddDays(-1)
        Loop
        y = Poy
        For Da = 1 To 42
            Select Case fecha.DayOfWeek
                Case DayOfWeek.Monday
                    ' IDia is the column from 1 (Monday) to 7 (Sunday). The button's x position is
                    ' Pox + Tax*(IDia-1), and y moves down by Tay after each Sunday.
                    IDia = 1
                Case DayOfWeek.Tuesday
                    IDia = 2
                Case DayOfWeek.Wednesday
                    IDia = 3
                Case DayOfWeek.Thursday
                    IDia = 4
                Case DayOfWeek.Friday
                    IDia = 5
                Case DayOfWeek.Saturday
                    IDia = 6
                Case DayOfWeek.Sunday
                    IDia = 7
            End Select
            If Crear <> "N" Then
                MBoton = New MiButton
                MBoton.Size = New Size(Resolu(Tax, "X", PantaOriginalX, PantaOriginalY, "BUTTONSIZE"), Resolu(Tay, "Y", PantaOriginalX, PantaOriginalY, "BUTTONSIZE"))
                MBoton.Text = fecha.Day
                MBoton.Location = New Point(Resolu(Pox + Tax * (IDia - 1), "X", PantaOriginalX, PantaOriginalY, "BUTTONLOCATION"), Resolu(y, "Y", PantaOriginalX, PantaOriginalY, "BUTTONLOCATION"))
                MBoton.Nombre = formato(fecha, "dd/mm/yyyy")
                ' The button name is the dd/mm/yyyy date, and it is also the IBot key that maps a
                ' date to the button's index in MBot.
                MBoton.Name = MBoton.Nombre
                MBoton.BackColor = MiColor("520", "BOTON " & MBoton.Nombre, Pantalla)
                MBoton.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Regular)
                Info = ""
                MBoton.Acc = AccionesBoton
                MBoton.OtrasAcc = AccionesApariencia
            Else
                ' Needs buttons already created for these exact dates; otherwise the IBot lookup
                ' by key fails.
                MBoton = MBot(IBot(formato(fecha, "dd/mm/yyyy")))
                AccionesApariencia = MBoton.OtrasAcc
            End If
            Trozos = Get_Partes(AccionesApariencia)         ' Se buscan las diferentes acciones de cambios de apariencia del botón
            ' The loop starts at index 1, so element 0 of the Get_Partes result is never
            ' processed.
            For Ia = 1 To UBound(Trozos)
                ' @FECHADIA must be replaced before @FECHA. Otherwise "@FECHADIA" would become the
                ' date followed by "DIA".
                Trozos(Ia) = Replace(Trozos(Ia), "@FECHADIA", fecha.Day)
                Trozos(Ia) = Replace(Trozos(Ia), "@FECHA", formato(fecha, "dd/mm/yyyy"))
                JustificacionBoton = Procesa_Funcion(Trozos(Ia))
                If JustificacionBoton <> "" Then
                    ' The function result selects the change to apply: COFBOT- sets the colour,
                    ' TXTBOT- sets the caption, and DEFBOT- sets the tooltip text. A DEFBOT result
                    ' that contains FUN- is evaluated again from the raw action through
                    ' Traduce_Funciones.
                    If InStr(JustificacionBoton, "COFBOT") > 0 Then
                        MBoton.BackColor = MiColor(Replace(JustificacionBoton, "COFBOT-", ""), "BOTON " & MBoton.Nombre, Pantalla)
                    End If
                    If InStr(JustificacionBoton, "TXTBOT") > 0 Then
                        MBoton.Text = Replace(JustificacionBoton, "TXTBOT-", "")
                    End If
                    If InStr(JustificacionBoton, "DEFBOT") > 0 Then
                        If InStr(JustificacionBoton, "FUN-") > 0 Then		' Se trata de una funcion de BD	
                            JustificacionBoton = Traduce_Funciones(Trozos(Ia))
                        End If
                        Info = Replace(JustificacionBoton, "DEFBOT-", "")
                    End If
                End If
            Next
            If Info = "" Then
                Info = formato(fecha, "dd/mm/yyyy")
            End If
            If Crear <> "N" Then
                ToolTip1.SetToolTip(MBoton, Info)
                AddHandler MBoton.Click, AddressOf Boton_Click
                ReDim Preserve MBot(UBound(MBot) + 1)
                IBot.Add(UBound(MBot), MBoton.Nombre)
                MBot(UBound(MBot)) = MBoton
                Controls.Add(MBot(UBound(MBot)))
            End If
            Select Case fecha.DayOfWeek
                Case DayOfWeek.Sunday
                    If Crear <> "N" Then
                        MLabel = New MiLabel
                        MLabel.Size = New Size(Resolu(Tax, "X", PantaOriginalX, PantaOriginalY, "CALENDARSIZE"), Resolu(Tay, "Y", PantaOriginalX, PantaOriginalY, "CALENDARSIZE"))
                        MLabel.Text = fecha.Day
                        MLabel.Location = New Point(Resolu(Tax + 5 + Pox + Tax * (IDia - 1), "X", PantaOriginalX, PantaOriginalY, "CALENDARLOCATION"), Resolu(y + 15, "Y", PantaOriginalX, PantaOriginalY, "CALENDARLOCATION"))
                        ' Because the grid starts on a Monday, the Sundays fall at Da = 7, 14, …,
                        ' 42, so the labels are named CALSEM1 to CALSEM6.
                        Semana = "CALSEM" & formato(Da / 7, "0")
                        MLabel.Nombre = Semana
                        MLabel.Name = MLabel.Nombre
                        ' Replaces the day number set above with the first three letters of the
                        ' month name in lower case.
                        MLabel.Text = LCase(Mid(Nombre_Mes(Month(fecha)), 1, 3))
                        ReDim Preserve MLbl(UBound(MLbl) + 1)
                        ILbl.Add(UBound(MLbl), MLabel.Nombre)
                        MLbl(UBound(MLbl)) = MLabel
                        Controls.Add(MLbl(UBound(MLbl)))
                    End If
            End Select
            fecha = fecha.AddDays(1)
            If fecha.DayOfWeek = DayOfWeek.Monday Then
                y = y + Tay
            End If
        Next

    End Sub

    ''' <summary>
    ''' Moves the existing 42 buttons from the grid that starts at FechaAnt to the grid that starts
    ''' at FechaIni. Each button keeps its slot but gets the new date as its caption, name, tooltip
    ''' and IBot key.
    ''' </summary>
    Private Sub Cambia_Calendario(FechaAnt As String, FechaIni As String, Direccion As Integer)

        Dim fecha As Date, fechaA As Date, DiaIni As Short, DiaFin As Short, IDia As Short, Da As Short, Semana As String

        fechaA = FechaAnt
        fecha = FechaIni
        Do Until fecha.DayOfWeek = DayOfWeek.Monday
            fecha = fecha.AddDays(-1)
        Loop
        Do Until fechaA.DayOfWeek = DayOfWeek.Monday
            fechaA = fechaA.AddDays(-1)
        Loop
        ' The walk order keeps IBot keys from colliding. Take a shift forward by one week with
        ' Direccion = 1: the walk starts at the last day, so old day 41 becomes new day 48 and
        ' frees its key first. When old day 34 later becomes day 41, that key is already gone.
        ' Walking from the start would try to add day 7 while the old day 7 is still a key.
        If Direccion = 1 Then
            fechaA = fechaA.AddDays(41)
            fecha = fecha.AddDays(41)
            DiaIni = 42
            DiaFin = 1
        Else
            DiaIni = 1
            DiaFin = 42
        End If
        ' With Direccion = 1 this counts 42 down to 1. Any other value goes from 1 to 42 with step
        ' -Direccion, and the dates move by -Direccion days each pass, which is one day forward
        ' for -1.
        For Da = DiaIni To DiaFin Step -Direccion
            IDia = IBot(formato(fechaA, "dd/mm/yyyy"))
            IBot.Remove(formato(fechaA, "dd/mm/yyyy"))
            IBot.Add(IDia, formato(fecha, "dd/mm/yyyy"))
            MBot(IDia).Text = fecha.Day
            MBot(IDia).Nombre = formato(fecha, "dd/mm/yyyy")
            MBot(IDia).Name = MBot(IDia).Nombre
            ToolTip1.SetToolTip(MBot(IDia), formato(fecha, "dd/mm/yyyy"))
            If fecha.DayOfWeek = DayOfWeek.Sunday Then
                Semana = "CALSEM" & formato(Da / 7, "0")
                ' Da stays in step with the grid offset (offset 41 is Da 42), so each Sunday's Da
                ' is a multiple of 7 and names its CALSEM label.
                MLbl(ILbl(Semana)).Text = LCase(Mid(Nombre_Mes(Month(fecha)), 1, 3))
            End If
            fechaA = fechaA.AddDays(-Direccion)
            fecha = fecha.AddDays(-Direccion)
        Next

    End Sub

#End Region

End Class
