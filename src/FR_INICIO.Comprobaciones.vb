' Runs start-up checks that show warning dialogs before the user works in the company, and can
' hand over to an update batch and end the process. Comprobaciones first warns about invoices
' pending with SII, from table CFC for issued invoices and table CAS for received ones, and marks
' some CAS rows as 'N'. It then compares file dates of the installed zenvavik executable against a
' downloaded or shared copy and offers to update. Finally it warns when the stock, balance,
' economic or database-check runs logged in CTS are older than day limits read through Par, or
' when too many stock rows are negative. Everything is gated by Iniciando7, most blocks skip users
' whose name starts with TAREAS, and database access goes through Sel and Sql.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Variables Generales del Formulario"
    'Variables del formulario
#End Region

    Private Sub Comprobaciones()


        ' Iniciando7 must be False for any check to run; when it is True the method does nothing.
        If Iniciando7 = False Then
            Dim Ds_Rec As DataSet, Dr_Rec As DataRow

            Dim Men_Avi_Recexi As String = ""
            Dim Numero_Facturas As String = ""

            ' The SII block needs four things: Par("SIISN") is "S", Empresa("SOFYSQL") is False,
            ' the user name does not start with TAREAS, and Par("SIIMSG") is not "N".
            If Par("SIISN") = "S" And Empresa("SOFYSQL") = False And Mid(Glo_Usu, 1, 6) <> "TAREAS" And Par("SIIMSG") <> "N" Then
                'Comprobación SII emitidas
                '---------------------------------------------------------------------------------------
                Dim SII_E As String = "SELECT NUMCFC FROM CFC WHERE TIPCFC = '0' AND FECCFC >= '01-07-2017' AND DATEDIFF(DAY,FECCFC,DBO.FN_FECHA(GETDATE())) >= 8 AND ISNULL(SIISNCFC,'N') IN ('E', 'N','1') ORDER BY NUMCFC"
                ' The query picks issued invoices of type '0' whose SIISNCFC is 'E', 'N', '1' or
                ' null, dated from a fixed cut-off date on, and at least 8 days older than the
                ' date FN_FECHA returns for now.
                Ds_Rec = Sel(SII_E)

                ' With more than 100 pending rows, only a short notice is shown, with no list and
                ' no follow-up dialog. Zero rows show nothing.
                If Ds_Rec.Tables(0).Rows.Count > 100 Then
                    MsgBox("AVISO IMPORTANTE: Tiene más de 100 facturas Emitidas pendientes de enviar al SII.")
                ElseIf Ds_Rec.Tables(0).Rows.Count > 0 Then
                    ' Numero_Facturas is built again for each list; the received block reuses the
                    ' same variable from a fresh start.
                    Numero_Facturas = "Facturas: "
                    For Each Dr_Rec In Ds_Rec.Tables(0).Rows
                        Numero_Facturas = Numero_Facturas & Dr_Rec("NUMCFC") & ", "
                    Next
                    ' Drops the trailing ", " left by the loop. For example, "Facturas: 12, 15, "
                    ' becomes "Facturas: 12, 15".
                    Numero_Facturas = Mid(Numero_Facturas, 1, Len(Numero_Facturas) - 2)
                    'Mensaje
                    MsgBox("SII: AVISO IMPORTANTE" & vbCrLf & vbCrLf & "Tiene " & Ds_Rec.Tables(0).Rows.Count & " facturas emitidas pendientes de enviar al SII" & vbCrLf & vbCrLf & "DEBE ENVIARLAS CUANTO ANTES" & vbCrLf & vbCrLf & Numero_Facturas, MsgBoxStyle.Critical)
                    ' A second critical dialog follows the list whenever 1 to 100 invoices are
                    ' pending.
                    MsgBox("**********************************************" & vbCrLf & vbCrLf & "EL PLAZO DE PRESENTACIÓN EXPIRA HOY" & vbCrLf & vbCrLf & "**********************************************", MsgBoxStyle.Critical)
                End If

                '---------------------------------------------------------------------------------------
                'Comprobación SII recibidas
                If InStr(Tablas_Prohibidas_SELECT, ",CAS,") = 0 Then
                    ' Runs only when ",CAS," is not found in Tablas_Prohibidas_SELECT. Received
                    ' invoices are counted by HOYCAS age, not by FECCAS. Entries that have a
                    ' VI_CAS_DAS line with CUEDAS starting "479" and QUEDAS 'T' are excluded
                    ' through the NOT IN subquery.
                    Ds_Rec = Sel("SELECT NUMCAS FROM CAS WHERE TIPCAS = '0' AND EORCAS = 'R' AND FECCAS >= '01-07-2017' AND HOYCAS >= '01-07-2017' AND DATEDIFF(DAY,HOYCAS,DBO.FN_FECHA(GETDATE())) >= 8 AND ISNULL(SIISNCAS,'N') IN ('E', 'N','1') AND NUMCAS NOT IN (SELECT NUMCAS FROM VI_CAS_DAS WHERE CUEDAS LIKE '479%' AND QUEDAS = 'T') ORDER BY NUMCAS")
                    ' Same thresholds as the issued check: more than 100 gives a short notice, 1
                    ' to 100 gives the full list.
                    If Ds_Rec.Tables(0).Rows.Count > 100 Then
                        MsgBox("AVISO IMPORTANTE: Tiene más de 100 facturas Recibidas pendientes de enviar al SII.")
                    ElseIf Ds_Rec.Tables(0).Rows.Count > 0 Then
                        Numero_Facturas = "Facturas: "
                        For Each Dr_Rec In Ds_Rec.Tables(0).Rows
                            Numero_Facturas = Numero_Facturas & Dr_Rec("NUMCAS") & ", "
                        Next
                        Numero_Facturas = Mid(Numero_Facturas, 1, Len(Numero_Facturas) - 2)
                        'Mensaje
                        MsgBox("SII: AVISO IMPORTANTE" & vbCrLf & vbCrLf & "Tiene " & Ds_Rec.Tables(0).Rows.Count & " facturas recibidas pendientes de enviar al SII" & vbCrLf & vbCrLf & "DEBE ENVIARLAS CUANTO ANTES" & vbCrLf & vbCrLf & Numero_Facturas, MsgBoxStyle.Critical)
                        MsgBox("**********************************************" & vbCrLf & vbCrLf & "EL PLAZO DE PRESENTACIÓN EXPIRA HOY" & vbCrLf & vbCrLf & "**********************************************", MsgBoxStyle.Critical)
                    End If

                    'Ponemos a N la aceptación del SII en caso de que este vacío (a partir de 370 días antes de hoy)
                    Dim Cad_NSII As String = "UPDATE CAS SET SIISNCAS = 'N' WHERE TIPCAS = '0' AND ISNULL(SIISNCAS,'') = '' AND ASICAS IN (SELECT ASICAS FROM CAS WHERE TIPCAS = '0' AND SUBSTRING(DOCCAS,1,2) = 'FA' AND SIISNCAS NOT IN ('S','N','M') AND FecCas >= GETDATE() - 370)"
                    ' Entries whose SIISNCAS is empty or null are set to 'N'. This applies only to
                    ' entries whose ASICAS matches a type '0' 'FA' row that is not S/N/M and is
                    ' dated within the last 370 days. The update runs before the count below, so
                    ' rows it fixes are no longer counted.
                    Sql(Cad_NSII)
                    ' Counts 'FA' documents from the last 370 days whose SIISNCAS is not S, N or
                    ' M. Unlike the update, this count has no TIPCAS filter.
                    Ds_Rec = Sel("SELECT COUNT(*) FROM CAS WHERE SUBSTRING(DOCCAS,1,2) = 'FA' AND SIISNCAS NOT IN ('S','N','M') AND FecCas >= GETDATE() - 370 ")
                    ' COUNT(*) always returns one row, so Rows(0)(0) is present and holds the
                    ' number of such documents.
                    If Ds_Rec.Tables(0).Rows(0)(0) > 0 Then
                        MsgBox("###########################################" & vbCrLf & "IMPORTANTE: Tiene " & Ds_Rec.Tables(0).Rows(0)(0) & " facturas con error en el SII" & vbCrLf & "###########################################", MsgBoxStyle.Critical)
                    End If
                End If
            End If


            ' The installed-update check runs only outside both development flags and for users
            ' whose name does not start with TAREAS. The ElseIf branch below runs only when
            ' Glo_DesarrolloBraletro is True.
            If Glo_Desarrollo = False And Glo_DesarrolloBraletro = False And Mid(Glo_Usu, 1, 6) <> "TAREAS" Then
                ' The ZACT7 folder and its ULTDESC.TXT file must both exist under Glo_PathSinEmp
                ' before any dates are compared.
                If Existe_dir(Glo_PathSinEmp & "ZACT7") = True Then
                    If Existe_fic(Glo_PathSinEmp & "ZACT7\ULTDESC.TXT") = True Then
                        Dim CaducidadW7, CaducidadZ7, CaducidadT7, DescargadoW7, DescargadoZ7 As String
                        ' Ultima_Modif gives each file's last-modified value as a string. The
                        ' installed copy lives under AppDrive and the downloaded copy under the
                        ' ZACT7 folder.
                        CaducidadW7 = Ultima_Modif(AppDrive + "\WSOFYS-7\zenvavik.exe")
                        CaducidadZ7 = Ultima_Modif(Glo_PathSinEmp & "ZACT7\WSOFYS-7\zenvavik.EXE")
                        CaducidadT7 = Ultima_Modif(Glo_PathSinEmp & "ZACT7\ULTDESC.TXT")
                        ' When the string is longer than one character, its last character is
                        ' removed. The same trim is applied to DescargadoW7.
                        If Len(CaducidadT7) > 1 Then CaducidadT7 = Mid(CaducidadT7, 1, Len(CaducidadT7) - 1)
                        DescargadoW7 = Ultima_Modif(AppDrive + "\WSOFYS-7\ULTDESC.TXT")
                        If Len(DescargadoW7) > 1 Then DescargadoW7 = Mid(DescargadoW7, 1, Len(DescargadoW7) - 1)
                        Dim Mensaje, CadConfigW7, CadConfigZ7 As String
                        Dim Caducidad As Boolean = False
                        ' An update is offered only when Glo_MainEmpresa is empty, both dates read
                        ' as dates on their first 10 characters, and the downloaded zenvavik.EXE
                        ' is newer than the installed one.
                        If CaducidadW7 <> CaducidadZ7 And Glo_MainEmpresa = "" Then
                            If IsDate(Mid(CaducidadW7, 1, 10)) And IsDate(Mid(CaducidadZ7, 1, 10)) Then
                                ' Caducidad becomes True only when the downloaded executable's
                                ' date is strictly later than the installed one. Equal strings
                                ' never reach this test.
                                If CDate(CaducidadZ7) > CDate(CaducidadW7) Then Caducidad = True
                            End If
                        End If
                        If Caducidad = True Then
                            ' The two CONFIG.MDB dates only feed the message text; they do not
                            ' affect whether the update is offered.
                            CadConfigW7 = Ultima_Modif(AppDrive + "\WSOFYS-7\CONFIG.MDB")
                            CadConfigZ7 = Ultima_Modif(Glo_PathSinEmp & "ZACT7\WSOFYS-7\CONFIG.MDB")
                            Mensaje = "**************************************************************************  " _
                            & vbCrLf & "            HA SIDO DESCARGADA UNA ACTUALIZACIÓN DESDE INTERNET" _
                            & vbCr & vbCr & "La fecha actual de su programa es de :  " & CaducidadW7 _
                            & vbCr & "La fecha de la  nueva actualización es : " & CaducidadZ7 & vbCr _
                            & vbCr & vbCr & "La fecha actual del CONFIG es de : " & CadConfigW7 _
                            & vbCr & "La fecha del nuevo CONFIG es de : " & CadConfigZ7 & vbCr & vbCr & vbCr & vbCr _
                            & "**************************************************************************                     ¿DESEA ACTUALIZAR AHORA SU APLICACIÓN?" _
                            & vbCr & " " _
                            & vbCr & "      **** IMPORTANTE **** No deberá tener ninguna pantalla de Prinerex abierta" _
                            & vbCr & " " _
                            & vbCr & "***************************************************************************  "

                            ' On Yes, the batch gets the ZACT7 folder as its argument, and End
                            ' stops this process at once without closing forms. The message asks
                            ' that no other Prinerex window be open.
                            If vbYes = MsgBox(Mensaje, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo) Then
                                ' Shell starts servact7.bat maximized and does not wait for it.
                                ' The ZACT7 path is passed with a trailing backslash as the only
                                ' argument.
                                Shell(Glo_PathSinEmp & "zact7\servact7.bat " & Glo_PathSinEmp & "zact7\", AppWinStyle.MaximizedFocus)
                                End
                            End If
                        End If
                    End If
                End If
            ElseIf Glo_DesarrolloBraletro Then
                Dim caddesae, caddesaz As String
                ' The development branch compares the installed executable with the copy on a
                ' network share, not with the ZACT7 folder.
                caddesae = Ultima_Modif(AppDrive + "\WSOFYS-7\zenvavik.exe")
                caddesaz = Ultima_Modif("\\SERVIDOR.example\COMPARTIDO\ZACT7\zenvavik.EXE")

                ' The offer needs the two date strings to differ, a user name not starting with
                ' TAREAS, and Nada to return False for the shared date. Any difference counts,
                ' older or newer.
                If caddesae <> caddesaz And Mid(Glo_Usu, 1, 6) <> "TAREAS" And Nada(caddesaz) = False Then
                    Dim Mens3 As String
                    Mens3 = "DESARROLLO AVISO : Hay una versión actualizada del ZENVAVIK.EXE" _
                    & vbCr & vbCr & "La fecha actual de tu programa es de : " & caddesae _
                    & vbCr & "La fecha de la nueva versión es de      : " & caddesaz & vbCr _
                    & vbCr & "*** ¿DESEAS ACTUALIZARTE EL PROGRAMA AHORA? ***"
                    If vbYes = MsgBox(Mens3, MsgBoxStyle.YesNo) Then
                        ' On Yes, a fixed batch on the share is launched and End stops this
                        ' process at once.
                        Shell("\\SERVIDOR.example\COMPARTIDO\Mis documentos\UTIL\0ACT7BRALETRO.BAT", AppWinStyle.MaximizedFocus)
                        End
                    End If

                End If
            End If

            ' The maintenance reminders below all skip users whose name starts with TAREAS.
            If Mid(Glo_Usu, 1, 6) <> "TAREAS" Then
                '-------------------------------------------------------------------------------------------------
                'antes de acceder al sistema comprobamos cuantos dias hace que no hace un recálculo de existencias (si tiene AVIRECEXI con menos de 300)
                If Valor(Par("AVIRECEXI")) > 0 And Val(Par("AVIRECEXI")) < "300" Then
                    Dim ultrecalexi As String, Ds_Rec2 As DataSet
                    ' Rows are sorted by CODCTS descending, so row 0 is taken as the latest stock
                    ' recalculation logged in CTS.
                    Ds_Rec2 = Sel("SELECT TXTCTS,HORCTS FROM CTS WHERE ACCCTS = 'RECALC-EXIS' ORDER BY CODCTS DESC")
                    If Ds_Rec2.Tables(0).Rows.Count > 0 Then
                        ultrecalexi = Ds_Rec2.Tables(0).Rows(0)("TXTCTS")
                    Else
                        ' When no recalculation has been logged, this text goes into the help
                        ' message, but no date warning is shown since there is no row.
                        ultrecalexi = "No se ha hecho ningún recálculo"
                    End If
                    ' Men_Avi_Recexi is also appended to the negative-stock warning. It stays
                    ' empty there when this block did not run.
                    Men_Avi_Recexi = "El recálculo de existencias revisa todas las modificaciones manuales de los estados" & vbCr & "de documentos, los cambios manuales en los pendientes de servir, los borrados de " & vbCr & _
                    "albaranes y/o facturas, la incorporación de pedidos automáticos a través de ficheros" & vbCr & "externos, así como posibles fallos de actualización de tablas en tiempo real." & vbCr & _
                    "Si después de realizar el recálculo quiere regularizar su stock use Utilidades / Introd. y variación de existencias." & vbCr & vbCr & _
                    "Los parámetros del último recálculo fueron : " & vbCr & "             " & ultrecalexi & vbCr & vbCr & _
                    "*** Es ACONSEJABLE realizar un recálculo nuevamente desde Utilidades / Recálculo existencias ***"
                    If Ds_Rec2.Tables(0).Rows.Count > 0 Then
                        ' Only the first 10 characters of HORCTS are read as a date. If they do
                        ' not parse, no warning is given.
                        If IsDate(Mid(Ds_Rec2.Tables(0).Rows(0)("HORCTS"), 1, 10)) Then
                            Dim fecha_largreclex As Date = Mid(Ds_Rec2.Tables(0).Rows(0)("HORCTS"), 1, 10)
                            ' Adds AVIRECEXI days to the last run date. For example, with
                            ' AVIRECEXI = 30, a run 31 days ago gives a date before today and the
                            ' warning shows, while a run exactly 30 days ago gives today and it
                            ' does not.
                            fecha_largreclex = fecha_largreclex.Add(TimeSpan.FromDays(Par("AVIRECEXI")))
                            If fecha_largreclex < Date.Today Then
                                MsgBox("Hace más de " & Par("AVIRECEXI") & " días que no hace un recálculo de existencias." & vbCr & vbCr & Men_Avi_Recexi)
                            End If

                        End If
                    End If
                End If
                '-------------------------------------------------------------------------------------------------
                'antes de acceder al sistema comprobamos los items en negativo
                If Valor(Par("AVIEXINEG")) <> 100 Then

                    ' This block is skipped only when AVIEXINEG equals 100. The label text and
                    ' wait cursor are set first, and DoEvents lets the label repaint before the
                    ' two count queries.
                    Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & ". Comprobando stock."
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    Dim Cadena_SQL2 As String, Ds_Rec3 As DataSet
                    ' The total number of ARA rows for the warehouse Par("WAL") is the
                    ' denominator. The next query counts rows in that warehouse with a negative
                    ' PSCARA or PSPARA, or with ENTARA below SALARA.
                    Cadena_SQL2 = "SELECT COUNT(*) FROM ARA WHERE ALMARA = " & Par("WAL")
                    Ds_Rec = Sel(Cadena_SQL2)
                    Dim Cadena_SQL As String = "SELECT COUNT(*) FROM ARA WHERE (PSCARA < 0 OR PSPARA < 0 OR ENTARA < SALARA) AND ALMARA = " & Par("WAL")
                    Ds_Rec3 = Sel(Cadena_SQL)
                    ' Both counts must be above zero before dividing, so an empty warehouse never
                    ' divides by zero.
                    If Ds_Rec.Tables.Count > 0 Then
                        If Valor(Ds_Rec.Tables(0).Rows(0).Item(0)) > 0 And Valor(Ds_Rec3.Tables(0).Rows(0).Item(0)) > 0 Then
                            ' The share of rows is worked out as a percentage. For example, 60
                            ' flagged rows out of 1000 give 6, which warns when AVIEXINEG is 5 but
                            ' not when it is 6.
                            If CDbl(100 * (Ds_Rec3.Tables(0).Rows(0).Item(0) / Ds_Rec.Tables(0).Rows(0).Item(0))) > Par("AVIEXINEG") Then
                                Dim Men_Avi_ExiNeg As String = "Tiene más del " & Par("AVIEXINEG") & "% de sus artículos con valores negativos en pendientes de servir y existencias" & vbCr & vbCr & _
                                Men_Avi_Recexi
                                MsgBox(Men_Avi_ExiNeg)
                            End If
                        End If
                    End If
                End If
                '-------------------------------------------------------------------------------------------------
                'antes de acceder al sistema comprobamos cuantos dias hace que no hace un recálculo de saldos (si tiene AVIRECSYS con menos de 300)
                If Par("AVIRECSYS") > 0 And Val(Par("AVIRECSYS")) < "300" Then
                    ' The balance reminder follows the same steps as the stock one, with
                    ' 'RECALC-SALDOS' entries and the AVIRECSYS limit. Nothing is shown when no
                    ' entry is logged.
                    Dim Ds_Rec2 As DataSet = Sel("SELECT TXTCTS,HORCTS FROM CTS WHERE ACCCTS = 'RECALC-SALDOS' ORDER BY CODCTS DESC")
                    If Ds_Rec2.Tables(0).Rows.Count > 0 Then
                        If IsDate(Mid(Ds_Rec2.Tables(0).Rows(0)("HORCTS"), 1, 10)) Then
                            Dim fecha_largreclex As Date = Mid(Ds_Rec2.Tables(0).Rows(0)("HORCTS"), 1, 10)
                            ' The warning shows once the last balance run plus AVIRECSYS days
                            ' falls before today.
                            fecha_largreclex = fecha_largreclex.Add(TimeSpan.FromDays(Par("AVIRECSYS")))
                            If fecha_largreclex < Date.Today Then
                                Dim Men_Avi_Reclsysa As String = "Hace más de " & Par("AVIRECSYS") & " días que no hace un recálculo de saldos." & vbCr & vbCr & _
                                "El recálculo de saldos revisa todo el diario contable y reconstruye los mayores" & vbCr & _
                                "Los parámetros del último recálculo fueron : " & vbCr & "             " & Ds_Rec2.Tables(0).Rows(0)("TXTCTS") & vbCr _
                                & "*** Es ACONSEJABLE realizar un recálculo activando la S de Recalcula Saldos desde cualquier listado de balance ***"
                                MsgBox(Men_Avi_Reclsysa)
                            End If
                        End If
                    End If
                End If
                '----------------------------------------------------------------------------------------------------------------
                'antes de acceder al sistema comprobamos cuantos dias hace que no hace un recálculo económico (si tiene AVIRECECO con menos de 300)
                If Par("AVIRECECO") > 0 And Val(Par("AVIRECECO")) < "300" Then
                    ' The economic reminder follows the same pattern, using 'RECALC-ECO' entries
                    ' and the AVIRECECO day limit.
                    Dim Ds_Rec2 As DataSet = Sel("SELECT TXTCTS,HORCTS FROM CTS WHERE ACCCTS = 'RECALC-ECO' ORDER BY CODCTS DESC")
                    If Ds_Rec2.Tables(0).Rows.Count > 0 Then
                        If IsDate(Mid(Ds_Rec2.Tables(0).Rows(0)("HORCTS"), 1, 10)) Then
                            Dim fecha_largreclex As Date = Mid(Ds_Rec2.Tables(0).Rows(0)("HORCTS"), 1, 10)
                            ' The warning shows when the last economic run plus AVIRECECO days is
                            ' earlier than today.
                            fecha_largreclex = fecha_largreclex.Add(TimeSpan.FromDays(Par("AVIRECECO")))
                            If fecha_largreclex < Date.Today Then
                                Dim Men_Avi_Recleco As String = "Hace más de " & Par("AVIRECECO") & " días que no hace un recálculo de datos económicos." _
                                & vbCr & vbCr & "El recálculo de datos económicos suma todos los documentos para llenar las pestañas de compras y ventas por meses" _
                                & vbCr & "y algunos campos acumulativos de las pantallade de artículos, clientes y proveedores. Los datos del último recálculo fueron : " _
                                & vbCr & "             " & Ds_Rec2.Tables(0).Rows(0)("TXTCTS") & vbCr _
                                & "*** Es ACONSEJABLE realizar un recálculo desde el menú Utilidades / Recalcula datos económicos ***"
                                MsgBox(Men_Avi_Recleco)
                            End If
                        End If
                    End If
                End If


                '----------------------------------------------------------------------------------------------------------------
                'antes de acceder al sistema comprobamos cuantos dias hace que no hace una comprobación de base de datos (si tiene AVICOMPRO con menos de 300)
                If Par("AVICOMPRO") > 0 And Val(Par("AVICOMPRO")) < "300" Then
                    ' The database-check reminder reads the latest 'COMPROBACION' entry and uses
                    ' AVICOMPRO as its day limit.
                    Dim Ds_Rec2 As DataSet = Sel("SELECT TXTCTS,HORCTS FROM CTS WHERE ACCCTS = 'COMPROBACION' ORDER BY CODCTS DESC")
                    If Ds_Rec2.Tables(0).Rows.Count > 0 Then
                        If IsDate(Mid(Ds_Rec2.Tables(0).Rows(0)("HORCTS"), 1, 10)) Then
                            Dim fecha_largreclex As Date = Mid(Ds_Rec2.Tables(0).Rows(0)("HORCTS"), 1, 10)
                            ' The warning shows when the last check date plus AVICOMPRO days is
                            ' before today. This message, unlike the others, does not show the
                            ' TXTCTS text.
                            fecha_largreclex = fecha_largreclex.Add(TimeSpan.FromDays(Par("AVICOMPRO")))
                            If fecha_largreclex < Date.Today Then
                                Dim Men_Avi_Recleco As String = "Hace más de " & Par("AVICOMPRO") & " días que no hace una comprobación de base de datos." _
                                & vbCr & vbCr & "Esta comprobación hace una revisión general de sus datos y obtiene un informe con las incidencias encontradas." _
                                & vbCr & vbCr _
                                & "*** Es ACONSEJABLE realizar una comprobación de base de datos desde la pestaña Administrador ***"
                                MsgBox(Men_Avi_Recleco)
                            End If
                        End If
                    End If
                End If
            End If


        End If


    End Sub


End Class
