' Imports sales tickets from the active scales whose model code starts with K or L. For each scale
' it can first append fixed command records to TX.TXT in the exchange folder. It then backs up and
' reads RX.TXT, turning matching records into ticket headers (CAC) and ticket lines (DAC). A
' record with "00" at position 20 opens a new header, and every matching record supplies
' fixed-width article entries. The open header lives in CAC and its key in the Glo_TIC_*
' variables, so a ticket is only totalled, and settled from its receivable, when the next header
' arrives or the file ends.
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Windows.Forms

Partial Module Dibal

    ''' <summary>
    ''' IdPantalla picks the form whose Msg1/Msg2 labels show progress. Borra_Totales = "S" makes
    ''' each scale first receive the command records in TX.TXT. Fecha_Balanzas and Hora_Balanzas are
    ''' only used in those commands for K models.
    ''' </summary>
    Public Sub Dibal_Recoger_Serie_KL_Tickets(IdPantalla As Short, Borra_Totales As String, Fecha_Balanzas As String, Hora_Balanzas As String)
        Dim Err_Mensaje As String = ""
        Dim Err_Campos As String = ""
        Dim FRecCob As Short

        Dim CAC As DataRow
        Dim LAC As DataRow
        Dim No_Existe As Boolean, CLI As DataRow
        Dim CAC_Ds As DataSet
        Dim CLI_Ds As DataSet
        Dim COB_Ds As DataSet
        Dim CAR_Ds As DataSet
        Dim CAJM_Ds As DataSet
        Dim Art_Ds As DataSet
        Dim Err_i As Integer
        Dim Err_j As Integer
        Dim Err_k As Integer
        Dim SQL As String
        Dim Campos As String
        Dim Resumen As String
        Dim Dato2_Kgs As String
        Dim Dato3_Unitarios As Double
        Dim Nuevo_Ticket As Boolean
        Dim Lin_i As Integer
        Dim Tic_Hora As Double
        Dim Caja As String
        Dim CajM_Banca As String
        Dim Glo_TIC_DOC As String
        Dim Glo_TIC_TIP As String
        Dim Glo_TIC_NUM As String
        Dim Cliente As String = ""
        Dim Fecha_Bal As String

        Dim Linea As String
        Dim fic_ok As String
        Dim Num_Ticket_Dibal_KL As String
        Dim Recibidos As Integer

        ' CAC starts as Nothing so the continuation-line test below can tell that no header has
        ' been built yet.
        CAC = Nothing
        ' The module-level copy is what the progress message in the header code uses.
        Loc_IdPantalla = IdPantalla
        Dim Tabla As String
        Num_Ticket_Dibal_KL = ""

        Dim SQL1 As String, Ds1 As DataSet

        ' Only active scales whose model begins with K or L are processed; with none, the routine
        ' stops before touching any file.
        SQL1 = "SELECT * FROM BAL WHERE ACTBAL = 'S' AND (MODBAL LIKE 'K%' OR MODBAL LIKE 'L%')"
        Ds1 = Datos.Sel(SQL1, "", "", False, False, "", "", False)
        If Ds1.Tables(0).Rows.Count = 0 Then
            MsgBox("No hay balanzas definidas o están desactivadas")
            Exit Sub
        End If
        Forms(IdPantalla).Panta.Msg1.Text = "Buscando balanzas..."
        Forms(IdPantalla).Panta.Msg2.Text = "Recibiendo datos..."
        System.Windows.Forms.Application.DoEvents()
        Cursor.Current = Cursors.WaitCursor

        Informe("RECEPCIÓN DE DATOS DE BALANZAS", True, True)

        ' This local DIBAL folder receives the timestamped backup copies of RX.TXT made further
        ' down.
        If Not Existe_dir(Glo_Path & "DIBAL", False) Then MkDir(Glo_Path & "DIBAL")
        Dim DIBAL_Dir As String
        ' In development the exchange folder is fixed; otherwise it comes from the DIBALDIR
        ' parameter. TX.TXT and RX.TXT are both looked up there.
        If Glo_Desarrollo Then
            DIBAL_Dir = "C:\SOFYSDAT\COMBINAR"
        Else
            DIBAL_Dir = Par("DIBALDIR")
        End If

        For Each regBAL As DataRow In Ds1.Tables(0).Rows
            QuitarNulos(regBAL, True, False, "")
            If Borra_Totales = "S" Then
                Try
                    ' File number 1 is shared by TX.TXT and RX.TXT, so every FileOpen below must
                    ' be matched by a FileClose before the next one. Append mode adds to whatever
                    ' the folder already holds.
                    FileOpen(1, DIBAL_Dir & "\TX.TXT", OpenMode.Append)
                Catch ex As Exception
                    ' On a failed open, the code runs empty nested loops as a pause and then makes
                    ' exactly one more attempt. A second failure aborts the whole run, including
                    ' any scales not yet processed.
                    For Err_i = 1 To 10000
                        For Err_j = 1 To 10000
                            For Err_k = 1 To 10
                            Next Err_k
                        Next Err_j
                    Next Err_i
                    Try
                        FileOpen(1, DIBAL_Dir & "\TX.TXT", OpenMode.Append)
                    Catch ex2 As Exception
                        MsgBox("AVISO IMPORTANTE. No se puede abrir el fichero " & DIBAL_Dir & "\TX.TXT")
                        Exit Sub
                    End Try
                End Try

                ' The first letter of MODBAL chooses a fixed block of command records. Any other
                ' letter closes the file and aborts the run.
                Select Case Mid$(CStr(regBAL("MODBAL")), 1, 1)
                    Case "K"
                        ' The date is formatted as yymmdd. It is followed by the time formatted
                        ' with pattern 00.00 with any comma removed, and the result is embedded in
                        ' the K header records.
                        Fecha_Bal = formato(CDate(Fecha_Balanzas), "yymmdd", 0) & Replace(formato(Valor(Hora_Balanzas), "00.00", 0), ",", "")

                        PrintLine(1, "002100" & Fecha_Bal & "000000102100000000000000010000000000000000000000000000               00100000000                                  ")
                        PrintLine(1, "00KB001056606056424314274460000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00KB001156606056424314272543430000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00KB000256600000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")

                        PrintLine(1, "002100" & Fecha_Bal & "000000102100000000000000010000000000000000000000000000               00100000000                                  ")
                        PrintLine(1, "00LO001000001000002000003000004000005000006000007000008001601001602001603001604001605001606001607001608001609001610001611001612000")
                        PrintLine(1, "00KB002056606056571214574045095757575742606056600000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00310000001ROSA                      000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00KB002056606056571214574045245757575743606056600000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00310000002CARMEN                    000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00KB002056606056571214574045395757575744606056600000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00310000003JL                        000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00KB002056606056571214574045545757575727606056600000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00310000004PAZ                       000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00KB002056606056571214574045105757575728606056600000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00310000005FERNANDO                  000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")

                    Case "L"
                        PrintLine(1, "00P000INI2000001257250000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00KB000664492159596100000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00KB000663010101016100000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")
                        PrintLine(1, "00P000FIN2000001257250000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000")

                    Case Else
                        MsgBox("AVISO IMPORTANTE. Balanza " & regBAL("CODBAL") & " Modelo " & regBAL("MODBAL") & " no contemplado")
                        FileClose(1)
                        Exit Sub
                End Select
                ' The file is closed before the pause so the command records are on disk while the
                ' code waits.
                FileClose(1)
                ' This pause runs five times as many iterations as the retry pauses before RX.TXT
                ' is checked.
                For Err_i = 1 To 10000
                    For Err_j = 1 To 10000
                        For Err_k = 1 To 50
                        Next Err_k
                    Next Err_j
                Next Err_i
            End If
            ' RX.TXT has to exist in the exchange folder. The message tells the user to start the
            ' external exchange program, and the run stops.
            If Not Existe_fic(DIBAL_Dir & "\RX.TXT", False) Then
                MsgBox("AVISO IMPORTANTE. No existe el fichero " & DIBAL_Dir & "\RX.TXT" & vbCrLf & vbCrLf & "Debe arrancar DIBALCOM")
                Exit Sub
            End If

            ' The loop only runs while RX.TXT exists and is not empty. It copies the file to a
            ' backup named with today's date and the current time, and leaves once the copy
            ' exists. If the user asks to retry, the copy is made again under a newly computed
            ' name. If the user declines, the run ends without importing anything.
            Do While Existe_fic(DIBAL_Dir & "\RX.TXT", False) AndAlso My.Computer.FileSystem.GetFileInfo(DIBAL_Dir & "\RX.TXT").Length <> 0
                fic_ok = Glo_Path & "DIBAL\PROCESADO_" & formato(Date.Today, "yyyymmdd", 0) & Replace(formato(Hora(), "00.00", 0), ",", "")
                FileCopy(DIBAL_Dir & "\RX.TXT", fic_ok)
                If Not Existe_fic(fic_ok, True) Then
                    If MsgBoxResult.Yes = MsgBox("No ha podido crear el fichero de copia " & fic_ok & vbCrLf & "¿Desea volver a intentar el proceso?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) Then Continue Do
                    MsgBox("No se recogerán los tickets")
                    Exit Sub
                Else
                    Exit Do
                End If
            Loop
            ' RX.TXT is opened for reading with the same pause-and-retry-once pattern used for
            ' TX.TXT.
            Try
                FileOpen(1, DIBAL_Dir & "\RX.TXT", OpenMode.Input)
            Catch ex As Exception
                For Err_i = 1 To 10000
                    For Err_j = 1 To 10000
                        For Err_k = 1 To 10
                        Next Err_k
                    Next Err_j
                Next Err_i
                Try
                    FileOpen(1, DIBAL_Dir & "\RX.TXT", OpenMode.Input)
                Catch ex2 As Exception
                    MsgBox("AVISO IMPORTANTE. No se puede abrir el fichero " & DIBAL_Dir & "\RX.TXT")
                    Exit Sub
                End Try
            End Try

            ' The Finally block closes RX.TXT however the read loop ends.
            Try
            Forms(IdPantalla).Panta.Msg1.Text = "Balanza " & regBAL("DESBAL")
            System.Windows.Forms.Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            Informe("*** BALANZA: " & regBAL("DESBAL") & " ***", False, True)

            ' Per-scale state is reset here. Caja stays "0" for the whole routine, so the
            ' cash-register lookups below always use code 0.
            Resumen = ""
            Glo_TIC_DOC = ""
            Glo_TIC_TIP = ""
            Glo_TIC_NUM = ""
            Caja = "0"

            Tic_Hora = 0
            Lin_i = 0
            Nuevo_Ticket = False
            Recibidos = 0
            Do Until EOF(1)
                Linea = LineInput(1)
                ' The record type is decided by the model letter alone: K scales use "78" and L
                ' scales use "LA", so every line of this file is checked against the same value.
                Select Case Mid$(CStr(regBAL("MODBAL")), 1, 1)
                    Case "K"
                        Tabla = "78"
                    Case "L"
                        Tabla = "LA"
                    Case Else
                        MsgBox("AVISO IMPORTANTE. Balanza " & regBAL("CODBAL") & " Modelo " & regBAL("MODBAL") & " no contemplado")
                        FileClose(1)
                        Exit Sub
                End Select

                ' Only lines whose characters 3-4 equal that type are used. Any other line clears
                ' both flags, so the lines after it add no detail until a new header arrives.
                If Mid$(Linea, 3, 2) = Tabla Then
                    Num_Ticket_Dibal_KL = "TIC"
                    ' A "78" line without "A" at position 7 is a continuation of the current
                    ' ticket. It is only used when a header with a number is already open;
                    ' otherwise it is skipped.
                    If Tabla = "78" And Mid$(Linea, 7, 1) <> "A" Then
                        If CAC IsNot Nothing AndAlso Not Nada(CAC("NUMCAC"), True) Then
                            ' Prepending 20 spaces shifts the line so its entries sit at the same
                            ' offsets as in a header line. Entry 0 then reads its article from
                            ' original positions 7-11, which are now 27-31.
                            Linea = Space(20) & Linea
                            GoTo Lineas_Detalle
                        Else
                            Continue Do
                        End If
                    Else
                        Num_Ticket_Dibal_KL = "TIC"
                        ' On a header line the customer is taken from the line and kept in Cliente
                        ' for the header built below. The employee call's result is not used here.
                        Cliente = Cliente_Dibal_KL(Tabla, Linea)
                        Empleado_Dibal_KL(Tabla, Linea)
                    End If
                Else
                    Num_Ticket_Dibal_KL = ""
                    Nuevo_Ticket = False
                End If

                If Num_Ticket_Dibal_KL = "TIC" Then
                    'Lineas de detalle
                    If Mid$(Linea, 20, 2) = "00" Then
                        'Nuevo ticket
                        If Glo_TIC_NUM <> "" Then
                            'GRABAR CREDITOS
                            Lin_i = 0
                            ' Before a new header starts, the previous ticket is totalled. A "TI"
                            ' ticket with no collection (COB) but with a receivable (CAR) then
                            ' gets a collection for the receivable's amount. It goes to the
                            ' register's bank code, or to "C" when that code is empty.
                            Actualiza_Totales_Doc("E", Glo_TIC_DOC, Glo_TIC_TIP, Glo_TIC_NUM, -1, False, True)
                            If Mid$(Glo_TIC_DOC, 1, 2) = "TI" Then
                                SQL = "SELECT * FROM COB WHERE DOCCOB = '" & Replace(Glo_TIC_DOC, "'", "''") & "' AND TIPCOB = '" & Replace(Glo_TIC_TIP, "'", "''") & "' AND CDCCOB = " & CLng(Glo_TIC_NUM)
                                COB_Ds = Datos.Sel(SQL, "", "", False, False, "", "", False)
                                If COB_Ds.Tables(0).Rows.Count = 0 Then
                                    SQL = "SELECT * FROM CAR WHERE DOCCAR = '" & Replace(Glo_TIC_DOC, "'", "''") & "' AND TIPCAR = '" & Replace(Glo_TIC_TIP, "'", "''") & "' AND CDCCAR = " & CLng(Glo_TIC_NUM)
                                    CAR_Ds = Datos.Sel(SQL, "", "", False, False, "", "", False)
                                    If CAR_Ds.Tables(0).Rows.Count > 0 Then
                                        CajM_Banca = "C"
                                        SQL = "SELECT * FROM CAJM WHERE CODCAJM = " & Caja
                                        CAJM_Ds = Datos.Sel(SQL, "", "", False, False, "", "", False)
                                        If CAJM_Ds.Tables(0).Rows.Count > 0 AndAlso Not Nada(CAJM_Ds.Tables(0).Rows(0)("BCOCAJM"), False) Then CajM_Banca = CAJM_Ds.Tables(0).Rows(0)("BCOCAJM")
                                        Nuevo_Cob_Pag("COB", Glo_TIC_DOC, Glo_TIC_TIP, Glo_TIC_NUM, "1", CAR_Ds.Tables(0).Rows(0)("CLICAR"), CAR_Ds.Tables(0).Rows(0)("FECCAR"), CAR_Ds.Tables(0).Rows(0)("IMPCAR"), CajM_Banca, CAR_Ds.Tables(0).Rows(0)("AGECAR"), Cadena(CAR_Ds.Tables(0).Rows(0)("JUSCAR")), "", 0, Cadena(CAR_Ds.Tables(0).Rows(0)("FEVCAR")), "1", "", FRecCob, Err_Mensaje, Err_Campos, 0, 0, 0, CInt(Caja), Tic_Hora)
                                    End If
                                End If
                            End If
                            Nuevo_Ticket = False
                        End If
                        ' The new header's document is "TI" plus the year read from the line, with
                        ' type "0". NRECAC holds the value from Fecha_Ticket_Dibal_KL and serves
                        ' as the duplicate key.
                        CAC = Datos.New_row("CAC")
                        CAC("DOCCAC") = "TI" & Año_Ticket_Dibal_KL(Tabla, Linea)
                        CAC("TIPCAC") = "0"
                        CAC("NRECAC") = Fecha_Ticket_Dibal_KL(Tabla, Linea)

                        ' If a header with the same NRECAC is already stored, this record is
                        ' skipped. That is what keeps a re-read RX.TXT from creating the same
                        ' ticket twice.
                        SQL = "SELECT DOCCAC, TIPCAC, NUMCAC FROM CAC WHERE NRECAC = '" & Replace(CAC("NRECAC") & "", "'", "''") & "'"
                        CAC_Ds = Datos.Sel(SQL, "", "", False, False, "", "", False)
                        If CAC_Ds.Tables(0).Rows.Count > 0 Then
                            Continue Do
                        End If

                        ' The ticket number comes from the per-day counter in the line and is
                        ' stored as status P with tax mode I.
                        CAC("NUMCAC") = Numero_Ticket_PorDia_Dibal_KL(Tabla, Linea)
                        CAC("ESTCAC") = "P"
                        CAC("IVACAC") = "I"
                        CAC("EMPCAC") = Empleado_Dibal_KL(Tabla, Linea)
                        CAC("CLICAC") = Cliente
                        ' A ticket without a customer is charged to customer 9998. For example, a
                        ' customer field read as 0 becomes 9998.
                        If CAC("CLICAC") = 0 Then CAC("CLICAC") = 9998

                        ' If the customer does not exist, one is created from the file defaults
                        ' with payment method 11 and a placeholder tax id. It is read back
                        ' afterwards so the lookups below always find a row.
                        CLI_Ds = Datos.Get_Cli(No_Existe, CStr(CAC("CLICAC")), "*", False)
                        If No_Existe Then
                            CLI = Datos.New_row("CLI")
                            CLI = Valores_Defecto_Fic(CLI)
                            CLI("CODCLI") = CAC("CLICAC")
                            CLI("NOMCLI") = "CLIENTE DE BALANZA"
                            CLI("CIFCLI") = "....."
                            CLI("IVACLI") = "I"
                            CLI("FPACLI") = 11
                            Crea_Cli(CLI)
                            CLI_Ds = Datos.Get_Cli(No_Existe, CStr(CAC("CLICAC")), "*", False)
                        End If

                        CAC_Ds = Datos.Get_Fpa(No_Existe, CStr(CLI_Ds.Tables(0).Rows(0)("FPACLI")), "*", False)
                        ' The header stays a "TI" ticket only when the customer pays with method
                        ' 11 or the method has an account in CUEFPA. Otherwise it becomes an "ALB"
                        ' document. For example, method 5 with an empty CUEFPA gives "ALB".
                        If Not (CLI_Ds.Tables(0).Rows(0)("FPACLI") = 11 Or Not Nada(CAC_Ds.Tables(0).Rows(0)("CUEFPA"), False)) Then
                            CAC("DOCCAC") = "ALB"
                            CAC("SRECAC") = "ALB"
                        End If

                        CAC("AGECAC") = CLI_Ds.Tables(0).Rows(0)("AGECLI")
                        CAC("DIECAC") = CLI_Ds.Tables(0).Rows(0)("DIXCLI")
                        CAC("FPACAC") = CLI_Ds.Tables(0).Rows(0)("FPACLI")
                        CAC("REQCAC") = CLI_Ds.Tables(0).Rows(0)("REQCLI")

                        CAC("FECCAC") = Fecha_Dibal_KL(Tabla, Linea)
                        CAC("HORCAC") = Hora_Dibal_KL(Tabla, Linea)

                        ' The header's key and time are remembered here so the ticket can be
                        ' closed when the next header arrives or after the last line.
                        Glo_TIC_DOC = CAC("DOCCAC")
                        Glo_TIC_TIP = CAC("TIPCAC")
                        Glo_TIC_NUM = CAC("NUMCAC")
                        Tic_Hora = CAC("HORCAC")

                        QuitarNulos(CAC, True, False, "")
                        Datos.Graba("CAC", CAC, "", "", False, "", "", "", "", "")
                        Nuevo_Ticket = True
                        Forms(CInt(Loc_IdPantalla)).Panta.Msg2.Text = "Creando ticket ..." & CAC("NUMCAC")
                        System.Windows.Forms.Application.DoEvents()
                        Cursor.Current = Cursors.WaitCursor

                        ' Recibidos counts headers created, not lines, and feeds the summary
                        ' stored on the scale.
                        Recibidos += 1
                    End If

                    If Nuevo_Ticket Then
Lineas_Detalle:
                        Dim LAC_i As Short
                        ' A "78" record holds six entries (0 to 5), each 20 characters wide. An
                        ' "LA" record holds four entries (0 to 3), each 21 characters wide.
                        If Tabla = "78" Then
                            LAC_i = 5
                        Else
                            LAC_i = 3
                        End If

                        For i As Short = 0 To LAC_i
                            LAC = Datos.New_row("DAC")
                            LAC("DOCDAC") = CAC("DOCCAC")
                            LAC("TIPDAC") = CAC("TIPCAC")
                            LAC("CDCDAC") = CAC("NUMCAC")
                            ' Line numbers grow by 10 per entry. An empty entry takes its 10 back
                            ' so the numbering has no gaps, and Lin_i restarts at 0 when a ticket
                            ' is closed.
                            Lin_i = Lin_i + 10
                            LAC("LINDAC") = Lin_i
                            If Tabla = "78" Then
                                ' The article field is 5 characters at 27+20i for "78" and 6
                                ' characters at 37+21i for "LA". For i = 1 that is position 47 and
                                ' position 58. A value of 0 marks an unused entry.
                                Dato2_Kgs = Mid$(Linea, 27 + (i * 20), 5)
                            Else
                                Dato2_Kgs = Mid$(Linea, 37 + (i * 21), 6)
                            End If
                            If Valor(Dato2_Kgs) = 0 Then
                                Lin_i = Lin_i - 10
                            Else
                                Campos = "CODART, DESART, GLOART, UPCART, KOUART, TE1ART"
                                Art_Ds = Lee_Art_Dibal(Tabla, Dato2_Kgs, Campos)
                                ' An unknown article is reported, and its description says so. The
                                ' line then uses the row for article code "-".
                                If Art_Ds.Tables(0).Rows.Count = 0 Then
                                    Informe("ARTÍCULO " & Dato2_Kgs & " NO EXISTE", False, True)
                                    LAC("DESDAC") = "ARTÍCULO " & Dato2_Kgs & " NO EXISTE"
                                    Dato2_Kgs = "-"
                                    SQL = "SELECT " & Campos & " FROM ART WHERE CODART = '" & Dato2_Kgs & "'"
                                    Art_Ds = Datos.Sel(SQL, "", "", False, False, "", "", False)
                                Else
                                    LAC("DESDAC") = Art_Ds.Tables(0).Rows(0)("DESART")
                                End If
                                LAC("CODDAC") = Art_Ds.Tables(0).Rows(0)("CODART")
                                If Tabla = "78" Then
                                    ' Amounts are scaled by the scale's DECBAL decimals. With
                                    ' DECBAL 2, a field of "0001250" gives 12.5.
                                    Dato3_Unitarios = Mid$(Linea, 39 + (i * 20), 7) / 10 ^ regBAL("DECBAL")
                                Else
                                    Dato3_Unitarios = Mid$(Linea, 48 + (i * 21), 10) / 10 ^ regBAL("DECBAL")
                                End If

                                ' Articles sold by weight (KOUART "K") store the weight, scaled by
                                ' DECBAL, and the price is amount divided by weight. For example,
                                ' 12.5 over a weight field of "000250" (2.5) gives 5 before
                                ' Valor_00. Other articles store an unscaled count, and the price
                                ' is amount divided by count. A zero weight or count leaves the
                                ' price unset.
                                If Art_Ds.Tables(0).Rows(0)("KOUART") = "K" Then
                                    LAC("KOUDAC") = "K"
                                    If Tabla = "78" Then
                                        LAC("PESDAC") = Mid$(Linea, 32 + (i * 20), 6) / 10 ^ regBAL("DECBAL")
                                    Else
                                        LAC("PESDAC") = Mid$(Linea, 43 + (i * 21), 5) / 10 ^ regBAL("DECBAL")
                                    End If
                                    If Valor(LAC("PESDAC")) <> 0 Then LAC("PREDAC") = Valor_00(Dato3_Unitarios / LAC("PESDAC"))
                                Else
                                    LAC("KOUDAC") = "U"
                                    If Tabla = "78" Then
                                        LAC("CANDAC") = Mid$(Linea, 32 + (i * 20), 6)
                                    Else
                                        LAC("CANDAC") = Mid$(Linea, 43 + (i * 21), 5)
                                    End If
                                    If Valor(LAC("CANDAC")) <> 0 Then LAC("PREDAC") = Valor_00(Dato3_Unitarios / LAC("CANDAC"))
                                End If
                                LAC("UPCDAC") = Art_Ds.Tables(0).Rows(0)("UPCART")
                                LAC("ALMDAC") = regBAL("ALMBAL")
                                ' On "78" records a "1" at 38+20i marks a return. Amount, quantity
                                ' and weight turn negative, while the price computed above from
                                ' the positive values stays positive.
                                If Tabla = "78" AndAlso Mid$(Linea, 38 + (i * 20), 1) = "1" Then
                                    Dato3_Unitarios = -Dato3_Unitarios
                                    LAC("CANDAC") = -LAC("CANDAC")
                                    LAC("PESDAC") = -LAC("PESDAC")
                                End If
                                'Si la cantidad es negativa hay que cambiarle el signo al importe

                                If Not Datos.Existe_Ara(LAC("CODDAC"), LAC("ALMDAC"), LAC("LOTDAC")) Then
                                    Datos.Crea_Ara(LAC("CODDAC"), LAC("ALMDAC"), LAC("LOTDAC"))
                                End If
                                QuitarNulos(LAC, True, False, "")
                                ' An article code starting with 9, other than 9999, names a
                                ' customer in its characters 2-4. For example, "90125" gives
                                ' customer "012". A missing customer is created under the
                                ' article's description, but a code of 0 falls back to customer
                                ' 9998. The header is then saved again with that customer and
                                ' payment method.
                                If Mid$(LAC("CODDAC"), 1, 1) = "9" And Mid$(LAC("CODDAC"), 1, 4) <> "9999" Then
                                    CLI_Ds = Datos.Get_Cli(No_Existe, Mid$(LAC("CODDAC"), 2, 3), "*", False)
                                    If No_Existe Then
                                        CLI = Datos.New_row("CLI")
                                        CLI = Valores_Defecto_Fic(CLI)
                                        CLI("CODCLI") = Mid$(LAC("CODDAC"), 2, 3)
                                        CLI("FPACLI") = 11
                                        CLI("NOMCLI") = Art_Ds.Tables(0).Rows(0)("DESART")
                                        If CLI("CODCLI") <> 0 Then
                                            Crea_Cli(CLI)
                                            CLI_Ds = Datos.Get_Cli(No_Existe, Mid$(LAC("CODDAC"), 2, 3), "*", False)
                                        Else
                                            CLI_Ds = Datos.Get_Cli(No_Existe, CStr(9998), "*", False)
                                        End If
                                    End If
                                    CAC("CLICAC") = CLI_Ds.Tables(0).Rows(0)("CODCLI")
                                    CAC("FPACAC") = CLI_Ds.Tables(0).Rows(0)("FPACLI")
                                    Datos.Graba("CAC", CAC, "S", "", False, "", "", "", "", "")
                                End If

                                ' The line total comes from Total_Linea with the quantity, weight
                                ' and price set above, and it is computed only just before the
                                ' line is saved.
                                LAC("TOTDAC") = Total_Linea(LAC, "DAC", 2)
                                Datos.Graba("DAC", LAC, "", "", False, "", "", "", "", "")
                            End If
                        Next i
                    End If
                End If

            Loop
            Finally
            FileClose(1)
            End Try
            ' The last ticket of the file has no following header, so it is closed here in the
            ' same way as at the start of a new ticket.
            If Glo_TIC_NUM <> "" Then
                'GRABAR CREDITOS
                Actualiza_Totales_Doc("E", Glo_TIC_DOC, Glo_TIC_TIP, Glo_TIC_NUM, -1, False, True)
                If Mid$(Glo_TIC_DOC, 1, 2) = "TI" Then
                    SQL = "SELECT * FROM COB WHERE DOCCOB = '" & Replace(Glo_TIC_DOC, "'", "''") & "' AND TIPCOB = '" & Replace(Glo_TIC_TIP, "'", "''") & "' AND CDCCOB = " & CLng(Glo_TIC_NUM)
                    COB_Ds = Datos.Sel(SQL, "", "", False, False, "", "", False)
                    If COB_Ds.Tables(0).Rows.Count = 0 Then
                        SQL = "SELECT * FROM CAR WHERE DOCCAR = '" & Replace(Glo_TIC_DOC, "'", "''") & "' AND TIPCAR = '" & Replace(Glo_TIC_TIP, "'", "''") & "' AND CDCCAR = " & CLng(Glo_TIC_NUM)
                        CAR_Ds = Datos.Sel(SQL, "", "", False, False, "", "", False)
                        If CAR_Ds.Tables(0).Rows.Count > 0 Then
                            CajM_Banca = "C"
                            SQL = "SELECT * FROM CAJM WHERE CODCAJM = " & Caja
                            CAJM_Ds = Datos.Sel(SQL, "", "", False, False, "", "", False)
                            If CAJM_Ds.Tables(0).Rows.Count > 0 AndAlso Not Nada(CAJM_Ds.Tables(0).Rows(0)("BCOCAJM"), False) Then CajM_Banca = CAJM_Ds.Tables(0).Rows(0)("BCOCAJM")
                            Nuevo_Cob_Pag("COB", Glo_TIC_DOC, Glo_TIC_TIP, Glo_TIC_NUM, "1", CAR_Ds.Tables(0).Rows(0)("CLICAR"), CAR_Ds.Tables(0).Rows(0)("FECCAR"), CAR_Ds.Tables(0).Rows(0)("IMPCAR"), CajM_Banca, CAR_Ds.Tables(0).Rows(0)("AGECAR"), Cadena(CAR_Ds.Tables(0).Rows(0)("JUSCAR")), "", 0, Cadena(CAR_Ds.Tables(0).Rows(0)("FEVCAR")), "1", "", FRecCob, Err_Mensaje, Err_Campos, 0, 0, 0, CInt(Caja), Tic_Hora)
                        End If
                    End If
                End If
            End If
            Resumen = Resumen & "Recibidos " & CStr(Recibidos) & " tickets / operaciones" & vbCrLf

            Informe("Recibidos " & CStr(Recibidos) & " tickets / operaciones", False, True)
            Informe("", False, True)
            ' The scale row records the date, time and summary of this reception and is saved back
            ' to BAL.
            regBAL("FURBAL") = Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
            regBAL("HURBAL") = Hora()
            regBAL("DURBAL") = Resumen
            Datos.Graba("BAL", regBAL, "S", "", False, "", "", "", "", "")
            Informe(vbCrLf, False, True)
            ' Opening RX.TXT for output empties it, so the same data is not read again. If the
            ' open fails there is only a pause, with no retry.
            Try
                FileOpen(1, DIBAL_Dir & "\RX.TXT", OpenMode.Output)
            Catch ex As Exception
                For Err_i = 1 To 10000
                    For Err_j = 1 To 10000
                        For Err_k = 1 To 10
                        Next Err_k
                    Next Err_j
                Next Err_i
            End Try

            FileClose(1)
        Next

        ' Once every scale has been read, Crea_Empleados_Cajas runs a single time.
        Crea_Empleados_Cajas()


        Cursor.Current = Cursors.Arrow

        ' The report is opened in Notepad only when Ejecutando_Tarea is not set.
        If Not Ejecutando_Tarea Then
            Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", AppWinStyle.MaximizedFocus, False, -1)
        End If

        Forms(IdPantalla).Panta.Msg1.Text = "Proceso finalizado"
        Forms(IdPantalla).Panta.Msg2.Text = "Proceso finalizado"
        System.Windows.Forms.Application.DoEvents()
        Cursor.Current = Cursors.Arrow

    End Sub


End Module
