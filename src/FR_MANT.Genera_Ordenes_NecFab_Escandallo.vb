' Creates manufacturing orders, each a CFA header with DF1 article lines, in one of two ways: from
' the current user's pending needs in NECFAB, confirmed one by one, or from a single article whose
' quantity is asked for. Both methods save the header before any line, so a line can copy the
' header's DOCCFA, TIPCFA and NUMCFA. After the lines are written, each new order number goes
' through Df1_Df2_Carga_Escandallo (unless parameter DF1DF2 is "X") and then Actualiza_Cfa. Both
' methods run between Rarena and Rnormal and report the first and last order numbers at the end.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Gma.QrCodeNet.Encoding
Imports [Select].Pdf
Imports Microsoft.PointOfService
Imports AxEPELib

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns each confirmed NECFAB need into a DF1 line, either on an order created here or, for
    ''' GARDANO, on an existing open order for the same article. It deletes each need once its line
    ''' is saved.
    ''' </summary>
    Sub Genera_Ordenes_Segun_NecFab()

        Rarena()
        Dim x, i As Int32
        Dim p_row, c_row, a_row As DataRow
        Dim Primera_Orden, Ultima_Orden As Integer
        Primera_Orden = 0
        Ultima_Orden = 0
        Dim HayOrd As Boolean
        ' When Anyadir is set, the next accepted need is written onto p_row instead of a new
        ' header. i holds the last line number used on that order.
        Dim Anyadir, Creada As Boolean
        HayOrd = False
        p_row = Nothing
        Anyadir = False
        Anyadir = False
        Creada = False

        Dim ds1 As DataSet

        ' Only needs whose USUNECFAB equals the current user are read. Quotes are doubled so the
        ' user code stays inside the SQL literal.
        ds1 = Datos.Sel("SELECT * FROM NECFAB WHERE USUNECFAB = '" & Replace(Comun_Publico.Glo_Usu, "'", "''") & "'", "", "", False, False, "", "", False)
        For Each c_row In ds1.Tables(0).Rows

            ' The default button is No, so pressing Enter skips the need. A skipped need stays in
            ' NECFAB for a later run.
            If vbYes = MsgBox("¿Generar orden de fabricación del Artículo " & Trim(c_row("ARTNECFAB")) & " : " & Trim(c_row("DESNECFAB")) & " ?", vbYesNo + vbDefaultButton2) Then

                ' For GARDANO, a need is added to an existing order when that order has not state
                ' X, already holds this article, and has no DF3 or DF5 rows yet.
                If Comun_Publico.Empresa("GARDANO") Then
                    ' An order reused for an earlier need holds that need's article, so a need with no
                    ' order of its own goes onto a new header, not onto it.
                    If Anyadir AndAlso p_row.Item("NUMCFA") <> Ultima_Orden Then Anyadir = False
                    Dim ds As DataSet
                    Dim cmd As String
                    ' Finds open orders with a DF1 line for this article. Only the first row
                    ' returned is considered below.
                    cmd = "SELECT CFA.* FROM CFA INNER JOIN DF1 ON DOCCFA = DOCDF1 AND TIPCFA = TIPDF1 AND NUMCFA = CFADF1 " &
                         "WHERE ESTCFA <> 'X' AND CODDF1 = '" & Replace(c_row("ARTNECFAB").ToString(), "'", "''") & "'"
                    ds = Datos.Sel(cmd, "", "", False, False, "", "", False)

                    If ds.Tables(0).Rows.Count > 0 Then
                        ' The order qualifies only if both the DF3 count and the DF5 count for its
                        ' document, type and number are zero.
                        cmd = "SELECT COUNT(*) FROM DF3 WHERE DOCDF3 = '" & Replace(ds.Tables(0).Rows(0)("DOCCFA").ToString(), "'", "''") & "' AND TIPDF3 = '" & Replace(ds.Tables(0).Rows(0)("TIPCFA").ToString(), "'", "''") & "' AND CFADF3 = '" & Replace(ds.Tables(0).Rows(0)("NUMCFA").ToString(), "'", "''") & "'"
                        If Datos.Sel(cmd, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) = 0 Then
                            cmd = "SELECT COUNT(*) FROM DF5 WHERE DOCDF5 = '" & Replace(ds.Tables(0).Rows(0)("DOCCFA").ToString(), "'", "''") & "' AND TIPDF5 = '" & Replace(ds.Tables(0).Rows(0)("TIPCFA").ToString(), "'", "''") & "' AND CFADF5 = '" & Replace(ds.Tables(0).Rows(0)("NUMCFA").ToString(), "'", "''") & "'"
                            If Datos.Sel(cmd, "", "", False, False, "", "", False).Tables(0).Rows(0)(0) = 0 Then
                                Anyadir = True
                                p_row = ds.Tables(0).Rows(0)
                                i = Comun_Publico.Valor(Comun_Publico.Sel_Valores("", "SELECT MAX(LINDF1) FROM DF1 WHERE DOCDF1 = @P1 AND TIPDF1 = @P2 AND CFADF1 = @P3", p_row("DOCCFA"), p_row("TIPCFA"), p_row("NUMCFA")).Tables(0).Rows(0)(0))

                            End If
                        End If
                    End If
                End If

                ' Primera_Orden, Ultima_Orden and HayOrd change only when a header is created here. If needs
                ' went only onto a reused order, the closing message reports no order.
                If Not Anyadir Then

                    ' New header with state "P". The line counter restarts at 0, so its first line
                    ' gets number 10.
                    p_row = Datos.New_row("CFA")
                    p_row.Item("DOCCFA") = Comun_Publico.Par("FABTIPORD")
                    p_row.Item("TIPCFA") = "0"
                    p_row.Item("NUMCFA") = Comun_Publico.Contador_Acu(Creada, "", "G", 96, "", "", "", "", "", "", "")
                    p_row.Item("ESTCFA") = "P"
                    p_row.Item("FECCFA") = Date.Today
                    p_row.Item("HORCFA") = Comun_Publico.Valor_00(Version7.Dato_Especial("!HORA", "", "", True, "", "", "", "", 0))
                    ' The value "!P-WAL" makes the origin warehouse follow parameter WAL. Any
                    ' other value of CFAALMORI is used as the warehouse itself.
                    If Comun_Publico.Par("CFAALMORI") = "!P-WAL" Then
                        p_row.Item("ORICFA") = Comun_Publico.Par("WAL")
                    Else
                        p_row.Item("ORICFA") = Comun_Publico.Par("CFAALMORI")
                    End If
                    ' The destination warehouse is always WAL, which is also the warehouse written
                    ' on each line below.
                    p_row.Item("DESCFA") = Comun_Publico.Par("WAL")
                    p_row.Item("EMPCFA") = Comun_Publico.Glo_Usu
                    p_row.Item("TXTCFA") = "FABRICACIÓN SEGÚN NECESIDADES"
                    p_row.Item("PROCFA") = 999999
                    Version7.QuitarNulos(p_row, True, False, "")
                    Datos.Graba("CFA", p_row, "A", "", False, "", "", "", "", "")
                    i = 0
                    ' Only the first header created sets Primera_Orden. Ultima_Orden follows each
                    ' new header.
                    If Primera_Orden = 0 Then
                        Primera_Orden = p_row.Item("NUMCFA")
                    End If

                    Ultima_Orden = p_row.Item("NUMCFA")
                    HayOrd = True
                    ' Anyadir stays set, so later accepted needs are added as further lines on this
                    ' same order instead of opening a new header, until one goes onto a reused order.
                    Anyadir = True
                End If

                ' A need with both quantity and weight at zero or below writes no line and is not
                ' deleted, though a header may already have been made for it.
                If c_row("FABCNECFAB") > 0 Or c_row("FABPNECFAB") > 0 Then
                    i = i + 10
                    a_row = Datos.New_row("DF1")
                    a_row.Item("DOCDF1") = p_row.Item("DOCCFA")
                    a_row.Item("TIPDF1") = p_row.Item("TIPCFA")
                    a_row.Item("CFADF1") = p_row.Item("NUMCFA")
                    a_row.Item("LINDF1") = i
                    a_row.Item("FECDF1") = Date.Today
                    a_row.Item("CODDF1") = c_row("ARTNECFAB")
                    a_row.Item("DESDF1") = c_row("DESNECFAB")
                    a_row.Item("ALMDF1") = Comun_Publico.Par("WAL")
                    a_row.Item("CANDF1") = c_row("FABCNECFAB")
                    a_row.Item("PESDF1") = c_row("FABPNECFAB")
                    Version7.QuitarNulos(a_row, True, False, "")
                    Datos.Graba("DF1", a_row, "A", "", False, "", "", "", "", "")
                    ' Deleting the need right after its line is saved keeps the same need from
                    ' producing a second line on a later run.
                    Datos.Sql("DELETE FROM NECFAB WHERE CODNECFAB = " & c_row("CODNECFAB"), "", False, True)
                    ' A reused order is not among the headers created here, which are loaded below: its
                    ' components and costs are redone now for the added line.
                    If p_row.Item("NUMCFA") <> Ultima_Orden Then
                        If Not Comun_Publico.Par("DF1DF2") = "X" Then Comun_Publico.Df1_Df2_Carga_Escandallo(p_row.Item("DOCCFA"), p_row.Item("TIPCFA"), p_row.Item("NUMCFA"), Comun_Publico.Par("WAL"), p_row.Item("CLICFA"), "", 0)
                        Version7.Actualiza_Cfa(p_row.Item("DOCCFA"), p_row.Item("TIPCFA"), p_row.Item("NUMCFA"), 0)
                    End If
                End If
            End If
        Next

        If HayOrd Then
            ' Every number from Primera_Orden through Ultima_Orden is processed. DOCCFA and TIPCFA
            ' come from p_row, which is the last order a line was written to.
            For x = Primera_Orden To Ultima_Orden
                If Not Comun_Publico.Par("DF1DF2") = "X" Then
                    Comun_Publico.Df1_Df2_Carga_Escandallo(p_row.Item("DOCCFA"), p_row.Item("TIPCFA"), x, Comun_Publico.Par("WAL"), p_row.Item("CLICFA"), "", 0)
                End If

                Version7.Actualiza_Cfa(p_row.Item("DOCCFA"), p_row.Item("TIPCFA"), x, 0)

            Next
        End If

        ' The message uses only the first and last numbers. For example, orders 120 to 122 are
        ' reported as "desde 120 hasta la 122".
        If Primera_Orden = 0 And Ultima_Orden = 0 Then
            MsgBox("No se generó ninguna orden de fabricación")
        Else
            MsgBox("Se ha generado desde la orden de fabricación número :" & Primera_Orden & " hasta la " & Ultima_Orden)
        End If
        Rnormal()

    End Sub

    ''' <summary>
    ''' Creates one order for article ArtCes with client CliCes. It asks for either a quantity to
    ''' make or a target stock, then loads the escandallo and updates the order.
    ''' </summary>
    Sub Genera_Ordenes_Segun_Escandallo(ArtCes As String, CliCes As String, TipCes As String)  'SEGUN ESCANDALLO

        Rarena()
        Dim x, j, i As Int32
        Dim p_row, a_row, ArtCe_row As DataRow
        Dim Primera_Orden, Ultima_Orden As Integer
        Primera_Orden = 0
        Dim Creada As Boolean
        a_row = Nothing

        Dim ds1 As DataSet
        ' The stock columns read here are used later to turn a target stock into a quantity.
        ds1 = Datos.Sel("SELECT CODART, DESART, GLOART, ENTART, SALART, PSCART, PSPART FROM ART WHERE CODART = '" & Replace(ArtCes, "'", "''") & "'", "", "", False, False, "", "", False)
        If ds1.Tables(0).Rows.Count = 0 Then
            MsgBox("ARTÍCULO " & ArtCes & " NO EXISTE")
            Exit Sub
        End If
        ArtCe_row = ds1.Tables(0).Rows(0)

        ' The order header is saved before any quantity is asked for. The order therefore exists
        ' even if no line is produced.
        p_row = Datos.New_row("CFA")
        p_row.Item("DOCCFA") = Comun_Publico.Par("FABTIPORD")
        p_row.Item("TIPCFA") = "0"
        p_row.Item("NUMCFA") = Comun_Publico.Contador_Acu(Creada, "", "G", 96, "", "", "", "", "", "", "")

        p_row.Item("ESTCFA") = "P"
        p_row.Item("CLICFA") = CliCes
        p_row.Item("FECCFA") = Date.Today
        p_row.Item("HORCFA") = Comun_Publico.Valor_00(Version7.Dato_Especial("!HORA", "", "", True, "", "", "", "", 0))
        ' Unlike the orders built from needs, this header sets DF3MODCFA and DF5MODCFA to "S".
        p_row.Item("DF3MODCFA") = "S"
        p_row.Item("DF5MODCFA") = "S"
        If Comun_Publico.Empresa("DRARETO") Then
            p_row.Item("HINCFA") = 99
        End If

        If Comun_Publico.Par("CFAALMORI") = "!P-WAL" Then
            p_row.Item("ORICFA") = Comun_Publico.Par("WAL")
        Else
            p_row.Item("ORICFA") = Comun_Publico.Par("CFAALMORI")
        End If

        p_row.Item("DESCFA") = Comun_Publico.Par("WAL")
        p_row.Item("EMPCFA") = Comun_Publico.Glo_Usu
        p_row.Item("TXTCFA") = "Desde escandallo"
        p_row.Item("PROCFA") = 999999
        If Comun_Publico.Empresa("DRARETO") Then
            ' The first two characters are compared as text. For example, "85123" gives "85",
            ' which falls in "80"–"98" and yields 999998, "65010" yields 999997, and "12000" keeps
            ' 999999.
            If Mid(ArtCes, 1, 2) >= "80" And Mid(ArtCes, 1, 2) <= "98" Then
                p_row.Item("PROCFA") = 999998
            End If
            If Mid(ArtCes, 1, 2) >= "60" And Mid(ArtCes, 1, 2) <= "79" Then
                p_row.Item("PROCFA") = 999997
            End If
        End If
        Version7.QuitarNulos(p_row, True, False, "")

        If Comun_Publico.Empresa("DRARETO") Then
            ' For DRARETO, the prompt repeats until Nada stops holding for SECCFA, so the header
            ' is not saved without a line value.
            Do While Comun_Publico.Nada(p_row.Item("SECCFA"), False)
                p_row.Item("SECCFA") = InputBox("INDIQUE LÍNEA DE FABRICACIÓN" & vbCrLf & Trim(ArtCe_row("CODART")) & vbCrLf & Trim(ArtCe_row("DESART")), "LÍNEA DE FABRICACIÓN")
            Loop
        End If
        Datos.Graba("CFA", p_row, "A", "", False, "", "", "", "", "")
        i = 0
        If Primera_Orden = 0 Then
            Primera_Orden = p_row.Item("NUMCFA")
        End If

        Ultima_Orden = p_row.Item("NUMCFA")

        j = 1

        Dim CanTot As Double
        Dim CanTotAlm As Double
        Dim PesTot As Double

        ' Valor converts each typed answer. The target stock is used only when the quantity answer
        ' comes out as 0.
        CanTot = Comun_Publico.Valor(InputBox("CANTIDAD A FABRICAR DE " & ArtCe_row("CODART")))
        CanTotAlm = Comun_Publico.Valor(InputBox("STOCK DESPUÉS DE FABRICACIÓN DE " & ArtCe_row("CODART")))
        If CanTotAlm > 0 And CanTot = 0 Then
            ' The stock on hand is taken as ENTART − SALART + PSPART − PSCART. For example, a
            ' target of 500 with 1000, 700, 50 and 20 gives 330 on hand, so the quantity is 170. A
            ' target below the stock gives a negative quantity, and then no line is built.
            CanTot = CanTotAlm - (ds1.Tables(0).Rows(0)("ENTART") - ds1.Tables(0).Rows(0)("SALART") + ds1.Tables(0).Rows(0)("PSPART") - ds1.Tables(0).Rows(0)("PSCART"))
        End If

        ' PesTot is never assigned here, so it stays 0 and CanTot alone decides whether a line is
        ' built.
        If CanTot > 0 Or PesTot > 0 Then
            i = i + 10
            a_row = Datos.New_row("DF1")
            a_row.Item("DOCDF1") = p_row.Item("DOCCFA")
            a_row.Item("TIPDF1") = p_row.Item("TIPCFA")
            a_row.Item("CFADF1") = p_row.Item("NUMCFA")
            a_row.Item("LINDF1") = i
            a_row.Item("FECDF1") = Date.Today
            a_row.Item("CODDF1") = ArtCe_row("CODART")
            a_row.Item("DESDF1") = ArtCe_row("DESART")
            a_row.Item("ALMDF1") = p_row.Item("DESCFA")
            a_row.Item("CANDF1") = CanTot
            a_row.Item("PESDF1") = PesTot
        End If

        ' For DRARETO, a lot is assigned only when the article's GLOART is not "N" and
        ' Tiene_Escandallo reports an escandallo. Calcula_Lote receives the order's keys, PROCFA
        ' and date.
        If CanTot > 0 And Comun_Publico.Empresa("DRARETO") Then
            If Comun_Publico.Cadena(ArtCe_row("GLOART")) <> "N" Then
                If Datos.Tiene_Escandallo(ArtCe_row("CODART")) Then
                    a_row.Item("LOTDF1") = Version7.Calcula_Lote("CFA", "DF2", p_row.Item("DOCCFA"), p_row.Item("TIPCFA"), p_row.Item("NUMCFA"), ArtCe_row("CODART"), p_row.Item("PROCFA"), "", p_row.Item("FECCFA"), "", "", "", "", "", "", -1)
                End If
            End If
        End If

        Version7.QuitarNulos(a_row, True, False, "")
        Datos.Graba("DF1", a_row, "A", "", False, "", "", "", "", "")

        ' j is always 1 and Primera_Orden equals Ultima_Orden, so this loop handles the single order once.
        If j <> 0 Then
            For x = Primera_Orden To Ultima_Orden
                If Not Comun_Publico.Par("DF1DF2") = "X" Then
                    ' Here the escandallo is loaded against the header's origin warehouse ORICFA,
                    ' whereas the needs path passes WAL.
                    Comun_Publico.Df1_Df2_Carga_Escandallo(p_row.Item("DOCCFA"), p_row.Item("TIPCFA"), x, p_row.Item("ORICFA"), p_row.Item("CLICFA"), "", 0)
                End If

                Version7.Actualiza_Cfa(p_row.Item("DOCCFA"), p_row.Item("TIPCFA"), x, 0)

                If Comun_Publico.Empresa("DRARETO") Then
                    ' For DRARETO, the order's document, type and number are passed to
                    ' Procesa_Funcion on Forms(1).Panta as one text, separated by "|".
                    Comun_Publico.Forms(1).Panta.Procesa_Funcion("(FUN-DESDOB-CFA=" & p_row.Item("DOCCFA") & "|" & p_row.Item("TIPCFA") & "|" & x & "|1)")
                End If

            Next
        End If
        ' GALLATIA gets no closing message.
        If Not Comun_Publico.Empresa("GALLATIA") Then
            ' Primera_Orden was set from the saved header, so the "no order" text appears only if
            ' that number was 0.
            If (Primera_Orden = 0 And Ultima_Orden = 0) Then
                MsgBox("Escandallo " & ArtCes & " : No se generó ninguna orden de fabricación")
            Else
                MsgBox("Se ha generado desde la orden de fabricación número :" & Primera_Orden & " hasta la " & Ultima_Orden)
            End If
        End If

        Rnormal()
    End Sub

End Class
