' Imports stock counts captured by handheld barcode terminals into the detail grid of the current
' document, and opens a pending-messages screen. Recoge_Det and Recoge_Entradas follow the same
' path. Each runs the terminal transfer program, waits for the exported text file, and commits or
' discards the row being edited. It then reads the file line by line, looks each code up, inserts
' a grid row, fills code, description, quantity, lot and prices through Precios, and saves the row
' with Graba_Detalle. Both set the ST0 column caption of Par_Tab to "N" while working, restore it
' at the end, and delete the capture file after reading it.
Partial Public Class FR_MANT
    Inherits Form


    ''' <summary>
    ''' Opens screen M-POB for the current user's POB entries with status P, and for Fecha when one
    ''' is given, but only when such rows exist.
    ''' </summary>
    Private Sub Muestra_Mensajes(Fecha As String)

        Dim SqlPob As String
        Dim Sql_Fechas As String
        Sql_Fechas = ""
        ' An empty Fecha drops the date filter from the count query, although the action string
        ' below still assigns an empty FEEPOB.
        If Fecha <> "" Then
            Sql_Fechas = " AND FEEPOB = '" & Replace(Fecha, "'", "''") & "'"
        End If
        ' Single quotes in the user and the date are doubled so they stay inside the SQL literals.
        SqlPob = "SELECT * FROM POB WHERE USUPOB ='" & Replace(Glo_Usu, "'", "''") & "' AND ESTPOB = 'P'" & Sql_Fechas

        If Sel(SqlPob, "", "", False, False, "", "", False).Tables(0).Rows.Count = 0 Then
        Else
            ' The action script opens M-POB, starts a search, fills USUPOB, ESTPOB and FEEPOB,
            ' accepts and activates tab 1; the empty branch above does nothing when the count is
            ' zero.
            Procesa_Acciones("(FUN-ABRE-PANTA=M-POB|(BOT-HER-BUS)(FUN-ASIGNACION=USUPOB|!USUARIO)(FUN-ASIGNACION=ESTPOB|P)(FUN-ASIGNACION=FEEPOB|" & Fecha & ")(BOT-HER-ACE)(FUN-ACTIVA-TAB=1))")
        End If

    End Sub

    ''' <summary>
    ''' Reads CAP-STO.TXT from the terminal and adds one grid line per record, with R(1) as the
    ''' article code and R(2) as the quantity; Ddc is appended to every grid field name used (COD,
    ''' DES, CAN, PRE...).
    ''' </summary>
    Private Sub Recoge_Det(Ddc As String)


        Dim Sql_Art As DataSet
        Dim Ins_ok As Boolean
        Dim R() As String
        Dim CodArt As String, Sanc As String
        Dim CanSer As Double, PreSer As Double
        Dim Des1 As Double, Des2 As Double, Des3 As Double, CodArt_eor As Double
        Dim Tarifa_Base As Double, FraOfe As Boolean

        Dim Sql As String
        Dim Tip As String, Eor As String, Fic_Ped As String, Linea As String
        Dim posi As Integer

        Dim NO_LOT As Short, lot_man As Boolean
        Dim Cod As String, L As String

        Dim St0 As String
        ' ST0 is saved here and put back at the end; until then its caption is "N".
        St0 = Par("ST0")
        Par_Tab.Columns("ST0").Caption = "N"

        Const Tab = Chr(9)
        Dim I As Short

        Dim Texto_lot As String
        Dim Campo_Ped As String
        Dim Capcom As String
        Capcom = Par("CAPCOM")
        ' An empty CAPCOM falls back to port 2 for the /comport argument.
        If Nada(Capcom, False) Then
            Capcom = "2"
        End If
        Dim Cur_Pre As Double, Cur_di1 As Double, Cur_di2 As Double, Cur_di3 As Double, Cur_di4 As Double, Cur_di5 As Double
        Dim Cur_OfeSn As Boolean, Ean13 As String, Sn_Eco As Boolean
        Dim Lot_Pal As String, Cur_Pal As String, Dimension As Double
        Dim Tip_Prg As String
        Texto_lot = ""
        Lot_Pal = ""
        Cur_Pal = ""

        ' NO_LOT, Lot_Pal and Cur_Pal live across loop passes and are handed to
        ' Traduce_Codigo_Articulo for every line.
        NO_LOT = 1
        Tip_Prg = Par("CAPTIP")
        ' CAPTIP "1" runs ptcomm3 with batch PT600REC.TXT and reads tab-separated lines. "2" runs
        ' the Scanpal IR_Read utility and reads comma-separated lines. "PRUEBAS" runs nothing and
        ' reads tabs. With any other value R stays a one-element array, so every line is skipped.
        If Tip_Prg = "1" Then
            If Not Empresa("MELLENIA") Then
                If Existe_fic(AppDrive & "\jgplus5\ptcomm3.exe", True) Then
                    Shell(AppDrive & "\jgplus5\ptcomm3 /exit /comport:" & Capcom & " /ptaddr:A /batch:" & AppDrive & "\wsofys-7\PT600REC.TXT", vbMinimizedNoFocus, True)

                Else
                    ' When only ptcomm.exe exists it is copied to ptcomm3.exe and the user is
                    ' asked to retry; this run still goes on to wait for the file.
                    If Existe_fic(AppDrive & "\jgplus5\ptcomm.exe", False) Then
                        FileCopy(AppDrive & "\jgplus5\ptcomm.exe", AppDrive & "\jgplus5\ptcomm3.exe")
                        MsgBox("Ha sido configurado ptcomm.exe. Inténtelo de nuevo.")
                    End If
                End If
            End If
        End If

        If Tip_Prg = "2" Then
            Shell(AppDrive & "\Archivos de programa\Metrologic Instruments\Scanpal 2\IR Utilities\IR_Read", vbMinimizedNoFocus, True)


        End If

        ' Each pass waits through Espera_Archivo, then stops when the file exists or when the user
        ' answers anything but Yes.
        Do
            Espera_Archivo(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        Loop Until Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", True) OrElse
                    MsgBoxResult.Yes <> MsgBox("(" & Glo_Catalogo & ") ¿Desea reintentar?", MsgBoxStyle.YesNo)

        ReDim R(0)

        Eor = Set_Eor(Ddc)
        Fic_Ped = Set_Fic_Cab(Ddc, Eor)

        ' Eor "E" takes customer fields (CLI, CPEDIE) from the header; any other value takes
        ' supplier fields (PRO, CPEDIP) for the Precios call.
        If Eor = "E" Then
            Tip = "CLI"
            Campo_Ped = "CPEDIE"
        Else
            Tip = "PRO"
            Campo_Ped = "CPEDIP"
        End If

        Graba_Grids("")


        ' Checked again because the wait loop can also end with the user declining to retry.
        If Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", False) Then
            FileOpen(1, AppDrive & "\WSOFYS-7\CAP-STO.TXT", OpenMode.Input)
            Try
            ' The row being edited is saved if Linea_ok accepts it and discarded otherwise, so the
            ' imported lines start from a committed grid.
            If Linea_ok(Gi(Ddc)) Then
                If Not Graba_Detalle(Gi(Ddc), True, True) Then Cancela_Detalle(Gi(Ddc), "")
            Else
                Cancela_Detalle(Gi(Ddc), "")
            End If

            Do While Not EOF(1)
                Linea = LineInput(1)

                ' A line with no tab is joined to the next physical line, covering a record split
                ' in two; this also happens in comma mode.
                If InStr(Linea, Tab) = 0 And Not EOF(1) Then
                    Linea = Linea + LineInput(1)
                End If

                'Borro el control de ocx
                Linea = Replace(Linea, Chr(14), "")
                If Tip_Prg = "1" Then
                    R = Get_Campos_Tab(Linea)
                End If
                If Tip_Prg = "2" Then
                    R = Get_Campos_Coma(Linea)
                End If

                If Tip_Prg = "PRUEBAS" Then
                    R = Get_Campos_Tab(Linea)
                End If
                ' At least R(1) is needed; R(0) is not read here.
                If UBound(R) >= 1 Then

                    ' Dots become commas before Valor_00, and a missing quantity field counts as
                    ' 0.
                    CanSer = If(UBound(R) >= 2, Valor_00(Replace(R(2), ".", ",")), 0)

                    'LOTES E IMEI

                    If CanSer <> 0 Then
                        ' Lot state is reset only for nonzero quantities, so a zero-quantity line
                        ' keeps the lot values left by the previous line.
                        NO_LOT = 1
                        Lot_Pal = ""
                        Texto_lot = " "

                        Cur_Pal = ""
                    End If


                    '0652129425355	;	0652129425	.	1	;	5	;

                    If Par("LOT") = "S" Then
                        ' Text after the first dot is the lot: "0652129425.1" gives code
                        ' "0652129425" and lot "1". At most 20 characters are kept, and an empty
                        ' lot becomes a single space.
                        If Par("LOTPUNT") <> "N" Then
                            posi = InStr(R(1), ".")
                            If posi > 0 Then
                                Texto_lot = Trim(Mid(R(1), posi + 1, 20))
                                R(1) = Trim(Mid(R(1), 1, posi - 1))
                                If Texto_lot = "" Then Texto_lot = " "
                            End If
                        End If
                    End If

                    ' May rewrite the code, lot, pallet, quantity and dimension variables before
                    ' the article lookup.
                    Traduce_Codigo_Articulo(R(1), Lot_Pal, Texto_lot, Cur_Pal, CanSer, Dimension, 0, NO_LOT)


                    ' Only the fields used below are fetched; DT1ART becomes 0 when null.
                    Sql_Art = Get_Art_Codigos(Ins_ok, R(1), 0, "CODART,DESART,BLQART,BLQCLIART,BLQPROART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART,ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART,AODART", False, 0)

                    ' A row is filled for a nonblank code with a quantity field when Ins_ok is
                    ' False, the case in which Rows(0) is read. A blank code with zero quantity
                    ' also enters, but it only gets lot and CA2 values before the save.
                    If (Not Ins_ok And Not Nada(R(1), False) And UBound(R) >= 2) Or (R(1) = "" And CanSer = 0) Then
                        If Not Ins_ok Then
                            Inserta_Linea(Gi(Ddc))
                            ' Pumps UI messages until the inserted row's COD field becomes
                            ' editable.
                            Do Until Not Texto("COD" & Ddc).readonly
                                Application.DoEvents()
                            Loop

                            ' Blocked articles only trigger a warning: BLQART always, BLQCLIART
                            ' for "E" documents and BLQPROART for "R". The article is still
                            ' loaded.
                            If Cadena(Sql_Art.Tables(0).Rows(0).Item("BLQART")) = "S" Or (Set_Eor(Ddc) = "E" And Cadena(Sql_Art.Tables(0).Rows(0).Item("BLQCLIART")) = "S") _
                                Or (Set_Eor(Ddc) = "R" And Cadena(Sql_Art.Tables(0).Rows(0).Item("BLQPROART")) = "S") Then
                                MsgBox("AVISO: Artículo " & Sql_Art.Tables(0).Rows(0).Item("CODART") & " está bloqueado")
                            End If

                            Texto("COD" & Ddc).Text = Sql_Art.Tables(0).Rows(0).Item("CODART")
                            Texto("DES" & Ddc).Text = Sql_Art.Tables(0).Rows(0).Item("DESART")
                            Texto("CAN" & Ddc).Text = CanSer

                        End If

                        If Par("LOT") = "S" Then
                            If Existe_Texto("LOT" & Ddc) Then
                                Texto("LOT" & Ddc).Text = Texto_lot
                                Texto("WLOT").Text = "MAN"
                            End If
                        End If
                        If Not Nada(Cur_Pal, False) Then
                            Texto("CA2" & Ddc).Text = Cur_Pal
                        End If

                        If Not Ins_ok Then
                            ' Precios returns price and discounts through Cur_Pre and
                            ' Cur_di1..Cur_di4, using the header's customer or supplier, date,
                            ' order field and rate fields. Only the first three discounts are
                            ' copied to the grid.
                            Precios(Eor, Sql_Art.Tables(0).Rows(0).Item("CODART"), CanSer, Texto(Tip & Fic_Ped).Text, Texto("FEC" & Fic_Ped).Text,
                            Texto(Campo_Ped).Text, Fic_Ped, 0, Sql_Art.Tables(0).Rows(0).Item("PROART"), Sql_Art.Tables(0).Rows(0).Item("FAMART"),
                            Sql_Art.Tables(0).Rows(0).Item("PV1ART"), Sql_Art.Tables(0).Rows(0).Item("PV2ART"), Sql_Art.Tables(0).Rows(0).Item("PV3ART"),
                            Sql_Art.Tables(0).Rows(0).Item("PV4ART"), Sql_Art.Tables(0).Rows(0).Item("PV5ART"), Sql_Art.Tables(0).Rows(0).Item("PV6ART"), Sql_Art.Tables(0).Rows(0).Item("IVAART"),
                            Sql_Art.Tables(0).Rows(0).Item("UNCART"), Sql_Art.Tables(0).Rows(0).Item("DT1ART"), Texto("TAR" & Tip).Text, Texto("TTA" & Tip).Text, Cur_Pre, Cur_di1, Cur_di2, Cur_di3, Cur_di4, Cur_OfeSn, "", Cadena(Sql_Art.Tables(0).Rows(0).Item("IOFART")),
                            Cadena(Sql_Art.Tables(0).Rows(0).Item("FOFART")), TextoText("DIE" & Fic), IdPantalla, False, 0, "", TextoText("ALM" & Ddc))
                            Texto("PRE" & Ddc).Text = Cur_Pre
                            Texto("DT1" & Ddc).Text = Cur_di1
                            Texto("DT2" & Ddc).Text = Cur_di2
                            Texto("DT3" & Ddc).Text = Cur_di3

                            ' AODART is copied only when the AOD field exists and is visible.
                            If Existe_Texto("AOD" & Ddc) Then
                                If Texto("AOD" & Ddc).Visible = True Then Texto("AOD" & Ddc).Text = Sql_Art.Tables(0).Rows(0).Item("AODART")
                            End If

                        End If

                        ' Each line is saved as soon as it is filled; a failed save discards it
                        ' and the loop moves on.
                        If Not Graba_Detalle(Gi(Ddc), True, True) Then
                            Cancela_Detalle(Gi(Ddc), "")
                        End If

                    Else
                        MsgBox("AVISO: Código de artículo en blanco o no encontrado" & vbCrLf & "Artículo:" & R(1))
                    End If

                End If


            Loop
            Finally
                ' The file is closed even if processing a line throws.
                FileClose(1)
            End Try
            ' Deleting the file stops the next capture from importing these lines again.
            Kill(AppDrive & "\WSOFYS-7\CAP-STO.TXT")

            'Volver a meter lineas en blanco
            Inserta_Linea(Gi(Ddc))
        End If

        Sql_Art = Nothing

        Par_Tab.Columns("ST0").Caption = St0


    End Sub

    ''' <summary>
    ''' Reads CAP-ENT.TXT, with R(1) as the code, R(2) the description and R(3) the quantity, and
    ''' adds articles to ART when the lookup sets Ins_ok.
    ''' </summary>
    Private Sub Recoge_Entradas(Ddc As String)


        Dim Sql_Art As DataSet
        Dim Ins_ok As Boolean
        Dim R() As String
        Dim CodArt As String, Sanc As String
        Dim CanSer As Double, PreSer As Double
        Dim Des1 As Double, Des2 As Double, Des3 As Double, CodArt_eor As Double
        Dim Tarifa_Base As Double, FraOfe As Boolean

        Dim Sql As String
        Dim Tip As String, Eor As String, Fic_Ped As String, Linea As String
        Dim posi As Short

        Dim lot_man As Boolean
        Dim Cod As String, L As String

        Dim St0 As String
        St0 = Par("ST0")
        Par_Tab.Columns("ST0").Caption = "N"

        Const Tab = Chr(9)


        Dim Texto_lot As String
        Dim Campo_Ped As String
        Dim Capcom As String
        Capcom = Par("CAPCOM")
        If Nada(Capcom, False) Then
            Capcom = "2"
        End If
        Dim Cur_Pre As Double, Cur_di1 As Double, Cur_di2 As Double, Cur_di3 As Double, Cur_di4 As Double, Cur_di5 As Double
        Dim Cur_OfeSn As Boolean, Ean13 As String, Sn_Eco As Boolean
        Dim Cur_Pal As String, Dimension As Double


        ' Same transfer as in Recoge_Det but with batch PT600RE1.TXT and no CAPTIP switch, so
        ' lines are always split on tabs.
        If Not Empresa("MELLENIA") Then
            If Existe_fic(AppDrive & "\jgplus5\ptcomm3.exe", True) Then
                Shell(AppDrive & "\jgplus5\ptcomm3 /exit /comport:" & Capcom & " /ptaddr:A /batch:" & AppDrive & "\wsofys-7\PT600RE1.TXT", vbMinimizedNoFocus, True)

            Else
                If Existe_fic(AppDrive & "\jgplus5\ptcomm.exe", False) Then
                    FileCopy(AppDrive & "\jgplus5\ptcomm.exe", AppDrive & "\jgplus5\ptcomm3.exe")
                    MsgBox("Ha sido configurado ptcomm.exe. Inténtelo de nuevo.")
                End If
            End If
        End If

        ' The loop body is empty, so the retry question repeats until the file appears or the
        ' answer is not Yes.
        Do
        Loop Until Existe_fic(AppDrive & "\WSOFYS-7\CAP-ENT.TXT", True) OrElse
                    MsgBoxResult.Yes <> MsgBox("(" & Glo_Catalogo & ") ¿Desea reintentar?", MsgBoxStyle.YesNo)

        ReDim R(0)

        Eor = Set_Eor(Ddc)
        Fic_Ped = Set_Fic_Cab(Ddc, Eor)

        If Eor = "E" Then
            Tip = "CLI"
            Campo_Ped = "CPEDIE"
        Else
            Tip = "PRO"
            Campo_Ped = "CPEDIP"
        End If

        Graba_Grids("")


        If Existe_fic(AppDrive & "\WSOFYS-7\CAP-ENT.TXT", False) Then
            FileOpen(1, AppDrive & "\WSOFYS-7\CAP-ENT.TXT", OpenMode.Input)
            Try
            ' Unlike Recoge_Det, the row being edited goes straight to Graba_Detalle without a
            ' Linea_ok check.
            If Not Graba_Detalle(Gi(Ddc), True, True) Then
                Cancela_Detalle(Gi(Ddc), "")
            End If

            Do While Not EOF(1)
                Linea = LineInput(1)

                If InStr(Linea, Tab) = 0 And Not EOF(1) Then
                    Linea = Linea + LineInput(1)
                End If

                'Borro el control de ocx
                Linea = Replace(Linea, Chr(14), "")

                R = Get_Campos_Tab(Linea)

                ' Lot and pallet values are reset for every line here, so nothing carries over
                ' between lines.
                Texto_lot = " "

                Cur_Pal = ""
                If Par("LOT") = "S" Then
                    If Par("LOTPUNT") <> "N" Then
                        posi = InStr(R(1), ".")
                        If posi > 0 Then
                            Texto_lot = Trim(Mid(R(1), posi + 1, 20))
                            R(1) = Trim(Mid(R(1), 1, posi - 1))
                            If Texto_lot = "" Then Texto_lot = " "
                        End If
                    End If
                End If

                ' Passes an empty value where Recoge_Det passes Lot_Pal, and 1 where it passes
                ' NO_LOT.
                Traduce_Codigo_Articulo(R(1), "", Texto_lot, Cur_Pal, CanSer, Dimension, 0, 1)


                Sql_Art = Get_Art_Codigos(Ins_ok, R(1), 0, "*", False, 0)

                ' With Ins_ok True, a nonblank code and at least four fields, a new ART row is
                ' built from file defaults. It gets the code, EANART when the code is a
                ' 13-character number, the supplier from the header's PRO field, and the
                ' description from R(2). It is saved, Crea_Pal runs for it, and the lookup is
                ' repeated so the branch below can read it.
                If Ins_ok And Not Nada(R(1), False) And UBound(R) >= 3 Then
                    Dim ArtRow As DataRow
                    ArtRow = New_row("ART")
                    ArtRow = Valores_Defecto_Fic(ArtRow)
                    ArtRow("CODART") = R(1)
                    If IsNumeric(R(1)) And Len(R(1)) = 13 Then ArtRow("EANART") = R(1)
                    ArtRow("PROART") = Texto("PRO" & Fic).Text
                    ArtRow("DESART") = R(2)
                    QuitarNulos(ArtRow, True, False, "")
                    Graba("ART", ArtRow, "A", "", False, "", "", "", "", "")

                    Crea_Pal(ArtRow("CODART"), Cadena(ArtRow("DESART")), "", "", "", "")

                    Sql_Art = Get_Art_Codigos(Ins_ok, R(1), 0, "*", False, 0)
                End If

                ' Four fields are needed because the quantity comes from R(3), not R(2).
                If Not Ins_ok And Not Nada(R(1), False) And UBound(R) >= 3 Then
                    Inserta_Linea(Gi(Ddc))
                    Do Until Not Texto("COD" & Ddc).readonly
                        Application.DoEvents()
                    Loop

                    Texto("COD" & Ddc).Text = Sql_Art.Tables(0).Rows(0).Item("CODART")
                    Texto("DES" & Ddc).Text = Sql_Art.Tables(0).Rows(0).Item("DESART")
                    ' Dots become commas before Valor_00, as in Recoge_Det.
                    CanSer = Valor_00(Replace(R(3), ".", ","))
                    Texto("CAN" & Ddc).Text = CanSer

                    If Par("LOT") = "S" Then
                        If Existe_Texto("LOT" & Ddc) Then
                            Texto("LOT" & Ddc).Text = Texto_lot
                            Texto("WLOT").Text = "MAN"
                        End If
                        ' Here CA2 is filled only under the lot option, and only when the field
                        ' exists.
                        If Existe_Texto("CA2" & Ddc) And Cur_Pal <> "" Then
                            Texto("CA2" & Ddc).Text = Cur_Pal
                        End If
                    End If

                    Precios(Eor, Sql_Art.Tables(0).Rows(0).Item("CODART"), CanSer, Texto(Tip & Fic_Ped).Text, Texto("FEC" & Fic_Ped).Text,
                    Texto(Campo_Ped).Text, Fic_Ped, 0, Sql_Art.Tables(0).Rows(0).Item("PROART"), Sql_Art.Tables(0).Rows(0).Item("FAMART"),
                    Sql_Art.Tables(0).Rows(0).Item("PV1ART"), Sql_Art.Tables(0).Rows(0).Item("PV2ART"), Sql_Art.Tables(0).Rows(0).Item("PV3ART"),
                    Sql_Art.Tables(0).Rows(0).Item("PV4ART"), Sql_Art.Tables(0).Rows(0).Item("PV5ART"), Sql_Art.Tables(0).Rows(0).Item("PV6ART"), Sql_Art.Tables(0).Rows(0).Item("IVAART"),
                    Sql_Art.Tables(0).Rows(0).Item("UNCART"), Sql_Art.Tables(0).Rows(0).Item("DT1ART"), Texto("TAR" & Tip).Text, Texto("TTA" & Tip).Text, Cur_Pre, Cur_di1, Cur_di2, Cur_di3, Cur_di4, Cur_OfeSn, "", Cadena(Sql_Art.Tables(0).Rows(0).Item("IOFART")),
                    Cadena(Sql_Art.Tables(0).Rows(0).Item("FOFART")), TextoText("DIE" & Fic), IdPantalla, False, 0, "", TextoText("ALM" & Ddc))
                    Texto("PRE" & Ddc).Text = Cur_Pre
                    Texto("DT1" & Ddc).Text = Cur_di1
                    Texto("DT2" & Ddc).Text = Cur_di2
                    Texto("DT3" & Ddc).Text = Cur_di3

                    ' A failed save discards the line, and processing continues with the next
                    ' record.
                    If Not Graba_Detalle(Gi(Ddc), True, True) Then
                        Cancela_Detalle(Gi(Ddc), "")
                    End If

                Else
                    MsgBox("AVISO: Código de artículo en blanco o no encontrado" & vbCrLf & "Artículo:" & R(1))
                End If


            Loop
            Finally
                FileClose(1)
            End Try
            ' Removing the file after closing it prevents a second import of the same records.
            Kill(AppDrive & "\WSOFYS-7\CAP-ENT.TXT")

            'Volver a meter lineas en blanco
            Inserta_Linea(Gi(Ddc))
        End If

        Sql_Art = Nothing

        ' Restores the caption that was set to "N" at the start.
        Par_Tab.Columns("ST0").Caption = St0


    End Sub

End Class
