#Region "Imports"

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Gma.QrCodeNet.Encoding
Imports System.Windows.Forms
Imports MimeKit
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports SigPlusNET
Imports System.Security.Policy
Imports System.Net.Http.Headers
Imports System
#End Region

Partial Public Class FR_MANT
    Inherits Form

#Region "Declaraciones"

#End Region



#Region "Funciones"


    ''' <summary>
    ''' Creates one ALB delivery note, a CAC header with DAC lines, for each customer in the
    ''' cost-centre and customer ranges, built from DFP lines grouped by cost centre, phase,
    ''' description and price. Each range reaches Construct as an Ini:Fin pair, and FecFin becomes
    ''' the note date.
    ''' </summary>
    Private Sub Genera_Albaran_Desde_Dfp(ByVal FecIni As String, ByVal FecFin As String, ByVal CliIni As String, ByVal CliFin As String, ByVal CcoIni As String, ByVal CcoFin As String, ByVal FasIni As String, ByVal FasFin As String)

        Dim CADENA As String
        Dim QueryCCO As String
        Dim DFP As DataSet
        Dim DSCCO As DataSet
        Dim ART As DataSet
        Dim dr As DataRow
        Dim DR1 As DataRow
        Dim dr2 As DataRow
        Dim drDfp As DataRow
        Dim CODART As String
        Dim DESART As String
        Dim NRECAC As String
        Dim PREDAC As Double
        Dim DT1DAC As Double
        Dim DT2DAC As Double
        Dim DT3DAC As Double
        Dim Cuantos As Integer
        Dim OkNok As Boolean
        Dim BaseImp As Double
        Dim TIVA As Boolean
        Dim AlbIni As Integer
        Dim AlbFin As Integer
        ' AlbIni keeps the first note number created and AlbFin the last. Both stay 0 while
        ' nothing has been generated, and the final check relies on that.
        AlbIni = 0
        AlbFin = 0

        ' DISTINCT lists each customer once even when it owns several cost centres in the range.
        ' The CLI columns fetched here are copied onto the note header later.
        QueryCCO = "SELECT DISTINCT CLICCO, NOMCLI, FPACLI, AGECLI, DCOCLI, DPPCLI, DESCLI, IVACLI, REQCLI, DIXCLI FROM CCO INNER JOIN CLI ON CLICCO = CODCLI WHERE " & _
           Quita_and(Construct(CcoIni & ":" & CcoFin, "CODCCO", "A") & _
                        Construct(CliIni & ":" & CliFin, "CLICCO", "N"))

        DSCCO = Datos.Sel(QueryCCO)

        For Each DR1 In DSCCO.Tables(0).Rows

            'Comprobar si ya se habia generado ese albaran para ese cliente e igual numero de pedido
            NRECAC = "DFP" & formato(FecIni, "yyyymmdd") & ":" & formato(FecFin, "yyyymmdd")
            ' The reference is "DFP" followed by both dates, so a rerun over the same dates finds
            ' this customer's earlier note and only warns. The cost-centre and phase ranges are
            ' not part of this key, so a later run for other centres over the same dates is
            ' skipped too.
            If Datos.Sel("SELECT * FROM CAC WHERE CLICAC = " & DR1("CLICCO") & " AND NRECAC = '" & NRECAC & "'").Tables(0).Rows.Count > 0 Then
                MsgBox("AVISO: Albarán del cliente " & DR1("NOMCLI") & " referencia " & NRECAC & " ya había sido generado")
            Else
                ' Rarena is called once for each customer that passes the check, while Rnormal is
                ' called only once, after the loop.
                Rarena()

                'Agrupar las lineas de Albaranes 

                CADENA = "SELECT CCODFP, FASDFP, DESDFP, MAX(KOUDFP) AS KOUDFP, MAX(CPOCCO) AS CPOCCO, MAX(CLICCO) AS CLICCO, SUM(CANDFP) AS CANTIDAD, SUM(PESDFP) AS PESO, SUM(TOTDFP) AS TOTDFP, MAX(CODDFP) AS CODDFP, MAX(FAMART) AS FAMART, MAX(PV1ART) AS PV1ART, MAX(PV2ART) AS PV2ART, MAX(PV3ART) AS PV3ART, MAX(PV4ART) AS PV4ART, MAX(PV5ART) AS PV5ART, MAX(PV6ART) AS PV6ART, MAX(MG1ART) AS MG1ART, MAX(MG2ART) AS MG2ART, MAX(MG3ART) AS MG3ART, MAX(MG4ART) AS MG4ART, MAX(MG5ART) AS MG5ART, MAX(MG6ART) AS MG6ART, MAX(IVAART) AS IVAART, MAX(UNCART) AS UNCART, MAX(DT1ART) AS DT1ART, MAX(IOFART) AS IOFART, MAX(FOFART) AS FOFART, MAX(TARCLI) AS TARCLI, MAX(TTACLI) AS TTACLI, MAX(PMATCCO) AS PMATCCO " & _
                 " FROM VI_CFP_DFP INNER JOIN ART ON CODART = CODDFP INNER JOIN CCO ON CCODFP = CODCCO INNER JOIN CLI ON CLICCO = CODCLI" & _
                " WHERE "
                ' Only this first fragment, which follows WHERE directly, is passed through
                ' Quita_and. The later fragments are appended as they are.
                CADENA = CADENA & Quita_and(Construct(FecIni & ":" & FecFin, "FECCFP", "F"))
                CADENA = CADENA & Construct(CcoIni & ":" & CcoFin, "CCODFP", "A")
                CADENA = CADENA & Construct(FasIni & ":" & FasFin, "FASDFP", "A")
                ' Limiting the query to this customer means every grouped row belongs to DR1, so
                ' the CLICAC taken from the first row below is DR1's customer.
                CADENA = CADENA & Construct(DR1("CLICCO"), "CLICCO", "N")
                CADENA = CADENA & " AND TOTDFP <> 0 "
                ' PREDFP is grouped on but not selected, so the same cost centre, phase and
                ' description at two prices yield two lines. Rows with TOTDFP 0 are dropped before
                ' grouping, and a group survives if either its summed quantity or its summed
                ' weight is nonzero.
                CADENA = CADENA & " GROUP BY CCODFP, FASDFP, DESDFP, PREDFP HAVING SUM(CANDFP) <> 0 OR SUM(PESDFP) <> 0 "

                DFP = Datos.Sel(CADENA)
                ' A customer with no matching DFP rows gets no note and no message.
                If DFP.Tables(0).Rows.Count = 0 Then
                Else
                    CADENA = "SELECT COUNT(*)  " & _
                                 " FROM VI_CAP_DAP INNER JOIN ART ON CODART = CODDAP INNER JOIN CCO ON CCODAP = CODCCO INNER JOIN CLI ON CLICCO = CODCLI" & _
                                " WHERE "
                    CADENA = CADENA & Quita_and(Construct(FecIni & ":" & FecFin, "FECCAP", "F"))
                    CADENA = CADENA & Construct(CcoIni & ":" & CcoFin, "CCODAP", "A")
                    CADENA = CADENA & Construct(FasIni & ":" & FasFin, "FASDAP", "A")
                    CADENA = CADENA & Construct(DR1("CLICCO"), "CLICCO", "N")
                    CADENA = CADENA & " AND TOTDAP <> 0 AND ESTCAP <> 'X' "

                    ' Open supplier notes under the same filters (ESTCAP not X) only raise a
                    ' warning, and generation continues.
                    If Datos.Sel(CADENA).Tables(0).Rows(0)(0) > 0 Then Call MsgBox("AVISO Existen albaranes de proveedor pendientes del cliente " & DR1("NOMCLI") & " y centros " & CcoIni & "-" & CcoFin)

                    dr = Datos.New_row("CAC")
                    dr("DOCCAC") = "ALB"
                    dr("TIPCAC") = "0"
                    ' The number comes from Contador_Acu before the header is saved. AlbIni is set
                    ' only by the first note of the run.
                    dr("NUMCAC") = Contador_Acu(0, "", "G", 2)
                    If AlbIni = 0 Then AlbIni = dr("NUMCAC")
                    AlbFin = dr("NUMCAC")
                    dr("CLICAC") = DFP.Tables(0).Rows(0)("CLICCO")
                    dr("FPACAC") = DR1("FPACLI")
                    dr("AGECAC") = DR1("AGECLI")
                    dr("DCOCAC") = DR1("DCOCLI")
                    dr("DPPCAC") = DR1("DPPCLI")
                    dr("DESCAC") = DR1("DESCLI")
                    dr("IVACAC") = DR1("IVACLI")
                    dr("REQCAC") = DR1("REQCLI")
                    dr("DIECAC") = DR1("DIXCLI")
                    dr("ESTCAC") = "P"
                    ' The note date is the end of the range, and FECCAC is also what PRECIOS
                    ' receives below.
                    dr("FECCAC") = FecFin
                    dr("HORCAC") = Hora()
                    dr("NRECAC") = NRECAC
                    dr("EMPCAC") = Glo_Usu
                    QuitarNulos(dr)
                    ' The header is saved before any line, and its DOC, TIP and NUM values are
                    ' copied into every DAC line as the link.
                    Datos.Graba("CAC", dr)

                    Cuantos = 0
                    CADENA = ""
                    For Each drDfp In DFP.Tables(0).Rows

                        QuitarNulos(drDfp)

                        ' Lines are numbered in steps of ten: 10, 20, 30 and so on.
                        Cuantos = Cuantos + 10
                        dr2 = Datos.New_row("DAC")
                        dr2("DOCDAC") = dr("DOCCAC")
                        dr2("TIPDAC") = dr("TIPCAC")
                        dr2("CDCDAC") = dr("NUMCAC")


                        dr2("LINDAC") = Cuantos
                        CODART = Comun_Publico.Cadena(drDfp("CODDFP"))
                        ' An empty article code is stored as "-", and that value is also used for
                        ' the Get_Art lookup and for PRECIOS.
                        If CODART = "" Then CODART = "-"
                        dr2("CODDAC") = CODART
                        dr2("KOUDAC") = drDfp("KOUDFP")
                        dr2("CANDAC") = drDfp("CANTIDAD")
                        dr2("PESDAC") = drDfp("PESO")

                        dr2("CCODAC") = drDfp("CCODFP")
                        dr2("FASDAC") = drDfp("FASDFP")

                        dr2("ALMDAC") = Par("WAL")   'primer almacen por defecto

                        dr2("DESDAC") = drDfp("DESDFP")

                        ART = Datos.Get_Art(OkNok, CODART, "DESART")
                        ' DESART is compared with DESDFP below to choose how the price is
                        ' obtained. It is empty whenever Get_Art sets OkNok to True.
                        If OkNok Then DESART = "" Else DESART = ART.Tables(0).Rows(0)("DESART")


                        ' These are reset for each line so the previous line's values cannot carry
                        ' over. In the two average-cost branches the discounts stay zero.
                        PREDAC = 0
                        DT1DAC = 0
                        DT2DAC = 0
                        DT3DAC = 0

                        ' Si tiene % de material --> Precio Medio * CANTIDADES * (1 + % Material/100)
                        '2=> si el precio del cliente es diferente que el precio medio hay que coger el cliente
                        '3=> si el centro de coste tiene el %Material distinto de 0, hay que coger este %
                        If drDfp("PMATCCO") <> 0 Then
                            ' K lines divide the total by the summed weight and other lines by the
                            ' summed quantity, giving an average unit cost that is raised by the
                            ' cost-centre percentage. For example, TOTDFP 200, PESO 50 and PMATCCO
                            ' 10 give 4 × 1.1 = 4.4.
                            If drDfp("KOUDFP") = "K" Then
                                PREDAC = drDfp("TOTDFP") / drDfp("PESO") * (1 + drDfp("PMATCCO") / 100)
                            Else
                                PREDAC = drDfp("TOTDFP") / drDfp("CANTIDAD") * (1 + drDfp("PMATCCO") / 100)
                            End If
                        Else
                            ' When the grouped description differs from the article's own, the
                            ' price is the average cost plus the margin of the customer's tariff
                            ' TARCLI 1 to 6, and any other value uses MG1ART. For example, TOTDFP
                            ' 100, CANTIDAD 20, TARCLI "3" and MG3ART 25 give 5 × 1.25 = 6.25.
                            If drDfp("DESDFP") <> DESART Then
                                If drDfp("KOUDFP") = "K" Then
                                    Select Case drDfp("TARCLI").ToString
                                        Case "1"
                                            PREDAC = drDfp("TOTDFP") / drDfp("PESO") * (1 + drDfp("MG1ART") / 100)
                                        Case "2"
                                            PREDAC = drDfp("TOTDFP") / drDfp("PESO") * (1 + drDfp("MG2ART") / 100)
                                        Case "3"
                                            PREDAC = drDfp("TOTDFP") / drDfp("PESO") * (1 + drDfp("MG3ART") / 100)
                                        Case "4"
                                            PREDAC = drDfp("TOTDFP") / drDfp("PESO") * (1 + drDfp("MG4ART") / 100)
                                        Case "5"
                                            PREDAC = drDfp("TOTDFP") / drDfp("PESO") * (1 + drDfp("MG5ART") / 100)
                                        Case "6"
                                            PREDAC = drDfp("TOTDFP") / drDfp("PESO") * (1 + drDfp("MG6ART") / 100)
                                        Case Else
                                            PREDAC = drDfp("TOTDFP") / drDfp("PESO") * (1 + drDfp("MG1ART") / 100)
                                    End Select
                                Else
                                    Select Case drDfp("TARCLI").ToString
                                        Case "1"
                                            PREDAC = drDfp("TOTDFP") / drDfp("CANTIDAD") * (1 + drDfp("MG1ART") / 100)
                                        Case "2"
                                            PREDAC = drDfp("TOTDFP") / drDfp("CANTIDAD") * (1 + drDfp("MG2ART") / 100)
                                        Case "3"
                                            PREDAC = drDfp("TOTDFP") / drDfp("CANTIDAD") * (1 + drDfp("MG3ART") / 100)
                                        Case "4"
                                            PREDAC = drDfp("TOTDFP") / drDfp("CANTIDAD") * (1 + drDfp("MG4ART") / 100)
                                        Case "5"
                                            PREDAC = drDfp("TOTDFP") / drDfp("CANTIDAD") * (1 + drDfp("MG5ART") / 100)
                                        Case "6"
                                            PREDAC = drDfp("TOTDFP") / drDfp("CANTIDAD") * (1 + drDfp("MG6ART") / 100)
                                        Case Else
                                            PREDAC = drDfp("TOTDFP") / drDfp("CANTIDAD") * (1 + drDfp("MG1ART") / 100)
                                    End Select
                                End If
                            Else
                                ' Only a line whose description matches the article goes through
                                ' PRECIOS, with the quantity, customer, note date, CPOCCO and the
                                ' article's tariff data. PREDAC and the three discounts are passed
                                ' in, and whatever they hold afterwards is written to the line.
                                PRECIOS("E", CODART, dr2("CANDAC"), dr("CLICAC"), dr("FECCAC"), drDfp("CPOCCO"), "CAC", 0, 0, _
                                            CDbl(drDfp("FAMART")), drDfp("PV1ART"), drDfp("PV2ART"), _
                                            drDfp("PV3ART"), drDfp("PV4ART"), drDfp("PV5ART"), drDfp("PV6ART"), _
                                            drDfp("IVAART"), drDfp("UNCART"), drDfp("DT1ART"), drDfp("TARCLI"), drDfp("TTACLI"), PREDAC, DT1DAC, DT2DAC, DT3DAC, _
                                             BaseImp, TIVA, "", Comun_Publico.Cadena(drDfp("IOFART")), Comun_Publico.Cadena(drDfp("FOFART")), 1, IdPantalla, _
                                      False, 0.0, "", dr2("ALMDAC"))
                            End If
                        End If
                        dr2("PREDAC") = PREDAC
                        dr2("DT1DAC") = DT1DAC
                        dr2("DT2DAC") = DT2DAC
                        dr2("DT3DAC") = DT3DAC
                        ' Total_Linea works from the line itself, so it must stay after the price
                        ' and discounts have been set.
                        dr2("TOTDAC") = Total_Linea(dr2, "DAC", 2)

                        QuitarNulos(dr2)
                        Datos.Graba("DAC", dr2)

                    Next

                    ' This runs once per note, after all its lines are saved, so the document
                    ' totals include every line.
                    Actualiza_Totales_Doc("E", dr("DOCCAC"), dr("TIPCAC"), dr("NUMCAC"), -1, No_Hagas_Activated)


                    'Si el Cliente tiene avisos que lo emita
                    CADENA = Datos.Sql_Sel_Dr("SELECT AVICLI FROM CLI WHERE CODCLI = " & dr("CLICAC"), Cnn)
                    ' The customer's notice is read again from CLI using the header customer and
                    ' is shown only when Nada returns False for it.
                    If Not Nada(CADENA) Then
                        CADENA = Comun_Publico.Cadena("Cliente " & DR1("CLICCO") & " - " & DR1("NOMCLI") & vbCrLf & CADENA)
                        MsgBox(CADENA, vbInformation)

                    End If

                End If
            End If
        Next DR1
        ' Rnormal also runs when no customer was processed at all.
        Rnormal()
        ' The first note sets both markers together, so both being zero means no note was created
        ' for any customer; the method shows the hint and exits.
        If AlbIni = 0 And AlbFin = 0 Then MsgBox("No generó ningún albarán. Revise los parámetros de Fechas, Clientes, Centro de Coste y Fases para ver si incluyen todos los datos necesarios") : Exit Sub
        ' The range shows the first and last note numbers given out during this run.
        MsgBox("Albaranes generados " & AlbIni & " al " & AlbFin)

    End Sub


#End Region



End Class
