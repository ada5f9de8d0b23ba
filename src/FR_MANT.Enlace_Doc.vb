Imports System
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enlace de documentos (sin tallas y colores): cada documento elegido de DsIni (Enlace_Doc_Sel, de la
    ''' cabecera Cdc_ini) pasa con sus líneas a un documento Doc_fin nuevo de la cabecera Cdc_fin, o al
    ''' número Num_Destino si se da; con Tipo_Enlace "U" los del mismo cliente o proveedor van a uno
    ''' solo. Con Parcial_Lin pasa sólo esa línea, con Parcial_Can unidades. El origen guarda su
    ''' destino (VA0 documento, VA1 tipo, VA3 número, como el enlace de tallas), lo servido de cada
    ''' línea (CA1) y su estado (Graba_Docu en los pedidos, X en los demás); el destino, su origen
    ''' (VD0, VD1, VD2 serie, VD3 número) y sus totales (Fin_Creacion_Doc).
    ''' Devuelve los números de los documentos destino, separados por comas.
    ''' </summary>
    Private Function Enlace_Doc(ByVal Cdc_ini As String, ByVal Cdc_fin As String, ByVal Doc_fin As String, ByVal Tip_fin As String, ByVal Eor As String,
                                ByVal Tipo_Enlace As String, ByVal Fecha As String, ByVal DsIni As DataSet, ByVal Parcial_Lin As String,
                                ByVal Parcial_Can As String, ByVal Num_Destino As String) As String
        ' Un destino ??? es la cabecera del documento destino (así lo pide Recoge_Det_Enlace).
        If Cdc_fin = "???" Then Cdc_fin = Set_Fic_Cab(Doc_fin, Eor)
        ' Each header name maps to its detail table, and the link column is that detail name
        ' behind the prefix Set_Cdc_Cdp gives for the direction. Detail lines are filtered on the
        ' link column rather than on a NUM column, for both the origin and the destination.
        Dim Det_ini As String = Set_Fic_Det(Cdc_ini, Eor), Det_fin As String = Set_Fic_Det(Cdc_fin, Eor)
        Dim Ter As String
        If Eor = "E" Then Ter = "CLI" Else Ter = "PRO"
        Dim Enl_ini As String = Set_Cdc_Cdp(Eor) & Det_ini, Enl_fin As String = Set_Cdc_Cdp(Eor) & Det_fin
        ' Num starts as Num_Destino and stays there when a destination number is given. Tercero
        ' starts as Nothing, so under grouping the first selected origin always opens a new
        ' document.
        Dim Num As Double = Valor(Num_Destino), Lin As Double, Tercero As String = Nothing
        Dim Creados As New Collection, No_Existe As Boolean, Lista As String = "", Estado As String, Ds_Ter As DataSet
        Dim Cab As DataRow, Nueva As DataRow, Dnum_I, Dnum_F, Drn As Integer

        ' With no dataset or no table, nothing is linked and the returned list is empty.
        If DsIni Is Nothing OrElse DsIni.Tables.Count = 0 Then Return ""
        For Each Origen As DataRow In DsIni.Tables(0).Rows
            ' Only rows marked exactly "N" are skipped. Any other SEL value, including empty,
            ' counts as selected.
            If Cadena(Origen("SEL")) = "N" Then Continue For
            ' A new destination is opened unless a number was given or grouping applies to the
            ' same third party as the last created document. Tercero changes only when a document
            ' is created, so grouping joins consecutive origins only. With clients 5, 5, 7, 5
            ' under "U", this makes three documents: A, A, B, C.
            If Valor(Num_Destino) = 0 And Not (Tipo_Enlace = "U" And Tercero = Cadena(Origen(Ter & Cdc_ini))) Then
                ' Un documento nuevo: la cabecera del origen con el número siguiente del contador de ese
                ' documento (ACU, como los numera el programa: 1 pedidos, 2 albaranes, 3 facturas de
                ' clientes, 7, 8 y 4 los de proveedores, diez más los de tipo 1), saltando los que ya
                ' existen; sin contador, el siguiente al último.
                Select Case Cdc_fin
                    Case "CPC" : Drn = 1
                    Case "CAC" : Drn = 2
                    Case "CFC" : Drn = 3
                    Case "CFP" : Drn = 4
                    Case "CPP" : Drn = 7
                    Case "CAP" : Drn = 8
                    Case Else : Drn = 0
                End Select
                ' Type "1" documents use the counter ten above the base one. For example, CAC with
                ' type 1 reads counter 12.
                If Drn > 0 And Tip_fin = "1" Then Drn = Drn + 10
                Num = 0
                ' Each pass takes the next counter value, or MAX+1 when there is no counter or it
                ' returns 0. The loop repeats while that number already exists for the document
                ' and type, so a stale counter never reuses a number.
                Do
                    If Drn > 0 Then Num = Contador_Acu(No_Existe, "", "G", Drn)
                    If Num = 0 Then Num = 1 + Valor(Sel_Valores("", "SELECT MAX(NUM" & Cdc_fin & ") FROM " & Cdc_fin & " WHERE DOC" & Cdc_fin & " = @P1 AND TIP" & Cdc_fin & " = @P2", Doc_fin, Tip_fin).Tables(0).Rows(0)(0))
                Loop While Valor(Sel_Valores("", "SELECT COUNT(*) FROM " & Cdc_fin & " WHERE DOC" & Cdc_fin & " = @P1 AND TIP" & Cdc_fin & " = @P2 AND NUM" & Cdc_fin & " = @P3", Doc_fin, Tip_fin, Num).Tables(0).Rows(0)(0)) > 0
                ' The origin header is copied column by column into the destination layout. Keys,
                ' date and state "P" are then overwritten, and VD0–VD3 point back to the origin.
                Cab = Copy_Row(Origen, Cdc_ini, Cdc_fin)
                Cab("DOC" & Cdc_fin) = Doc_fin : Cab("TIP" & Cdc_fin) = Tip_fin : Cab("NUM" & Cdc_fin) = Num
                Cab("FEC" & Cdc_fin) = Fecha : Cab("EST" & Cdc_fin) = "P"
                Cab("VD0" & Cdc_fin) = Origen("DOC" & Cdc_ini) : Cab("VD1" & Cdc_fin) = Origen("TIP" & Cdc_ini)
                Cab("VD2" & Cdc_fin) = Origen("SER" & Cdc_ini) : Cab("VD3" & Cdc_fin) = Origen("NUM" & Cdc_ini)
                QuitarNulos(Cab)
                Graba(Cdc_fin, Cab, "A")
                Tercero = Cadena(Origen(Ter & Cdc_ini))
            End If
            ' Each destination number is kept once, keyed by itself, so every destination is
            ' finalised only once, however many origins were merged into it.
            If Not Creados.Contains(CStr(Num)) Then Creados.Add(CStr(Num), CStr(Num))
            ' Numbering starts after the destination's highest line. Lines added to an existing or
            ' grouped document therefore follow its last line instead of clashing with it.
            Lin = Valor(Sel_Valores("", "SELECT MAX(LIN" & Det_fin & ") FROM " & Det_fin & " WHERE DOC" & Det_fin & " = @P1 AND TIP" & Det_fin & " = @P2 AND " & Enl_fin & " = @P3", Doc_fin, Tip_fin, Num).Tables(0).Rows(0)(0))
            ' Every detail line of the origin is read again from the database, not from DsIni.
            For Each Linea As DataRow In Get_Det_All(No_Existe, Origen("DOC" & Cdc_ini), Origen("TIP" & Cdc_ini), Origen("NUM" & Cdc_ini), Eor, "*", False).Tables(0).Rows
                ' For a partial link, only the line whose number equals Parcial_Lin is passed. All
                ' other lines are skipped.
                If Valor(Parcial_Lin) <> 0 And Valor(Linea("LIN" & Det_ini)) <> Valor(Parcial_Lin) Then Continue For
                Nueva = Copy_Row(Linea, Det_ini, Det_fin)
                Lin += 1
                Nueva("DOC" & Det_fin) = Doc_fin : Nueva("TIP" & Det_fin) = Tip_fin : Nueva(Enl_fin) = Num : Nueva("LIN" & Det_fin) = Lin
                ' Both statements belong to the single-line If. Only in a partial link is the
                ' quantity replaced by Parcial_Can and the line total recomputed, with 2 as
                ' Total_Linea's last argument.
                If Valor(Parcial_Lin) <> 0 Then Nueva("CAN" & Det_fin) = Valor(Parcial_Can) : Nueva("TOT" & Det_fin) = Total_Linea(Nueva, Det_fin, 2)
                QuitarNulos(Nueva)
                Graba(Det_fin, Nueva, "A")
                ' The served quantity on the origin line grows by the quantity actually passed,
                ' partial or full. ISNULL lets the first link start from zero, and repeated
                ' partial links add up.
                Sql_Valores("", "UPDATE " & Det_ini & " SET CA1" & Det_ini & " = ISNULL(CA1" & Det_ini & ", 0) + @P1 WHERE DOC" & Det_ini & " = @P2 AND TIP" & Det_ini & " = @P3 AND " & Enl_ini & " = @P4 AND LIN" & Det_ini & " = @P5",
                            Nueva("CAN" & Det_fin), Linea("DOC" & Det_ini), Linea("TIP" & Det_ini), Linea(Enl_ini), Linea("LIN" & Det_ini))
            Next
            ' Orders keep their state, which Graba_Docu works out below. Every other origin is
            ' closed with X in the same update that stores the destination.
            If Cadena(Origen("DOC" & Cdc_ini)) = "PED" Then Estado = "" Else Estado = ", EST" & Cdc_ini & " = 'X'"
            ' VA0, VA1 and VA3 receive the destination document, type and number. With grouping,
            ' several origins therefore point to the same number.
            Sql_Valores("", "UPDATE " & Cdc_ini & " SET VA0" & Cdc_ini & " = @P1, VA1" & Cdc_ini & " = @P2, VA3" & Cdc_ini & " = @P3" & Estado &
                        " WHERE DOC" & Cdc_ini & " = @P4 AND TIP" & Cdc_ini & " = @P5 AND NUM" & Cdc_ini & " = @P6", Doc_fin, Tip_fin, Num, Origen("DOC" & Cdc_ini), Origen("TIP" & Cdc_ini), Origen("NUM" & Cdc_ini))
            Graba_Docu(Origen("DOC" & Cdc_ini), Origen("TIP" & Cdc_ini), Origen("NUM" & Cdc_ini), Cdc_ini)
            ' En pantalla, el número destino queda en VA2, donde lo leen quienes siguen pasando líneas.
            If Existe_Texto("VA2" & Cdc_ini) Then Texto("VA2" & Cdc_ini).Text = Num
        Next
        ' Totals are finalised only after all lines are in, once for each destination. When a
        ' number was given, its header must already exist, because Rows(0) is read.
        For Each Creado As String In Creados
            Cab = Get_Cab(No_Existe, Doc_fin, Tip_fin, Creado, Eor, "*", False).Tables(0).Rows(0)
            If Lista = "" Then Lista = Creado Else Lista = Lista & "," & Creado
            ' The customer or supplier record is passed on as DsCop. Fin_Creacion_Doc reads the
            ' payment ranges from it.
            If Eor = "E" Then Ds_Ter = Get_Cli(No_Existe, Cab(Ter & Cdc_fin), "*", False) Else Ds_Ter = Get_Pro(No_Existe, Cab(Ter & Cdc_fin), "*", False)
            ' Vd2 0 and Paso_Previo False make the full finalisation run. Dnum_I and Dnum_F are
            ' ByRef and can be changed by a series change.
            Fin_Creacion_Doc(Eor, Doc_fin, Tip_fin, Creado, 0, Ds_Ter, Dnum_I, Dnum_F, False, Cadena(Cab("FEC" & Cdc_fin)))
        Next
        ' The list holds the numbers in the order they were created, for example "105,106".
        Return Lista
    End Function

    Function Fin_Creacion_Doc(ByVal Eor_Fac As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByVal Vd2 As Double, ByVal DsCop As DataSet, ByRef Otro_Dnum_I As Integer, ByRef Otro_Dnum_F As Integer, ByVal Paso_Previo As Boolean, ByVal Fecha_Doc_Origen As String) As DataRow

        ' A preliminary pass returns Nothing and changes nothing in the database.
        If Paso_Previo = True Then Return Nothing

        Dim Ds_Cab As DataSet, Ds_Cli As DataSet, DsX As DataSet, DrTot As DataRow, Cli_Pro As String, Vacio As Boolean, Anula As Boolean, Anula_Rectif As Boolean

        Cli_Pro = If(Eor_Fac = "E", "CLI", "PRO")

        Dim Menor_90 As Boolean
        ' Menor_90 is True unless the company flag checked here is set. It is passed to every
        ' totals recalculation.
        Menor_90 = If(Empresa("MATRIC"), False, True)

        Dim Cab As String, Det As String

        Cab = Set_Fic_Cab(Doc, Eor_Fac)
        Det = Set_Fic_Det(Doc, Eor_Fac)
        Ds_Cli = Nothing
        If SqlServer And Eor_Fac = "R" And Cab = "CFP" Then
            Sql("DELETE FROM DGEX WHERE DOCDGEX = '" & Doc & "' AND TIPDGEX = '" & Tip & "' AND NUMDGEX = " & Num, "", False, True)
            Sql("INSERT INTO DGEX SELECT DOCCFP, TIPCFP, NUMCFP, (NUMCAP * 100) + X.LINDGEX, X.CODDGEX, X.DESDGEX, X.FECDGEX, X.IMPDGEX " &
                "FROM CFP INNER JOIN CAP ON VA0CAP = DOCCFP AND VA1CAP = TIPCFP AND VA2CAP = NUMCFP " &
                "INNER JOIN DGEX X ON DOCCAP = DOCDGEX AND TIPCAP = TIPDGEX AND NUMCAP = NUMDGEX " &
                "WHERE DOCCFP = '" & Doc & "' AND TIPCFP = '" & Tip & "' AND NUMCFP = " & Num, "", False, True)
        End If
        If Empresa("ZENDARO") Or Empresa("JALLEVIA") Then
            If Cab = "CAC" Then
                ' Replace turns the DDC names into the real detail table, so the PORTES line is
                ' removed from the delivery note before totals are computed.
                Sql(Replace("DELETE FROM DDC WHERE DOCDDC = '" & Doc & "' AND TIPDDC = '" & Tip & "' AND CDCDDC = " & Num & " AND CODDDC = 'PORTES'", "DDC", Det), "", False, True)
            End If
        End If

        ' The header row comes back with its totals recomputed. If it is Nothing, the user is
        ' warned and none of the later steps run.
        DrTot = Actualiza_Totales_Doc(Eor_Fac, Doc, Tip, Num, Vd2, No_Hagas_Activated, Menor_90)
        If DrTot Is Nothing Then
            MsgBox("AVISO: No se creó el documento " & Doc & "-" & Tip & "-" & Num)
            Return Nothing
        End If

        ' The payment method of a customer invoice is chosen from the total against IM1/IM2 and
        ' CODFP1/CODFP2 of the customer. This happens only when IM1 and CODFP1 are set and the
        ' total is positive.
        If Eor_Fac = "E" And Cab = "CFC" Then
            If DrTot("TOT" & Cab) > 0 And Not Nada(DsCop.Tables(0).Rows(0)("IM1FPA" & Cli_Pro), True) And Not Nada(DsCop.Tables(0).Rows(0)("CODFP1" & Cli_Pro), True) Then
                ' The first method applies from IM1 up to IM2 inclusive, or with no upper bound
                ' when IM2 is 0. With IM1 100 and IM2 1000, a total of 500 takes CODFP1.
                If DrTot("TOT" & Cab) >= Valor_00(DsCop.Tables(0).Rows(0)("IM1FPA" & Cli_Pro)) And (DrTot("TOT" & Cab) <= Valor_00(DsCop.Tables(0).Rows(0)("IM2FPA" & Cli_Pro)) Or Valor_00(DsCop.Tables(0).Rows(0)("IM2FPA" & Cli_Pro)) = 0) Then
                    DrTot("FPA" & Cab) = DsCop.Tables(0).Rows(0)("CODFP1" & Cli_Pro)
                    Sql("UPDATE CFC SET FPACFC = " & DrTot("FPA" & Cab) & " WHERE DOCCFC = '" & Doc & "' AND TIPCFC = '" & Tip & "' AND NUMCFC = " & Num, "", False, True)
                    ' Totals are recomputed after each change of payment method, so the later
                    ' checks and the caller see figures for the new method.
                    DrTot = Actualiza_Totales_Doc(Eor_Fac, Doc, Tip, Num, Vd2, No_Hagas_Activated, Menor_90)
                End If
                ' The second method applies from IM2 upward and overrides the first. A total of
                ' 1500 takes CODFP2, and exactly 1000 first takes CODFP1 and then CODFP2.
                If Not Nada(DsCop.Tables(0).Rows(0)("IM2FPA" & Cli_Pro), True) And Not Nada(DsCop.Tables(0).Rows(0)("CODFP2" & Cli_Pro), True) AndAlso
                    DrTot("TOT" & Cab) >= Valor_00(DsCop.Tables(0).Rows(0)("IM2FPA" & Cli_Pro)) Then
                    DrTot("FPA" & Cab) = DsCop.Tables(0).Rows(0)("CODFP2" & Cli_Pro)
                    Sql("UPDATE CFC SET FPACFC = " & DrTot("FPA" & Cab) & " WHERE DOCCFC = '" & Doc & "' AND TIPCFC = '" & Tip & "' AND NUMCFC = " & Num, "", False, True)
                    DrTot = Actualiza_Totales_Doc(Eor_Fac, Doc, Tip, Num, Vd2, No_Hagas_Activated, Menor_90)
                End If
            End If
        End If

        If Empresa("VELLEZA") And Eor_Fac = "R" And Doc = "FAC" Then
            Dim Dr_Alb As DataRow
            Ds_Cab = Get_Cab(Vacio, Doc, Tip, Num, Eor_Fac, "*", False)
            ' For supplier invoices, each pending (P) delivery note of the same supplier is linked
            ' into this invoice. Each one is passed as a FUN-ENLACE-C-A call carrying the note and
            ' invoice numbers.
            For Each Dr_Alb In Sel("SELECT NUMCAP FROM CAP WHERE ESTCAP = 'P' AND PROCAP = " & Ds_Cab.Tables(0).Rows(0)("PROCFP"), "", "", False, False, "", "", False).Tables(0).Rows
                Procesa_Funcion("(FUN-ENLACE-C-A=CAP|ALB|" & Ds_Cab.Tables(0).Rows(0)("TIPCFP") & "|CFP|FAC|" & Ds_Cab.Tables(0).Rows(0)("TIPCFP") & "|" & Dr_Alb("NUMCAP") & "|" & Dr_Alb("NUMCAP") & "||||||||||||||E||||N||!HOY|0|0|" & Ds_Cab.Tables(0).Rows(0)("NUMCFP") & "|A|0||)")
            Next
        End If

        If Empresa("LAVAN") And Eor_Fac = "E" And Doc = "FAC" Then
            Dim Dr As DataRow
            Dim Aviso As String
            Ds_Cab = Get_Cab(Vacio, Doc, Tip, Num, Eor_Fac, "*", False)
            If Not Vacio Then Ds_Cli = Get_Cli(Vacio, Ds_Cab.Tables(0).Rows(0)("CLICFC"), "*", False)
            ' For customers with FACCLI "2", line totals are zeroed. A "-" line then carries the
            ' whole base amount against the total weight.
            If Not Vacio AndAlso Ds_Cli.Tables(0).Rows(0)("FACCLI") = "2" Then
                Sql("UPDATE DFC SET TOTDFC = 0 WHERE DOCDFC = '" & Doc & "' AND TIPDFC = '" & Tip & "' AND CDCDFC = " & Num, "", False, True)
                DsX = Sel("SELECT SUM(CANDFC * PESART) FROM DFC, ART WHERE CODDFC <> '-' AND CODDFC = CODART AND DOCDFC = '" & Doc & "' AND TIPDFC = '" & Tip & "' AND CDCDFC = " & Num, "", "", False, False, "", "", False)
                Dr = New_row("DFC")
                Dr("DOCDFC") = Doc
                Dr("TIPDFC") = Tip
                Dr("CDCDFC") = Num
                ' The weight line is appended after the highest existing line.
                Dr("LINDFC") = 1 + Max_Campo("DFC", "LINDFC", "DOCDFC = '" & Doc & "' AND TIPDFC = '" & Tip & "' AND CDCDFC = " & Num, "")
                Dr("CODDFC") = "-"
                Dr("DESDFC") = "**** TOTAL KILOS ****"
                ' The summed weight is divided by 100. A sum of 25000 gives 250 kilos, and with a
                ' base of 500 the price is 2. Zero kilos give price 0 instead of dividing by zero.
                Dr("CANDFC") = If(IsDBNull(DsX.Tables(0).Rows(0)(0)), 0, DsX.Tables(0).Rows(0)(0) / 100)
                Dr("PREDFC") = If(Dr("CANDFC") = 0, 0, Ds_Cab.Tables(0).Rows(0)("BAICFC") / Dr("CANDFC"))
                Dr("TOTDFC") = Ds_Cab.Tables(0).Rows(0)("BAICFC")
                Dr("ALMDFC") = Par("WAL") 'Patch
                QuitarNulos(Dr, True, False, "")
                Graba("DFC", Dr, "A", "", False, "", "", "", "", "")
            End If
            Aviso = ""
            ' This runs whatever FACCLI is. Each line whose description contains "****** N" adds
            ' characters 20–26 of it, trimmed and in brackets, to the AVICFC notice on the header.
            For Each DR In Get_Det_All(Vacio, Doc, Tip, Num, Eor_Fac, "*", False).Tables(0).Rows
                If InStr(DR("DESDFC"), "****** N") > 0 Then Aviso &= "(" & Trim(Mid(DR("DESDFC"), 20, 7)) & ") "
            Next
            Ds_Cab.Tables(0).Rows(0)("AVICFC") = Aviso
            Graba("CFC", Ds_Cab.Tables(0).Rows(0), "", "", False, "", "", "", "", "")
        End If

        If (Empresa("ZENDARO") Or Empresa("JALLEVIA")) And Eor_Fac = "E" Then
            ' Lines "-" and PORTES are left out. If the remaining articles belong to more than one
            ' family, the user is only warned and the document is kept.
            DsX = Sel("SELECT DISTINCT FAMART FROM DFC, ART, FAM WHERE (CODDFC <> '-' AND CODDFC <> 'PORTES') AND FAMART = CODFAM AND CODDFC = CODART AND DOCDFC = '" & Doc & "' AND TIPDFC = '" & Tip & "' AND CDCDFC = " & Num, "", "", False, False, "", "", False)
            If DsX.Tables(0).Rows.Count > 1 Then
                MsgBox("AVISO: El documento " & Num & " tiene más de una familia", vbCritical)
            End If
        End If

        Anula = False
        ' Customer invoices (document beginning "FA") with a negative total are candidates for the
        ' corrective series.
        If Mid(Doc, 1, 2) = "FA" And Eor_Fac = "E" Then
            If DrTot("TOT" & Cab) < 0 Then Anula = True
            ' For the flagged installation, a zero total also counts when the invoice has
            ' negative-quantity lines of the family tested in the query.
            If Empresa("CASTILLO") AndAlso DrTot("TOT" & Cab) = 0 Then
                DsX = Sel("SELECT COUNT(*) FROM DFC INNER JOIN ART ON CODDFC = CODART WHERE DOCDFC = '" & Doc & "' AND TIPDFC = '" & Tip & "' AND CDCDFC = " & Num & " AND CANDFC < 0 AND FAMART = 1101", "", "", False, False, "", "", False)
                If DsX.Tables(0).Rows(0)(0) > 0 Then Anula = True
            End If
        End If

        If Anula Then
            Anula_Rectif = False
            ' FAC-RECTIF "S" always moves the invoice, "N" never does, and "X" asks with No as the
            ' default. Any other value leaves it where it is.
            If Par("FAC-RECTIF") = "S" Then
                Anula_Rectif = True
            ElseIf Par("FAC-RECTIF") = "N" Then
                Anula_Rectif = False
            ElseIf Par("FAC-RECTIF") = "X" Then
                If vbYes = MsgBox("AVISO : El documento " & DrTot("DOC" & Cab) & "-" & DrTot("TIP" & Cab) & "-" & DrTot("NUM" & Cab) & " es negativo. ¿Desea pasarlo a la serie de facturas rectificativas?" & vbCr & "Modifique el parámetro FAC-RECTIF para que no salga esta pregunta", vbYesNo + vbDefaultButton2) Then Anula_Rectif = True
            End If
            ' The series changes only if it is not already R. Cambia_Serie can return new numbers
            ' through Otro_Dnum_I and Otro_Dnum_F.
            If Anula_Rectif And DrTot("SER" & Cab) <> "R" Then
                Cambia_Serie(Eor_Fac, DrTot("DOC" & Cab), DrTot("TIP" & Cab), DrTot("NUM" & Cab), "R", Otro_Dnum_I, Otro_Dnum_F, IdPantalla)
            End If
        End If

        Dim Doc_Alb As String, Tip_Alb As String, Res As Double
        ' For tickets that came from another document (Vd2 is its number), money already collected
        ' on that origin is carried over to the ticket.
        If SqlServer And Doc = "TIC" And Vd2 <> 0 Then
            ' The origin's document and type are taken from VD0 and VD1 of the ticket header.
            DsX = Sel("SELECT VD0CAC, VD1CAC FROM CAC WHERE DOCCAC = '" & Doc & "' AND TIPCAC = '" & Tip & "' AND NUMCAC = " & Num, "", "", False, False, "", "", False)
            Doc_Alb = DsX.Tables(0).Rows(0)("VD0CAC")
            Tip_Alb = DsX.Tables(0).Rows(0)("VD1CAC")
            DsX = Sel("SELECT ISNULL(SUM(IMPCOB),0) FROM COB WHERE DOCCOB = '" & Doc_Alb & "' AND TIPCOB = '" & Tip_Alb & "' AND CDCCOB = " & Vd2, "", "", False, False, "", "", False)
            If DsX.Tables(0).Rows(0)(0) <> 0 Then
                ' The amount moved is the smaller of the ticket total and the collected sum. With
                ' 30 collected and a ticket of 50, 30 moves; with a ticket of 20, 20 moves.
                If DrTot("TOT" & Cab) > DsX.Tables(0).Rows(0)(0) Then
                    Res = DsX.Tables(0).Rows(0)(0)
                Else
                    Res = DrTot("TOT" & Cab)
                End If
                ' Three collections are recorded: minus the amount on the origin, a second origin
                ' entry with 0 and minus the amount in VIMPCOB, and plus the amount on the ticket.
                ' ORDCOB is each time the next order for that document and NRCCOB 1.
                Sql("INSERT INTO COB (DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB,CLICOB,FPACOB,FECCOB,HOYCOB,CAJCOB,HORCOB, " &
                    "OPECOB,IMPCOB,BDECOB,AGECOB,USUCOB,ESTCCOB,CTRCOB,JUSCOB,OBSCOB) " &
                    "VALUES (  '" & Doc_Alb & "','" & Tip_Alb & "'," & Vd2 & ", 1, (SELECT ISNULL(MAX(ORDCOB),0)+1 FROM COB WHERE DOCCOB = '" & Doc_Alb & "' AND TIPCOB = '" & Tip_Alb & "' AND CDCCOB = " & Vd2 & " AND NRCCOB = 1), " &
                    DrTot("CLICAC") & ", " & DrTot("FPACAC") & ", DBO.FN_FECHA(GETDATE()), DBO.FN_FECHA(GETDATE()), 0, DBO.FN_HORA(),  '02', " &
                    Valor_Str(-Res) & ", '', " & DrTot("AGECAC") & ", '" & Glo_Usu & "', 'X', 0, '', 'COMPENSACIÓN DOC:" & Doc & "-" & Tip & "-" & Num & "')", "", False, True)
                Sql("INSERT INTO COB (DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB,CLICOB,FPACOB,FECCOB,HOYCOB,CAJCOB,HORCOB, " &
                    "OPECOB,IMPCOB,VIMPCOB,BDECOB,AGECOB,USUCOB,ESTCCOB,CTRCOB,JUSCOB,OBSCOB) " &
                    "VALUES (  '" & Doc_Alb & "','" & Tip_Alb & "'," & Vd2 & ", 1, (SELECT ISNULL(MAX(ORDCOB),0)+1 FROM COB WHERE DOCCOB = '" & Doc_Alb & "' AND TIPCOB = '" & Tip_Alb & "' AND CDCCOB = " & Vd2 & " AND NRCCOB = 1), " &
                    DrTot("CLICAC") & ", " & DrTot("FPACAC") & ", DBO.FN_FECHA(GETDATE()), DBO.FN_FECHA(GETDATE()), 0, DBO.FN_HORA(),  '77', 0, " &
                    Valor_Str(-Res) & ", '', " & DrTot("AGECAC") & ", '" & Glo_Usu & "', 'X', 0, '', 'COMPENSACIÓN DOC:" & Doc & "-" & Tip & "-" & Num & "')", "", False, True)
                Sql("INSERT INTO COB (DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB,CLICOB,FPACOB,FECCOB,HOYCOB,CAJCOB,HORCOB, " &
                    "OPECOB,IMPCOB,BDECOB,AGECOB,USUCOB,ESTCCOB,CTRCOB,JUSCOB,OBSCOB) " &
                    "VALUES (  '" & Doc & "','" & Tip & "'," & Num & ", 1, (SELECT ISNULL(MAX(ORDCOB),0)+1 FROM COB WHERE DOCCOB = '" & Doc & "' AND TIPCOB = '" & Tip & "' AND CDCCOB = " & Num & " AND NRCCOB = 1), " &
                    DrTot("CLICAC") & ", " & DrTot("FPACAC") & ", DBO.FN_FECHA(GETDATE()), DBO.FN_FECHA(GETDATE()), 0, DBO.FN_HORA(),  '02', " &
                    Valor_Str(Res) & ", '', " & DrTot("AGECAC") & ", '" & Glo_Usu & "', 'X', 0, '', 'COMPENSACIÓN DOC:" & Doc_Alb & "-" & Tip_Alb & "-" & Vd2 & "')", "", False, True)
            End If
        End If

        ' The document is released for the current user after all changes above.
        Call DesBloquea_Doc(Cab, DrTot("DOC" & Cab), DrTot("TIP" & Cab), DrTot("NUM" & Cab), Glo_Usu, False, "")
        ' For supplier invoices, the flagged installation or the fruit-and-vegetable mode also
        ' generates an expenses invoice from this one.
        If (Empresa("IXBERIX") Or Glo_FrutasVerduras) And Eor_Fac = "R" And Cab = "CFP" Then
            Genera_Factura_Gastos_FrutasVerduras(DrTot("DOC" & Cab), DrTot("TIP" & Cab), DrTot("NUM" & Cab), DrTot("PRO" & Cab))
        End If

        ' This runs only when the origin's date is valid. Rates are raised when the origin falls
        ' before the fixed cutoff and this document falls on or after it.
        If IsDate(Fecha_Doc_Origen) Then
            If Par("IVAPOR") = "V" And CDate(Fecha_Doc_Origen) < CDate("01/09/2012") And CDate(DrTot("FEC" & Cab)) >= CDate("01/09/2012") Then
                Dim Hay_Cambio_De_Impuesto As Boolean, J As Short
                ' Rate slots 1, 2, 3 and 5 are checked and slot 4 is skipped. A rate of 18 or 16
                ' becomes 21 with a surcharge of 5.2, and a rate of 8 becomes 10.
                For J = 1 To 5 : If J <> 4 Then
                        If DrTot("IV" & J & Cab) = 18 Or DrTot("IV" & J & Cab) = 16 Then
                            DrTot("IV" & J & Cab) = 21
                            DrTot("RQ" & J & Cab) = 5.2
                            Hay_Cambio_De_Impuesto = True
                        End If
                        If DrTot("IV" & J & Cab) = 8 Then
                            DrTot("IV" & J & Cab) = 10
                            Hay_Cambio_De_Impuesto = True
                        End If
                    End If
                Next
                If Hay_Cambio_De_Impuesto Then
                    ' Only the listed IV1–IV3 and RQ1–RQ3 columns are written. Totals are then
                    ' recomputed so they match the new rates.
                    Graba(Cab, DrTot, "S", "", True, "", "IV1" & Cab & ",IV2" & Cab & ",IV3" & Cab & ",RQ1" & Cab & ",RQ2" & Cab & ",RQ3" & Cab, "", "", "")
                    DrTot = Actualiza_Totales_Doc(Eor_Fac, Doc, Tip, Num, Vd2, No_Hagas_Activated, Menor_90)
                End If
            End If
        End If

        ' Ver saber porqué esto lo pongo al final
        If Empresa("IXNERIO") Then
            ' For the flagged installation, a delivery note with total 0 is deleted when none of
            ' its lines has an inventoried article with a non-zero quantity or price.
            If Cab = "CAC" Then
                If Not DrTot Is Nothing Then
                    If DrTot("TOT" & Cab) = 0 Then
                        If Sel("SELECT COUNT(*) FROM " & Det & " INNER JOIN ART ON COD" & Det & " = CODART WHERE DOC" & Det & " = '" & Doc & "' AND TIP" & Det & " = '" & Tip & "' AND CDC" & Det & " = " & Num & " AND (CAN" & Det & " <> 0 OR PRE" & Det & " <> 0) AND INVART = 'S'", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) = 0 Then
                            ' Users whose name begins with TAREAS get no message, so automatic
                            ' runs are not stopped by a dialog.
                            If Mid(Glo_Usu, 1, 6) <> "TAREAS" Then MsgBox("AVISO: Se va a borrar el albarán " & Num & " porque no tiene líneas serviddas con cantidad")
                            ' Detail lines are deleted before the header. Contador_Acu is then
                            ' called in mode R on counter 2 with this number.
                            Sql("DELETE FROM " & Det & " WHERE DOC" & Det & " = '" & Doc & "' AND TIP" & Det & " = '" & Tip & "' AND CDC" & Det & " = " & Num, "", False, True)
                            Sql("DELETE FROM " & Cab & " WHERE DOC" & Cab & " = '" & Doc & "' AND TIP" & Cab & " = '" & Tip & "' AND NUM" & Cab & " = " & Num, "", False, True)
                            Call Contador_Acu(False, Cnn, "R", 2, Num, Eor_Fac, Doc, Tip, Num, "", "")
                        End If
                    End If
                End If
            End If
        End If

        ' The row returned is the last one computed. It is still returned after the note has been
        ' deleted above.
        Return DrTot

    End Function


End Class
