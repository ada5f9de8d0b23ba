' Matches the open lines of one delivery (DEN rows for a NUMCEN) against the customer's pending
' order lines, records each assignment, and then books whatever is left onto an ALB document. The
' customer and address come from the CEN row when WNUMCEN is given, and otherwise from the form's
' text boxes. Without Glo_Tallas, matching is per article, with units and weights, through
' Procesa_Funcion, and the leftover becomes CAC/DAC lines. With Glo_Tallas, matching is per model,
' colour and size into a new CDCTC/DDCTC document. Both paths repeat full passes until a pass
' finds nothing to assign, then may regularize stock and print the ALB.
Imports Prinerex.Version7
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region " DORMIR CPC "
    Private Sub Procesa_Entrega(ByVal WNUMCEN As String, ByVal EnvCpc As String)

        ' Comm_Par4 and Comm_Par5 start empty on every call; below they are only given a lot and
        ' CA2DEN value right before each Procesa_Funcion call, so an earlier run's values are not
        ' left in place.
        Comun_Publico.Comm_Par4 = ""
        Comun_Publico.Comm_Par5 = ""

        ' The current ST0 value is kept so the caption can be put back; the two Exit Sub paths
        ' (missing customer, missing ALB) and the end of the method each restore it from
        ' TrataNulos.
        Dim TrataNulos As String = Par("ST0")
        Par_Tab.Columns("ST0").Caption = "N"

        Dim DS As DataSet
        Dim Row As DataRow

        Dim DSC As DataSet
        Dim RowC As DataRow

        Dim DSD As DataSet
        Dim RowD As DataRow

        Dim NDocA As String = "", NTipoA As String = "", NClieA As String = ""
        Dim NumLin As Integer

        Dim M_Modelo As String
        Dim M_Colores As String

        Dim Art_Sinc As Boolean

        Dim RowEN As DataRow
        Dim DsAra As DataSet

        ' Both default to "0"; if WNUMCEN is given but no CEN row matches, the order queries run
        ' with client 0 and address 0.
        Dim CliCpc As String = "0"
        Dim DieCpc As String = "0"

        Dim WEnvCpc As String
        Dim Aqui As Short
        Dim NumTalla As Integer = 0
        Dim NoResueltoTyC As Boolean, Ara_Sinc As Boolean = Nothing
        Dim Cliente As Boolean
        Dim DsCen As DataSet
        Dim Modelo_S_Tem As String

        Dim Row_CAC As DataRow

        Dim DsCpc As DataSet
        Dim ValCan As Double, ValPes As Double

        Dim RD As DataRow

        Dim DS_Art As DataSet

        Dim DS_Cli As DataSet

        ' Optional extra filter for the order query: EnvCpc "A'B" becomes " AND ENVCPC = 'A''B'"
        ' with the quote doubled, and an empty EnvCpc adds nothing.
        WEnvCpc = IIf(EnvCpc <> "", " AND ENVCPC = '" & Replace(EnvCpc, "'", "''") & "'", "")
        Dim FIL As Boolean


        ' With a WNUMCEN the customer comes from the database; without one, customer, address and
        ' delivery number are all read from the form, and WNUMCEN is overwritten for the rest of
        ' the method.
        If WNUMCEN <> "" Then
            DsCen = Datos.Sel("SELECT CLICEN, DIECEN FROM CEN WHERE NUMCEN = " & Valor(WNUMCEN))
            If DsCen.Tables(0).Rows.Count > 0 Then
                CliCpc = DsCen.Tables(0).Rows(0).Item("CLICEN")
                DieCpc = DsCen.Tables(0).Rows(0).Item("DIECEN")
            End If
        Else
            CliCpc = TextoText("CLICEN")
            DieCpc = TextoText("DIECEN")
            WNUMCEN = TextoText("NUMCEN")
        End If

        ' Per-article mode: units and weights are matched against VI_CPC_DPC order lines.
        If Not Glo_Tallas Then
            ' Each pass re-reads both sets so it sees the quantities written in the previous pass;
            ' FIL is set only when something was assigned, so a pass with no assignment ends the
            ' loop.
            Do
                FIL = False
                ' Pending order lines of this customer and address (units or weight still open,
                ' status below 'X'), oldest date first, so older orders are served first.
                DSC = Datos.Sel("SELECT DOCDPC, TIPDPC, CDCDPC, LINDPC, CODDPC, CANDPC, CA1DPC, PESDPC, PE1DPC " &
                "FROM VI_CPC_DPC INNER JOIN ART ON CODDPC = CODART " &
                "WHERE ESTCPC < 'X' AND (CANDPC > CA1DPC OR PESDPC > PE1DPC) " &
                "AND DOCCPC = DOCDPC AND TIPCPC = TIPDPC AND NUMCPC = CDCDPC AND CLICPC = " & Valor(CliCpc) &
                " AND DIECPC = " & Valor(DieCpc) & WEnvCpc &
                " ORDER BY FECCPC,NUMCPC,LINDPC")

                ' Delivery lines not yet fully assigned in units or in weight; ISNULL counts a
                ' missing counter as 0.
                DSD = Datos.Sel("SELECT NUMDEN, LINDEN, ARTDEN, CANDEN, PESDEN, ASIDEN, ASIPESDEN, LOTDEN, CA2DEN " &
                    "FROM DEN WHERE NUMDEN = " & Valor(WNUMCEN) & " AND (ISNULL(ASIDEN,0) < ISNULL(CANDEN,0) OR ISNULL(ASIPESDEN,0) < ISNULL(PESDEN,0)) " &
                    "ORDER BY LINDEN")

                For Each RowC In DSC.Tables(0).Rows
                    For Each RowD In DSD.Tables(0).Rows
                        ' Pairs by article code; every order line is tried against every open
                        ' delivery line, so one delivery line can be split over several orders.
                        If Trim(RowD("ARTDEN")) = RowC("CODDPC") Then

                            ' QuitarNulos runs on the delivery row before its counters are used in
                            ' the arithmetic below.
                            QuitarNulos(RowD)

                            ' Units to assign are the order's open quantity capped by what the
                            ' delivery line still has: order 10 with 3 served gives 7, delivery 6
                            ' with 2 assigned leaves 4, so ValCan = 4.
                            ValCan = RowC("CANDPC") - RowC("CA1DPC")
                            If ValCan > RowD("CANDEN") - RowD("ASIDEN") Then
                                ValCan = RowD("CANDEN") - RowD("ASIDEN")
                            End If

                            ValPes = RowC("PESDPC") - RowC("PE1DPC")
                            ' And binds tighter than Or: the delivery's remaining weight is used
                            ' when the order line has no weight but units are being assigned, or
                            ' when the order's open weight exceeds what the delivery has left.
                            ' Example: PESDPC 0, ValCan 4, PESDEN 12.5, ASIPESDEN 0 gives ValPes
                            ' 12.5.
                            If RowC("PESDPC") = 0 And ValCan > 0 Or ValPes > RowD("PESDEN") - RowD("ASIPESDEN") Then
                                ValPes = RowD("PESDEN") - RowD("ASIPESDEN")
                            End If

                            ' Only a positive unit or weight amount triggers the link call;
                            ' Comm_Par4 and Comm_Par5 are set just before it with this delivery
                            ' line's lot and CA2DEN.
                            If ValCan > 0 Or ValPes > 0 Then
                                Comm_Par4 = RowD("LOTDEN")
                                Comm_Par5 = RowD("CA2DEN")
                                'Function FUN-ENLACE-C-A=CPC | NumCpc | TipCpc | NumCdc | LinCpc | CodArt | CanAAM | CanAAF | Talla1 |
                                'Talla2 | Talla3 | Color | Serie | Feccpc | NumCpc | ValCpv | EanArt | CodMod | AlmCpc | LotCpc |
                                'CamArt | Potsup | CodTrc | Articu | IndCpc |  CanAlb | Depuracio | TipEncPro | AcceDir |
                                Procesa_Funcion("(FUN-ENLACE-C-A=CPC|" & RowC("DOCDPC") & "|" & RowC("TIPDPC") & "|CAC|ALB|0|" &
                                                RowC("CDCDPC") & "|" & RowC("CDCDPC") & "||||||||||||||E||||N||" & Today & "|" &
                                                RowC("LINDPC") & "|" & Valor_00(ValCan) & "|" & TextoText("VA2CPC") & "|A|0||" &
                                                Valor(ValPes) & ")")
                                ' The in-memory row is advanced too, so later order lines in the
                                ' same pass see the reduced remainder; only ASIDEN and ASIPESDEN
                                ' are written back.
                                RowD("ASIDEN") += ValCan
                                RowD("ASIPESDEN") += ValPes
                                Datos.Graba("DEN", RowD, "S", "", False, "", "ASIDEN,ASIPESDEN")
                                FIL = True
                            End If

                            ' Graba_Docu runs when the matched order document (DOCDPC, TIPDPC,
                            ' CDCDPC) differs from the previous match; the previous key survives
                            ' across passes, and the last one is written again after the loop.
                            If RowC("DOCDPC") <> NDocA Or RowC("TIPDPC") <> NTipoA Or RowC("CDCDPC") <> Valor(NClieA) Then
                                Graba_Docu(RowC("DOCDPC"), RowC("TIPDPC"), RowC("CDCDPC"), "CPC")
                            End If

                            NDocA = RowC("DOCDPC")
                            NTipoA = RowC("TIPDPC")
                            NClieA = RowC("CDCDPC")
                        End If
                    Next RowD
                Next RowC
            Loop While FIL

            ' NClieA stays empty when no line ever matched, and then no order document is written.
            If NClieA <> "" Then
                Graba_Docu(NDocA, NTipoA, NClieA, "CPC")
            End If

            'Entregas de más
            '---------------
            DS = Datos.Sel("SELECT * FROM DEN WHERE NUMDEN = " & Valor(WNUMCEN) &
                " AND (ISNULL(ASIDEN,0) < ISNULL(CANDEN,0) OR ISNULL(ASIPESDEN,0) < ISNULL(PESDEN,0)) ORDER BY LINDEN")
            ' Anything still unassigned is an over-delivery and is booked onto an ALB in CAC/DAC.
            If DS.Tables(0).Rows.Count > 0 Then
                Row = DS.Tables(0).Rows(0)
                QuitarNulos(Row)
                ' The customer row supplies the header defaults and, later, the TARCLI/TTACLI
                ' fields passed to Precios.
                DS_Cli = Datos.Get_Cli(Cliente, CliCpc)
                If DS_Cli.Tables(0).Rows.Count = 0 Then
                    MsgBox("CLIENTE No existente en Procesa_Entrega")
                    Par_Tab.Columns("ST0").Caption = TrataNulos
                    Exit Sub
                End If
                ' When the form has a VA2CPC box, an empty box means a new ALB is created and its
                ' number is shown there; a filled box must name an existing CAC, otherwise the run
                ' stops.
                If Existe_Texto("VA2CPC") Then
                    If Nada(TextoText("VA2CPC"), True) Then
                        Row_CAC = Datos.New_row("CAC")
                        Row_CAC("DOCCAC") = "ALB"
                        Row_CAC("TIPCAC") = "0"
                        ' The number comes from Contador_Acu; the header is saved with status P,
                        ' today's date, the time and the current user.
                        Row_CAC("NUMCAC") = Contador_Acu(Cliente, "", "G", 2)
                        Row_CAC("CLICAC") = DS_Cli.Tables(0).Rows(0).Item("CODCLI")
                        Row_CAC("FPACAC") = DS_Cli.Tables(0).Rows(0).Item("FPACLI")
                        Row_CAC("AGECAC") = DS_Cli.Tables(0).Rows(0).Item("AGECLI")
                        Row_CAC("DCOCAC") = DS_Cli.Tables(0).Rows(0).Item("DCOCLI")
                        Row_CAC("DPPCAC") = DS_Cli.Tables(0).Rows(0).Item("DPPCLI")
                        Row_CAC("DESCAC") = DS_Cli.Tables(0).Rows(0).Item("DESCLI")
                        Row_CAC("IVACAC") = DS_Cli.Tables(0).Rows(0).Item("IVACLI")
                        Row_CAC("REQCAC") = DS_Cli.Tables(0).Rows(0).Item("REQCLI")
                        Row_CAC("DIECAC") = DS_Cli.Tables(0).Rows(0).Item("DIXCLI")
                        Row_CAC("ESTCAC") = "P"
                        Row_CAC("FECCAC") = Today
                        Row_CAC("HORCAC") = Hora()
                        Row_CAC("EMPCAC") = Glo_Usu
                        QuitarNulos(Row_CAC, True)
                        Datos.Graba("CAC", Row_CAC, "A")
                        If Existe_Texto("VA2CPC") Then
                            Texto("VA2CPC").Text = Row_CAC("NUMCAC")
                        End If
                    Else
                        DsCpc = Datos.Sel("SELECT * FROM CAC WHERE NUMCAC = " & Valor(TextoText("VA2CPC")))
                        If DsCpc.Tables(0).Rows.Count > 0 Then
                            Row_CAC = DsCpc.Tables(0).Rows(0)
                        Else
                            MsgBox("ALBARAN No existente en Procesa_Entrega")
                            Par_Tab.Columns("ST0").Caption = TrataNulos
                            Exit Sub
                        End If
                    End If
                Else
                    ' Without a VA2CPC box, the first ALB of this customer dated Glo_Hoy is
                    ' reused, or a new one is created with the same defaults as above.
                    DsCpc = Datos.Sel("SELECT * FROM CAC WHERE CLICAC = " & DS_Cli.Tables(0).Rows(0).Item("CODCLI") & " AND FECCAC = '" & Glo_Hoy & "'")
                    If DsCpc.Tables(0).Rows.Count > 0 Then
                        Row_CAC = DsCpc.Tables(0).Rows(0)
                    Else
                        Row_CAC = Datos.New_row("CAC")
                        Row_CAC("DOCCAC") = "ALB"
                        Row_CAC("TIPCAC") = "0"
                        Row_CAC("NUMCAC") = Contador_Acu(Cliente, "", "G", 2)
                        Row_CAC("CLICAC") = DS_Cli.Tables(0).Rows(0).Item("CODCLI")
                        Row_CAC("FPACAC") = DS_Cli.Tables(0).Rows(0).Item("FPACLI")
                        Row_CAC("AGECAC") = DS_Cli.Tables(0).Rows(0).Item("AGECLI")
                        Row_CAC("DCOCAC") = DS_Cli.Tables(0).Rows(0).Item("DCOCLI")
                        Row_CAC("DPPCAC") = DS_Cli.Tables(0).Rows(0).Item("DPPCLI")
                        Row_CAC("DESCAC") = DS_Cli.Tables(0).Rows(0).Item("DESCLI")
                        Row_CAC("IVACAC") = DS_Cli.Tables(0).Rows(0).Item("IVACLI")
                        Row_CAC("REQCAC") = DS_Cli.Tables(0).Rows(0).Item("REQCLI")
                        Row_CAC("DIECAC") = DS_Cli.Tables(0).Rows(0).Item("DIXCLI")
                        Row_CAC("ESTCAC") = "P"
                        Row_CAC("FECCAC") = Today
                        Row_CAC("HORCAC") = Hora()
                        Row_CAC("EMPCAC") = Glo_Usu
                        QuitarNulos(Row_CAC, True)
                        Datos.Graba("CAC", Row_CAC, "A")
                    End If
                End If
                ' Each remaining delivery line becomes one DAC line carrying its unassigned units
                ' and weight; ASIDEN is not advanced in this loop.
                For Each Row In DS.Tables(0).Rows
                    QuitarNulos(Row)
                    RowD = Datos.New_row("DAC")
                    ' Line numbers step by 10 above the highest saved one: with lines up to 30
                    ' this gets 40, and because each line is saved before the next iteration, the
                    ' next one gets 50.
                    NumLin = CInt(10 + Datos.Max_Campo("DAC", "LINDAC", "DOCDAC = 'ALB' AND TIPDAC = '0' AND CDCDAC = " & Row_CAC("NUMCAC")))
                    RowD("DOCDAC") = "ALB"
                    RowD("TIPDAC") = "0"
                    RowD("CDCDAC") = Row_CAC("NUMCAC")
                    RowD("LINDAC") = NumLin
                    RowD("CODDAC") = Row("ARTDEN")
                    RowD("CANDAC") = Row("CANDEN") - Row("ASIDEN")
                    RowD("PESDAC") = Row("PESDEN") - Row("ASIPESDEN")
                    RowD("ALMDAC") = Row("ALMDEN")
                    RowD("DESDAC") = Row("DESDEN")
                    RowD("LOTDAC") = Row("LOTDEN")
                    RowD("CA2DAC") = Row("CA2DEN")
                    DS_Art = Datos.Get_Art(Art_Sinc, Row("ARTDEN"), "CODART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART,ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART,UPCART,PMCART")
                    ' Precios receives the article's price, VAT and discount fields and the
                    ' customer's tariff fields, together with the line's PREDAC and discount
                    ' fields; TOTDAC is computed only after this call.
                    Precios("E", DS_Art.Tables(0).Rows(0).Item("CODART"), RowD("CANDAC"), CliCpc, Today, "", "CAC", "0",
                            DS_Art.Tables(0).Rows(0).Item("PROART"), DS_Art.Tables(0).Rows(0).Item("FAMART"),
                            DS_Art.Tables(0).Rows(0).Item("PV1ART"), DS_Art.Tables(0).Rows(0).Item("PV2ART"),
                            DS_Art.Tables(0).Rows(0).Item("PV3ART"), DS_Art.Tables(0).Rows(0).Item("PV4ART"),
                            DS_Art.Tables(0).Rows(0).Item("PV5ART"), DS_Art.Tables(0).Rows(0).Item("PV6ART"),
                            DS_Art.Tables(0).Rows(0).Item("IVAART"), DS_Art.Tables(0).Rows(0).Item("UNCART"),
                            DS_Art.Tables(0).Rows(0).Item("DT1ART"), DS_Cli.Tables(0).Rows(0).Item("TARCLI"),
                            DS_Cli.Tables(0).Rows(0).Item("TTACLI"), RowD("PREDAC"),
                            RowD("DT1DAC"), RowD("DT2DAC"), RowD("DT3DAC"), 0, False, "",
                            Cadena(DS_Art.Tables(0).Rows(0).Item("IOFART")),
                            Cadena(DS_Art.Tables(0).Rows(0).Item("FOFART")), DieCpc, IdPantalla, False, 0, "", RowD("ALMDAC"))
                    RowD("KOUDAC") = Row("KOUDEN")
                    RowD("TOTDAC") = Total_Linea(RowD, "DAC", 2)
                    ' Unit cost comes from the ARA record of article, store and lot when USAUPCARA
                    ' is "S" and Get_Ara leaves Ara_Sinc False; otherwise it comes from the
                    ' article column named by TIPOCOS, e.g. "PMC" reads PMCART, which is in the
                    ' column list fetched above.
                    If Par("USAUPCARA") = "S" Then
                        DsAra = Datos.Get_Ara(Ara_Sinc, RowD("CODDAC"), RowD("ALMDAC"), RowD("LOTDAC"))
                        If Ara_Sinc = False Then
                            RowD("UPCDAC") = DsAra.Tables(0).Rows(0).Item("UPCARA")
                        End If
                    Else
                        RowD("UPCDAC") = DS_Art.Tables(0).Rows(0).Item(Par("TIPOCOS") & "ART")
                    End If
                    QuitarNulos(RowD)
                    ' An ARA record for this article, store and lot is created if missing, before
                    ' the line is saved.
                    If Datos.Existe_Ara(RowD("CODDAC"), RowD("ALMDAC"), RowD("LOTDAC")) = False Then
                        Datos.Crea_Ara(RowD("CODDAC"), RowD("ALMDAC"), RowD("LOTDAC"))
                    End If

                    ' With OBLDCODOCU set, both codes come from the article; if either one is
                    ' empty, both fall back to "00000" together.
                    If Par("OBLDCODOCU") = "S" Then
                        Dim DsAux As DataSet = Datos.Sel("SELECT CCOART, FASART FROM ART WHERE CODART = '" & Replace(Cadena(RowD("CODDAC")), "'", "''") & "'")
                        RowD("CCODAC") = Cadena(DsAux.Tables(0).Rows(0).Item("CCOART"))
                        RowD("FASDAC") = Cadena(DsAux.Tables(0).Rows(0).Item("FASART"))
                        If Nada(RowD("CCODAC")) Or Nada(RowD("FASDAC")) Then
                            RowD("CCODAC") = "00000"
                            RowD("FASDAC") = "00000"
                        End If
                    End If
                    Datos.Graba("DAC", RowD, "A")
                Next Row
                ' Header totals are recalculated once, after all over-delivery lines are written.
                Actualiza_Totales_Doc("E", Row_CAC("DOCCAC"), Row_CAC("TIPCAC"), Row_CAC("NUMCAC"), -1)
                MiBeep()
                MsgBox("AVISO: Se entregaron más artículos de los pendientes de servir en pedidos de cliente",
                    MsgBoxStyle.Information)
            End If
            ' Graba_Docu runs for the ALB named in VA2CPC, whether it was created here or typed
            ' in.
            If TextoText("VA2CPC") <> "" Then
                Graba_Docu("ALB", "0", TextoText("VA2CPC"), "CAC")
            End If
            ' When the form shows VA0CEN, the delivery is linked to the ALB both on screen and in
            ' the CEN row, the ALB takes SRECEN into SRECAC, totals are refreshed and the ALB is
            ' unlocked for Glo_Usu.
            If Existe_Texto("VA0CEN") Then
                Texto("VA0CEN").Text = "ALB" : Texto("VA1CEN").Text = "0" : Texto("VA3CEN").Text = Texto("VA2CPC").Text
                Datos.Sql("UPDATE CEN SET VA0CEN = 'ALB', VA1CEN = '0', VA3CEN = " & Valor(TextoText("VA2CPC")) & " WHERE NUMCEN = " & Valor(WNUMCEN), "", False, True)
                Datos.Sql("UPDATE CAC SET SRECAC = '" & Replace(TextoText("SRECEN"), "'", "''") & "' " &
                 "WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = " & Valor(TextoText("VA2CPC")), "", False, True)
                Actualiza_Totales_Doc("E", Texto("VA0CEN").Text, Texto("VA1CEN").Text, Texto("VA3CEN").Text, -1, No_Hagas_Activated, True)
                DesBloquea_Doc("CAC", Texto("VA0CEN").Text, Texto("VA1CEN").Text, Texto("VA3CEN").Text, Glo_Usu)
            End If
        Else

            ' Size/colour mode: the ALB is built in CDCTC/DDCTC instead of CAC/DAC.
            Row = Datos.New_row("CDCTC")
            Row("DOCCDCTC") = "ALB"
            Row("TIPCDCTC") = "0"
            Row("SERCDCTC") = Par("SER")
            ' A blank SER only warns; the header then uses series "000", which also scopes the
            ' next number.
            If Nada(Par("SER")) Then
                MsgBox("AVISO: El parámetro SER (serie/campaña) está en blanco") : Row("SERCDCTC") = "000"
            End If
            ' Numbers are per series: the highest NUMCDCTC in the series plus 1, so 41 gives 42.
            Row("NUMCDCTC") = 1 + Datos.Max_Campo("CDCTC", "NUMCDCTC",
                                                         "SERCDCTC = '" & Row("SERCDCTC") & "'")
            Row("CLICDCTC") = CliCpc
            Row("DIECDCTC") = DieCpc
            Row("FECCDCTC") = Today
            Row("AGECDCTC") = 1
            Row("FPACDCTC") = 1
            Row("ESTCDCTC") = "P"
            QuitarNulos(Row, True)
            Datos.Graba("CDCTC", Row, "A")
            NumLin = 0
            M_Modelo = "" : M_Colores = ""
            Do
                FIL = False
                ' This mode compares units only; weights are not matched.
                DS = Datos.Sel("SELECT * FROM DEN WHERE NUMDEN = " & Valor(WNUMCEN) &
                     " AND ASIDEN < CANDEN ORDER BY LINDEN")

                For Each RowD In DS.Tables(0).Rows
                    QuitarNulos(RowD)
                    'Llamada a Ean_Modelo_Color_Talla, que me deja todos los EANs del articulo en un string DV. 
                    'Será el propio procedimiento el que me averigue el tamaño de cada cadena de EAN y las devuelva ordenadas.
                    Modelo_S_Tem = RowD("ARTDEN") : Aqui = NumTalla
                    ' Ean_Modelo_Color_Talla fills model, colour and size index from the article,
                    ' with Aqui carrying NumTalla in and out; lines it cannot resolve
                    ' (NoResueltoTyC) are skipped here and stay pending.
                    Ean_Modelo_Color_Talla(Modelo_S_Tem, M_Modelo, M_Colores, Aqui, NoResueltoTyC)
                    NumTalla = Aqui

                    If NoResueltoTyC = False Then
                        ' Each size has its own pair of columns; Replace turns the placeholder
                        ' into this size, e.g. NumTalla 3 makes "CXXDDCTC > SXXDDCTC" read
                        ' "C03DDCTC > S03DDCTC", so only PED lines still open in that size are
                        ' returned.
                        DSC = Datos.Sel(Replace("SELECT * FROM CDCTC, DDCTC WHERE ESTCDCTC < 'X' AND DOCCDCTC = 'PED' " &
                    "AND DOCCDCTC = DOCDDCTC AND TIPCDCTC = TIPDDCTC AND SERCDCTC = SERDDCTC AND NUMCDCTC = NUMDDCTC " &
                    "AND CLICDCTC = " & Valor(CliCpc) & " AND DIECDCTC = " & Valor(DieCpc) & " AND MODDDCTC = '" & Replace(M_Modelo, "'", "''") &
                    "' AND COLDDCTC = '" & Replace(M_Colores, "'", "''") & "' AND CXXDDCTC > SXXDDCTC " &
                    "ORDER BY FECCDCTC,NUMCDCTC,LINDDCTC", "XXDDCTC", Format(NumTalla, "00") & "DDCTC"))

                        For Each RowC In DSC.Tables(0).Rows
                            ' Open quantity in this size, capped by the delivery line's remainder:
                            ' C03 8 and S03 5 give 3, and with CANDEN 2 and ASIDEN 0 it drops to
                            ' 2.
                            ValCan = RowC("C" & Format(NumTalla, "00") & "DDCTC") - RowC("S" & Format(NumTalla, "00") & "DDCTC")
                            If ValCan > RowD("CANDEN") - RowD("ASIDEN") Then
                                ValCan = RowD("CANDEN") - RowD("ASIDEN")
                            End If

                            ' The delivery line and the order line are both saved for each order
                            ' line, so units move from order to ALB one step at a time.
                            RowD("ASIDEN") += ValCan
                            Datos.Graba("DEN", RowD, "S")

                            RowC("S" & Format(NumTalla, "00") & "DDCTC") += ValCan
                            Datos.Graba("DDCTC", RowC, "S")

                            ' One ALB line per model and colour: an existing line is reused and
                            ' its size column increased, otherwise a new line takes store, price
                            ' and discount from the order line.
                            DSD = Datos.Sel("SELECT * FROM DDCTC WHERE DOCDDCTC = 'ALB' AND TIPDDCTC = '0' AND " &
                              "SERDDCTC = '" & Row("SERCDCTC") & "' AND NUMDDCTC = " & Row("NUMCDCTC") & " AND " &
                              "MODDDCTC = '" & Replace(M_Modelo, "'", "''") & "' AND COLDDCTC = '" & Replace(M_Colores, "'", "''") & "'")
                            If DSD.Tables(0).Rows.Count = 0 Then
                                NumLin += 10
                                'Tallas y colores del cliente
                                'Son los de la RowC línea del pedido de cliente
                                RowEN = Datos.New_row("DDCTC")
                                RowEN("DOCDDCTC") = Row("DOCCDCTC")
                                RowEN("TIPDDCTC") = Row("TIPCDCTC")
                                RowEN("SERDDCTC") = Row("SERCDCTC")
                                RowEN("NUMDDCTC") = Row("NUMCDCTC")
                                RowEN("LINDDCTC") = NumLin
                                RowEN("ALMDDCTC") = RowC("ALMDDCTC")
                                RowEN("MODDDCTC") = M_Modelo
                                RowEN("COLDDCTC") = M_Colores
                                RowEN("PREDDCTC") = RowC("PREDDCTC")
                                RowEN("DT1DDCTC") = RowC("DT1DDCTC")
                            Else
                                RowEN = DSD.Tables(0).Rows(0)
                            End If
                            QuitarNulos(RowEN)
                            RowEN("C" & Format(NumTalla, "00") & "DDCTC") += ValCan
                            ' Total and quantity are recomputed from all size columns after each
                            ' addition.
                            RowEN("TOTDDCTC") = Total_Linea_Tyc(RowEN, "DDCTC")
                            RowEN("CANDDCTC") = Cantidad_Linea_Tyc(RowEN, "DDCTC")
                            Datos.Graba("DDCTC", RowEN, "")
                            ' FIL is set for every order line processed here, so another pass
                            ' re-reads the delivery.
                            FIL = True
                        Next RowC
                    End If
                Next RowD
            Loop While FIL
            ' Delivery units still unassigned after matching are forced onto the ALB.
            DS = Datos.Sel("SELECT * FROM DEN WHERE NUMDEN = " & Valor(WNUMCEN) &
                     " AND ASIDEN < CANDEN ORDER BY LINDEN")
            If DS.Tables(0).Rows.Count > 0 Then
                'Entregas de más
                ' Si no hay suficientes tallas y colores en el pedido del cliente
                ' habrá que coger las tallas y colores del pedido original de Tyc
                '--------------------------------------------------------------------------
                For Each RowD In DS.Tables(0).Rows
                    QuitarNulos(RowD)
                    ' The whole remainder is assigned at once, so the line leaves the pending set.
                    ValCan = RowD("CANDEN") - RowD("ASIDEN")
                    RowD("ASIDEN") += ValCan
                    Datos.Graba("DEN", RowD, "S")

                    'Saca M_Modelo y M_Colores
                    Modelo_S_Tem = RowD("ARTDEN") : Aqui = NumTalla
                    Ean_Modelo_Color_Talla(Modelo_S_Tem, M_Modelo, M_Colores, Aqui, NoResueltoTyC)
                    NumTalla = Aqui

                    DSD = Datos.Sel("SELECT * FROM DDCTC WHERE DOCDDCTC = 'ALB' AND TIPDDCTC = '0' AND " &
                              "SERDDCTC = '" & Row("SERCDCTC") & "' AND NUMDDCTC = " & Row("NUMCDCTC") & " AND " &
                              "MODDDCTC = '" & Replace(M_Modelo, "'", "''") & "' AND COLDDCTC = '" & Replace(M_Colores, "'", "''") & "'")
                    If DSD.Tables(0).Rows.Count = 0 Then
                        NumLin += 10
                        RowEN = Datos.New_row("DDCTC")
                        RowEN("DOCDDCTC") = Row("DOCCDCTC")
                        RowEN("TIPDDCTC") = Row("TIPCDCTC")
                        RowEN("SERDDCTC") = Row("SERCDCTC")
                        RowEN("NUMDDCTC") = Row("NUMCDCTC")
                        RowEN("LINDDCTC") = NumLin
                        ' New lines here take store WAL and, when Get_Mode leaves Art_Sinc False,
                        ' the model's PV1MODE price, because there is no order line to copy from.
                        RowEN("ALMDDCTC") = Par("WAL")
                        RowEN("MODDDCTC") = M_Modelo
                        RowEN("COLDDCTC") = M_Colores
                        DS_Art = Datos.Get_Mode(Art_Sinc, M_Modelo, "*")
                        If Art_Sinc = False Then
                            RowEN("PREDDCTC") = DS_Art.Tables(0).Rows(0).Item("PV1MODE")
                        End If
                    Else
                        RowEN = DSD.Tables(0).Rows(0)
                    End If
                    QuitarNulos(RowEN)
                    RowEN("C" & Format(NumTalla, "00") & "DDCTC") += ValCan
                    RowEN("TOTDDCTC") = Total_Linea_Tyc(RowEN, "DDCTC")
                    RowEN("CANDDCTC") = Cantidad_Linea_Tyc(RowEN, "DDCTC")
                    Datos.Graba("DDCTC", RowEN, "")
                Next RowD
                MsgBox("AVISO: Deberá modificar el albarán manualmente. Se hacen más entregas que las cantidades de pedidos pendientes")
            End If
        End If

        ' Regularizacion de Mermas por Embalado a cero con lote,almacen introducido y diferencia 
        ' por entregas.
        '-----------------------------------------------------------------------------------------------------------|
        If Empresa("AGRIDIV") Then
            ' With AGRIDIV, lots in this delivery whose unit stock (ENTARA - SALARA) is zero but
            ' that still hold weight (PESARA non-zero) get a MERMA regularization with zero
            ' quantities.
            DS = Datos.Sel("SELECT ARTARA, LOTARA, ALMARA FROM DEN INNER JOIN ARA ON ARTDEN = ARTARA AND LOTDEN = LOTARA AND ALMDEN = ALMARA " &
                   "WHERE NUMDEN = " & Valor(WNUMCEN) &
                   " AND (ENTARA-SALARA) = 0 AND CANDEN <> 0 AND LOTDEN <> '' AND PESARA <> 0")

            For Each RD In DS.Tables(0).Rows
                Regulariza_Stock(RD("ARTARA"), RD("ALMARA"), RD("LOTARA"), "MERMA", 0, 0, "")
            Next
        End If

        ' Restores the ST0 caption saved at the start.
        Par_Tab.Columns("ST0").Caption = TrataNulos

        If Existe_Texto("VA2CPC") Then
            ' Prints only when VA2CPC holds a number; the title filter selects that ALB by DOCCAC,
            ' TIPCAC and NUMCAC and is passed as both title arguments with the LISCAC layout. In
            ' size/colour mode this method does not set VA2CPC.
            If Not Nada(Texto("VA2CPC").Text, True) Then
                Dim Tit As String
                Tit = Quita_and(Construct("ALB", "{CAC.DOCCAC}", "A", True) & Construct("0", "{CAC.TIPCAC}", "A", True) &
                  Construct(Texto("VA2CPC").Text, "{CAC.NUMCAC}", "N", True))
                Imprime(Par("LISCAC"), Tit, Tit)
            End If
        End If

    End Sub
#End Region

End Class
