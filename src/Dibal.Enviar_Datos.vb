' Sends article data to each active DFS-model scale in the BAL table whose code falls in the
' requested range. For each scale it chooses the articles and a per-article price, then writes one
' pipe-separated line per article to Articulos.txt in a fixed folder. It then polls until the file
' disappears or 100 attempts pass, and records the outcome on the scale row. If every scale's file
' was taken and BorraEstados is "S", it clears ESTART on the last scale's articles.
Partial Module Dibal

    Public Sub Dibal_Enviar_Datos(ByVal IdPantalla As Short, ByVal EstArt As String, ByVal BorraEstados As String, ByVal BalIni As String, ByVal BalFin As String)

        Dim glo_Path_Balanza As String = "C:\DIBAL_DFS\BALANZAS\"
        Dim EnviarArticulos As String
        Dim CondEstart As String = ""
        ' When EstArt is given, its condition is appended to both article queries below.
        If Not Nada(EstArt) Then CondEstart = Construct(Condicion_Pipes(EstArt), "ESTART")

        Dim SQL As String = "SELECT * FROM ART WHERE 1=0"
        Dim Orden As String = ""
        Dim Titulo As String = ""
        Dim Groupby As Boolean = False
        Dim MiRow As DataRow
        Dim MiRow2 As DataRow
        Dim _Mis_Arts As DataSet
        Dim _Mis_Balas As DataSet
        Dim _Mis_Clis As DataSet
        Dim _Num_Linea As Short

        Dim prv_PV As Double, prv_PVSiva As Double, prv_dto1 As Double, prv_dto2 As Double, prv_PVIva As Double
        Dim prv_Igual As Boolean
        Dim prv_Coste_Venta As Double
        Dim hay_cli As Boolean
        Dim EnvioOk As Boolean = True

        Dim msgRes As String = ""

        _Mis_Arts = Sel(SQL, Orden, Titulo, Groupby)

        ' Only rows with MODBAL 'DFS' and ACTBAL 'S' are used, narrowed by a CODBAL condition that
        ' Construct builds from "BalIni:BalFin".
        SQL = "SELECT * FROM BAL WHERE MODBAL = 'DFS' AND ACTBAL = 'S' " & Construct(BalIni & ":" & BalFin, "CODBAL")
        _Mis_Balas = Sel(SQL)

        For Each MiRow In _Mis_Balas.Tables(0).Rows

            ' msgRes is reset for each scale, but EnvioOk is not, so one failed scale blocks the
            ' ESTART clearing at the end.
            msgRes = ""
            Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & MiRow("CODBAL") & "-" & MiRow("DESBAL")
            Forms(IdPantalla).Panta.Msg2.Text = "Enviando artículos a " & MiRow("DESBAL")
            ' DoEvents lets the form repaint the status labels during the long loop.
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            '#Region "Enviar ARTICULOS"
            If Par("BALCO1ART") = "S" Then
                ' With BALCO1ART set, articles are keyed by CO1ART, which must be non-empty,
                ' numeric and at most 6 characters. Otherwise the same limits apply to CODART.
                SQL = "SELECT DESART,CO1ART,CODART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART,DT1ART,IOFART,FOFART,REDART,KOUART FROM ART WHERE ISNULL(CO1ART,'') <> '' AND LEN(CO1ART) <= 6 AND ISNUMERIC(CO1ART) = 1 AND CODART NOT IN ('-') " & CondEstart & " ORDER BY DESART"
                Orden = ""
                Titulo = ""
                Groupby = False
                _Mis_Arts = Sel(SQL, Orden, Titulo, Groupby)
            Else
                SQL = "SELECT DESART,CO1ART,CODART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART,DT1ART,IOFART,FOFART,REDART,KOUART FROM ART WHERE LEN(CODART) <= 6 AND ISNUMERIC(CODART) = 1 AND CODART NOT IN ('-') " & CondEstart & " ORDER BY DESART"
                Orden = ""
                Titulo = ""
                Groupby = False
                _Mis_Arts = Sel(SQL, Orden, Titulo, Groupby)
            End If

            ' File number 1 is reused for every scale, so each scale gets a fresh Articulos.txt
            ' that overwrites the previous one.
            FileOpen(1, glo_Path_Balanza & "\Articulos.txt", OpenMode.Output)
            ' The Finally block closes file 1 even if building a line throws, so the next
            ' FileOpen(1, ...) can succeed.
            Try
            For Each MiRow2 In _Mis_Arts.Tables(0).Rows

                QuitarNulos(MiRow2)

                EnviarArticulos = ""
                If Par("BALCO1ART") = "S" Then
                    EnviarArticulos = EnviarArticulos & MiRow2("CO1ART") & "|" & MiRow2("CO1ART") & "|"
                Else
                    EnviarArticulos = EnviarArticulos & MiRow2("CODART") & "|" & MiRow2("CODART") & "|"
                End If

                If Nada(MiRow("CLIBAL"), True) Then
                    ' The scale's PVPBAL picks the price column. For example, PVPBAL 3 reads
                    ' PV3ART.
                    prv_PV = MiRow2("PV" & MiRow("PVPBAL") & "ART")
                Else
                    _Mis_Clis = Get_Cli(hay_cli, MiRow("CLIBAL"))
                    If Not hay_cli Then
                        ' This branch calls Precios with the client's TARCLI and TTACLI, and the
                        ' price is read back from prv_PV.
                        Precios("E", MiRow2("CODART"), prv_Coste_Venta, CStr(_Mis_Clis.Tables(0).Rows(0)("CODCLI")), CStr(Date.Today), "", "ALB", 0, MiRow2("PROART"), MiRow2("FAMART"), MiRow2("PV1ART"), MiRow2("PV2ART"), MiRow2("PV3ART"), MiRow2("PV4ART"), MiRow2("PV5ART"), MiRow2("PV6ART"), MiRow2("IVAART"), MiRow2("UNCART"), MiRow2("DT1ART"), _Mis_Clis.Tables(0).Rows(0)("TARCLI"), _Mis_Clis.Tables(0).Rows(0)("TTACLI"), prv_PV, prv_PVSiva, prv_dto1, prv_dto2, prv_PVIva, prv_Igual, "", Cadena(MiRow2("IOFART")), Cadena(MiRow2("FOFART")), 1, -1)
                    Else
                        prv_PV = MiRow2("PV" & MiRow("PVPBAL") & "ART")
                    End If
                End If

                ' Unless IVAPREC is "I", VAT is added using rate IV1–IV4 chosen by IVAART. For
                ' example, a price of 10 with a rate of 21 becomes 12.1. Any other IVAART code
                ' leaves the price unchanged.
                If Par("IVAPREC") <> "I" Then
                    Select Case MiRow2("IVAART")
                        Case "1"
                            prv_PV = prv_PV * (1 + (Par("IV1") / 100))
                        Case "2"
                            prv_PV = prv_PV * (1 + (Par("IV2") / 100))
                        Case "3"
                            prv_PV = prv_PV * (1 + (Par("IV3") / 100))
                        Case "4"
                            prv_PV = prv_PV * (1 + (Par("IV4") / 100))
                    End Select
                    ' The step passed to F_Redon is 1/10^REDART, so REDART 2 gives 0.01.
                    prv_PV = Valor_00(F_Redon(prv_PV, 1 / 10 ^ MiRow2("REDART")))
                End If

                EnviarArticulos = EnviarArticulos & Formato_Cobol(prv_PV, 5, 2) & "|"
                ' The weight/unit flag is 1 when KOUART is "K" and 2 for any other value.
                If MiRow2("KOUART") = "K" Then
                    EnviarArticulos = EnviarArticulos & "1|"
                Else
                    EnviarArticulos = EnviarArticulos & "2|"
                End If

                EnviarArticulos = EnviarArticulos & MiRow2("IVAART") & "|"

                ' The resulting line is code|code|price|flag|IVAART|description, with the chosen
                ' code written twice.
                EnviarArticulos = EnviarArticulos & MiRow2("DESART")

                PrintLine(1, EnviarArticulos)

                Forms(IdPantalla).Panta.Msg1.Text = "Balanza " & MiRow("CODBAL") & "-" & MiRow("DESBAL")
                Forms(IdPantalla).Panta.Msg2.Text = "Enviando artículo " & MiRow2("DESART")
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Next MiRow2
            Finally
                FileClose(1)
            End Try

            ' The scale side removes Articulos.txt once it has read it, so the loop polls up to
            ' 100 times with Retardo(10) between checks.
            _Num_Linea = 1
            While Existe_fic(glo_Path_Balanza & "\Articulos.txt") And _Num_Linea <= 100
                Forms(IdPantalla).Panta.Msg2.Text = "Conectando con balanza " & MiRow("CODBAL") & "-" & MiRow("DESBAL") & "... Intento- " & _Num_Linea
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                _Num_Linea += 1
                Retardo(10)
            End While
            ' A file still present after the loop counts as a failed send. It is logged with the
            ' scale's DNSBAL, and EnvioOk is set to False.
            If Existe_fic(glo_Path_Balanza & "\Articulos.txt") Then
                Depura("No pudo enviar el fichero de Productos. " & glo_Path_Balanza & "\Articulos.txt   IP:" & MiRow("DNSBAL"))
                msgRes = msgRes & "No pudo enviar el fichero de Productos."
                EnvioOk = False
            Else
                msgRes = msgRes & "Enviados " & _Mis_Arts.Tables(0).Rows.Count & " artículos" & vbCrLf
            End If

            '#End Region

            MiRow("FUEBAL") = Dato_Especial("!HOY", "", "")
            ' The send date, time and result message are stored on the scale row before Graba
            ' saves it to BAL.
            MiRow("HUEBAL") = Hora()
            MiRow("DUEBAL") = msgRes

            Graba("BAL", MiRow)

        Next MiRow


        If BorraEstados = "S" And EnvioOk Then

            ' Uses the article list from the last scale processed, and runs only when every scale
            ' picked the file up. With no matching scales this is still the empty result from the
            ' initial query, so nothing is cleared.
            For Each _MiFila As Object In _Mis_Arts.Tables(0).Rows
                ' Single quotes in CODART are doubled so the value stays inside the SQL string
                ' literal.
                SQL = "UPDATE ART SET ESTART = '' WHERE CODART = '" & Replace(_MiFila("CODART") & "", "'", "''") & "'"
                Datos.Sql(SQL)
            Next

        End If


        If Not Ejecutando_Tarea Then
            Glo_No_Hagas_El_1 = True                      'No hagas el 1 contra-entrega
        End If

    End Sub



End Module
